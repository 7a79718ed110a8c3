' Replacement for the maker's library Geral (not to be had): Geral.Base, the folder and the
' connection settings ([SQL] Servidor, Username, Password and Empresa, the database's name).
' Servidor may carry a port as SQL Server writes it: "host,port".
Imports System.Drawing

Namespace Geral
    Public Class Base
        Public Sub Directoria_Criar(ByVal sPasta As String)
            IO.Directory.CreateDirectory(sPasta)
        End Sub

        ' Asks for the connection and saves it under [SQL]: True on OK, False on Cancel.
        Public Function Ligacaodados_Criar(ByVal sFicheiro As String) As Boolean
            Dim oIni As New ini With {.FicheiroIni = sFicheiro}
            Dim chaves() As String = {"Servidor", "Username", "Password", "Empresa"}
            Dim rotulos() As String = {"Servidor", "Utilizador", "Password", "Base de Dados"}
            Dim caixas(3) As TextBox
            Using f As New Form With {.Text = "Ligação à Base de Dados", .FormBorderStyle = FormBorderStyle.FixedDialog,
                                      .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(330, 160)}
                For i As Integer = 0 To 3
                    f.Controls.Add(New Label With {.Text = rotulos(i), .Location = New Point(10, 13 + i * 28), .Size = New Size(95, 20)})
                    caixas(i) = New TextBox With {.Name = chaves(i), .Text = oIni.Ler("SQL", chaves(i), False),
                                                  .Location = New Point(110, 10 + i * 28), .Size = New Size(210, 20)}
                    f.Controls.Add(caixas(i))
                Next
                caixas(2).UseSystemPasswordChar = True
                Dim btOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(164, 126)}
                Dim btCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(245, 126)}
                f.Controls.AddRange({btOk, btCancelar})
                f.AcceptButton = btOk
                f.CancelButton = btCancelar
                If f.ShowDialog() <> DialogResult.OK Then Return False
                For i As Integer = 0 To 3
                    oIni.Escrever("SQL", chaves(i), caixas(i).Text, False)
                Next
            End Using
            Return True
        End Function

        ' Reads the saved connection back: False when a value is missing.
        Public Function LigacaoBaseDados(ByRef sLigacao As String, ByRef sServidor As String, ByRef sUtilizador As String,
                                         ByRef sPassword As String, ByRef sBaseDados As String, ByVal sFicheiro As String) As Boolean
            Dim oIni As New ini With {.FicheiroIni = sFicheiro}
            sServidor = oIni.Ler("SQL", "Servidor", False)
            sUtilizador = oIni.Ler("SQL", "Username", False)
            sPassword = oIni.Ler("SQL", "Password", False)
            sBaseDados = oIni.Ler("SQL", "Empresa", False)
            If sServidor = "" Or sUtilizador = "" Or sPassword = "" Or sBaseDados = "" Then Return False
            Dim partes() As String = sServidor.Split(","c)
            Dim b As New MySqlConnector.MySqlConnectionStringBuilder With {.Server = partes(0).Trim(), .UserID = sUtilizador,
                                                                           .Password = sPassword, .Database = sBaseDados}
            If partes.Length > 1 Then b.Port = CUInt(partes(1).Trim())
            sLigacao = b.ConnectionString
            Return True
        End Function
    End Class
End Namespace
