' Presents the rows held in myExcel in the Syncfusion grouping grid so they can be reviewed. The
' order of steps matters: the data source is bound first, because the column descriptors that the
' filter loop and every later Columns("…") lookup use are built from myExcel's fields. Each name
' looked up must therefore match a field in myExcel. The conditional format reads the Existe field
' even after that column is hidden, so display and highlighting stay separate. Each call adds
' another conditional format and wires another dynamic filter onto the same grid.
Imports Syncfusion.Windows.Forms.Grid
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    'Costumização da Grelha de campos
    'Função para formatar as colunas da grelha
    'Função para ativar o filtro dinâmico.
    ''' <summary>
    ''' Binds myExcel to the grid, switches on the dynamic filter and the red highlight for existing
    ''' products, then sets width, header, alignment and number format for each expected column.
    ''' </summary>
    Public Sub ActGrelhaCampos_Valritec()


        ' Every property set inside this block acts on the same Grid instance; the red highlight
        ' and the filter both attach to its TableDescriptor.
        With Grid
            ' This must come before anything that touches TableDescriptor.Columns, since those
            ' descriptors are created from myExcel's fields when it is bound.
            .DataSource = myExcel
            ' Whole rows are selected, and the selection colour is alpha-blended over the cell
            ' colours rather than replacing them. A selected row that is also highlighted red can
            ' therefore still be told apart.
            .TableOptions.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False
            ' The filter object lives only in this local variable; WireGrid is what attaches its
            ' behaviour to Grid.
            Dim dFilter As New Syncfusion.GridHelperClasses.GridDynamicFilter
            dFilter.WireGrid(Grid)
            ' The filter bar gives each column an input cell. Entries there only take effect on
            ' columns whose AllowFilter is set in the loop below.
            .TopLevelGroupOptions.ShowFilterBar = True
            ' The loop covers every column present at this point, which is every field of myExcel,
            ' including Existe and Erro.
            For Each col As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor In .TableDescriptor.Columns
                col.AllowFilter = True
            Next


            'FORMATAR AS LINHAS COM EXISTENCIAS
            Dim cf As Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor
            ' A single descriptor styles whole records. For any row where the expression holds,
            ' every field cell in that row gets the same appearance.
            cf = New Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor
            ' The red background is paired with white text in the next line so the values stay
            ' readable.
            cf.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(Color.Red)
            cf.Appearance.AnyRecordFieldCell.TextColor = Color.White
            ' The test is strictly greater than zero. A row with Existe = 3 turns red, while rows
            ' with Existe = 0 or a negative value keep the default look.
            cf.Expression = "[Existe] >0"
            ' Adding the descriptor to ConditionalFormats is what makes the grid evaluate the
            ' expression for each record.
            Grid.TableDescriptor.ConditionalFormats.Add(cf)


            'Determinar o Cabeçalho ----------------------------------------------------------------------
            .TableDescriptor.Columns("Artigo").Width = 100
            ' Artigo keeps its field name as header text; only width and alignment differ from the
            ' defaults.
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Descr gets the widest column, 330, because it holds free-text descriptions, while
            ' the code columns around it use 60 to 100.
            .TableDescriptor.Columns("Descr").Width = 330
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Fornec").Width = 60
            .TableDescriptor.Columns("Fornec").HeaderText = "Fornec."
            .TableDescriptor.Columns("Fornec").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Fornec").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' The numeric columns from here to StkMax are right-aligned so decimal places line up
            ' down the column.
            .TableDescriptor.Columns("UltPCompra").Width = 90
            .TableDescriptor.Columns("UltPCompra").HeaderText = "Ult.Pr.Cmp."
            .TableDescriptor.Columns("UltPCompra").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("UltPCompra").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' This pattern always shows four decimal digits, so a value of 2.5 ends as 2.5000. The
            ' spaces in the pattern are literal characters placed among the digit placeholders.
            .TableDescriptor.Columns("UltPCompra").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PrStandard").Width = 90
            .TableDescriptor.Columns("PrStandard").HeaderText = "Pr.Standard"
            .TableDescriptor.Columns("PrStandard").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("PrStandard").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PrStandard").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            ' Both PVP columns use the same four-decimal pattern as the purchase and standard
            ' prices.
            .TableDescriptor.Columns("PVPsIVA").Width = 90
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PVPcIVA").Width = 90
            .TableDescriptor.Columns("PVPcIVA").HeaderText = "PVP c/IVA"
            .TableDescriptor.Columns("PVPcIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("PVPcIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPcIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PCPsIVA").Width = 90
            .TableDescriptor.Columns("PCPsIVA").HeaderText = "PC s/IVA"
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' The PC and stock columns switch to two decimal digits, so 2.5 ends as 2.50 instead
            ' of 2.5000.
            .TableDescriptor.Columns("PCPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("PCPcIVA").Width = 80
            .TableDescriptor.Columns("PCPcIVA").HeaderText = "PC c/IVA"
            .TableDescriptor.Columns("PCPcIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("PCPcIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PCPcIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("StkMin").Width = 80
            .TableDescriptor.Columns("StkMin").HeaderText = "Stk Min."
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            .TableDescriptor.Columns("StkMax").Width = 80
            .TableDescriptor.Columns("StkMax").HeaderText = "Stk Max."
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00"

            ' Fam through CLMarca are text-like columns: left-aligned and given no Format string,
            ' so their values appear as the bound field supplies them.
            .TableDescriptor.Columns("Fam").Width = 60
            .TableDescriptor.Columns("Fam").HeaderText = "Fam."
            .TableDescriptor.Columns("Fam").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Fam").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("SubFam").Width = 60
            .TableDescriptor.Columns("SubFam").HeaderText = "SubFam."
            .TableDescriptor.Columns("SubFam").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("SubFam").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Inativo gets the narrowest width, 40, of all the columns set here.
            .TableDescriptor.Columns("Inativo").Width = 40
            .TableDescriptor.Columns("Inativo").HeaderText = "Inat."
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' None of the AC and CL columns below change the displayed order. Order follows
            ' myExcel's field order, because the code only removes an entry from VisibleColumns
            ' and never reorders it.
            .TableDescriptor.Columns("ACFornec").Width = 60
            .TableDescriptor.Columns("ACFornec").HeaderText = "AC Fornec"
            .TableDescriptor.Columns("ACFornec").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ACFornec").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("ACRef").Width = 60
            .TableDescriptor.Columns("ACRef").HeaderText = "AC Ref"
            .TableDescriptor.Columns("ACRef").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ACRef").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("ACDescr").Width = 60
            .TableDescriptor.Columns("ACDescr").HeaderText = "AC Descr"
            .TableDescriptor.Columns("ACDescr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ACDescr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLAssociado").Width = 60
            .TableDescriptor.Columns("CLAssociado").HeaderText = "CL Associado"
            .TableDescriptor.Columns("CLAssociado").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLAssociado").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLSubstituto").Width = 100
            .TableDescriptor.Columns("CLSubstituto").HeaderText = "CL Substituto"
            .TableDescriptor.Columns("CLSubstituto").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLSubstituto").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLUDI").Width = 90
            .TableDescriptor.Columns("CLUDI").HeaderText = "CL UDI"
            .TableDescriptor.Columns("CLUDI").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLUDI").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLCDM").Width = 60
            .TableDescriptor.Columns("CLCDM").HeaderText = "CL CDM"
            .TableDescriptor.Columns("CLCDM").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLCDM").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLAESCULAP").Width = 60
            .TableDescriptor.Columns("CLAESCULAP").HeaderText = "CL AESCULAP"
            .TableDescriptor.Columns("CLAESCULAP").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLAESCULAP").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLNOPA").Width = 60
            .TableDescriptor.Columns("CLNOPA").HeaderText = "CL NOPA"
            .TableDescriptor.Columns("CLNOPA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLNOPA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLNPDM").Width = 60
            .TableDescriptor.Columns("CLNPDM").HeaderText = "CL NPDM"
            .TableDescriptor.Columns("CLNPDM").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLNPDM").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' CLDataCriar has no Format set, so the grid applies its default formatting to
            ' whatever value the field holds.
            .TableDescriptor.Columns("CLDataCriar").Width = 80
            .TableDescriptor.Columns("CLDataCriar").HeaderText = "CL DataCriar"
            .TableDescriptor.Columns("CLDataCriar").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLDataCriar").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLGarantia").Width = 70
            .TableDescriptor.Columns("CLGarantia").HeaderText = "CL Garantia"
            .TableDescriptor.Columns("CLGarantia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLGarantia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CLMarca").Width = 180
            .TableDescriptor.Columns("CLMarca").HeaderText = "CL Marca"
            .TableDescriptor.Columns("CLMarca").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CLMarca").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle


            ' Existe is still given a width and header even though it is hidden next. These
            ' settings apply if the column is later put back into VisibleColumns.
            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Removing Existe from VisibleColumns only hides it from display. The field stays in
            ' TableDescriptor.Columns, which is why the "[Existe] >0" expression above can still
            ' read it.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            ' Erro is set up last but is not hidden, so it remains visible in the position its
            ' field holds in myExcel.
            .TableDescriptor.Columns("Erro").Width = 100
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With
    End Sub

End Class
