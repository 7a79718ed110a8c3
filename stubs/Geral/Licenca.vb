' Stand-in for the licence check of the maker's library Geral (Geral.Licenca), which can't be had:
' it always refuses.
Namespace Geral
    Public Class Licenca
        Public Property Aplicacao As Integer
        Public Property VersaoApp As String
        Public ReadOnly Property Mensagem As String = "Licença não verificada: o serviço de licenças não está disponível."
        Public ReadOnly Property Cliente As String = ""
        Public ReadOnly Property Versao As String = ""
        Public ReadOnly Property DataValidade As Date = Date.MinValue

        Public Function VerificaLicenca() As Boolean
            Return False
        End Function

        Public Sub Info()
        End Sub
    End Class
End Namespace
