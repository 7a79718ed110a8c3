Imports NPOI.XSSF.UserModel

Public Class TesteGrelha
    Private Shared Function EdicaoH() As ImportarArtigosPrecos.FrmImportar
        CriarBase("erp_h", "INSERT INTO Artigos (CODIGO, NOME) VALUES ('H1', 'Torneira'), ('H2', 'Lavatório')",
                  "INSERT INTO ClArt (CODIGO, CL09) VALUES ('H1', 'REF1'), ('H2', 'REF2')")
        Definicoes("TesteH", "erp_h")
        Return Abrir("H", "TesteH")
    End Function

    ''' <summary>
    ''' The Syncfusion grid named Grid on the form.
    ''' </summary>
    Private Shared Function Grelha(ByVal f As Form) As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
        Return Controlo(f, "Grid")
    End Function

    <Fact>
    Public Sub Previsao_pinta_de_vermelho_as_linhas_com_erro_e_esconde_Existe()
        Dim f = EdicaoH()
        ' NADA has no match, so the second row carries the error.
        Importar(f, Folha("H", {"Ref", "PVP"}, {"REF1", 10}, {"NADA", 5}))
        Assert.Equal({"Torneira", "Referência não existente!"}, Registos(f).Select(Function(r) CStr(r.GetValue("Descr"))))
        Dim g = Grelha(f)
        Assert.True(Visivel(g))
        ' The colour check uses the inner DataGridView found among the grid's controls.
        Dim vista = Dialogos.Controlos(g).OfType(Of DataGridView).First()
        Assert.False(vista.Columns("Existe").Visible)
        ' The size and handle are set so DrawToBitmap has a laid-out view to draw.
        g.Size = New Size(600, 200)
        f.CreateControl()
        Using bmp As New Bitmap(600, 200)
            vista.DrawToBitmap(bmp, New Rectangle(0, 0, 600, 200))
            ' y1 is the middle of the first data row and y2 the middle of the second; for example,
            ' a 23-pixel header and 22-pixel rows give 34 and 56. x = 3 falls in the first column.
            Dim y1 = vista.ColumnHeadersHeight + vista.Rows(0).Height \ 2
            Dim y2 = y1 + vista.Rows(0).Height
            Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(3, y1).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(3, y2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Folha_so_com_cabecalho_nao_tem_conteudo()
        Dim f = EdicaoH()
        ' Header only, with no data rows.
        Dim d = Importar(f, Folha("H", {"Ref", "PVP"}))
        Assert.Contains("Importar Artigos Precos|Excel sem conteúdo!", d.Vistos)
        Assert.False(Controlo(f, "BtConf").Enabled)
    End Sub

    <Fact>
    Public Sub Filtro_limita_as_linhas_mostradas_e_gravadas()
        Dim f = EdicaoH()
        Importar(f, Folha("H", {"Ref", "PVP"}, {"REF1", 10}, {"REF2", 20}))
        ' The RefArtigo filter box sits inside the grid; F2 matches only REF2.
        Dim filtro = Dialogos.Controlos(Grelha(f)).OfType(Of TextBox).First(Function(t) t.Name = "RefArtigo")
        filtro.Text = "F2"
        Assert.Equal({"H2"}, Registos(f).Select(Function(r) CStr(r.GetValue("Artigo"))))
        Confirmar(f)
        ' Only the visible H2 row is saved, and H1 keeps 0.
        Assert.Equal("0.0000|20.0000", Ler("erp_h", "SELECT GROUP_CONCAT(PVPSIVA ORDER BY CODIGO SEPARATOR '|') FROM Artigos"))
    End Sub

    <Fact>
    Public Sub Exportar_grava_a_grelha_mostrada_em_xlsx()
        Dim f = EdicaoH()
        Importar(f, Folha("H", {"Ref", "PVP"}, {"REF1", 10.5}, {"NADA", 5}))
        Assert.True(Controlo(f, "Bt_Excel").Enabled)
        ' A GUID in the name keeps each run's file apart; the save dialog gets the path without an
        ' extension, and the file is then opened with .xlsx added.
        Dim sFicheiro = IO.Path.Combine(IO.Path.GetTempPath(), "exportado" & Guid.NewGuid().ToString("N"))
        Dim d As New Dialogos(Dialogos.Ficheiro(sFicheiro))
        d.Correr(Sub() Clicar(f, "Bt_Excel"))
        ' Two dialogs are expected: the file choice and a message.
        Assert.Equal(2, d.Vistos.Count)
        Assert.StartsWith("Importar Artigos Precos|", d.Vistos(1))
        Using fs As New IO.FileStream(sFicheiro & ".xlsx", IO.FileMode.Open)
            Dim folha = New XSSFWorkbook(fs).GetSheetAt(0)
            Assert.Equal("Ref. Artigo|Artigo|Descrição Artigo|PVP s/IVA|Erro", String.Join("|", folha.GetRow(0).Cells.Select(Function(c) c.StringCellValue)))
            ' The price is exported as 10,5 and the empty Erro as an empty cell.
            Assert.Equal("REF1|H1|Torneira|10,5|", String.Join("|", folha.GetRow(1).Cells.Select(Function(c) c.ToString())))
            Assert.Equal("NADA", folha.GetRow(2).GetCell(0).StringCellValue)
            Dim cor = CType(folha.GetRow(2).GetCell(0).CellStyle, XSSFCellStyle).FillForegroundXSSFColor.RGB
            ' The error row's cell is filled pure red, as in the grid.
            Assert.Equal({CByte(255), CByte(0), CByte(0)}, cor)
        End Using
    End Sub
End Class
