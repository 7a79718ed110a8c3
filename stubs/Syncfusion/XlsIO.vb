' Replacement for Syncfusion's Excel library (XlsIO), which no registry serves here without a paid
' key: opens .xls and .xlsx through NPOI and gives a sheet's used range as a DataTable.
Imports NPOI.SS.UserModel

Namespace Syncfusion.XlsIO
    <Flags>
    Public Enum ExcelExportDataTableOptions
        None = 0
        ColumnNames = 1
    End Enum

    Public Class ExcelEngine
        Implements IDisposable
        Public ReadOnly Property Excel As New IApplication
        ''' <summary>
        ''' Stored and never read, and Dispose is empty. In Syncfusion, disposing the engine
        ''' releases it and its workbooks, and this flag makes it throw for a workbook left unsaved.
        ''' </summary>
        Public Property ThrowNotSavedOnDestroy As Boolean
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class IApplication
        Public ReadOnly Property Workbooks As New IWorkbooks
    End Class

    Public Class IWorkbooks
        ' A missing or unreadable file raises.
        Public Function Open(ByVal sFicheiro As String) As IWorkbook
            Using fs As New IO.FileStream(sFicheiro, IO.FileMode.Open, IO.FileAccess.Read)
                Return New IWorkbook(WorkbookFactory.Create(fs))
            End Using
        End Function
    End Class

    Public Class IWorkbook
        Public ReadOnly Property Worksheets As IWorksheets
        Friend Sub New(ByVal livro As NPOI.SS.UserModel.IWorkbook)
            Worksheets = New IWorksheets(livro)
        End Sub
        ''' <summary>
        ''' Does nothing here: Open has already read the whole file through NPOI and closed its
        ''' stream. Syncfusion's Close closes the workbook.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class IWorksheets
        Private ReadOnly livro As NPOI.SS.UserModel.IWorkbook
        Friend Sub New(ByVal l As NPOI.SS.UserModel.IWorkbook)
            livro = l
        End Sub
        Default Public ReadOnly Property Item(ByVal indice As Integer) As IWorksheet
            Get
                Return New IWorksheet(livro.GetSheetAt(indice))
            End Get
        End Property
        ' The sheet of that name, or Nothing.
        Default Public ReadOnly Property Item(ByVal nome As String) As IWorksheet
            Get
                Dim folha As ISheet = livro.GetSheet(nome)
                Return If(folha Is Nothing, Nothing, New IWorksheet(folha))
            End Get
        End Property
    End Class

    Public Class IRange
        Friend PrimeiraLinha, UltimaLinha, PrimeiraColuna, UltimaColuna As Integer
    End Class

    Public Class IWorksheet
        Private ReadOnly folha As ISheet
        Friend Sub New(ByVal f As ISheet)
            folha = f
        End Sub

        Public ReadOnly Property UsedRange As IRange
            Get
                Dim r As New IRange With {.PrimeiraLinha = folha.FirstRowNum, .UltimaLinha = folha.LastRowNum, .PrimeiraColuna = Integer.MaxValue, .UltimaColuna = -1}
                For i As Integer = r.PrimeiraLinha To r.UltimaLinha
                    Dim linha As IRow = folha.GetRow(i)
                    If linha IsNot Nothing AndAlso linha.LastCellNum > 0 Then
                        r.PrimeiraColuna = Math.Min(r.PrimeiraColuna, linha.FirstCellNum)
                        r.UltimaColuna = Math.Max(r.UltimaColuna, linha.LastCellNum - 1)
                    End If
                Next
                If r.UltimaColuna < 0 Then r.PrimeiraColuna = 0
                Return r
            End Get
        End Property

        ' Text as String, numbers as Double, dates as DateTime, empty cells as DBNull. With
        ' ColumnNames the range's first row gives the column names.
        Public Function ExportDataTable(ByVal r As IRange, ByVal opcoes As ExcelExportDataTableOptions) As DataTable
            Dim dt As New DataTable
            Dim primeira As Integer = r.PrimeiraLinha
            For c As Integer = r.PrimeiraColuna To r.UltimaColuna
                Dim nome As String = ""
                If opcoes.HasFlag(ExcelExportDataTableOptions.ColumnNames) Then nome = Convert.ToString(Valor(folha.GetRow(primeira)?.GetCell(c)))
                If nome = "" OrElse dt.Columns.Contains(nome) Then nome = "Column" & (c - r.PrimeiraColuna + 1)
                dt.Columns.Add(nome, GetType(Object))
            Next
            If opcoes.HasFlag(ExcelExportDataTableOptions.ColumnNames) Then primeira += 1
            For i As Integer = primeira To r.UltimaLinha
                Dim linha As IRow = folha.GetRow(i)
                Dim dr As DataRow = dt.NewRow()
                For c As Integer = r.PrimeiraColuna To r.UltimaColuna
                    dr(c - r.PrimeiraColuna) = Valor(linha?.GetCell(c))
                Next
                dt.Rows.Add(dr)
            Next
            Return dt
        End Function

        Private Shared Function Valor(ByVal celula As ICell) As Object
            If celula Is Nothing Then Return DBNull.Value
            Dim tipo As CellType = celula.CellType
            If tipo = CellType.Formula Then tipo = celula.CachedFormulaResultType
            Select Case tipo
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(celula) Then Return celula.DateCellValue
                    Return celula.NumericCellValue
                Case CellType.String
                    If celula.StringCellValue = "" Then Return DBNull.Value
                    Return celula.StringCellValue
                Case CellType.Boolean
                    Return celula.BooleanCellValue
                Case Else
                    Return DBNull.Value
            End Select
        End Function
    End Class
End Namespace
