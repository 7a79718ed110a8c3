' Replacement for Syncfusion's grouping grid, which no registry serves here without a paid key:
' a Windows Forms control built on DataGridView that shows the rows of its DataSource, with the
' column settings, red-row conditions and filter bar that the program sets. Cosmetic settings go to
' DataGridView's like, or are kept and not drawn.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Syncfusion.Drawing
    Public Class BrushInfo
        Public ReadOnly Property BackColor As Color
        Public Sub New(ByVal cor As Color)
            BackColor = cor
        End Sub
    End Class
End Namespace

Namespace Syncfusion.Windows.Forms
    Public Enum GridVisualStyles
        Office2016Colorful
    End Enum
End Namespace

Namespace Syncfusion.Windows.Forms.Grid
    <Flags>
    Public Enum GridSelectionFlags
        None = 0
        Row = 1
        AlphaBlend = 2
    End Enum
    Public Enum GridHorizontalAlignment
        Left
        Center
        Right
    End Enum
    Public Enum GridVerticalAlignment
        Top
        Middle
        Bottom
    End Enum
    Public Enum GridShowButtons
        Hide
        Show
    End Enum
    Public Enum GridShowCurrentCellBorder
        AlwaysVisible
        GrayWhenLostFocus
    End Enum
    Public Enum GridListBoxSelectionColorOptions
        None
        ApplySelectionColor
    End Enum
End Namespace

Namespace Syncfusion.Grouping
    Public Enum EngineOptimizations
        None
        DisableCounters
    End Enum

    ' One record shown by the grid; fields are read by name ignoring case, as in a DataRow.
    Public Class Record
        Private ReadOnly linha As DataRow
        Friend Sub New(ByVal dr As DataRow)
            linha = dr
        End Sub
        Public Function GetValue(ByVal sCampo As String) As Object
            Return linha(sCampo)
        End Function
    End Class
End Namespace

Namespace Syncfusion.GridHelperClasses
    Public Class GridDynamicFilter
        ' What is typed in the grid's filter bar filters its rows.
        Public Sub WireGrid(ByVal grelha As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl)
            grelha.FiltroLigado = True
        End Sub
    End Class
End Namespace

