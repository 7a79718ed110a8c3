Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.GridHelperClasses

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

#Region "Actualizar Grelha Campos"

    ''' <summary>
    ''' Lays out the grid for the Zenrilio import. myExcel must already hold every column named
    ''' below, since each one is looked up by name.
    ''' </summary>
    Public Sub ActGrelhaCampos_Zenrilio()

        ' ActGrelhaCampos_Zenrilio and ActGrelhaCampos_SOLSANO both write to the same Grid and
        ' bind it to the same myExcel. The layout on screen therefore comes from whichever of the
        ' two ran last, together with anything an earlier call added and nothing has replaced.
        With Me.Grid
            ' ------------------------------------------------------------------------------------------------------
            ' DEFINICAO DA GRELHA DE CARACTERISTICAS DO GESTAO
            ' ------------------------------------------------------------------------------------------------------

            .DataSource = myExcel
            ' Whole rows are selected and drawn with a see-through colour, so the red of existing
            ' items still shows under the selection.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            ' The SOLSANO layout sets the same selection colour, so selected rows look the same
            ' whatever import is loaded.
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            ' With the caption row hidden, the column headers and the filter bar under them are
            ' the first rows of the grid.
            .TopLevelGroupOptions.ShowCaption = False
            ' The dynamic filter is wired to this grid before the filter bar is switched on, so
            ' the bar's cells take typed filter values.
            Dim dynamicFilter As GridDynamicFilter = New GridDynamicFilter
            ' The filter object lives only in this local variable and is not kept in a field.
            ' Nothing in this method can unwire it later, and a second call wires another one to
            ' the same grid.
            dynamicFilter.WireGrid(Me.Grid)
            ' The filter bar is switched on only after the grid is bound and the dynamic filter is
            ' wired. The bar is then built over the columns that came from myExcel.
            .TopLevelGroupOptions.ShowFilterBar = True

            ' One descriptor variable is declared here and reused for each column in the loop
            ' below.
            Dim c As GridColumnDescriptor
            ' This runs after DataSource is set, so it covers the columns built from myExcel. The
            ' filter bar shows no input for a column whose AllowFilter is off.
            For Each c In .TableDescriptor.Columns
                ' Every column of myExcel gets filtering at this point, before any column is
                ' hidden or laid out. That includes Erro, so rows can be narrowed to those
                ' carrying error text.
                c.AllowFilter = True
            Next c

            ' This collection is not cleared first, so each call to this method appends one more
            ' rule.
            Dim cf1 As New GridConditionalFormatDescriptor
            ' Red is the background for every field cell of a matching row.
            cf1.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            ' White text keeps the cell values readable on the red background.
            cf1.Appearance.AnyRecordFieldCell.TextColor = Color.White
            ' Any row whose Existe value is above zero is painted red with white text. A row with
            ' Existe = 0 keeps the normal look.
            cf1.Expression = "[Existe] >0"
            ' Records whose Existe value is zero or less are not matched and keep the grid's
            ' normal colours.
            .TableDescriptor.ConditionalFormats.Add(cf1)

            ' Each column is looked up by its name in myExcel. If a name is missing, the method
            ' stops at that line, and none of the later columns, nor the hiding of Existe, gets
            ' applied.
            .TableDescriptor.Columns("Artigo").Width = 100
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Grupo, Familia and SubFamilia share the narrow 60-pixel width.
            .TableDescriptor.Columns("Grupo").Width = 60
            .TableDescriptor.Columns("Grupo").HeaderText = "Grupo"
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Familia").Width = 60
            ' The header carries an accent but the column name does not. Code that looks this
            ' column up must use the unaccented name Familia.
            .TableDescriptor.Columns("Familia").HeaderText = "Família"
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("SubFamilia").Width = 60
            ' The column is named SubFamilia but shows the two-word header "Sub Família". Code
            ' must use the name, not the header text.
            .TableDescriptor.Columns("SubFamilia").HeaderText = "Sub Família"
            .TableDescriptor.Columns("SubFamilia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("SubFamilia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' CL01 to CL10 keep their own names as header text. CL01 is 60 pixels wide, CL02 is
            ' 100, and CL03 to CL10 are 90 each.
            .TableDescriptor.Columns("CL01").Width = 60
            .TableDescriptor.Columns("CL01").HeaderText = "CL01"
            .TableDescriptor.Columns("CL01").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL01").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' CL02 is wider than the other CL columns, at 100 pixels against 90, or 60 for CL01.
            .TableDescriptor.Columns("CL02").Width = 100
            .TableDescriptor.Columns("CL02").HeaderText = "CL02"
            .TableDescriptor.Columns("CL02").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL02").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL03").Width = 90
            .TableDescriptor.Columns("CL03").HeaderText = "CL03"
            .TableDescriptor.Columns("CL03").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL03").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL04").Width = 90
            .TableDescriptor.Columns("CL04").HeaderText = "CL04"
            .TableDescriptor.Columns("CL04").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL04").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL05").Width = 90
            .TableDescriptor.Columns("CL05").HeaderText = "CL05"
            .TableDescriptor.Columns("CL05").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL05").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL06").Width = 90
            .TableDescriptor.Columns("CL06").HeaderText = "CL06"
            .TableDescriptor.Columns("CL06").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL06").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL07").Width = 90
            .TableDescriptor.Columns("CL07").HeaderText = "CL07"
            .TableDescriptor.Columns("CL07").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL07").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL08").Width = 90
            .TableDescriptor.Columns("CL08").HeaderText = "CL08"
            .TableDescriptor.Columns("CL08").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL08").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL09").Width = 90
            .TableDescriptor.Columns("CL09").HeaderText = "CL09"
            .TableDescriptor.Columns("CL09").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL09").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CL10").Width = 90
            .TableDescriptor.Columns("CL10").HeaderText = "CL10"
            .TableDescriptor.Columns("CL10").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CL10").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Exercicio and the three account columns after it are all left-aligned at 90 pixels,
            ' like the text columns above.
            .TableDescriptor.Columns("Exercicio").Width = 90
            .TableDescriptor.Columns("Exercicio").HeaderText = "Exercicio"
            .TableDescriptor.Columns("Exercicio").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Exercicio").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' The header "Conta Inv." shortens the column name, so the filter bar shows the header
            ' rather than ContaInv.
            .TableDescriptor.Columns("ContaInv").Width = 90
            .TableDescriptor.Columns("ContaInv").HeaderText = "Conta Inv."
            .TableDescriptor.Columns("ContaInv").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ContaInv").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("ContaVendas").Width = 90
            .TableDescriptor.Columns("ContaVendas").HeaderText = "Conta Vendas"
            .TableDescriptor.Columns("ContaVendas").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ContaVendas").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' ContaCompras is the last data column set up before the Existe marker and the Erro
            ' column.
            .TableDescriptor.Columns("ContaCompras").Width = 90
            .TableDescriptor.Columns("ContaCompras").HeaderText = "Conta Compras"
            .TableDescriptor.Columns("ContaCompras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ContaCompras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe gets a width and header even though it is hidden next. These values take
            ' effect only if the column is shown again.
            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe is only hidden, not removed from Columns, so the red-row rule above can still
            ' test its value.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro is set up after Existe is hidden, so among the columns configured here it is
            ' the last one that stays visible.
            .TableDescriptor.Columns("Erro").Width = 100
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub

    ''' <summary>
    ''' Lays out the grid for the SOLSANO import, with its own columns and widths. The
    ''' selection, filter and red-row setup repeats the Zenrilio layout, so a change there should be
    ''' made in both.
    ''' </summary>
    Public Sub ActGrelhaCampos_SOLSANO()

        ' Same grid and the same myExcel as the Zenrilio layout. Only the named columns and their
        ' widths differ, so myExcel must be loaded with this layout's columns before the call.
        With Me.Grid
            ' ------------------------------------------------------------------------------------------------------
            ' DEFINICAO DA GRELHA DE CARACTERISTICAS DO GESTAO
            ' ------------------------------------------------------------------------------------------------------

            .DataSource = myExcel
            ' From here down to the conditional format, every step matches the Zenrilio layout
            ' line for line.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False
            ' Like the Zenrilio layout, each call creates a fresh dynamic filter for this grid and
            ' keeps no reference to it.
            Dim dynamicFilter As GridDynamicFilter = New GridDynamicFilter
            dynamicFilter.WireGrid(Me.Grid)
            .TopLevelGroupOptions.ShowFilterBar = True

            Dim c As GridColumnDescriptor
            ' AllowFilter is set for every column built from myExcel, including the hidden Existe.
            For Each c In .TableDescriptor.Columns
                c.AllowFilter = True
            Next c

            Dim cf1 As New GridConditionalFormatDescriptor
            ' Same red background and white text as the Zenrilio rule.
            cf1.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            cf1.Appearance.AnyRecordFieldCell.TextColor = Color.White
            ' Rows with Existe above zero show in red, as in the Zenrilio layout.
            cf1.Expression = "[Existe] >0"
            ' Calling this method after the Zenrilio layout leaves two identical red-row rules in
            ' the collection, because neither method clears it.
            .TableDescriptor.ConditionalFormats.Add(cf1)

            ' RefArtigo is wider than Artigo, 140 pixels against 120. If myExcel has no other
            ' columns, the visible ones are RefArtigo, Artigo, Descr, PVPsIVA and Erro, totalling
            ' 140 + 120 + 450 + 120 + 120 = 950 pixels.
            .TableDescriptor.Columns("RefArtigo").Width = 140
            .TableDescriptor.Columns("RefArtigo").HeaderText = "Ref. Artigo"
            .TableDescriptor.Columns("RefArtigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("RefArtigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Artigo is also a column in the Zenrilio layout, but there it is 100 pixels wide
            ' instead of 120.
            .TableDescriptor.Columns("Artigo").Width = 120
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' At 450 pixels, Descr takes almost half of the visible width.
            .TableDescriptor.Columns("Descr").Width = 450
            ' The header has accents while the column name Descr does not. Lookups must use the
            ' name.
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' PVPsIVA is the only numeric column in this layout and the only one that is centred
            ' and given a number format.
            .TableDescriptor.Columns("PVPsIVA").Width = 120
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            ' The price is centred, while the text columns are left-aligned.
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' The value is shown to four decimals with digit groups split by spaces. For example,
            ' 123456789.5 shows as "123 456 789.5000", and 0.12345 rounds to "0.1235".
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            ' Existe is configured only so that it keeps a sensible look if it is ever made
            ' visible.
            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe is kept in the table but hidden, because the conditional format still reads
            ' it.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro is 120 pixels wide here, against 100 in the Zenrilio layout, matching the wider
            ' columns of this layout.
            .TableDescriptor.Columns("Erro").Width = 120
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With

    End Sub

#End Region

End Class
