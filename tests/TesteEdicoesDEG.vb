''' <summary>
''' Tests editions D, E and G. D and E find the article from a reference column, by typed prefix or
''' by barcode in D and by supplier reference in E, and store the price without IVA; D also stores
''' it with the rate from RgIva. G writes the classification, the free fields and the accounting
''' accounts. Each test imports, checks the preview, confirms and reads the results back from the
''' database.
''' </summary>
Public Class TesteEdicoesDEG
    <Fact>
    Public Sub Edicao_D_encontra_o_artigo_calcula_o_IVA_e_grava_os_precos()
        ' P-1 uses IVA code 2 and B1 code 4, which RgIva maps to 13 and 23; barcode 5602 is marked
        ' IMPRIME 0.
        CriarBase("erp_d", "INSERT INTO Artigos (CODIGO, NOME, IVA) VALUES ('P-1', 'Prefixado', 2), ('B1', 'Barrado', 4), ('Z', 'Zero', 0)",
                  "INSERT INTO RgIva (CODIGO, TX2, TX4) VALUES ('NC', 13, 23)",
                  "INSERT INTO CBarras (CODIGO, ARTIGO, IMPRIME) VALUES ('5601', 'B1', -1), ('5602', 'Z', 0)")
        Definicoes("TesteD", "erp_d")
        Dim f = Abrir("D", "TesteD")
        ' The typed prefix is expected to go before each reference, so 1 becomes P-1 and 9 becomes
        ' P-9.
        Controlo(f, "Tb_Campo").Text = "P-"
        Importar(f, Folha("D", {"Ref", "PVP"}, {"1", 10}, {"1XY", 20}, {"9", 1}))
        ' 10 at 13% gives 11,30 and 20 gives 22,60; the reference 1XY is also expected to land on
        ' P-1, and the unknown P-9 keeps its 1,00 with no IVA added.
        Assert.Equal({"P-1 Prefixado 11,30", "P-1 Prefixado 22,60", "P-9 Artigo não existente! 1,00"},
                     Registos(f).Select(Function(r) r.GetValue("Artigo") & " " & r.GetValue("Descr") & " " & CDec(r.GetValue("PVPCIVA")).ToString("0.00")))
        ' The unknown article does not block confirmation in this edition.
        Assert.True(Controlo(f, "BtConf").Enabled)
        Confirmar(f)
        ' Both rows hit P-1, and the second row's 20 and 22.60 are what is stored.
        Assert.Equal("20.0000|22.6000", Ler("erp_d", "SELECT CONCAT_WS('|', PVPSIVA, PVPCIVA) FROM Artigos WHERE CODIGO='P-1'"))
        ' Choosing barcode lookup hides the prefix box; choosing Rb_Artigos again shows it and its
        ' label.
        CType(Controlo(f, "Rb_Barras"), RadioButton).Checked = True
        Assert.False(Visivel(Controlo(f, "Tb_Campo")))
        Importar(f, Folha("D", {"Ref", "PVP"}, {"5601", 100}, {"5602", 5}))
        ' 5601 finds B1, and 100 at 23% gives 123,00; 5602 points at Z but has IMPRIME 0, so that
        ' row comes back with no article and Existe 1.
        Assert.Equal({"B1 123,00 0", " 5,00 1"}, Registos(f).Select(Function(r) r.GetValue("Artigo") & " " & CDec(r.GetValue("PVPCIVA")).ToString("0.00") & " " & r.GetValue("Existe")))
        Confirmar(f)
        Assert.Equal("100.0000|123.0000", Ler("erp_d", "SELECT CONCAT_WS('|', PVPSIVA, PVPCIVA) FROM Artigos WHERE CODIGO='B1'"))
        ' Z keeps PVPSIVA 0, so the unmatched barcode row wrote nothing.
        Assert.Equal(0D, CDec(Ler("erp_d", "SELECT PVPSIVA FROM Artigos WHERE CODIGO='Z'")))
        CType(Controlo(f, "Rb_Artigos"), RadioButton).Checked = True
        Assert.True(Visivel(Controlo(f, "Tb_Campo")) And Visivel(Controlo(f, "Lb_Campo")))
    End Sub

    <Fact>
    Public Sub Edicao_E_pede_o_fornecedor_e_encontra_o_artigo_pela_referencia()
        CriarBase("erp_e", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('E1', 'Cadeira')",
                  "INSERT INTO AjudaCmp (ARTIGO, FORNECED, REFART) VALUES ('E1', 'FO', 'REF-E1')")
        Definicoes("TesteE", "erp_e")
        Dim f = Abrir("E", "TesteE")
        ' The same sheet is imported twice, first without and then with a supplier.
        Dim sFolha = Folha("E", {"Ref", "PVP"}, {"REF-E1", 15}, {"REF-X", 1})
        Dim d = Importar(f, sFolha)
        ' Vistos(1) holds the supplier warning, and no rows are loaded until Tb_Fornec is filled.
        Assert.Equal("Importar Artigos Precos|Deve preencher o Fornecedor!", d.Vistos(1))
        Assert.Equal(0, Registos(f).Count)
        Controlo(f, "Tb_Fornec").Text = "FO"
        Importar(f, sFolha)
        ' REF-E1 resolves through AjudaCmp for supplier FO; REF-X leaves Artigo empty.
        Assert.Equal({"E1 Cadeira", " Artigo não existente!"}, Registos(f).Select(Function(r) r.GetValue("Artigo") & " " & r.GetValue("Descr")))
        Confirmar(f)
        Assert.Equal(15D, CDec(Ler("erp_e", "SELECT PVPSIVA FROM Artigos WHERE CODIGO='E1'")))
    End Sub

    <Fact>
    Public Sub Edicao_G_grava_classificacao_campos_livres_e_contas()
        ' Both articles start in group VE, family LH, which the import must replace; G1 already
        ' has account 711 in CAMPO 62 for 2024.
        CriarBase("erp_g", "INSERT INTO Artigos (CODIGO, NOME, GRUPO, FAMILIA) VALUES ('G1', 'Um', 'VE', 'LH'), ('G2', 'Dois', 'VE', 'LH')",
                  "INSERT INTO Grupos (COD) VALUES ('GR'); INSERT INTO Familia (GRUPO, COD) VALUES ('GR', 'FA'); INSERT INTO SubFamil (GRUPO, FAMILIA, COD) VALUES ('GR', 'FA', 'SF')",
                  "INSERT INTO ClArt (CODIGO, CL01, CL02) VALUES ('G1', 'um', 'dois')",
                  "INSERT INTO PARAMETRIZACOES_CTB (ENTIDADE, CHAVE1, EXERCICIO, CAMPO, CONTA) VALUES (8, 'G1', 2024, 62, '711')")
        Definicoes("TesteG", "erp_g")
        Dim f = Abrir("G", "TesteG")
        Dim cab As Object() = {"Artigo", "Grupo", "Familia", "SubFamilia", "CL01", "CL02", "CL03", "CL04", "CL05", "CL06", "CL07", "CL08", "CL09", "CL10", "Exercicio", "ContaInv", "ContaVendas", "ContaCompras"}
        ' G2 gives a group but no family and no exercise; G3 names a group and a family that do
        ' not exist.
        Dim d = Importar(f, Folha("G", cab,
                                  {"G1", "GR", "FA", "SF", Nothing, "novo", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "nove", Nothing, 2024, "321", "712", Nothing},
                                  {"G2", "GR", Nothing, Nothing, "a", Nothing, "c", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
                                  {"G3", "GX", "FX", Nothing}))
        ' G3 is marked Existe 1 with its message in Erro, and confirmation stays enabled.
        Assert.Equal("1 Grupo/Família não existente!", Registos(f)(2).GetValue("Existe") & " " & Registos(f)(2).GetValue("Erro"))
        Assert.Contains("Importar Artigos Precos|Existem anomalias na importação!", d.Vistos)
        Assert.True(Controlo(f, "BtConf").Enabled)
        Confirmar(f)
        ' G2's empty family and subfamily clear the old LH instead of keeping it.
        Assert.Equal("G1 GR FA SF|G2 GR  ", Ler("erp_g", "SELECT GROUP_CONCAT(CONCAT(CODIGO, ' ', GRUPO, ' ', FAMILIA, ' ', SUBFAMIL) ORDER BY CODIGO SEPARATOR '|') FROM Artigos"))
        ' G1 keeps CL01 'um' where its cell is empty, and G2 gets a new ClArt row.
        Assert.Equal("G1 um novo  nove|G2 a  c ", Ler("erp_g", "SELECT GROUP_CONCAT(CONCAT_WS(' ', CODIGO, CL01, CL02, CL03, CL09) ORDER BY CODIGO SEPARATOR '|') FROM ClArt"))
        ' ContaInv 321 becomes CAMPO 34 and ContaVendas 712 replaces 711 at CAMPO 62; the empty
        ' ContaCompras adds no row.
        Assert.Equal("34 321|62 712", Ler("erp_g", "SELECT GROUP_CONCAT(CONCAT(CAMPO, ' ', CONTA) ORDER BY CAMPO SEPARATOR '|') FROM PARAMETRIZACOES_CTB WHERE ENTIDADE=8 AND CHAVE1='G1' AND EXERCICIO=2024"))
        ' Without an exercise, G2 gets no account rows.
        Assert.Null(Ler("erp_g", "SELECT CONTA FROM PARAMETRIZACOES_CTB WHERE CHAVE1='G2'"))
    End Sub
End Class
