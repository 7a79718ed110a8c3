' Replacement for Syncfusion's grid-to-Excel converter, which no registry serves here without a
' paid key: writes the grid's visible columns and shown records to an .xlsx file through NPOI.
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.UserModel
Imports Syncfusion.Windows.Forms.Grid.Grouping

Namespace Syncfusion.GridExcelConverter
    Public Enum ConverterOptions
        [Default]
    End Enum
End Namespace

Namespace Syncfusion.GroupingGridExcelConverter
    Public Class GroupingGridExcelConverterControl
        ' The rows that meet a conditional format keep its colours.
        Public Property ExportStyle As Boolean

        ''' <summary>
        ''' The opcoes argument is ignored here, whereas Syncfusion's converter reads its
        ''' ConverterOptions flags to decide what the sheet includes.
        ''' </summary>
        Public Sub GroupingGridToExcel(ByVal grelha As GridGroupingControl, ByVal sFicheiro As String, ByVal opcoes As Syncfusion.GridExcelConverter.ConverterOptions)
            Dim livro As New XSSFWorkbook()
            Dim folha As ISheet = livro.CreateSheet("Sheet1")
            Dim colunas As New List(Of DataGridViewColumn)
            For Each c As DataGridViewColumn In grelha.Vista.Columns
                If c.Visible Then colunas.Add(c)
            Next
            Dim cabecalho As IRow = folha.CreateRow(0)
            For j As Integer = 0 To colunas.Count - 1
                cabecalho.CreateCell(j).SetCellValue(colunas(j).HeaderText)
            Next
            Dim estilos As New Dictionary(Of GridConditionalFormatDescriptor, ICellStyle)
            For i As Integer = 0 To grelha.Linhas.Count - 1
                Dim dr As DataRow = grelha.Linhas(i).Row
                Dim linha As IRow = folha.CreateRow(i + 1)
                Dim estilo As ICellStyle = Nothing
                Dim cf As GridConditionalFormatDescriptor = If(ExportStyle, grelha.Condicao(dr), Nothing)
                If cf IsNot Nothing AndAlso Not estilos.TryGetValue(cf, estilo) Then
                    ' Only a conditional format's back colour and text colour carry over here,
                    ' whereas Syncfusion's ExportStyle exports the grid cells' styles in general.
                    estilo = Pintura(livro, cf.Appearance.AnyRecordFieldCell)
                    estilos.Add(cf, estilo)
                End If
                For j As Integer = 0 To colunas.Count - 1
                    Dim valor As Object = dr(colunas(j).DataPropertyName)
                    Dim celula As ICell = linha.CreateCell(j)
                    If TypeOf valor Is Decimal OrElse TypeOf valor Is Double OrElse TypeOf valor Is Short OrElse TypeOf valor Is Integer Then
                        celula.SetCellValue(Convert.ToDouble(valor))
                    ElseIf TypeOf valor Is Date Then
                        celula.SetCellValue(CDate(valor).ToString("dd-MM-yyyy"))
                    Else
                        celula.SetCellValue(Convert.ToString(valor))
                    End If
                    If estilo IsNot Nothing Then celula.CellStyle = estilo
                Next
            Next
            Using fs As New IO.FileStream(sFicheiro, IO.FileMode.Create, IO.FileAccess.Write)
                livro.Write(fs)
            End Using
        End Sub

        Private Shared Function Pintura(ByVal livro As XSSFWorkbook, ByVal aparencia As GridStyleInfo) As ICellStyle
            Dim estilo As XSSFCellStyle = CType(livro.CreateCellStyle(), XSSFCellStyle)
            If aparencia.Interior IsNot Nothing Then
                Dim c As Color = aparencia.Interior.BackColor
                estilo.SetFillForegroundColor(New XSSFColor(New Byte() {c.R, c.G, c.B}))
                estilo.FillPattern = FillPattern.SolidForeground
            End If
            If Not aparencia.TextColor.IsEmpty Then
                Dim letra As XSSFFont = CType(livro.CreateFont(), XSSFFont)
                letra.SetColor(New XSSFColor(New Byte() {aparencia.TextColor.R, aparencia.TextColor.G, aparencia.TextColor.B}))
                estilo.SetFont(letra)
            End If
            Return estilo
        End Function
    End Class
End Namespace
