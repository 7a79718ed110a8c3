''' <summary>
''' Shared application-wide state: the session object, the application name and number, and
''' alert-box colours.
''' </summary>
Module Variaveis
    Public mySession As cl_sessao
    Public Const sNomeAplicacao As String = "Importar Artigos Precos", iNumeroAplicacao As Integer = 51
    Public myboxAlertBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(0, 115, 198)
    Public myboxAlertForekColor As System.Drawing.Color = System.Drawing.Color.White
End Module
