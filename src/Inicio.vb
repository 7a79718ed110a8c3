''' <summary>
''' Runs FrmImportar as the main window until that form closes.
''' </summary>
Module Inicio
    Sub Main()
        Application.Run(New FrmImportar)
    End Sub
End Module
