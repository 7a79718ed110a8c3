''' <summary>
''' Tests how the import form connects at start-up, using a sectioned settings file. A missing file
''' or a blank password brings up a connection dialog, and the answers are written back. A missing
''' default article is asked for until a value is given, and the value is then kept. The database
''' button switches company. Each test builds its database with CriarBase, prepares or deletes the
''' file, and opens the form inside Correr, so the scripted Dialogos answers reach the dialogs it
''' raises.
''' </summary>
Public Class TesteLigacao
    <Fact>
    Public Sub Sem_ficheiro_pede_a_ligacao_e_guarda_a()
        CriarBase("erp_l")
        ' Removing the file means the connection details must come from the dialog rather than
        ' from disk.
        IO.File.Delete(Ficheiro("TesteLig"))
        Dim d As New Dialogos(Dialogos.Ligar("erp_l"))
        Dim f As ImportarArtigosPrecos.FrmImportar = Nothing
        d.Correr(Sub() f = Abrir("G", "TesteLig"))
        Assert.Equal({"Ligação à Base de Dados|"}, d.Vistos)
        Assert.Equal("Importar (Empresa erp_l )", f.Text)
        Assert.Contains("Empresa=erp_l", IO.File.ReadAllLines(Ficheiro("TesteLig")))
    End Sub

    <Fact>
    Public Sub Ficheiro_sem_password_pede_de_novo()
        CriarBase("erp_l")
        IO.Directory.CreateDirectory(Pasta)
        ' The empty Password entry leaves the stored settings incomplete, so the dialog is
        ' expected once more and the entered Senha is expected in the file.
        IO.File.WriteAllLines(Ficheiro("TesteLig"), {"[Sql]", "servidor=" & Servidor, "Username=" & Utilizador, "Password=", "Empresa=erp_l"})
        Dim d As New Dialogos(Dialogos.Ligar("erp_l"))
        Dim f As ImportarArtigosPrecos.FrmImportar = Nothing
        d.Correr(Sub() f = Abrir("G", "TesteLig"))
        Assert.Single(d.Vistos)
        Assert.Contains("Password=" & Senha, IO.File.ReadAllLines(Ficheiro("TesteLig")))
        Assert.Equal("Importar (Empresa erp_l )", f.Text)
    End Sub

    <Fact>
    Public Sub Arranque_le_empresa_regime_de_iva_e_mostra_os_controlos_da_edicao()
        CriarBase("erp_l")
        Definicoes("TesteLig", "erp_l")
        Dim esperado As New Dictionary(Of String, String) From {
            {"C", "Bt_BD"}, {"D", "Tb_Campo Lb_Campo Rb_Artigos Rb_Barras"}, {"E", "Lb_Fornec Tb_Fornec"}, {"H", "Bt_Excel"}, {"G", ""}}
        Dim todos() As String = {"Bt_BD", "Tb_Campo", "Lb_Campo", "Rb_Artigos", "Rb_Barras", "Lb_Fornec", "Tb_Fornec", "Bt_Excel"}
        For Each par In esperado
            ' For "C" the form opens only after the settings gain an [Artigo] section with
            ' ArtigoDefeito=DEF; the other keys open on the plain settings.
            Dim f = If(par.Key = "C", Nothing, Abrir(par.Key, "TesteLig"))
            If f Is Nothing Then
                Definicoes("TesteLig", "erp_l", "[Artigo]", "ArtigoDefeito=DEF")
                f = Abrir("C", "TesteLig")
            End If
            Assert.Equal("NC", Campo(f, "sRegIvaNc"))
            Assert.Equal(par.Value, String.Join(" ", todos.Where(Function(n) Visivel(Controlo(f, n)))))
        Next
    End Sub

    <Fact>
    Public Sub Artigo_de_defeito_pedido_ate_ser_dado_e_guardado()
        CriarBase("erp_l")
        Definicoes("TesteLig", "erp_l")
        ' The first answer is empty, so the prompt must repeat; seeing two dialogs proves the
        ' retry.
        Dim d As New Dialogos(Dialogos.Escrever(""), Dialogos.Escrever("DEF"))
        Dim f As ImportarArtigosPrecos.FrmImportar = Nothing
        d.Correr(Sub() f = Abrir("B", "TesteLig"))
        Assert.Equal(2, d.Vistos.Count)
        Assert.Equal("DEF", Campo(f, "sArtDef"))
        Assert.Contains("ArtigoDefeito=DEF", IO.File.ReadAllLines(Ficheiro("TesteLig")))
        ' A second form opened from the same file reads the saved article back with no dialog
        ' scripted.
        Dim outro = Abrir("F", "TesteLig")
        Assert.Equal("DEF", Campo(outro, "sArtDef"))
    End Sub

    <Fact>
    Public Sub Alterar_BD_liga_a_outra_empresa()
        CriarBase("erp_l")
        CriarBase("erp_l2")
        Definicoes("TesteLig", "erp_l", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("C", "TesteLig")
        Dim d As New Dialogos(Dialogos.Ligar("erp_l2"))
        ' The click runs inside Correr so the connection dialog it opens receives erp_l2.
        d.Correr(Sub() Clicar(f, "Bt_BD"))
        Assert.Equal("Importar (Empresa erp_l2 )", f.Text)
        Assert.Contains("Empresa=erp_l2", IO.File.ReadAllLines(Ficheiro("TesteLig")))
    End Sub
End Class
