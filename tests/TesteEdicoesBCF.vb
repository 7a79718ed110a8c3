''' <summary>
''' Covers editions B, C and F, which create new articles from the default article DEF and change
''' existing ones only in the cells that come filled. The B and F sheets are sparse rows built by
''' Linha under placeholder headers from Cabecalho, while C uses named headers. For each edition one
''' test confirms and reads back several tables (Artigos, Precos, AjudaCmp, CBarras, ClArt), and for
''' B and C another checks the lookup errors and the disabled confirm button. Every new article is
''' expected at NUMERO 42, one above DEF's 40 and the existing article's 41.
''' </summary>
Public Class TesteEdicoesBCF
    ' A sheet row with the given cells (index, value) and the others empty.
    Private Shared Function Linha(ByVal n As Integer, ByVal ParamArray celulas() As Object) As Object()
        Dim r(n - 1) As Object
        ' Arguments alternate index then value; an odd count makes celulas(i + 1) run past the
        ' end, and an index of n or more falls outside r. For example, Linha(4, 0, "X", 2, 5)
        ' gives {"X", Nothing, 5, Nothing}.
        For i As Integer = 0 To celulas.Length - 1 Step 2
            r(celulas(i)) = celulas(i + 1)
        Next
        Return r
    End Function

    ''' <summary>
    ''' Builds n placeholder headers C1 to Cn so the header row is as wide as the rows from Linha;
    ''' Cabecalho(3) gives C1, C2, C3.
    ''' </summary>
    Private Shared Function Cabecalho(ByVal n As Integer) As Object()
        Return Enumerable.Range(1, n).Select(Function(i) CObj("C" & i)).ToArray()
    End Function

    ''' <summary>
    ''' Default article named through ArtigoDefeito=DEF; the tests expect new articles to take
    ''' fields such as UNIDADEV UN from it, and in edition B also its OBSERV text.
    ''' </summary>
    Private Const Defeito As String = "INSERT INTO Artigos (CODIGO, NOME, NUMERO, IVA, UNIDADEV, OBSERV) VALUES ('DEF', 'Defeito', 40, 2, 'UN', 'do defeito')"

    <Fact>
    Public Sub Edicao_F_cria_actualiza_e_grava_precos_ajuda_barras_e_campos_livres()
        CriarBase("erp_f", Defeito,
                  "INSERT INTO Artigos (CODIGO, NOME, NUMERO, ABREV, PESO) VALUES ('F1', 'Velho', 41, 'OLD', 3)",
                  "INSERT INTO Fornec (CODIGO) VALUES ('FO'); INSERT INTO Grupos (COD) VALUES ('G1')",
                  "INSERT INTO Precos (ARTIGO, MOEDA, LINPRC, PVP) VALUES ('F1', 'EUR', 2, 1)",
                  "INSERT INTO ClArt (CODIGO, CL01, CL05) VALUES ('F1', 'um', 'antes')")
        Definicoes("TesteF", "erp_f", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("F", "TesteF")
        ' The first row fills most cells for a new article N1, the second only the name, two
        ' prices and a free field for the existing F1, and the third names supplier FX, which does
        ' not exist.
        Dim d = Importar(f, Folha("F", Cabecalho(37),
                                  Linha(37, 0, "N1", 1, "NV", 2, "Novo", 3, 1, 6, "G1", 9, 1, 11, 2.5, 13, "FO", 16, 9.5, 18, "R-N1", 19, "FO", 20, 4.5,
                                        22, 1, 23, 10, 29, 11, 30, 12, 31, "c5", 32, "c6", 33, 7, 34, "5601", 35, 6, 36, "UN"),
                                  Linha(37, 0, "F1", 2, "Renovado", 16, 7, 29, 8, 31, "depois"),
                                  Linha(37, 0, "E1", 2, "Errado", 13, "FX")))
        ' In edition F the supplier error is shown in the Nome column of the preview, not in
        ' Descr.
        Assert.Equal("Fornecedor não existente!", Registos(f)(2).GetValue("Nome"))
        Assert.Contains("Importar Artigos Precos|Existem anomalias na importação!", d.Vistos)
        ' Unlike editions A and C, this anomaly leaves confirmation enabled; the faulty row is
        ' still not written, as the final check on E1 shows.
        Assert.True(Controlo(f, "BtConf").Enabled)
        Confirmar(f)
        ' Cell 3 replaces the default's IVA 2 with 1, and cell 9 set to 1 becomes CTRSTOCK -1; the
        ' expected empty OBSERV shows this edition does not take the default's observation.
        Assert.Equal("42|5601|Novo|NV|1|G1|-1|2.5000|FO|9.5000|1.0000|10.0000|11.0000|12.0000|7|UN|", Ler("erp_f",
            "SELECT CONCAT_WS('|', NUMERO, CODBARRA, NOME, ABREV, IVA, GRUPO, CTRSTOCK, PESO, FORNEC, PVPSIVA, STMIN, STMAX, PVALSIVA, PVP3_SEM_IVA, PRZENTVN, UNIDADEV, OBSERV) FROM Artigos WHERE CODIGO='N1'"))
        ' Empty cells leave F1's ABREV OLD and PESO 3 untouched, while cells 16 and 29 overwrite
        ' PVPSIVA and PVALSIVA.
        Assert.Equal("Renovado|OLD|3.0000|7.0000|8.0000", Ler("erp_f", "SELECT CONCAT_WS('|', NOME, ABREV, PESO, PVPSIVA, PVALSIVA) FROM Artigos WHERE CODIGO='F1'"))
        Assert.Equal("F1 2 8.0000|N1 2 11.0000|N1 3 12.0000", Ler("erp_f", "SELECT GROUP_CONCAT(CONCAT_WS(' ', ARTIGO, LINPRC, PVP) ORDER BY ARTIGO, LINPRC SEPARATOR '|') FROM Precos WHERE MOEDA='EUR'"))
        Assert.Equal("R-N1|4.5000|Novo", Ler("erp_f", "SELECT CONCAT_WS('|', REFART, PRPROX, DESCR) FROM AjudaCmp WHERE ARTIGO='N1' AND FORNECED='FO'"))
        ' The barcode from cell 34 takes its quantity from cell 35 and its unit from cell 36, with
        ' TIPO 3 and IMPRIME -1.
        Assert.Equal("N1|-1|6.0000|UN|3", Ler("erp_f", "SELECT CONCAT_WS('|', ARTIGO, IMPRIME, QTD, UNID, TIPO) FROM CBarras WHERE CODIGO='5601'"))
        Assert.Equal("c5|c6", Ler("erp_f", "SELECT CONCAT_WS('|', CL05, CL06) FROM ClArt WHERE CODIGO='N1'"))
        ' CL01 'um' survives because the row leaves that cell empty; only CL05 is replaced.
        Assert.Equal("um|depois", Ler("erp_f", "SELECT CONCAT_WS('|', CL01, CL05) FROM ClArt WHERE CODIGO='F1'"))
        Assert.Null(Ler("erp_f", "SELECT CODIGO FROM Artigos WHERE CODIGO='E1'"))
    End Sub

    <Fact>
    Public Sub Edicao_B_cria_do_artigo_de_defeito_e_actualiza_o_que_vem_preenchido()
        CriarBase("erp_b", Defeito,
                  "INSERT INTO Artigos (CODIGO, NOME, NUMERO, FORNEC, PVPSIVA, STMIN) VALUES ('B1', 'Velho', 41, 'FO', 3, 4)",
                  "INSERT INTO Fornec (CODIGO) VALUES ('FO'), ('FA'); INSERT INTO Grupos (COD) VALUES ('G1')",
                  "INSERT INTO ClArt (CODIGO, CL01, CL05) VALUES ('B1', 'um', 'cinco')")
        Definicoes("TesteB", "erp_b", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("B", "TesteB")
        ' N1 names FO as its main supplier in cell 3 and FA in cell 4 for the purchase help; B1
        ' fills only its name, its price, CL06 and cell 27.
        Importar(f, Folha("B", Cabecalho(29),
                          Linha(29, 1, "N1", 2, "Novo", 3, "FO", 4, "FA", 5, "REF-N1", 6, "Ajuda", 9, 9.5, 13, 2, 15, "assoc", 21, "npdm", 22, "05/03/2021", 28, "G1"),
                          Linha(29, 1, "B1", 2, "Renovado", 9, 7, 19, "aesc", 27, 1)))
        Assert.True(Controlo(f, "BtConf").Enabled)
        Confirmar(f)
        ' With no barcode in the row, CODBARRA is expected to equal the new NUMERO 42, and
        ' UNIDADEV and OBSERV come from DEF.
        Assert.Equal("42|42|Novo|FO|G1|9.5000|2.0000|0.0000|UN|do defeito", Ler("erp_b",
            "SELECT CONCAT_WS('|', NUMERO, CODBARRA, NOME, FORNEC, GRUPO, PVPSIVA, STMIN, PRSTND, UNIDADEV, OBSERV) FROM Artigos WHERE CODIGO='N1'"))
        ' FORNEC FO and STMIN 4 stay as they were because their cells are empty.
        Assert.Equal("Renovado|FO|7.0000|4.0000", Ler("erp_b", "SELECT CONCAT_WS('|', NOME, FORNEC, PVPSIVA, STMIN) FROM Artigos WHERE CODIGO='B1'"))
        ' The help row is keyed by the cell-4 supplier FA, not by the main supplier FO.
        Assert.Equal("REF-N1|Ajuda", Ler("erp_b", "SELECT CONCAT_WS('|', REFART, DESCR) FROM AjudaCmp WHERE ARTIGO='N1' AND FORNECED='FA'"))
        Assert.Equal("assoc|npdm|05/03/2021", Ler("erp_b", "SELECT CONCAT_WS('|', CL01, CL05, CL08) FROM ClArt WHERE CODIGO='N1'"))
        Assert.Equal("um|cinco|aesc", Ler("erp_b", "SELECT CONCAT_WS('|', CL01, CL05, CL06) FROM ClArt WHERE CODIGO='B1'"))
    End Sub

    <Fact>
    Public Sub Edicao_B_verifica_codigo_fornecedores_data_e_classificacao()
        CriarBase("erp_b", Defeito, "INSERT INTO Fornec (CODIGO) VALUES ('FO'); INSERT INTO Grupos (COD) VALUES ('G1'); INSERT INTO Familia (GRUPO, COD) VALUES ('G1', 'F1')")
        Definicoes("TesteB", "erp_b", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("B", "TesteB")
        ' One fault per row, in this order: a 16-character code, an unknown main supplier, an
        ' unknown help supplier with a reference, a 2019 CL date, an unknown group, family and
        ' subfamily each under a valid parent, a valid row and 31 February.
        Dim d = Importar(f, Folha("B", Cabecalho(29),
                                  Linha(29, 1, "B123456789012345"),
                                  Linha(29, 1, "B2", 3, "FX"),
                                  Linha(29, 1, "B3", 4, "FX", 5, "R"),
                                  Linha(29, 1, "B4", 22, "05/03/2019"),
                                  Linha(29, 1, "B5", 28, "GX"),
                                  Linha(29, 1, "B6", 28, "G1", 25, "FX"),
                                  Linha(29, 1, "B7", 28, "G1", 25, "F1", 26, "SX"),
                                  Linha(29, 1, "B8", 2, "Certo", 28, "G1", 25, "F1"),
                                  Linha(29, 1, "B9", 22, "31/02/2021")))
        ' A 2019 date is refused even though 05/03/2021 passes in the previous test, and the valid
        ' row B8 shows its name Certo in Descr.
        Assert.Equal({"Artigo errado!", "Fornecedor não existente!", "Fornecedor Ajuda Compra não existente!", "Data criação CL errada!",
                      "Grupo não existente!", "Grupo/Família não existente!", "Grupo/Família/SubFamília não existente!", "Certo", "Data criação CL errada!"},
                     Registos(f).Select(Function(r) CStr(r.GetValue("Descr"))))
        Assert.Contains("Importar Artigos Precos|Existem anomalias na importação!", d.Vistos)
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Edicao_C_grava_unidades_e_codigo_de_barras()
        CriarBase("erp_c", Defeito,
                  "INSERT INTO Artigos (CODIGO, NOME, NUMERO, UNBASE) VALUES ('C1', 'Velho', 41, 'KG')",
                  "INSERT INTO Grupos (COD) VALUES ('G1'); INSERT INTO Familia (GRUPO, COD) VALUES ('G1', 'F1'); INSERT INTO Unid (COD) VALUES ('CX'), ('UN')")
        Definicoes("TesteC", "erp_c", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("C", "TesteC")
        ' The C1 row leaves the name, group, family and price empty and gives only a unit and a
        ' barcode.
        Importar(f, Folha("C", {"Artigo", "Descr", "Grupo", "Familia", "Unidade", "Barras", "PVP"},
                          {"N1", "Novo", "G1", "F1", "CX", "5601", 9.5},
                          {"C1", Nothing, Nothing, Nothing, "UN", "5602", Nothing}))
        Confirmar(f)
        ' A single unit cell fills all four unit columns of a new article.
        Assert.Equal("42|Novo|G1|F1|CX|CX|CX|CX|5601|9.5000", Ler("erp_c",
            "SELECT CONCAT_WS('|', NUMERO, NOME, GRUPO, FAMILIA, UNIDADEV, UNBASE, UNCMP, UNVND, CODBARRA, PVPSIVA) FROM Artigos WHERE CODIGO='N1'"))
        ' For an existing article only UNBASE and UNVND follow the unit cell, with UN replacing
        ' KG, and the empty Descr keeps the name Velho.
        Assert.Equal("Velho|UN|UN|5602", Ler("erp_c", "SELECT CONCAT_WS('|', NOME, UNBASE, UNVND, CODBARRA) FROM Artigos WHERE CODIGO='C1'"))
        ' Both barcodes are written to CBarras as printable, each with its row's unit.
        Assert.Equal("5601 N1 -1 CX|5602 C1 -1 UN", Ler("erp_c", "SELECT GROUP_CONCAT(CONCAT_WS(' ', CODIGO, ARTIGO, IMPRIME, UNID) ORDER BY CODIGO SEPARATOR '|') FROM CBarras"))
    End Sub

    <Fact>
    Public Sub Edicao_C_verifica_grupo_familia_e_unidade()
        CriarBase("erp_c", Defeito, "INSERT INTO Grupos (COD) VALUES ('G1')")
        Definicoes("TesteC", "erp_c", "[Artigo]", "ArtigoDefeito=DEF")
        Dim f = Abrir("C", "TesteC")
        ' Familia has no rows in this base, so N2's FX fails the family check even though its
        ' group G1 exists.
        Importar(f, Folha("C", {"Artigo", "Descr", "Grupo", "Familia", "Unidade", "Barras", "PVP"},
                          {"N1", "a", "GX"}, {"N2", "b", "G1", "FX"}, {"N3", "c", Nothing, Nothing, "XX"}))
        Assert.Equal({"Grupo não existente!", "Grupo/Família não existente!", "Unidade não existente!"}, Registos(f).Select(Function(r) CStr(r.GetValue("Descr"))))
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub
End Class
