' Sets up the Syncfusion grouping grid that shows imported spreadsheet rows before saving, and
' handles the form's exit, cancel, close and confirm actions. Each of the two layout methods binds
' Grid to myExcel and turns on row selection, the filter bar and dynamic filtering. It then paints
' a row red when its Existe value is above zero, and sets the width, caption, alignment and format
' of each named column. Confirming asks the user and runs one save routine chosen by the single
' letter in sVersaoAPP. It then reports completion and runs the cancel handler, which sets
' myQueroSair and calls Limpar. Exit, cancel and form closing all set myQueroSair before doing
' anything else.
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.GridHelperClasses
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Drawing

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Grid layout for the GALRONIX variant. myExcel must already contain every column named below.
    ''' The column lookups assume each name exists, so a missing one stops the setup partway.
    ''' </summary>
    Public Sub ActGrelhaCampos_GALRONIX()
        With Grid
            ' The column descriptors looked up by name below come from this data source, so the
            ' binding has to happen before any of them.
            .DataSource = myExcel
            ' Row combined with AlphaBlend selects whole rows and tints them with the colour set
            ' on the next line, instead of drawing an opaque highlight.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False
            ' WireGrid hooks this filter into Grid, so that values typed in the filter bar enabled
            ' two lines below narrow the visible records.
            Dim mydynamicfilter As New GridDynamicFilter()
            mydynamicfilter.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True
            Dim cfFields As GridConditionalFormatDescriptor
            ' Filtering is enabled on every column the binding produced, including Existe and
            ' Erro, before any column is hidden or renamed.
            For Each c As GridColumnDescriptor In Grid.TableDescriptor.Columns
                c.AllowFilter = True
            Next
            ' The expression is evaluated for each record: a row with Existe 3 matches and all its
            ' cells get a red background with white text, while Existe 0 keeps the normal look.
            ' Each call of this method adds one more descriptor to ConditionalFormats.
            cfFields = New GridConditionalFormatDescriptor()
            cfFields.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            cfFields.Appearance.AnyRecordFieldCell.TextColor = Color.White
            cfFields.Expression = "[Existe] >0"
            .TableDescriptor.ConditionalFormats.Add(cfFields)

            ' Each block below follows the same pattern: a width in pixels, a caption, and
            ' horizontal and vertical alignment for the record cells, plus a display format on
            ' numeric and date columns.
            .TableDescriptor.Columns("Artigo").Width = 120
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Grupo").Width = 80
            .TableDescriptor.Columns("Grupo").HeaderText = "Grp"
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Grupo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Familia").Width = 80
            .TableDescriptor.Columns("Familia").HeaderText = "Fam."
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Familia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("SubFamilia").Width = 80
            .TableDescriptor.Columns("SubFamilia").HeaderText = "SubFam."
            .TableDescriptor.Columns("SubFamilia").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("SubFamilia").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Descr").Width = 350
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' The format always shows four decimals and at least one integer digit, so 2.5
            ' displays as 2.5000 and 0 as 0.0000. It changes only the display, not the value held
            ' in myExcel.
            .TableDescriptor.Columns("PVP1").Width = 100
            .TableDescriptor.Columns("PVP1").HeaderText = "PVP1"
            .TableDescriptor.Columns("PVP1").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVP1").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVP1").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Inativo").Width = 80
            .TableDescriptor.Columns("Inativo").HeaderText = "Inat."
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Inativo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("QtdEmb").Width = 80
            .TableDescriptor.Columns("QtdEmb").HeaderText = "Qtd Emb."
            .TableDescriptor.Columns("QtdEmb").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("QtdEmb").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("QtdEmb").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Forn").Width = 120
            .TableDescriptor.Columns("Forn").HeaderText = "Forn."
            .TableDescriptor.Columns("Forn").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Forn").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("DataPr").Width = 100
            .TableDescriptor.Columns("DataPr").HeaderText = "Data Pr"
            ' Dates show as a two-digit day, a two-digit month and a four-digit year joined by
            ' hyphens.
            .TableDescriptor.Columns("DataPr").Appearance.AnyRecordFieldCell.Format = "dd-MM-yyyy"
            .TableDescriptor.Columns("DataPr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("DataPr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("PrecoPr").Width = 100
            .TableDescriptor.Columns("PrecoPr").HeaderText = "Preço Pr"
            .TableDescriptor.Columns("PrecoPr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("PrecoPr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' PrecoPr and DescPr use the four-decimal format but stay left-aligned, unlike PVP1
            ' and PVP3, which are centred.
            .TableDescriptor.Columns("PrecoPr").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("DescPr").Width = 100
            .TableDescriptor.Columns("DescPr").HeaderText = "Desc. Pr"
            .TableDescriptor.Columns("DescPr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("DescPr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("DescPr").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("PVP3").Width = 100
            .TableDescriptor.Columns("PVP3").HeaderText = "PVP3"
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVP3").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            ' The two-space caption leaves the header looking empty. The column is still bound and
            ' filterable like the others.
            .TableDescriptor.Columns("Vazio").Width = 50
            .TableDescriptor.Columns("Vazio").HeaderText = "  "
            .TableDescriptor.Columns("Vazio").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Vazio").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' ArtigoArm gets the same caption as Artigo, so the grid shows two headers reading
            ' Artigo, and only the column names set them apart.
            .TableDescriptor.Columns("ArtigoArm").Width = 120
            .TableDescriptor.Columns("ArtigoArm").HeaderText = "Artigo"
            .TableDescriptor.Columns("ArtigoArm").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ArtigoArm").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("Arm").Width = 120
            .TableDescriptor.Columns("Arm").HeaderText = "Arm"
            .TableDescriptor.Columns("Arm").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Arm").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' StkMin and StkMax are centred with four decimals, so a minimum of 10 shows as
            ' 10.0000.
            .TableDescriptor.Columns("StkMin").Width = 120
            .TableDescriptor.Columns("StkMin").HeaderText = "Stk Min"
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMin").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("StkMax").Width = 120
            .TableDescriptor.Columns("StkMax").HeaderText = "Stk Máx"
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("StkMax").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Cont").Width = 70
            .TableDescriptor.Columns("Cont").HeaderText = "Cont"
            .TableDescriptor.Columns("Cont").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Cont").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("FornAjuda").Width = 120
            .TableDescriptor.Columns("FornAjuda").HeaderText = "Forn.Aj."
            .TableDescriptor.Columns("FornAjuda").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("FornAjuda").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe is configured first and only then removed from VisibleColumns. It stays in
            ' Columns, so the red-row expression above can still read it while the user never sees
            ' it.
            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Removal is by name from the visible list only. The data and the conditional
            ' formatting that depend on Existe are unaffected.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            .TableDescriptor.Columns("Erro").Width = 120
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
        End With
    End Sub
    ''' <summary>
    ''' Grid layout for the ralveRo variant. It uses the same setup as the GALRONIX variant but
    ''' expects a smaller set of columns in myExcel, each of which must exist.
    ''' </summary>
    Public Sub ActGrelhaCampos_ralveRo()
        ' The binding order from the GALRONIX layout applies here too. Only the column names
        ' differ, and columns such as PVP1 are never touched by this variant.
        With Grid
            .DataSource = myExcel
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False
            Dim mydynamicfilter As New GridDynamicFilter()
            mydynamicfilter.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True
            Dim cfFields As GridConditionalFormatDescriptor
            For Each c As GridColumnDescriptor In Grid.TableDescriptor.Columns
                c.AllowFilter = True
            Next
            cfFields = New GridConditionalFormatDescriptor()
            cfFields.Appearance.AnyRecordFieldCell.Interior = New BrushInfo(Color.Red)
            cfFields.Appearance.AnyRecordFieldCell.TextColor = Color.White
            ' This is the same red-row rule as the other layout, so this variant's data must also
            ' carry a numeric Existe column even though it ends up hidden.
            cfFields.Expression = "[Existe] >0"
            .TableDescriptor.ConditionalFormats.Add(cfFields)

            .TableDescriptor.Columns("Artigo").Width = 120
            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Descr is 390 wide here, against 350 in the GALRONIX layout.
            .TableDescriptor.Columns("Descr").Width = 390
            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' PVPsIVA, M2, Comp and Larg all use the four-decimal format, so a length of 1.2 shows
            ' as 1.2000.
            .TableDescriptor.Columns("PVPsIVA").Width = 85
            .TableDescriptor.Columns("PVPsIVA").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPsIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("M2").Width = 85
            .TableDescriptor.Columns("M2").HeaderText = "PVP M2"
            .TableDescriptor.Columns("M2").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("M2").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("M2").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Comp").Width = 70
            .TableDescriptor.Columns("Comp").HeaderText = "Comp."
            .TableDescriptor.Columns("Comp").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("Comp").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Comp").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Larg").Width = 70
            .TableDescriptor.Columns("Larg").HeaderText = "Larg."
            .TableDescriptor.Columns("Larg").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("Larg").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Larg").Appearance.AnyRecordFieldCell.Format = "### ### ##0.0000"

            .TableDescriptor.Columns("Existe").Width = 80
            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' As in the other layout, Existe is hidden only after its settings are applied, and it
            ' remains available to the conditional format.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            .TableDescriptor.Columns("Erro").Width = 120
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
        End With
    End Sub

    ''' <summary>
    ''' myQueroSair is already true when the Closing handler runs as a result of Close, and that
    ''' handler sets it again.
    ''' </summary>
    Private Sub Bt_sair_Click(sender As Object, e As EventArgs) Handles Bt_sair.Click
        myQueroSair = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel sets myQueroSair and clears the form through Limpar without closing it. BtConf also
    ''' reuses this handler after a save.
    ''' </summary>
    Private Sub btCancGerar_Click(sender As Object, e As EventArgs) Handles btCancGerar.Click
        myQueroSair = True
        Limpar()
    End Sub
    ''' <summary>
    ''' This handler never blocks closing: Cancel is forced to False whatever the reason for the
    ''' close.
    ''' </summary>
    Private Sub FrmImportar_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        myQueroSair = True
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Confirms with the user, saves through the routine chosen by sVersaoAPP, then reuses the
    ''' cancel handler to reset the form.
    ''' </summary>
    Private Sub BtConf_Click(sender As Object, e As EventArgs) Handles BtConf.Click
        Dim sVar As String

        sVar = "Vai proceder à gravação da informação." & vbCrLf
        sVar += "Pretende continuar?"
        ' MsgBoxStyle values are flags that add together. DefaultButton2 makes No the preselected
        ' answer, so pressing Enter leaves without saving. Choosing No exits before any save
        ' routine runs, and myQueroSair is left unchanged.
        If MsgBox(sVar, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, sNomeAplicacao) = MsgBoxResult.No Then
            Exit Sub
        End If

        ' sVersaoAPP is compared by exact single letter from A to J. A value outside that set
        ' matches no Case, so nothing is saved, yet the completion message and the reset below
        ' still run.
        Select Case sVersaoAPP
            Case "A"
                ' In Visual Basic, a Nothing string also equals "", so an unset value goes to
                ' Grava_Grilo.
                If sSinalArtigos = "" Then
                    Grava_Grilo()
                Else
                    ' A non-empty sSinalArtigos selects the article-specific save routine for
                    ' variant A instead.
                    Grava_Grilo_Artigos()
                End If
            Case "B"
                Grava_Valritec()
            Case "C"
                Grava_MibeVel()
            Case "D"
                Grava_Torlelor()
            Case "E"
                Grava_JalveLia()
            Case "F"
                Grava_ABA()
            Case "G"
                Grava_Zenrilio()
            Case "H"
                Grava_SOLSANO()
            Case "I"
                Grava_GALRONIX()
            Case "J"
                Grava_ralveRo()
        End Select
        ' The message appears whenever the chosen branch returns normally. If a save routine
        ' throws, both this message and the reset are skipped.
        MsgBox("Operação concluída!", MsgBoxStyle.Information, sNomeAplicacao)
        ' Passing the original sender and e runs the cancel handler directly, so after a save
        ' myQueroSair is set and Limpar clears the form.
        btCancGerar_Click(sender, e)

    End Sub

End Class
