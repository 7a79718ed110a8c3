' Replacement for the maker's library Geral (not to be had): Geral.ini, the settings file.
' Sections and keys as in Windows profile files: "[Section]" and "Key=Value", names ignore case.
Imports System.IO

Namespace Geral
    Public Class ini
        Public Property FicheiroIni As String

        Public Function Ler(ByVal sSeccao As String, ByVal sChave As String, ByVal bCifrado As Boolean) As String
            Dim linhas As List(Of String) = LerLinhas()
            Dim i As Integer = Procurar(linhas, sSeccao, sChave, Nothing)
            If i < 0 Then Return ""
            Return linhas(i).Substring(linhas(i).IndexOf("="c) + 1).Trim()
        End Function

        Public Sub Escrever(ByVal sSeccao As String, ByVal sChave As String, ByVal sValor As String, ByVal bCifrado As Boolean)
            Dim linhas As List(Of String) = LerLinhas()
            Dim fimSeccao As Integer
            Dim i As Integer = Procurar(linhas, sSeccao, sChave, fimSeccao)
            If i >= 0 Then
                linhas(i) = sChave & "=" & sValor
            ElseIf fimSeccao >= 0 Then
                linhas.Insert(fimSeccao, sChave & "=" & sValor)
            Else
                linhas.Add("[" & sSeccao & "]")
                linhas.Add(sChave & "=" & sValor)
            End If
            File.WriteAllLines(FicheiroIni, linhas)
        End Sub

        Private Function LerLinhas() As List(Of String)
            If Not File.Exists(FicheiroIni) Then Return New List(Of String)
            Return New List(Of String)(File.ReadAllLines(FicheiroIni))
        End Function

        ' Gives the index of the key's line, or -1; fimSeccao is where a new key of the section goes
        ' (-1 when the section is missing).
        Private Function Procurar(ByVal linhas As List(Of String), ByVal sSeccao As String, ByVal sChave As String, ByRef fimSeccao As Integer) As Integer
            Dim naSeccao As Boolean = False
            fimSeccao = -1
            For i As Integer = 0 To linhas.Count - 1
                Dim l As String = linhas(i).Trim()
                If l.StartsWith("[") AndAlso l.EndsWith("]") Then
                    naSeccao = String.Equals(l.Substring(1, l.Length - 2).Trim(), sSeccao, StringComparison.OrdinalIgnoreCase)
                    If naSeccao Then fimSeccao = i + 1
                ElseIf naSeccao AndAlso l.Contains("=") Then
                    If String.Equals(l.Substring(0, l.IndexOf("="c)).Trim(), sChave, StringComparison.OrdinalIgnoreCase) Then Return i
                    fimSeccao = i + 1
                End If
            Next
            Return -1
        End Function
    End Class
End Namespace