Namespace Syncfusion.Windows.Forms.Grid.Grouping
    Public Class GridStyleInfo
        Public Property HorizontalAlignment As GridHorizontalAlignment
        Public Property VerticalAlignment As GridVerticalAlignment
        Public Property Format As String = ""
        Public Property ShowButtons As GridShowButtons
        Public Property Interior As Syncfusion.Drawing.BrushInfo
        Public Property TextColor As Color = Color.Empty

        ''' <summary>
        ''' Estilo applies only Format and the two alignments. Interior and TextColor set on a
        ''' column's appearance are kept but never painted in this stub; only a conditional format's
        ''' are, in FormatarCelula. Syncfusion paints a column's cells with its own Interior and
        ''' TextColor.
        ''' </summary>
        Friend Function Estilo(ByVal baseEstilo As DataGridViewCellStyle) As DataGridViewCellStyle
            Dim e As New DataGridViewCellStyle(baseEstilo) With {.Format = Format}
            Dim posicoes(,) As DataGridViewContentAlignment = {
                {DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight},
                {DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight},
                {DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight}}
            e.Alignment = posicoes(VerticalAlignment, HorizontalAlignment)
            Return e
        End Function
    End Class

    Public Class GridAppearance
        Public ReadOnly Property AnyRecordFieldCell As New GridStyleInfo
    End Class

    Public Class GridConditionalFormatDescriptor
        Public ReadOnly Property Appearance As New GridAppearance
        ' A DataColumn expression, e.g. "[Existe] >0".
        Public Property Expression As String
    End Class

    Public Class GridColumnDescriptor
        Friend ReadOnly Coluna As DataGridViewColumn
        Public ReadOnly Property Appearance As New GridAppearance
        Public Property AllowFilter As Boolean
        Friend Sub New(ByVal c As DataGridViewColumn)
            Coluna = c
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Coluna.Name
            End Get
        End Property
        Public Property Width As Integer
            Get
                Return Coluna.Width
            End Get
            Set(value As Integer)
                Coluna.Width = value
            End Set
        End Property
        Public Property HeaderText As String
            Get
                Return Coluna.HeaderText
            End Get
            Set(value As String)
                Coluna.HeaderText = value
            End Set
        End Property
    End Class

    Public Class GridColumnDescriptorCollection
        Inherits KeyedCollection(Of String, GridColumnDescriptor)
        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As GridColumnDescriptor) As String
            Return item.Name
        End Function
    End Class

    Public Class GridVisibleColumnDescriptorCollection
        Private ReadOnly colunas As GridColumnDescriptorCollection
        Friend Sub New(ByVal c As GridColumnDescriptorCollection)
            colunas = c
        End Sub
        ' Hides the column; its values stay readable.
        Public Sub Remove(ByVal sNome As String)
            colunas(sNome).Coluna.Visible = False
        End Sub
    End Class

    Public Class GridTableDescriptor
        Private ReadOnly vista As DataGridView
        Public ReadOnly Property Columns As New GridColumnDescriptorCollection
        Public ReadOnly Property VisibleColumns As GridVisibleColumnDescriptorCollection
        Public ReadOnly Property ConditionalFormats As New List(Of GridConditionalFormatDescriptor)
        Friend Sub New(ByVal v As DataGridView)
            vista = v
            VisibleColumns = New GridVisibleColumnDescriptorCollection(Columns)
        End Sub
        Public Property AllowEdit As Boolean
            Get
                Return Not vista.ReadOnly
            End Get
            Set(value As Boolean)
                vista.ReadOnly = Not value
            End Set
        End Property
        Public Property AllowNew As Boolean
            Get
                Return vista.AllowUserToAddRows
            End Get
            Set(value As Boolean)
                vista.AllowUserToAddRows = value
            End Set
        End Property
        Public Property AllowRemove As Boolean
            Get
                Return vista.AllowUserToDeleteRows
            End Get
            Set(value As Boolean)
                vista.AllowUserToDeleteRows = value
            End Set
        End Property
    End Class

    Public Class GridTableOptions
        Private ReadOnly vista As DataGridView
        Friend Sub New(ByVal v As DataGridView)
            vista = v
        End Sub
        Public Property ListBoxSelectionColorOptions As GridListBoxSelectionColorOptions
        Public Property AllowSelection As GridSelectionFlags
            Get
                ' Reads back only Row or None, so AlphaBlend set together with Row is lost on
                ' reading, unlike Syncfusion, which returns the flags as they were set.
                Return If(vista.SelectionMode = DataGridViewSelectionMode.FullRowSelect, GridSelectionFlags.Row, GridSelectionFlags.None)
            End Get
            Set(value As GridSelectionFlags)
                vista.SelectionMode = If(value.HasFlag(GridSelectionFlags.Row), DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            End Set
        End Property
        Public Property ListBoxSelectionMode As SelectionMode
            Get
                ' Any mode other than One reads back as MultiExtended, so MultiSimple does not
                ' survive a round trip, unlike Syncfusion, which returns the value that was set.
                Return If(vista.MultiSelect, SelectionMode.MultiExtended, SelectionMode.One)
            End Get
            Set(value As SelectionMode)
                vista.MultiSelect = value <> SelectionMode.One
            End Set
        End Property
    End Class

    Public Class GridModelOptions
        Private ReadOnly vista As DataGridView
        Friend Sub New(ByVal v As DataGridView)
            vista = v
        End Sub
        Public Property AlphaBlendSelectionColor As Color
            Get
                Return vista.DefaultCellStyle.SelectionBackColor
            End Get
            Set(value As Color)
                vista.DefaultCellStyle.SelectionBackColor = value
            End Set
        End Property
    End Class

    Public Class GridTableModel
        Public ReadOnly Property Options As GridModelOptions
        Friend Sub New(ByVal v As DataGridView)
            Options = New GridModelOptions(v)
        End Sub
    End Class

    Public Class GridGroupOptions
        Private ReadOnly grelha As GridGroupingControl
        Friend Sub New(ByVal g As GridGroupingControl)
            grelha = g
        End Sub
        ''' <summary>
        ''' Kept and not drawn: no caption bar appears here, unlike Syncfusion, which shows the
        ''' group's caption row when this is True.
        ''' </summary>
        Public Property ShowCaption As Boolean
        Public Property ShowFilterBar As Boolean
            Get
                Return grelha.BarraFiltro.Visible
            End Get
            Set(value As Boolean)
                grelha.BarraFiltro.Visible = value
                grelha.ArrumarFiltro()
            End Set
        End Property
    End Class

    Public Class GridRecordCollection
        Private ReadOnly vista As DataView
        Friend Sub New(ByVal v As DataView)
            vista = v
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return If(vista Is Nothing, 0, vista.Count)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal indice As Integer) As Syncfusion.Grouping.Record
            Get
                Return New Syncfusion.Grouping.Record(vista(indice).Row)
            End Get
        End Property
    End Class

    Public Class GridTable
        Private ReadOnly grelha As GridGroupingControl
        Friend Sub New(ByVal g As GridGroupingControl)
            grelha = g
        End Sub
        ' The records shown, in order: the filter bar leaves out the rows it does not match.
        Public ReadOnly Property Records As GridRecordCollection
            Get
                Return New GridRecordCollection(grelha.Linhas)
            End Get
        End Property
        Public Property DefaultRecordRowHeight As Integer
            Get
                Return grelha.Vista.RowTemplate.Height
            End Get
            Set(value As Integer)
                grelha.Vista.RowTemplate.Height = value
            End Set
        End Property
        Public Property DefaultColumnHeaderRowHeight As Integer
            Get
                Return grelha.Vista.ColumnHeadersHeight
            End Get
            Set(value As Integer)
                grelha.Vista.ColumnHeadersHeight = value
            End Set
        End Property
    End Class

    Public Class GridGroupingControl
        Inherits UserControl
        Implements ISupportInitialize

        Friend ReadOnly Vista As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .RowHeadersVisible = False}
        Friend ReadOnly BarraFiltro As New Panel With {.Dock = DockStyle.Top, .Height = 22, .Visible = False}
        Friend Linhas As DataView
        Friend FiltroLigado As Boolean
        Private ReadOnly filtros As New Dictionary(Of String, TextBox)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly cumpridas As New Dictionary(Of GridConditionalFormatDescriptor, HashSet(Of DataRow))

        Public ReadOnly Property TableDescriptor As GridTableDescriptor
        Public ReadOnly Property TableOptions As GridTableOptions
        Public ReadOnly Property TableModel As GridTableModel
        Public ReadOnly Property TopLevelGroupOptions As GridGroupOptions
        Public ReadOnly Property Table As GridTable
        ''' <summary>
        ''' AlphaBlendSelectionColor, ShowCurrentCellBorderBehavior and GridVisualStyles on the
        ''' control are only stored and change nothing on screen, unlike Syncfusion, which draws
        ''' with them. Only TableModel.Options.AlphaBlendSelectionColor reaches the DataGridView's
        ''' selection colour.
        ''' </summary>
        Public Property AlphaBlendSelectionColor As Color
        Public Property ShowCurrentCellBorderBehavior As GridShowCurrentCellBorder
        Public Property UseRightToLeftCompatibleTextBox As Boolean
        Public Property VersionInfo As String
        Public Property GridVisualStyles As Syncfusion.Windows.Forms.GridVisualStyles
        Public Property AllowedOptimizations As Syncfusion.Grouping.EngineOptimizations

        Public Sub New()
            TableDescriptor = New GridTableDescriptor(Vista)
            TableOptions = New GridTableOptions(Vista)
            TableModel = New GridTableModel(Vista)
            TopLevelGroupOptions = New GridGroupOptions(Me)
            Table = New GridTable(Me)
            Controls.Add(Vista)
            Controls.Add(BarraFiltro)
            AddHandler Vista.CellFormatting, AddressOf FormatarCelula
            AddHandler Vista.ColumnWidthChanged, Sub() ArrumarFiltro()
        End Sub

        Public Property EnableAutoSize As Boolean
            Get
                Return Vista.AutoSizeRowsMode <> DataGridViewAutoSizeRowsMode.None
            End Get
            Set(value As Boolean)
                Vista.AutoSizeRowsMode = If(value, DataGridViewAutoSizeRowsMode.DisplayedCells, DataGridViewAutoSizeRowsMode.None)
            End Set
        End Property

        ' A DataTable: one column for each of its columns, the column settings and conditions start anew.
        Public Property DataSource As Object
            Get
                Return Linhas?.Table
            End Get
            Set(value As Object)
                ' Only a DataTable is accepted: any other source, such as a DataView or a list,
                ' makes this cast raise an InvalidCastException, whereas Syncfusion binds such
                ' sources too.
                Dim tabela As DataTable = CType(value, DataTable)
                Linhas = New DataView(tabela)
                cumpridas.Clear()
                AddHandler Linhas.ListChanged, Sub() cumpridas.Clear()
                Vista.DataSource = Nothing
                Vista.Columns.Clear()
                TableDescriptor.Columns.Clear()
                TableDescriptor.ConditionalFormats.Clear()
                For Each c As DataColumn In tabela.Columns
                    Dim col As New DataGridViewTextBoxColumn With {.Name = c.ColumnName, .DataPropertyName = c.ColumnName, .HeaderText = c.ColumnName}
                    Vista.Columns.Add(col)
                    TableDescriptor.Columns.Add(New GridColumnDescriptor(col))
                Next
                Vista.DataSource = Linhas
                For Each t As TextBox In filtros.Values
                    t.Dispose()
                Next
                filtros.Clear()
                ArrumarFiltro()
            End Set
        End Property

        ' The first conditional format whose expression the record meets. Each expression is evaluated
        ' once over the table and kept until the rows change.
        Friend Function Condicao(ByVal linha As DataRow) As GridConditionalFormatDescriptor
            For Each cf As GridConditionalFormatDescriptor In TableDescriptor.ConditionalFormats
                Dim linhasCf As HashSet(Of DataRow) = Nothing
                If Not cumpridas.TryGetValue(cf, linhasCf) Then
                    linhasCf = New HashSet(Of DataRow)(linha.Table.Select(cf.Expression))
                    cumpridas.Add(cf, linhasCf)
                End If
                If linhasCf.Contains(linha) Then Return cf
            Next
            Return Nothing
        End Function

        Private Sub FormatarCelula(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
            Dim d As GridColumnDescriptor = TableDescriptor.Columns(Vista.Columns(e.ColumnIndex).Name)
            e.CellStyle = d.Appearance.AnyRecordFieldCell.Estilo(e.CellStyle)
            If e.RowIndex < 0 OrElse e.RowIndex >= Linhas.Count Then Return
            Dim cf As GridConditionalFormatDescriptor = Condicao(Linhas(e.RowIndex).Row)
            If cf Is Nothing Then Return
            If cf.Appearance.AnyRecordFieldCell.Interior IsNot Nothing Then e.CellStyle.BackColor = cf.Appearance.AnyRecordFieldCell.Interior.BackColor
            If Not cf.Appearance.AnyRecordFieldCell.TextColor.IsEmpty Then e.CellStyle.ForeColor = cf.Appearance.AnyRecordFieldCell.TextColor
        End Sub

        ' One box under each visible column; what is typed there keeps the rows whose value holds it.
        Friend Sub ArrumarFiltro()
            Dim x As Integer = 0
            For Each col As DataGridViewColumn In Vista.Columns
                If Not filtros.ContainsKey(col.Name) Then
                    Dim t As New TextBox With {.Name = col.Name, .Height = BarraFiltro.Height}
                    AddHandler t.TextChanged, Sub() Filtrar()
                    filtros.Add(col.Name, t)
                    BarraFiltro.Controls.Add(t)
                End If
                Dim caixa As TextBox = filtros(col.Name)
                caixa.Visible = col.Visible
                caixa.Enabled = FiltroLigado AndAlso TableDescriptor.Columns(col.Name).AllowFilter
                caixa.SetBounds(x, 0, col.Width, BarraFiltro.Height)
                If col.Visible Then x += col.Width
            Next
        End Sub

        Private Sub Filtrar()
            Dim partes As New List(Of String)
            For Each par As KeyValuePair(Of String, TextBox) In filtros
                If par.Value.Enabled AndAlso par.Value.Text <> "" Then
                    Dim texto As String = par.Value.Text.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
                    partes.Add("Convert([" & par.Key & "], 'System.String') LIKE '%" & texto & "%'")
                End If
            Next
            Linhas.RowFilter = String.Join(" AND ", partes)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
