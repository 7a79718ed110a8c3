' Binds the form's grouping grid to myExcel and lays it out for article stock-parameter rows. The
' data source is set first, then selection, caption and a red highlight rule are configured. After
' that, each named column gets a width, a Portuguese header, alignment and, for numeric columns, a
' display format. The Existe column drives the highlight rule and is then hidden, so its value
' shows only as row colouring. Every column is looked up by name, so the layout depends on myExcel
' exposing fields with exactly these names.
Imports Syncfusion.Drawing
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

#Region "Actualizar Grelha Campos"

    ''' <summary>
    ''' Applies the whole layout in one pass and returns nothing; it only mutates Grid's options and
    ''' descriptors.
    ''' </summary>
    Public Sub ActGrelhaCampos_Grilo_Artigos()

        ' The data source is assigned before any column setting so the TableDescriptor holds
        ' columns built from myExcel's fields when they are looked up by name below.
        Grid.DataSource = myExcel


        ' Clicking selects whole rows, and the selection is drawn as a translucent tint over the
        ' cells rather than a solid fill.
        Grid.TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
        Grid.TableModel.Options.AlphaBlendSelectionColor = System.Drawing.Color.BlueViolet

        ' Hides the caption bar of the top-level group so the records start directly under the
        ' column headers.
        Grid.TopLevelGroupOptions.ShowCaption = False

        ' A new descriptor is created and added on each call, so running this method again on the
        ' same grid appends another identical rule to ConditionalFormats.
        Dim Condição As GridConditionalFormatDescriptor = New GridConditionalFormatDescriptor
        Condição.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(System.Drawing.Color.Red)
        Condição.Appearance.AnyRecordFieldCell.TextColor = System.Drawing.Color.White
        ' The rule is tested per record, so a row with Existe = 1 turns red with white text, while
        ' 0 or a negative value keeps the default look.
        Condição.Expression = "[Existe] >0"
        Grid.TableDescriptor.ConditionalFormats.Add(Condição)

        Grid.TableDescriptor.Columns("Artigo").Width = 90
        Grid.TableDescriptor.Columns("Artigo").HeaderText = "Artigo"

        Grid.TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
        Grid.TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top

        Grid.TableDescriptor.Columns("Descr").Width = 245
        Grid.TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"

        Grid.TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
        Grid.TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top

        Grid.TableDescriptor.Columns("StkMin").Width = 80
        Grid.TableDescriptor.Columns("StkMin").HeaderText = "Stk Min."

        Grid.TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        ' The three format sections are positive;negative;zero. The empty middle section makes
        ' negatives reuse the first pattern with a minus sign, and the ' ' section shows zero as a
        ' blank instead of 0.00. Spaces separate digit groups, and two decimals are always shown.
        Grid.TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

        Grid.TableDescriptor.Columns("DiasStkMin").Width = 70
        Grid.TableDescriptor.Columns("DiasStkMin").HeaderText = "Dias Stk Min."

        Grid.TableDescriptor.Columns("DiasStkMin").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("DiasStkMin").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        ' This is the integer form of the same pattern, with no decimals and zero still shown
        ' blank. It is used for the day-count columns, while quantity columns use the two-decimal
        ' form.
        Grid.TableDescriptor.Columns("DiasStkMin").Appearance.AnyRecordFieldCell.Format = "### ### ##0;;' '"

        Grid.TableDescriptor.Columns("PontoEnc").Width = 80
        Grid.TableDescriptor.Columns("PontoEnc").HeaderText = "Ponto Enc."

        Grid.TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("PontoEnc").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

        Grid.TableDescriptor.Columns("DiasPontoEnc").Width = 70
        Grid.TableDescriptor.Columns("DiasPontoEnc").HeaderText = "Dias Ponto Enc."

        Grid.TableDescriptor.Columns("DiasPontoEnc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("DiasPontoEnc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("DiasPontoEnc").Appearance.AnyRecordFieldCell.Format = "### ### ##0;;' '"

        Grid.TableDescriptor.Columns("StkMax").Width = 80
        Grid.TableDescriptor.Columns("StkMax").HeaderText = "Stk Máx."

        Grid.TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

        Grid.TableDescriptor.Columns("DiasStkMax").Width = 70
        Grid.TableDescriptor.Columns("DiasStkMax").HeaderText = "Dias Stk Máx."

        Grid.TableDescriptor.Columns("DiasStkMax").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("DiasStkMax").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("DiasStkMax").Appearance.AnyRecordFieldCell.Format = "### ### ##0;;' '"

        Grid.TableDescriptor.Columns("QtdMinEnc").Width = 80
        Grid.TableDescriptor.Columns("QtdMinEnc").HeaderText = "Qtd Min.Enc."

        Grid.TableDescriptor.Columns("QtdMinEnc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("QtdMinEnc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("QtdMinEnc").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

        Grid.TableDescriptor.Columns("QtdMinApr").Width = 80
        Grid.TableDescriptor.Columns("QtdMinApr").HeaderText = "Qtd.Min.Apr."

        Grid.TableDescriptor.Columns("QtdMinApr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
        Grid.TableDescriptor.Columns("QtdMinApr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        Grid.TableDescriptor.Columns("QtdMinApr").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"

        Grid.TableDescriptor.Columns("Existe").Width = 80
        Grid.TableDescriptor.Columns("Existe").HeaderText = "Existe"

        ' Existe keeps alignment settings even though it is hidden just below, so they only matter
        ' if the column is made visible again.
        Grid.TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
        Grid.TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Top
        ' The column is removed only from the visible set, not from the records, so the Existe
        ' expression registered above can still read the field.
        Grid.TableDescriptor.VisibleColumns.Remove("Existe")

    End Sub
#End Region

End Class
