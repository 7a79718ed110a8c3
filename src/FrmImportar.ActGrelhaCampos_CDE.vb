' Configures the form's Syncfusion grouping grid, Grid, to show the rows held in myExcel, with one
' layout for each import source: MibeVel, Torlelor and JalveLia. Each method runs the same
' sequence. It binds myExcel, sets row selection, wires a dynamic filter with a filter bar, adds a
' red highlight driven by the Existe column, then sizes, titles, aligns and formats each named
' column. The methods share Grid and myExcel, and the column lookups work only after binding, so
' myExcel must already hold the layout's column names when the matching method is called. Only the
' Torlelor layout reads the Rb_Barras and Rb_Artigos radio buttons to decide which key column to
' hide.
Imports Syncfusion
Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out the grid for the MibeVel import. myExcel must already hold columns named exactly
    ''' Artigo, Descr, Grupo, Familia, Unidade, Barras, PVPsIVA, Existe and Erro, because each one
    ''' is looked up by name below.
    ''' </summary>
    Public Sub ActGrelhaCampos_MibeVel()

        With Grid

            ' Binding must come first, because the table descriptor builds its column collection
            ' from myExcel, and both the filter loop and every Columns(name) lookup below read
            ' that collection.
            .DataSource = myExcel
            ' Selection covers whole rows, and AlphaBlend draws the selected row as a translucent
            ' BlueViolet overlay (set on the next line) instead of replacing the cell colours.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            ' Hides the caption row that the grouping grid shows above the records.
            .TopLevelGroupOptions.ShowCaption = False

            ' A new GridDynamicFilter from the GridHelperClasses helpers is created and wired to
            ' Grid on each call, and the filter bar is then switched on for the top-level group.
            Dim GF As New GridHelperClasses.GridDynamicFilter
            GF.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True
            ' Filtering is enabled column by column, so it covers only the columns that the
            ' descriptor got from myExcel at this point, Existe included even though it is hidden
            ' later.
            For Each column As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor In .TableDescriptor.Columns
                column.AllowFilter = True
            Next


            ' This one conditional format paints every field cell of a record red with white text
            ' when that record's Existe value is greater than zero. For example, a row with Existe
            ' = 1 is highlighted across its whole width, while Existe = 0 keeps the normal
            ' colours.
            Dim _conditionalformat As New GridConditionalFormatDescriptor
            _conditionalformat.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            _conditionalformat.Appearance.AnyRecordFieldCell.TextColor = Color.White
            _conditionalformat.Expression = "[Existe] >0"
            .TableDescriptor.ConditionalFormats.Add(_conditionalformat)


            ' Each column gets a width, a header caption and an alignment: text columns are left
            ' aligned and every cell is centred vertically.
            .TableDescriptor.Columns("Artigo").Width = 100
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Descr is the widest column of this layout at 350.
            .TableDescriptor.Columns("Descr").Width = 350
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Grupo").Width = 60
            .TableDescriptor.Columns("Grupo").HeaderText = "Grupo"
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Familia").Width = 60
            .TableDescriptor.Columns("Familia").HeaderText = "Familia"
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Unidade").Width = 60
            .TableDescriptor.Columns("Unidade").HeaderText = "Unidade"
            .TableDescriptor.Columns("Unidade").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Unidade").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Barras").Width = 120
            .TableDescriptor.Columns("Barras").HeaderText = "Cod.Barras"
            .TableDescriptor.Columns("Barras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Barras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle


            ' Price cells are centred and use the custom numeric pattern "### ### ##0.0000". Its
            ' spaces are literal characters between the digit groups, and the four zeros after the
            ' point always print four decimals, so 12.5 ends in 5000 after the separator. The
            ' decimal separator comes from the current culture.
            .TableDescriptor.Columns("PVPsIVA").Width = 90
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"


            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' Existe is removed only from VisibleColumns, not from Columns, so the user does not
            ' see it but the conditional format above can still read its value. The width and
            ' alignment set just before it take effect only if the column is shown again.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro stays visible and is the last column configured here.
            .TableDescriptor.Columns("Erro").Width = 100
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub


    ''' <summary>
    ''' Lays out the grid for the Torlelor import. myExcel must already hold columns named
    ''' ArtigoLido, Artigo, CodBarras, Descr, PVPSIVA, PVPCIVA, Existe and Erro. Some columns are
    ''' hidden according to the lookup mode chosen with the radio buttons.
    ''' </summary>
    Public Sub ActGrelhaCampos_Torlelor()

        ' Runs the same sequence as the MibeVel layout: bind myExcel first so the named columns
        ' exist, then set selection, filter, highlight and columns.
        With Grid

            .DataSource = myExcel
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False

            Dim GF As New GridHelperClasses.GridDynamicFilter
            GF.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True
            For Each column As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor In .TableDescriptor.Columns
                column.AllowFilter = True
            Next


            Dim _conditionalformat As New GridConditionalFormatDescriptor
            _conditionalformat.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            _conditionalformat.Appearance.AnyRecordFieldCell.TextColor = Color.White
            _conditionalformat.Expression = "[Existe] >0"
            ' This is the same Existe > 0 red highlight as in the other layouts.
            .TableDescriptor.ConditionalFormats.Add(_conditionalformat)


            .TableDescriptor.Columns("ArtigoLido").Width = 150
            .TableDescriptor.Columns("ArtigoLido").HeaderText = "Artigo Lido"
            .TableDescriptor.Columns("ArtigoLido").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ArtigoLido").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' When Rb_Barras is checked, ArtigoLido is taken out of view only. It stays in
            ' Columns, so its values remain in each record.
            If Rb_Barras.Checked = True Then
                .TableDescriptor.VisibleColumns.Remove("ArtigoLido")
            End If

            .TableDescriptor.Columns("Artigo").Width = 120
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CodBarras").Width = 150
            .TableDescriptor.Columns("CodBarras").HeaderText = "Código Barras"
            .TableDescriptor.Columns("CodBarras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CodBarras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' This check is independent of the one above: Rb_Artigos checked hides CodBarras,
            ' Rb_Barras checked hides ArtigoLido, and if neither is checked both columns stay
            ' visible.
            If Rb_Artigos.Checked = True Then
                .TableDescriptor.VisibleColumns.Remove("CodBarras")
            End If

            .TableDescriptor.Columns("Descr").Width = 240
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle


            ' This layout has two price columns, PVPSIVA and PVPCIVA, spelled with a capital S,
            ' unlike the PVPsIVA used by the other two layouts. Both take the four-decimal
            ' pattern.
            .TableDescriptor.Columns("PVPSIVA").Width = 100
            .TableDescriptor.Columns("PVPSIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPSIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPSIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPSIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PVPCIVA").Width = 100
            .TableDescriptor.Columns("PVPCIVA").HeaderText = "PVP c/IVA"
            .TableDescriptor.Columns("PVPCIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPCIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPCIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"


            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' Existe is hidden here as well, but it still feeds the conditional format.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' At 250, Erro is wider here than in either other layout.
            .TableDescriptor.Columns("Erro").Width = 250
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub

    ''' <summary>
    ''' Lays out the grid for the JalveLia import. myExcel must already hold columns named RefArtigo,
    ''' Artigo, Descr, PVPsIVA, Existe and Erro. This layout has no barcode column, so the
    ''' lookup-mode radio buttons are not consulted.
    ''' </summary>
    Public Sub ActGrelhaCampos_JalveLia()

        ' Runs the same bind-then-configure sequence, without any radio-button checks because no
        ' column depends on the lookup mode.
        With Grid

            .DataSource = myExcel
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False

            Dim GF As New GridHelperClasses.GridDynamicFilter
            GF.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True
            For Each column As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor In .TableDescriptor.Columns
                column.AllowFilter = True
            Next


            ' This is the same Existe > 0 red highlight as in the other two layouts.
            Dim _conditionalformat As New GridConditionalFormatDescriptor
            _conditionalformat.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            _conditionalformat.Appearance.AnyRecordFieldCell.TextColor = Color.White
            _conditionalformat.Expression = "[Existe] >0"
            .TableDescriptor.ConditionalFormats.Add(_conditionalformat)

            ' RefArtigo is always visible, since nothing in this layout hides it.
            .TableDescriptor.Columns("RefArtigo").Width = 140
            .TableDescriptor.Columns("RefArtigo").HeaderText = "Ref. Artigo"
            .TableDescriptor.Columns("RefArtigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("RefArtigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Artigo").Width = 120
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Descr gets 450 here, the widest setting of any column across the three layouts.
            .TableDescriptor.Columns("Descr").Width = 450
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Uses the same centred four-decimal price pattern as the PVPsIVA column of the
            ' MibeVel layout.
            .TableDescriptor.Columns("PVPsIVA").Width = 120
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"


            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' Existe is kept out of view while remaining readable by the highlight expression.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro is the last column configured and stays visible.
            .TableDescriptor.Columns("Erro").Width = 120
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub


End Class
