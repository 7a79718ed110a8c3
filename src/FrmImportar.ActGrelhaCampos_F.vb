' Binds the grouping grid to myExcel and sets it up as a review table for the imported rows:
' whole-row selection with a translucent highlight, a dynamic filter bar, a conditional format
' that paints a record red when its Existe field is above zero, and per-column widths, captions,
' alignments and number formats. ActGrelhaCampos_ABA assumes myExcel already exposes every field
' named below, because each block looks its column up by field name in TableDescriptor.Columns.
' The column descriptors come from the bound source, so the data source is assigned before
' anything else. Existe is configured and kept in the descriptor so the conditional expression can
' read it, then removed from the visible columns.
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.GridHelperClasses

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs in a fixed order: bind, then selection and filtering, then the conditional format, then
    ''' one block per column, each keyed by the source field name rather than by its caption.
    ''' </summary>
    Public Sub ActGrelhaCampos_ABA()

        With Grid
            ' The grid builds its TableDescriptor columns from this source, so every
            ' Columns("...") lookup further down depends on this assignment having been made first
            ' and on myExcel carrying those field names.
            .DataSource = myExcel
            ' Selecting by Row makes a click highlight the whole record rather than a single cell.
            ' AlphaBlend draws that highlight as a translucent overlay, so a record coloured red
            ' by the conditional format below still shows its colour while selected.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            ' This colour only takes effect because AlphaBlend is included in the selection flags
            ' on the line above.
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            ' Hides the caption bar above the top-level table, so the grid opens directly on the
            ' column headers and the filter bar.
            .TopLevelGroupOptions.ShowCaption = False
            'Create a new instance of the grid dynamic filter class and wire it to the grid
            'This can be done only for the first time that the bound data source is assigned
            Dim dynamicfilter As GridDynamicFilter = New GridDynamicFilter()
            ' WireGrid attaches the filter to this grid instance. The filter bar switched on next
            ' is the row where the user types the criteria that this filter applies.
            dynamicfilter.WireGrid(Grid)
            ' Shows the filter row under the headers. Filtering still depends on each column
            ' allowing it, which the loop below turns on.
            .TopLevelGroupOptions.ShowFilterBar = True

            Dim fmt As GridConditionalFormatDescriptor
            ' Visits every column descriptor the data source produced, not just the ones given
            ' captions below. Existe is included, although it is hidden later.
            For Each d As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor In .TableDescriptor.Columns
                d.AllowFilter = True
            Next

            ' One descriptor covers the whole rule. Because the style is set on
            ' AnyRecordFieldCell, every field cell of a matching record turns white on red, not
            ' only the Existe cell.
            fmt = New GridConditionalFormatDescriptor()
            fmt.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Red)
            fmt.Appearance.AnyRecordFieldCell.TextColor = System.Drawing.Color.White
            ' The bracketed name refers to the source field, not to a header caption. For example,
            ' a record with Existe = 2 is painted red, while one with Existe = 0 keeps the default
            ' look. Renaming the field in myExcel would stop the rule from matching.
            fmt.Expression = "[Existe] >0"
            ' Adding the rule to the descriptor's ConditionalFormats makes the grid evaluate it
            ' for each record as the rows are drawn.
            .TableDescriptor.ConditionalFormats.Add(fmt)


            ' Every block below follows the same pattern: width in pixels, header caption, then
            ' alignment. Changing HeaderText only alters what the user reads; lookups, filters and
            ' the conditional expression keep using the field name, such as Codigo.
            .TableDescriptor.Columns("Codigo").Width = 100
            .TableDescriptor.Columns("Codigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Codigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Codigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Abrev").Width = 100
            .TableDescriptor.Columns("Abrev").HeaderText = "Abrev."
            .TableDescriptor.Columns("Abrev").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Abrev").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' At 330, Nome is the widest column; the other widths range from 40 to 100.
            .TableDescriptor.Columns("Nome").Width = 330
            .TableDescriptor.Columns("Nome").HeaderText = "Nome Artigo"
            .TableDescriptor.Columns("Nome").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Nome").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("IVA").Width = 100
            .TableDescriptor.Columns("IVA").HeaderText = "IVA"
            .TableDescriptor.Columns("IVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("IVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Observ").Width = 100
            .TableDescriptor.Columns("Observ").HeaderText = "Observ."
            .TableDescriptor.Columns("Observ").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Observ").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("BlNotas").Width = 100
            ' BlNotas is given the same caption as the Observ column above, so the two headers
            ' read alike on screen even though they are separate fields.
            .TableDescriptor.Columns("BlNotas").HeaderText = "Observ."
            .TableDescriptor.Columns("BlNotas").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("BlNotas").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Grupo").Width = 60
            .TableDescriptor.Columns("Grupo").HeaderText = "Grupo"
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Familia").Width = 60
            .TableDescriptor.Columns("Familia").HeaderText = "Fam."
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("SubFamil").Width = 60
            .TableDescriptor.Columns("SubFamil").HeaderText = "SubFam."
            .TableDescriptor.Columns("SubFamil").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("SubFamil").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CtrStock").Width = 60
            .TableDescriptor.Columns("CtrStock").HeaderText = "Ctr.Stock"
            .TableDescriptor.Columns("CtrStock").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CtrStock").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CodPautal").Width = 60
            .TableDescriptor.Columns("CodPautal").HeaderText = "Pautal"
            .TableDescriptor.Columns("CodPautal").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CodPautal").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Numeric-style columns such as Peso are centred, while text-style columns are
            ' left-aligned.
            .TableDescriptor.Columns("Peso").Width = 90
            .TableDescriptor.Columns("Peso").HeaderText = "Peso"
            .TableDescriptor.Columns("Peso").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("Peso").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' A .NET custom numeric format, applied to numeric values. The spaces are literal and
            ' split the integer digits into groups of three, and the zeros force one integer digit
            ' and four decimals. For example, 1234.5 displays as 1 234.5000 and 0.25 as 0.2500.
            .TableDescriptor.Columns("Peso").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PesoLiq").Width = 90
            .TableDescriptor.Columns("PesoLiq").HeaderText = "Peso Liq."
            .TableDescriptor.Columns("PesoLiq").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PesoLiq").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PesoLiq").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Fornec").Width = 60
            .TableDescriptor.Columns("Fornec").HeaderText = "Fornec."
            .TableDescriptor.Columns("Fornec").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Fornec").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("UnBase").Width = 60
            .TableDescriptor.Columns("UnBase").HeaderText = "Un.Base"
            .TableDescriptor.Columns("UnBase").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("UnBase").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("QtdMinEn").Width = 90
            .TableDescriptor.Columns("QtdMinEn").HeaderText = "Qtd.Min.En."
            .TableDescriptor.Columns("QtdMinEn").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("QtdMinEn").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' Like the weights and PVPsIVA, this quantity keeps four decimals, whereas the price
            ' and stock columns that follow use two.
            .TableDescriptor.Columns("QtdMinEn").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PVPsIVA").Width = 90
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PCPsIVA").Width = 90
            .TableDescriptor.Columns("PCPsIVA").HeaderText = "PC s/IVA"
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' With two decimals, 12.345 displays rounded as 12.35 (or 12.34 if the stored binary
            ' value falls just below the half), and 0.5 displays as 0.50 because the zero
            ' placeholder keeps the leading digit.
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("RefArt").Width = 60
            .TableDescriptor.Columns("RefArt").HeaderText = "Ref.Art(AC)"
            .TableDescriptor.Columns("RefArt").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("RefArt").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Forneced").Width = 60
            .TableDescriptor.Columns("Forneced").HeaderText = "Fornec.(AC)"
            .TableDescriptor.Columns("Forneced").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Forneced").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("PrProx").Width = 80
            .TableDescriptor.Columns("PrProx").HeaderText = "Pr.Prox(AC)"
            .TableDescriptor.Columns("PrProx").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PrProx").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' The next several blocks repeat the two-decimal centred layout for prices, discounts
            ' and stock levels; only width and caption differ.
            .TableDescriptor.Columns("PrProx").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"


            .TableDescriptor.Columns("DescProx").Width = 80
            .TableDescriptor.Columns("DescProx").HeaderText = "Desc.Prox(AC)"
            .TableDescriptor.Columns("DescProx").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("DescProx").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("DescProx").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("StkMin").Width = 80
            .TableDescriptor.Columns("StkMin").HeaderText = "Stk Min."
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("StkMax").Width = 80
            .TableDescriptor.Columns("StkMax").HeaderText = "Stk Max."
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("PontoEnc").Width = 80
            .TableDescriptor.Columns("PontoEnc").HeaderText = "Ponto Enc."
            .TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("ArtSubs").Width = 100
            .TableDescriptor.Columns("ArtSubs").HeaderText = "Art Subs."
            .TableDescriptor.Columns("ArtSubs").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ArtSubs").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("ArtAssoc").Width = 60
            .TableDescriptor.Columns("ArtAssoc").HeaderText = "Art Assoc."
            .TableDescriptor.Columns("ArtAssoc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ArtAssoc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Inativo has the narrowest width here, 40, and is left-aligned like the other text
            ' columns.
            .TableDescriptor.Columns("Inativo").Width = 40
            .TableDescriptor.Columns("Inativo").HeaderText = "Inat."
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle


            .TableDescriptor.Columns("DescontoCompra").Width = 80
            .TableDescriptor.Columns("DescontoCompra").HeaderText = "Desconto Compra"
            .TableDescriptor.Columns("DescontoCompra").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("DescontoCompra").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("DescontoCompra").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("PVP2").Width = 80
            .TableDescriptor.Columns("PVP2").HeaderText = "PVP2"
            .TableDescriptor.Columns("PVP2").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVP2").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVP2").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("PVP3").Width = 80
            .TableDescriptor.Columns("PVP3").HeaderText = "PVP3"
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            ' The CLA05 and CLA06 captions differ completely from their field names, so code or
            ' filter expressions must still refer to CLA05 and CLA06.
            .TableDescriptor.Columns("CLA05").Width = 80
            .TableDescriptor.Columns("CLA05").HeaderText = "Desc.Vnd"
            .TableDescriptor.Columns("CLA05").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("CLA05").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("CLA05").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("CLA06").Width = 60
            .TableDescriptor.Columns("CLA06").HeaderText = "Desig.Art"
            .TableDescriptor.Columns("CLA06").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLA06").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("PrzEntVn").Width = 80
            .TableDescriptor.Columns("PrzEntVn").HeaderText = "Prz Ent"
            .TableDescriptor.Columns("PrzEntVn").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PrzEntVn").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' This format has no decimal part, so fractional values are shown rounded to whole
            ' numbers. For example, 2.6 displays as 3 and 1500 as 1 500.
            .TableDescriptor.Columns("PrzEntVn").Appearance.AnyRecordFieldCell.Format = "### ### ##0"

            .TableDescriptor.Columns("Barras").Width = 100
            .TableDescriptor.Columns("Barras").HeaderText = "Cd Barras"
            .TableDescriptor.Columns("Barras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Barras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("QtdBarras").Width = 80
            .TableDescriptor.Columns("QtdBarras").HeaderText = "Qt Barras"
            .TableDescriptor.Columns("QtdBarras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("QtdBarras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' QtdBarras uses the same two-decimal format as the price columns, so a quantity of 6
            ' displays as 6.00.
            .TableDescriptor.Columns("QtdBarras").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("UnBarras").Width = 100
            .TableDescriptor.Columns("UnBarras").HeaderText = "Un Barras"
            .TableDescriptor.Columns("UnBarras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("UnBarras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe is still given a width and caption so that it looks consistent if it is ever
            ' added back to VisibleColumns; while hidden, these settings have no visible effect.
            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Removing the field from VisibleColumns only hides it. The column descriptor and the
            ' field stay in place, so the "[Existe] >0" rule keeps colouring records and the loop
            ' above has already enabled filtering on it.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro is still found through Columns, because the removal above only changed
            ' VisibleColumns. It stays on screen as a left-aligned text column 100 pixels wide.
            .TableDescriptor.Columns("Erro").Width = 100
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub
End Class
