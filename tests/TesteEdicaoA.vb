''' <summary>
''' Drives the edition A import form end to end: each test builds a database, writes the settings,
''' opens the form, feeds it a worksheet, checks the preview rows and then reads back what
''' confirmation wrote. The first two tests use a Precos sheet and cover inserting, updating and the
''' per-row error messages. The third adds a Diversos section that turns the form into the
''' stock-values import, and checks the Artigos columns it fills.
''' </summary>
Public Class TesteEdicaoA
    <Fact>
    Public Sub Precos_inseridos_e_actualizados()
        CriarBase("erp_a", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('A1', 'Parafuso'), ('A2', 'Porca')",
                  "INSERT INTO LinPrc (LINHA) VALUES (1), (2)",
                  "INSERT INTO Precos (ARTIGO, MOEDA, LINPRC, PVP) VALUES ('A2', 'EUR', 1, 1)")
        Definicoes("TesteA", "erp_a")
        Dim f = Abrir("A", "TesteA")
        Assert.Equal("Importar Preços (Empresa erp_a )", f.Text)
        ' Dates come as day-month-year with dashes, so 05-03-2024 must be read as 5 March 2024;
        ' the third row leaves Moeda empty and the test expects EUR to be stored for it.
        Importar(f, Folha("Precos", {"Artigo", "Moeda", "Linha", "DataInicio", "PVP", "PVPIVA"},
                          {"A1", "EUR", 1, "05-03-2024", 12.5, 15.38},
                          {"A2", "EUR", 1, "06-03-2024", 2, 2.46},
                          {"A1", Nothing, 2, "05-03-2024", 3, 3.69}))
        Assert.Equal(3, Registos(f).Count)
        ' Descr in the preview holds the article name from Artigos, not a sheet column.
        Assert.Equal("Parafuso", Registos(f)(0).GetValue("Descr"))
        Dim c = Confirmar(f)
        Assert.Equal(12.5D, CDec(Ler("erp_a", "SELECT PVP FROM Precos WHERE ARTIGO='A1' AND LINPRC=1")))
        Assert.Equal(New Date(2024, 3, 5), CDate(Ler("erp_a", "SELECT DATINIC FROM Precos WHERE ARTIGO='A1'")))
        Assert.Equal(2D, CDec(Ler("erp_a", "SELECT PVP FROM Precos WHERE ARTIGO='A2'")))
        ' A count of one for A2 proves the existing price was updated in place.
        Assert.Equal(1L, CLng(Ler("erp_a", "SELECT COUNT(*) FROM Precos WHERE ARTIGO='A2'")))
        Assert.Equal("EUR", Ler("erp_a", "SELECT MOEDA FROM Precos WHERE ARTIGO='A1' AND LINPRC=2"))
        Assert.Contains("Importar Artigos Precos|Operação concluída!", c.Vistos)
    End Sub

    <Fact>
    Public Sub Erros_dos_precos_aparecem_e_bloqueiam_a_confirmacao()
        CriarBase("erp_a", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('A1', 'Parafuso')", "INSERT INTO LinPrc (LINHA) VALUES (1)")
        Definicoes("TesteA", "erp_a")
        Dim f = Abrir("A", "TesteA")
        ' Each row carries exactly one fault: an unknown article, a 17-character code, an ISO
        ' date, a missing price line, a text price, month 13 and 31 February.
        Dim d = Importar(f, Folha("Precos", {"Artigo", "Moeda", "Linha", "DataInicio", "PVP", "PVPIVA"},
                                  {"X9", "EUR", 1, "05-03-2024", 1, 1},
                                  {"A1234567890123456", "EUR", 1, "05-03-2024", 1, 1},
                                  {"A1", "EUR", 1, "2024-03-05", 1, 1},
                                  {"A1", "EUR", 7, "05-03-2024", 1, 1},
                                  {"A1", "EUR", 1, "05-03-2024", "caro", 1},
                                  {"A1", "EUR", 1, "05-13-2024", 1, 1},
                                  {"A1", "EUR", 1, "31-02-2024", 1, 1}))
        ' Messages come back in sheet order, one per row; the ISO date and both impossible dates
        ' share the same text.
        Assert.Equal({"Artigo não existente!", "Artigo errado!", "Data errada!", "Linha de Preços não existe!", "Preço errado!", "Data errada!", "Data errada!"},
                     Registos(f).Select(Function(r) CStr(r.GetValue("Descr"))))
        Assert.All(Registos(f), Sub(r) Assert.NotEqual("0", r.GetValue("Existe")))
        ' The over-long code is shown cut to its first 15 characters while still flagged as wrong.
        Assert.Equal("A12345678901234", Registos(f)(1).GetValue("Artigo"))
        Assert.Contains("Importar Artigos Precos|Existem anomalias na importação!", d.Vistos)
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Valores_de_stock_gravados_no_artigo()
        CriarBase("erp_a", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('A1', 'Parafuso')")
        ' Diversos with Artigos=S switches the same form to the stock-values import, which the
        ' title check confirms.
        Definicoes("TesteAStk", "erp_a", "[Diversos]", "Artigos=S")
        Dim f = Abrir("A", "TesteAStk")
        Assert.Equal("Importar Valores Artigos (Empresa erp_a )", f.Text)
        Importar(f, Folha("Stock", {"Artigo", "StkMin", "DiasStkMin", "PontoEnc", "DiasPontoEnc", "StkMax", "DiasStkMax", "QtdMinEnc", "QtdMinApr"},
                          {"A1", 1.5, 2, 3, 4, 5, 6, 7, 8}))
        Confirmar(f)
        Assert.Equal(1.5D, CDec(Ler("erp_a", "SELECT STMIN FROM Artigos WHERE CODIGO='A1'")))
        ' Each sheet column after StkMin lands in its own Artigos column, read back in the order
        ' listed, with four decimals.
        Assert.Equal("2.0000|3.0000|4.0000|5.0000|6.0000|7.0000|8.0000", Ler("erp_a", "SELECT CONCAT_WS('|', DIASSKRS, PONTOENC, DIASPENC, STMAX, DIASSKMX, QTDMINEN, QTMINCOM) FROM Artigos"))
    End Sub
End Class
