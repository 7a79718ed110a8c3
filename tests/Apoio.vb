' Test helpers: a fresh MariaDB database, a settings file, sheets made with NPOI, the form opened
' behind the licence as FrmImportar_Load opens it, and the answers to the dialogs the code opens.
Imports System.Reflection
Imports MySqlConnector
Imports NPOI.XSSF.UserModel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Apoio
    Public ReadOnly Servidor As String = If(Environment.GetEnvironmentVariable("IMPORTAR_SERVIDOR"), "127.0.0.1,3307")
    Public Const Utilizador As String = "importar", Senha As String = "importar"
    Public ReadOnly Pasta As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Lorveno")

    Public Function Ligacao(ByVal sBase As String) As String
        Dim p() As String = Servidor.Split(","c)
        Return New MySqlConnectionStringBuilder With {.Server = p(0), .Port = CUInt(p(1)), .UserID = Utilizador, .Password = Senha, .Database = sBase, .AllowUserVariables = True}.ConnectionString
    End Function

    ' Makes the database anew from src/BaseDados.sql, then runs the given SQL.
    Public Sub CriarBase(ByVal sBase As String, ByVal ParamArray sqls() As String)
        Dim raiz As String = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(raiz, "src", "BaseDados.sql"))
            raiz = IO.Path.GetDirectoryName(raiz.TrimEnd("/"c))
        End While
        Executar("", "DROP DATABASE IF EXISTS " & sBase & "; CREATE DATABASE " & sBase)
        Executar(sBase, IO.File.ReadAllText(IO.Path.Combine(raiz, "src", "BaseDados.sql")))
        Executar(sBase, "INSERT INTO Empresa VALUES ('Empresa " & sBase & "'); INSERT INTO ParamApl VALUES ('NC')")
        For Each s As String In sqls
            Executar(sBase, s)
        Next
    End Sub

    Public Sub Executar(ByVal sBase As String, ByVal sSQL As String)
        Using c As New MySqlConnection(Ligacao(sBase))
            c.Open()
            Using cmd As New MySqlCommand(sSQL, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Ler(ByVal sBase As String, ByVal sSQL As String) As Object
        Using c As New MySqlConnection(Ligacao(sBase))
            c.Open()
            Using cmd As New MySqlCommand(sSQL, c)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Writes <home>/Lorveno/<nome>.isi: each line "[Seccao]" or "Chave=Valor".
    Public Sub Definicoes(ByVal sNome As String, ByVal sBase As String, ByVal ParamArray extra() As String)
        IO.Directory.CreateDirectory(Pasta)
        Dim linhas As New List(Of String) From {"[SQL]", "Servidor=" & Servidor, "Username=" & Utilizador, "Password=" & Senha, "Empresa=" & sBase}
        linhas.AddRange(extra)
        IO.File.WriteAllLines(Ficheiro(sNome), linhas)
    End Sub

    Public Function Ficheiro(ByVal sNome As String) As String
        Return IO.Path.Combine(Pasta, sNome & ".isi")
    End Function

    ' An .xlsx whose first sheet (named sFolha) holds the header and the rows; Nothing leaves a cell
    ' empty. The PreencheExcel_ routines skip the first row under the header: it is left empty.
    Public Function Folha(ByVal sFolha As String, ByVal ParamArray linhas()() As Object) As String
        Dim livro As New XSSFWorkbook()
        Dim f = livro.CreateSheet(sFolha)
        For i As Integer = 0 To linhas.Length - 1
            Dim r = f.CreateRow(If(i = 0, 0, i + 1))
            For j As Integer = 0 To linhas(i).Length - 1
                If TypeOf linhas(i)(j) Is Double OrElse TypeOf linhas(i)(j) Is Integer Then
                    r.CreateCell(j).SetCellValue(CDbl(linhas(i)(j)))
                ElseIf linhas(i)(j) IsNot Nothing Then
                    r.CreateCell(j).SetCellValue(CStr(linhas(i)(j)))
                End If
            Next
        Next
        Dim sFicheiro As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using fs As New IO.FileStream(sFicheiro, IO.FileMode.Create)
            livro.Write(fs)
        End Using
        Return sFicheiro
    End Function

    Public Function Campo(ByVal f As Object, ByVal sNome As String) As Object
        Return f.GetType().GetField(sNome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(f)
    End Function

    Public Sub Definir(ByVal f As Object, ByVal sNome As String, ByVal valor As Object)
        f.GetType().GetField(sNome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(f, valor)
    End Sub

    Public Function Chamar(ByVal f As Object, ByVal sNome As String, ByVal ParamArray args() As Object) As Object
        Return f.GetType().GetMethod(sNome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(f, args)
    End Function

    ' Clicks a button: its Click event runs the form's handler (the form is never shown, since its
    ' Load runs the licence check).
    Public Sub Clicar(ByVal f As Form, ByVal sBotao As String)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Campo(f, "_" & sBotao), {EventArgs.Empty})
    End Sub

    ' Builds FrmImportar and runs what FrmImportar_Load runs after Licenciamento, with the edition
    ' as the licence would set it.
    Public Function Abrir(ByVal sEdicao As String, ByVal sNome As String) As ImportarArtigosPrecos.FrmImportar
        Dim f As New ImportarArtigosPrecos.FrmImportar
        Definir(f, "sFicheiroisi", sNome)
        Definir(f, "sVersaoAPP", sEdicao)
        Chamar(f, "LigaBD", False)
        f.Limpar()
        Select Case sEdicao
            Case "B", "C", "F"
                f.LerArtDef()
            Case "I"
                Dim bds() As String = Nothing
                f.CarregarBD(bds)
                Definir(f, "sBD_GALRONIX", bds)
                f.LerArtDef_GALRONIX(bds)
            Case "A"
                f.LerParametros_EspecificoGrilo()
        End Select
        f.LerEmpresa()
        f.LerParamApl()
        Return f
    End Function

    ' Opens the sheet through Bt_Folder's handler, answering the file dialog with it.
    Public Function Importar(ByVal f As Form, ByVal sFicheiro As String, ByVal ParamArray mais() As Action(Of Form)) As Dialogos
        Dim acoes As New List(Of Action(Of Form)) From {Dialogos.Ficheiro(sFicheiro)}
        acoes.AddRange(mais)
        Dim d As New Dialogos(acoes.ToArray())
        d.Correr(Sub() Clicar(f, "Bt_Folder"))
        Return d
    End Function

    ' One of the form's controls, by its name.
    Public Function Controlo(ByVal f As Form, ByVal sNome As String) As Control
        Return CType(Campo(f, "_" & sNome), Control)
    End Function

    ' Whether the control is set visible (a control of a form never shown reads as hidden).
    Public Function Visivel(ByVal c As Control) As Boolean
        Return GetType(Control).GetField("is_visible", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c)
    End Function

    ' Confirms with Yes and gives what the dialogs said.
    Public Function Confirmar(ByVal f As Form) As Dialogos
        Dim d As New Dialogos(Dialogos.Sim)
        d.Correr(Sub() Clicar(f, "BtConf"))
        Return d
    End Function

    ' The grid's records, as the Grava_ routines read them.
    Public Function Registos(ByVal f As Object) As List(Of Syncfusion.Grouping.Record)
        Dim g As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl = Campo(f, "_Grid")
        Dim l As New List(Of Syncfusion.Grouping.Record)
        For i As Integer = 0 To g.Table.Records.Count - 1
            l.Add(g.Table.Records(i))
        Next
        Return l
    End Function
End Module

' Answers each modal dialog in turn, in the order given, and keeps "caption|text" of each.
Public Class Dialogos
    Public ReadOnly Vistos As New List(Of String)
    Private ReadOnly respostas As Queue(Of Action(Of Form))

    Public Sub New(ByVal ParamArray acoes() As Action(Of Form))
        respostas = New Queue(Of Action(Of Form))(acoes)
    End Sub

    Public Sub Correr(ByVal accao As Action)
        Using t As New Timer With {.Interval = 100}
            Dim tratados As New HashSet(Of Form)
            AddHandler t.Tick, Sub()
                                   For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If frm.Modal AndAlso frm.Visible AndAlso tratados.Add(frm) Then
                                           Dim texto = frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                           Vistos.Add(frm.Text & "|" & If(texto Is Nothing, "", CStr(texto.GetValue(frm))))
                                           If respostas.Count > 0 Then respostas.Dequeue()(frm) Else frm.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
            t.Start()
            accao()
        End Using
    End Sub

    Public Shared ReadOnly Sim As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Yes
    Public Shared ReadOnly Nao As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.No
    Public Shared ReadOnly Cancelar As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Cancel
    Public Shared ReadOnly Ok As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK

    Public Shared Function Controlos(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controlos(x)))
    End Function

    ' Types the text into the dialog's text box (InputBox) and presses OK.
    Public Shared Function Escrever(ByVal sTexto As String) As Action(Of Form)
        Return Sub(f)
                   Controlos(f).OfType(Of TextBox).First().Text = sTexto
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    ' Fills the connection dialog of Geral.Base and presses OK.
    Public Shared Function Ligar(ByVal sBase As String, Optional ByVal sSenha As String = Apoio.Senha) As Action(Of Form)
        Return Sub(f)
                   Dim caixas = Controlos(f).OfType(Of TextBox).ToDictionary(Function(t) t.Name)
                   caixas("Servidor").Text = Apoio.Servidor
                   caixas("Username").Text = Apoio.Utilizador
                   caixas("Password").Text = sSenha
                   caixas("Empresa").Text = sBase
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    ' Types the file's name into a file dialog and presses its Open or Save button.
    Public Shared Function Ficheiro(ByVal sFicheiro As String) As Action(Of Form)
        Return Sub(f)
                   Dim nome = Controlos(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   nome.Text = sFicheiro
                   f.AcceptButton.PerformClick()
               End Sub
    End Function
End Class
