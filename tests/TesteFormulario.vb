Imports System.Reflection

Public Class TesteFormulario
    ''' <summary>
    ''' Opens edition H with one sheet row whose reference REF1 matches article H1 through ClArt
    ''' CL09, leaving the form ready to confirm.
    ''' </summary>
    Private Shared Function ComFolha() As ImportarArtigosPrecos.FrmImportar
        CriarBase("erp_h", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('H1', 'Torneira')", "INSERT INTO ClArt (CODIGO, CL09) VALUES ('H1', 'REF1')")
        Definicoes("TesteH", "erp_h")
        Dim f = Abrir("H", "TesteH")
        Importar(f, Folha("H", {"Ref", "PVP"}, {"REF1", 10}))
        Return f
    End Function

    <Fact>
    Public Sub Confirmar_pergunta_e_Nao_nada_grava()
        Dim f = ComFolha()
        ' Dialogos.Nao answers No to the confirmation question.
        Dim d As New Dialogos(Dialogos.Nao)
        d.Correr(Sub() Clicar(f, "BtConf"))
        Assert.Equal({"Importar Artigos Precos|Vai proceder à gravação da informação." & vbCrLf & "Pretende continuar?"}, d.Vistos)
        ' Answering No writes nothing and leaves the preview ready for another try.
        Assert.Equal(0D, CDec(Ler("erp_h", "SELECT PVPSIVA FROM Artigos")))
        Assert.True(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Sim_grava_diz_que_concluiu_e_limpa_o_formulario()
        Dim f = ComFolha()
        Dim d = Confirmar(f)
        ' Vistos(0) is the question, and Vistos(1) is the completion message.
        Assert.Equal("Importar Artigos Precos|Operação concluída!", d.Vistos(1))
        Assert.Equal(10D, CDec(Ler("erp_h", "SELECT PVPSIVA FROM Artigos")))
        Assert.False(Visivel(Controlo(f, "Grid")))
        Assert.Equal("", Controlo(f, "Tb_Folder").Text)
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Cancelar_limpa_e_Sair_fecha()
        Dim f = ComFolha()
        Controlo(f, "Tb_Fornec").Text = "x"
        Clicar(f, "btCancGerar")
        Assert.False(Visivel(Controlo(f, "Grid")))
        Assert.Equal("", Controlo(f, "Tb_Folder").Text & Controlo(f, "Tb_Fornec").Text)
        Assert.False(Controlo(f, "BtConf").Enabled)
        ' The form handle is created before Bt_sair is clicked, and the test then expects the form
        ' to be disposed.
        f.CreateControl()
        Clicar(f, "Bt_sair")
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub Enter_avanca_e_Escape_recua()
        CriarBase("erp_h")
        Definicoes("TesteH", "erp_h")
        Dim f = Abrir("D", "TesteH")
        Dim enter As New KeyEventArgs(Keys.Enter), escape As New KeyEventArgs(Keys.Escape)
        ' OnKeyDown is protected, so reflection calls it directly on the form.
        Dim aoPremir = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
        aoPremir.Invoke(f, {enter})
        Assert.True(enter.SuppressKeyPress)
        ' Enter sets the private field bValidar and Escape clears it; both suppress the key press.
        Assert.True(Campo(f, "bValidar"))
        aoPremir.Invoke(f, {escape})
        Assert.True(escape.SuppressKeyPress)
        Assert.False(Campo(f, "bValidar"))
    End Sub
End Class
