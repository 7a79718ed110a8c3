Public Class TesteEdicaoA
    <Fact>
    Public Sub Precos_inseridos_e_actualizados()
        CriarBase("erp_a", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('A1', 'Parafuso'), ('A2', 'Porca')",
                  "INSERT INTO LinPrc (LINHA) VALUES (1), (2)",
                  "INSERT INTO Precos (ARTIGO, MOEDA, LINPRC, PVP) VALUES ('A2', 'EUR', 1, 1)")
        Definicoes("TesteA", "erp_a")
        Dim f = Abrir("A", "TesteA")
        Assert.Equal("Importar Preços (Empresa erp_a )", f.Text)
        Dim sFolha = Folha("Precos", {"Artigo", "Moeda", "Linha", "DataInicio", "PVP", "PVPIVA"},
                           {"ignorada", "EUR", 1, "01-01-2024", 1, 1},
                           {"A1", "EUR", 1, "05-03-2024", 12.5, 15.38},
                           {"A2", "EUR", 1, "06-03-2024", 2, 2.46})
        Dim d = Importar(f, sFolha)
        Assert.Equal(2, Registos(f).Count)
        Assert.Equal("Parafuso", Registos(f)(0).GetValue("Descr"))
        Dim c As New Dialogos(Dialogos.Sim)
        c.Correr(Sub() Clicar(f, "BtConf"))
        Assert.Equal(12.5D, CDec(Ler("erp_a", "SELECT PVP FROM Precos WHERE ARTIGO='A1' AND LINPRC=1")))
        Assert.Equal(New Date(2024, 3, 5), CDate(Ler("erp_a", "SELECT DATINIC FROM Precos WHERE ARTIGO='A1'")))
        Assert.Equal(2D, CDec(Ler("erp_a", "SELECT PVP FROM Precos WHERE ARTIGO='A2'")))
        Assert.Contains("Importar Artigos Precos|Operação concluída!", c.Vistos)
    End Sub
End Class
