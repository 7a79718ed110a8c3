Public Class TesteEdicoesIJ
    ''' <summary>
    ''' The 20 column headers of edition I; each row below follows this order cell for cell.
    ''' </summary>
    Private Shared ReadOnly CabecalhoI As Object() = {"Artigo", "Grupo", "Familia", "SubFamilia", "Descr", "PVP1", "Inativo", "QtdEmb", "Forn", "DataPr", "PrecoPr", "DescPr", "PVP3", "Vazio", "ArtigoArm", "Arm", "StkMin", "StkMax", "Cont", "FornAjuda"}

    Private Shared Sub Bases(ByVal ParamArray sBases() As String)
        For Each sBd As String In sBases
            ' DEF has NUMERO 10 and I1 11, so the new article is expected at 12.
            CriarBase(sBd, "INSERT INTO Artigos (CODIGO, NOME, NUMERO, IVA) VALUES ('DEF', 'Defeito', 10, 2), ('I1', 'Velho', 11, 2)",
                      "INSERT INTO Fornec (CODIGO) VALUES ('F1'); INSERT INTO Armazens (CODIGO) VALUES ('M1'); INSERT INTO Grupos (COD) VALUES ('G1')")
        Next
    End Sub

    <Fact>
    Public Sub Edicao_I_grava_em_cada_base_marcada_e_volta_a_primeira()
        Bases("erp_i1", "erp_i2", "erp_i3")
        ' erp_i1 has S,S, erp_i2 S,N and erp_i3 N,N; the assertions expect articles in the first
        ' two, warehouse data only in the first, and nothing in the third.
        Definicoes("TesteI", "erp_i1", "[Artigo]", "ArtigoDefeito=DEF", "[OutrasBDS]", "BD01=erp_i1,S,S", "BD02=erp_i2,S,N", "BD03=erp_i3,N,N")
        Dim f = Abrir("I", "TesteI")
        Assert.Equal("Importar (Empresa erp_i1 )", f.Text)
        ' N1 is a new article with Inativo S, warehouse M1 and help supplier F1; I1 only gets a
        ' new name, a new price and a help price of 3 for F1.
        Importar(f, Folha("I", CabecalhoI,
                          {"N1", "G1", Nothing, Nothing, "Novo", 9.5, "S", 6, "F1", "15/03/2024", 4.25, 5, 11, Nothing, "N1", "M1", 2, 20, "S", "F1"},
                          {"I1", Nothing, Nothing, Nothing, "Renovado", 7, Nothing, Nothing, Nothing, Nothing, 3, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "F1"}))
        Assert.True(Controlo(f, "BtConf").Enabled)
        Assert.Contains("Importar Artigos Precos|Operação concluída!", Confirmar(f).Vistos)
        For Each sBd As String In {"erp_i1", "erp_i2"}
            ' Inativo S is stored as -1 and QtdEmb 6 as QTMINCOM.
            Assert.Equal("Novo|12|9.5000|-1|6.0000|F1|11.0000", Ler(sBd, "SELECT CONCAT_WS('|', NOME, NUMERO, PVPSIVA, INACTIVO, QTMINCOM, FORNEC, PVP3_SEM_IVA) FROM Artigos WHERE CODIGO='N1'"))
            Assert.Equal("Renovado|7.0000", Ler(sBd, "SELECT CONCAT_WS('|', NOME, PVPSIVA) FROM Artigos WHERE CODIGO='I1'"))
            ' DataPr 15/03/2024 is read day first.
            Assert.Equal("4.2500|2024-03-15", Ler(sBd, "SELECT CONCAT_WS('|', PRPROX, DATE(DATAPART)) FROM AjudaCmp WHERE ARTIGO='N1' AND FORNECED='F1'"))
            ' With no DescPr, the discount is stored as 0.
            Assert.Equal("3.0000|0.0000", Ler(sBd, "SELECT CONCAT_WS('|', PRPROX, DESCPROX) FROM AjudaCmp WHERE ARTIGO='I1' AND FORNECED='F1'"))
        Next
        ' StkMin 2 and StkMax 20 go to the warehouse row, with STCREPAR 1.
        Assert.Equal("2.0000|20.0000|1", Ler("erp_i1", "SELECT CONCAT_WS('|', STCMINAR, STCMAXAR, STCREPAR) FROM ArtArm WHERE ARTIGO='N1'"))
        Assert.Null(Ler("erp_i2", "SELECT ARTIGO FROM ArtArm"))
        Assert.Null(Ler("erp_i3", "SELECT CODIGO FROM Artigos WHERE CODIGO='N1'"))
        ' After writing to the other databases, the settings file names erp_i1 again.
        Assert.Contains("Empresa=erp_i1", IO.File.ReadAllLines(Ficheiro("TesteI")))
    End Sub

    <Fact>
    Public Sub Edicao_I_verifica_as_tabelas_e_a_data()
        Bases("erp_i1")
        Definicoes("TesteI", "erp_i1", "[Artigo]", "ArtigoDefeito=DEF", "[OutrasBDS]", "BD01=erp_i1,S,S")
        Dim f = Abrir("I", "TesteI")
        ' E1 fails five checks at once; E2 has only a missing family and E3 only an impossible
        ' date.
        Dim d = Importar(f, Folha("I", CabecalhoI,
                                  {"E1", "GX", Nothing, Nothing, "Erro", 1, Nothing, Nothing, "FX", "15/03/2019", 0, Nothing, Nothing, Nothing, Nothing, "MX", Nothing, Nothing, Nothing, "FX"},
                                  {"E2", "G1", "FAM", Nothing, "Erro", 1, Nothing, Nothing, Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
                                  {"E3", Nothing, Nothing, Nothing, "Erro", 1, Nothing, Nothing, Nothing, "31/02/2024", 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}))
        ' Messages are joined with semicolons in check order, and Existe 2 goes with the disabled
        ' confirm button.
        Assert.Equal("Fornecedor não existente;Armazém não existente;Grupo não existente;Fornecedor Ajuda não existente;DataPr errada", Registos(f)(0).GetValue("Descr"))
        Assert.Equal("2", Registos(f)(0).GetValue("Existe"))
        ' A single lookup message still ends with a semicolon, while a lone date error has none.
        Assert.Equal("Grupo/Família não existente;", Registos(f)(1).GetValue("Descr"))
        Assert.Equal("2 DataPr errada", Registos(f)(2).GetValue("Existe") & " " & Registos(f)(2).GetValue("Descr"))
        Assert.Contains("Importar Artigos Precos|Existem anomalias na importação!", d.Vistos)
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Edicao_I_diz_em_que_base_falta_o_artigo_de_defeito()
        Bases("erp_i1")
        ' erp_i2 is created with no rows, so DEF is missing there.
        CriarBase("erp_i2")
        Definicoes("TesteI", "erp_i1", "[Artigo]", "ArtigoDefeito=DEF", "[OutrasBDS]", "BD01=erp_i1,S,S", "BD02=erp_i2,S,N")
        Dim d As New Dialogos()
        ' The check runs while the form opens, so only the dialog text is captured.
        d.Correr(Sub() Abrir("I", "TesteI"))
        Assert.Equal({"Importar Artigos Precos|O Artigo de Defeito não existe na BD erp_i2"}, d.Vistos)
        ' The settings file is left naming erp_i2, the database where the check stopped.
        Assert.Contains("Empresa=erp_i2", IO.File.ReadAllLines(Ficheiro("TesteI")))
    End Sub

    <Fact>
    Public Sub Edicao_J_le_a_folha_Sage_e_grava_PVP_e_M2()
        CriarBase("erp_j", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('J1', 'Azulejo'), ('J2', 'Mosaico')",
                  "INSERT INTO ClArt (CODIGO, CL01, CL03) VALUES ('J2', 'x', 'antigo')")
        Definicoes("TesteJ", "erp_j")
        Dim f = Abrir("J", "TesteJ")
        ' Only a sheet named Sage is accepted.
        Dim d = Importar(f, Folha("Outra", {"Artigo", "PVP", "M2", "Comp", "Larg"}, {"J1", 1, 1, 1, 1}))
        Assert.Contains("Importar Artigos Precos|Folha de Excel errada!", d.Vistos)
        Assert.Equal(0, Registos(f).Count)
        Importar(f, Folha("Sage", {"Artigo", "PVP", "M2", "Comp", "Larg"}, {"J1", 12.5, 3, 0.5, 0.25}, {"J2", 8, 4.5, 1, 1}))
        Assert.Equal("Azulejo", Registos(f)(0).GetValue("Descr"))
        ' Comp is shown as text with a comma decimal.
        Assert.Equal("0,5", Registos(f)(0).GetValue("Comp"))
        Confirmar(f)
        Assert.Equal("12.5000|8.0000", Ler("erp_j", "SELECT GROUP_CONCAT(PVPSIVA ORDER BY CODIGO SEPARATOR '|') FROM Artigos"))
        ' M2 goes to CL03 as text, so 3 becomes '3', and J1 gets a new ClArt row with the other
        ' fields empty.
        Assert.Equal("|3|", Ler("erp_j", "SELECT CONCAT_WS('|', CL01, CL03, CL05) FROM ClArt WHERE CODIGO='J1'"))
        ' J2's old CL03 'antigo' is replaced by 4,5, while CL01 stays.
        Assert.Equal("x|4,5", Ler("erp_j", "SELECT CONCAT_WS('|', CL01, CL03) FROM ClArt WHERE CODIGO='J2'"))
    End Sub

    <Fact>
    Public Sub Edicao_J_recusa_artigo_desconhecido_e_preco_que_nao_e_numero()
        CriarBase("erp_j", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('J1', 'Azulejo')")
        Definicoes("TesteJ", "erp_j")
        Dim f = Abrir("J", "TesteJ")
        Importar(f, Folha("Sage", {"Artigo", "PVP", "M2", "Comp", "Larg"}, {"X1", 1, 1, 1, 1}, {"J1", "caro", 1, 1, 1}, {"J1", 1, "largo", 1, 1}))
        ' Each row fails on exactly one column, and the message goes to Erro.
        Assert.Equal({"Artigo não existente!", "Preço PVP errado!", "Preço M2 errado!"}, Registos(f).Select(Function(r) CStr(r.GetValue("Erro"))))
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub
End Class
