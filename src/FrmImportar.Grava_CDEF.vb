Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' For each grid record, creates the article from the default article or updates the stored
    ''' one, then links the row's barcode to it. Unlike Grava_ABA, no row is filtered by an Existe
    ''' cell, and the article is looked up by the Artigo cell. Each write happens as its row is
    ''' processed, so an exception stops the loop and leaves earlier rows saved.
    ''' </summary>
    Public Sub Grava_MibeVel()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim oDr As DataRow
        Dim oDc As DataColumn
        Dim i As Long
        Dim imax As Long
        Dim dtDefeito As System.Data.DataTable
        ' Set when at least one field of this row's article was assigned from the grid. Only the
        ' update path reads it; the insert path always writes.
        Dim lArtigo As Boolean = False
        ' Holds the last number handed out. It is raised only when an article is created.
        Dim Numero As Long

        'Obter o Artigo de Defeito 
        dtDefeito = oDados.LerArtigo(sArtDef)
        ' Stops before any row is written, because every new item copies its other fields from
        ' this template row.
        If dtDefeito.Rows.Count = 0 Then
            MsgBox("O Artigo de Defeito não existe!", MsgBoxStyle.Critical, sNomeAplicacao)
            Exit Sub
        End If

        ' Numero is raised before each new item, so if ProximoNumero returns 100, the first new
        ' item gets 101 and the next 102. Existing items use no number.
        Numero = ProximoNumero()

        'Ciclo por todas as linhas do Grid
        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            ' Reset for each row so that one row's changes do not trigger an update on the next.
            lArtigo = False
            oReg = Me.Grid.Table.Records(i)
            ' Zero rows means the code in the Artigo cell is not stored yet, so the insert branch
            ' builds a fresh row in this same table.
            oDt = oDados.LerArtigo(oReg.GetValue("Artigo"))
            If oDt.Rows.Count = 0 Then
                'Novo Artigo Ficha
                oDr = oDt.NewRow()

                Numero = Numero + 1
                lArtigo = True
                'Prencher Campos
                For Each oDc In dtDefeito.Columns
                    Select Case oDc.ColumnName
                        ' Each case is compared against the upper-case spelling. A column whose
                        ' name differs only in case falls through to Case Else and takes the
                        ' template value.
                        Case UCase("Codigo")
                            oDr("Codigo") = oReg.GetValue("Artigo").ToString
                        Case UCase("Numero")
                            oDr("Numero") = Numero
                        Case UCase("CodBarra")
                            ' Unlike Grava_Valritec, the barcode column takes the grid's Barras
                            ' cell, not the sequential number.
                            oDr("CodBarra") = oReg.GetValue("Barras").ToString
                        Case UCase("Nome")
                            oDr("Nome") = oReg.GetValue("Descr").ToString
                        Case UCase("Grupo")
                            oDr("Grupo") = oReg.GetValue("Grupo").ToString
                        Case UCase("Familia")
                            oDr("Familia") = oReg.GetValue("Familia").ToString
                        ' The single Unidade cell fills all four unit columns, here and in the
                        ' update branch below.
                        Case UCase("UnidadeV")
                            oDr("UnidadeV") = oReg.GetValue("Unidade").ToString
                        Case UCase("UnBase")
                            oDr("UnBase") = oReg.GetValue("Unidade").ToString
                        Case UCase("UnCmp")
                            oDr("UnCmp") = oReg.GetValue("Unidade").ToString
                        Case UCase("UnVnd")
                            oDr("UnVnd") = oReg.GetValue("Unidade").ToString
                        Case UCase("PVPSIVA")
                            ' A blank price on a new item is stored as 0.
                            If oReg.GetValue("PVPsIVA").ToString = "" Then
                                oDr("PVPSIVA") = 0
                            Else
                                oDr("PVPSIVA") = oReg.GetValue("PVPsIVA").ToString
                            End If
                        ' DBTS is left unset on the new row instead of being copied from the
                        ' template.
                        Case UCase("DBTS")
                        Case Else
                            ' Every column not listed above is copied from the template item.
                            oDr(oDc.ColumnName) = dtDefeito.Rows(0)(oDc.ColumnName)
                    End Select
                Next
                ' The table held no rows before this one, so GravarArtigo receives just the new
                ' article.
                oDt.Rows.Add(oDr)
                'Append
                oDados.GravarArtigo(oDt, oReg.GetValue("Artigo").ToString)
            Else 'Artigo Existe
                'Nome
                If Not IsDBNull(oReg.GetValue("Descr")) AndAlso oReg.GetValue("Descr") > "" Then
                    ' Reached only when Descr is neither DBNull nor empty. AndAlso stops the
                    ' string comparison from running on a DBNull cell.
                    oDt.Rows(0)("Nome") = oReg.GetValue("Descr").ToString
                    lArtigo = True
                End If
                'Grupo
                If Not IsDBNull(oReg.GetValue("Grupo")) AndAlso oReg.GetValue("Grupo") > "" Then
                    oDt.Rows(0)("Grupo") = oReg.GetValue("Grupo").ToString
                    lArtigo = True
                End If
                'Familia
                If Not IsDBNull(oReg.GetValue("Familia")) AndAlso oReg.GetValue("Familia") > "" Then
                    oDt.Rows(0)("Familia") = oReg.GetValue("Familia").ToString
                    lArtigo = True
                End If
                'PVP
                If IsDBNull(oReg.GetValue("PVPsIVA")) Or oReg.GetValue("PVPsIVA").ToString = "" Then
                Else
                    ' A DBNull or blank price reaches the empty Then branch and keeps the stored
                    ' price. Only a filled cell gets here.
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPsIVA").ToString
                    lArtigo = True
                End If
                'Unidades
                If Not IsDBNull(oReg.GetValue("Unidade")) AndAlso oReg.GetValue("Unidade") > "" Then
                    ' The four unit columns change together or not at all, so they stay equal to
                    ' one another after an update.
                    oDt.Rows(0)("UnidadeV") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnBase") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnCmp") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnVnd") = oReg.GetValue("Unidade").ToString
                    lArtigo = True
                End If
                'Codigo Barras
                If Not IsDBNull(oReg.GetValue("Barras")) AndAlso oReg.GetValue("Barras") > "" Then
                    ' This changes only the article's own barcode column. The separate barcode
                    ' table is handled after the article is saved.
                    oDt.Rows(0)("CodBarra") = oReg.GetValue("Barras").ToString
                    lArtigo = True
                End If
                ' The update is written only when at least one field was taken from the grid.
                If lArtigo Then
                    'Update
                    oDados.UpdateArtigo_MibeVel(oDt, oReg.GetValue("Artigo").ToString)
                End If
            End If

            ' Barcode registration runs for new and existing items alike, after the item itself
            ' has been saved.
            If Not IsDBNull(oReg.GetValue("Barras")) AndAlso oReg.GetValue("Barras") > "" Then
                'Ler Codigos de Barras
                oDt = oDados.LerCodBarras(oReg.GetValue("Artigo").ToString, oReg.GetValue("Barras").ToString)
                ' A barcode already linked to this item is not added again.
                If oDt.Rows.Count = 0 Then
                    'Novo Codigo Barra
                    oDr = oDt.NewRow()
                    ' Codigo, Artigo and Unid take the cell objects as the grid holds them,
                    ' without ToString.
                    oDr("Codigo") = oReg.GetValue("Barras")
                    oDr("Artigo") = oReg.GetValue("Artigo")
                    oDr("Imprime") = -1
                    oDr("Qtd") = 1
                    oDr("Agrupa") = 0
                    oDr("Unid") = oReg.GetValue("Unidade")
                    oDr("Tipo") = 3
                    'Por o Outros Codigos de Barras a nao impirmir
                    oDados.LimpaAtiva(oReg.GetValue("Artigo").ToString)
                    ' The lookup returned no rows, so the table passed to GravarCodBarras holds
                    ' only this new barcode.
                    oDt.Rows.Add(oDr)
                    'Apend Codigos de Barras
                    oDados.GravarCodBarras(oDt, oReg.GetValue("Artigo").ToString, oReg.GetValue("Barras"))
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets both sale prices of articles that already exist, for rows whose Existe cell is 0. No
    ''' default article, numbering or insert is involved, so a code not found in the database is
    ''' passed over. Cells are assigned as the grid holds them, without the empty-to-0 handling that
    ''' new articles get elsewhere.
    ''' </summary>
    Public Sub Grava_Torlelor()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        ' Short counters cap the grid at 32,768 records.
        Dim imax As Short
        Dim i As Short

        ' With an empty grid imax is -1, so the loop body never runs.
        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            oReg = Me.Grid.Table.Records(i)

            ' Only rows marked Existe = 0 are processed. Items not found in the database are
            ' skipped, never created.
            If oReg.GetValue("Existe") = 0 Then

                ' Unlike the Existe test, this lookup is keyed on the ToString of the Artigo cell.
                oDt = oDados.LerArtigo(oReg.GetValue("Artigo").ToString)
                'todo que exista ok
                If oDt.Rows.Count > 0 Then
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPSIVA")
                    oDt.Rows(0)("PVPCIVA") = oReg.GetValue("PVPCIVA")
                    ' The write follows every found article, whether or not the grid values differ
                    ' from the stored ones.
                    oDados.UpdateArtigo_Torlelor(oDt, oReg.GetValue("Artigo").ToString)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Same loop and Existe = 0 filter as Grava_Torlelor, with only the price without VAT taken
    ''' from the grid. Articles that are not found are never created.
    ''' </summary>
    Public Sub Grava_JalveLia()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim imax As Short
        Dim i As Short

        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            oReg = Me.Grid.Table.Records(i)

            ' Rows with any other Existe value are skipped before any database read.
            If oReg.GetValue("Existe") = 0 Then

                oDt = oDados.LerArtigo(oReg.GetValue("Artigo").ToString)
                'todo que exista ok
                If oDt.Rows.Count > 0 Then
                    ' This layout updates only the price without VAT. The Torlelor layout sets
                    ' both prices.
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPsIVA")
                    ' Called for every matching article, even when the price cell equals the
                    ' stored price.
                    oDados.UpdateArtigo_JalveLia(oDt, oReg.GetValue("Artigo").ToString)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Writes the rows without error: a new article from the default article, or the grid's values
    ''' in the article found; then price lines 2 and 3, the purchase aid, the barcode and CL05/CL06.
    ''' An empty cell gives 0 or "" in a new article and keeps the stored value in an existing one.
    ''' </summary>
    Public Sub Grava_ABA()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim oDr As DataRow
        Dim oDc As DataColumn
        Dim i As Long
        Dim imax As Long
        ' Price line number. It takes only the values 2 and 3 in the price-line loop.
        Dim iLinha As Int16
        ' Guards the purchase-aid write and then the custom-field write. It is reset before each
        ' of them.
        Dim Gravar As Boolean = False
        Dim dtDefeito As System.Data.DataTable
        ' Set when any article field comes from the grid. It decides whether UpdateArtigo_ABA
        ' runs.
        Dim lArtigo As Boolean = False
        Dim Numero As Long

        'Obter o Artigo de Defeito
        dtDefeito = oDados.LerArtigo(sArtDef)
        If dtDefeito.Rows.Count = 0 Then
            MsgBox("O Artigo de Defeito não existe!", MsgBoxStyle.Critical, sNomeAplicacao)
            Exit Sub
        End If

        ' As in the other layouts, the first new article gets this value plus one. For a return of
        ' 50 and two new rows, the articles get 51 and 52.
        Numero = ProximoNumero()

        'Ciclo por todas as linhas do Grid
        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            lArtigo = False
            oReg = Me.Grid.Table.Records(i)
            ' Unlike Grava_MibeVel, this layout skips rows whose Existe cell is not 0, and it keys
            ' everything on the Codigo cell.
            If oReg.GetValue("Existe") = 0 Then
                oDt = oDados.LerArtigo(oReg.GetValue("Codigo").ToString)
                If oDt.Rows.Count = 0 Then
                    'Novo Artigo Ficha
                    oDr = oDt.NewRow()
                    ' Only new articles use a number. Rows that update an existing article leave
                    ' Numero unchanged.
                    Numero = Numero + 1
                    For Each oDc In dtDefeito.Columns
                        Select Case oDc.ColumnName
                            Case UCase("Codigo") : oDr("Codigo") = oReg.GetValue("Codigo").ToString
                            Case UCase("Numero") : oDr("Numero") = Numero
                            Case UCase("CodBarra") : oDr("CodBarra") = oReg.GetValue("Barras").ToString
                            Case UCase("Nome") : oDr("Nome") = oReg.GetValue("Nome").ToString
                            Case UCase("Abrev") : oDr("Abrev") = oReg.GetValue("Abrev").ToString
                            ' Blank numeric cells become 0 on insert, here and in every column
                            ' below that uses the same If form. Text columns take the blank string
                            ' as it is.
                            Case UCase("IVA") : If oReg.GetValue("IVA").ToString = "" Then oDr("IVA") = 0 Else oDr("IVA") = oReg.GetValue("IVA").ToString
                            Case UCase("Observ") : oDr("Observ") = oReg.GetValue("Observ").ToString
                            Case UCase("BlNotas") : oDr("BlNotas") = oReg.GetValue("BlNotas").ToString
                            Case UCase("Grupo") : oDr("Grupo") = oReg.GetValue("Grupo").ToString
                            Case UCase("Familia") : oDr("Familia") = oReg.GetValue("Familia").ToString
                            Case UCase("SubFamil") : oDr("SubFamil") = oReg.GetValue("SubFamil").ToString
                            Case UCase("CtrStock") : If oReg.GetValue("CtrStock").ToString = "" Then oDr("CtrStock") = 0 Else oDr("CtrStock") = oReg.GetValue("CtrStock").ToString
                            ' The grid cell is named CodPautal while the column is CodPauta. The
                            ' update branch uses the same pairing.
                            Case UCase("CodPauta") : oDr("CodPauta") = oReg.GetValue("CodPautal").ToString
                            Case UCase("Peso") : If oReg.GetValue("Peso").ToString = "" Then oDr("Peso") = 0 Else oDr("Peso") = oReg.GetValue("Peso").ToString
                            Case UCase("PesoLiq") : If oReg.GetValue("PesoLiq").ToString = "" Then oDr("PesoLiq") = 0 Else oDr("PesoLiq") = oReg.GetValue("PesoLiq").ToString
                            Case UCase("Fornec") : oDr("Fornec") = oReg.GetValue("Fornec").ToString
                            Case UCase("QtdMinEn") : If oReg.GetValue("QtdMinEn").ToString = "" Then oDr("QtdMinEn") = 0 Else oDr("QtdMinEn") = oReg.GetValue("QtdMinEn").ToString
                            Case UCase("PVPSIVA") : If oReg.GetValue("PVPsIVA").ToString = "" Then oDr("PVPSIVA") = 0 Else oDr("PVPSIVA") = oReg.GetValue("PVPsIVA").ToString
                            Case UCase("PCMPSIVA") : If oReg.GetValue("PCPsIVA").ToString = "" Then oDr("PCMPSIVA") = 0 Else oDr("PCMPSIVA") = oReg.GetValue("PCPsIVA").ToString
                            Case UCase("UnBase") : oDr("UnBase") = oReg.GetValue("UnBase").ToString
                            Case UCase("STMIN") : If oReg.GetValue("StkMin").ToString = "" Then oDr("STMIN") = 0 Else oDr("STMIN") = oReg.GetValue("StkMin").ToString
                            Case UCase("STMAX") : If oReg.GetValue("StkMax").ToString = "" Then oDr("STMAX") = 0 Else oDr("STMAX") = oReg.GetValue("StkMax").ToString
                            Case UCase("PontoEnc") : If oReg.GetValue("PontoEnc").ToString = "" Then oDr("PontoEnc") = 0 Else oDr("PontoEnc") = oReg.GetValue("PontoEnc").ToString
                            ' The cell name ArtSubs differs from the column ArtSubst. Keep both
                            ' branches using this same pair.
                            Case UCase("ArtSubst") : oDr("ArtSubst") = oReg.GetValue("ArtSubs").ToString
                            Case UCase("ArtAssoc") : oDr("ArtAssoc") = oReg.GetValue("ArtAssoc").ToString
                            Case UCase("Inactivo") : If oReg.GetValue("Inativo").ToString = "" Then oDr("Inactivo") = 0 Else oDr("Inactivo") = oReg.GetValue("Inativo").ToString
                            Case UCase("Desconto_Compra") : If oReg.GetValue("DescontoCompra").ToString = "" Then oDr("Desconto_Compra") = 0 Else oDr("Desconto_Compra") = oReg.GetValue("DescontoCompra").ToString
                            Case UCase("PVALSIVA") : If oReg.GetValue("PVP2").ToString = "" Then oDr("PVALSIVA") = 0 Else oDr("PVALSIVA") = oReg.GetValue("PVP2").ToString
                            Case UCase("PVP3_SEM_IVA") : If oReg.GetValue("PVP3").ToString = "" Then oDr("PVP3_SEM_IVA") = 0 Else oDr("PVP3_SEM_IVA") = oReg.GetValue("PVP3").ToString
                            Case UCase("PrzEntVn") : If oReg.GetValue("PrzEntVn").ToString = "" Then oDr("PrzEntVn") = 0 Else oDr("PrzEntVn") = oReg.GetValue("PrzEntVn").ToString
                            ' Continue For leaves DBTS unset rather than copying it from the
                            ' template.
                            Case UCase("DBTS") : Continue For
                            ' Every column without a case above takes its value from the default
                            ' article's single row.
                            Case Else : oDr(oDc.ColumnName) = dtDefeito.Rows(0)(oDc.ColumnName)
                        End Select
                    Next
                    ' The table was empty before this row, so the insert writes only the new
                    ' article.
                    oDt.Rows.Add(oDr)
                    'Append
                    oDados.GravarArtigo(oDt, oReg.GetValue("Codigo").ToString)
                Else 'Artigo Existe
                    ' Each field changes only when its cell compares greater than the empty
                    ' string, so blank cells keep the stored values. Here the string comparison is
                    ' the whole test.
                    If oReg.GetValue("Nome") > "" Then oDt.Rows(0).Item("Nome") = oReg.GetValue("Nome").ToString : lArtigo = True
                    If oReg.GetValue("Abrev") > "" Then oDt.Rows(0).Item("Abrev") = oReg.GetValue("Abrev").ToString : lArtigo = True
                    If oReg.GetValue("IVA") > "" Then oDt.Rows(0).Item("IVA") = oReg.GetValue("IVA").ToString : lArtigo = True
                    If oReg.GetValue("Observ") > "" Then oDt.Rows(0).Item("Observ") = oReg.GetValue("Observ").ToString : lArtigo = True
                    If oReg.GetValue("BlNotas") > "" Then oDt.Rows(0).Item("BlNotas") = oReg.GetValue("BlNotas").ToString : lArtigo = True
                    If oReg.GetValue("Grupo") > "" Then oDt.Rows(0).Item("Grupo") = oReg.GetValue("Grupo").ToString : lArtigo = True
                    If oReg.GetValue("Familia") > "" Then oDt.Rows(0).Item("Familia") = oReg.GetValue("Familia").ToString : lArtigo = True
                    If oReg.GetValue("SubFamil") > "" Then oDt.Rows(0).Item("SubFamil") = oReg.GetValue("SubFamil").ToString : lArtigo = True
                    If oReg.GetValue("CtrStock") > "" Then oDt.Rows(0).Item("CtrStock") = oReg.GetValue("CtrStock").ToString : lArtigo = True
                    If oReg.GetValue("CodPautal") > "" Then oDt.Rows(0).Item("CodPauta") = oReg.GetValue("CodPautal").ToString : lArtigo = True
                    If oReg.GetValue("Peso") > "" Then oDt.Rows(0).Item("Peso") = oReg.GetValue("Peso").ToString : lArtigo = True
                    If oReg.GetValue("PesoLiq") > "" Then oDt.Rows(0).Item("PesoLiq") = oReg.GetValue("PesoLiq").ToString : lArtigo = True
                    If oReg.GetValue("Fornec") > "" Then oDt.Rows(0).Item("Fornec") = oReg.GetValue("Fornec").ToString : lArtigo = True
                    If oReg.GetValue("QtdMinEn") > "" Then oDt.Rows(0).Item("QtdMinEn") = oReg.GetValue("QtdMinEn").ToString : lArtigo = True
                    If oReg.GetValue("PVPsIVA") > "" Then oDt.Rows(0).Item("PVPSIVA") = oReg.GetValue("PVPsIVA").ToString : lArtigo = True
                    If oReg.GetValue("PCPsIVA") > "" Then oDt.Rows(0).Item("PCMPSIVA") = oReg.GetValue("PCPsIVA").ToString : lArtigo = True
                    If oReg.GetValue("UnBase") > "" Then oDt.Rows(0).Item("UnBase") = oReg.GetValue("UnBase").ToString : lArtigo = True
                    If oReg.GetValue("StkMin") > "" Then oDt.Rows(0).Item("STMIN") = oReg.GetValue("StkMin").ToString : lArtigo = True
                    If oReg.GetValue("StkMax") > "" Then oDt.Rows(0).Item("STMAX") = oReg.GetValue("StkMax").ToString : lArtigo = True
                    If oReg.GetValue("PontoEnc") > "" Then oDt.Rows(0).Item("PontoEnc") = oReg.GetValue("PontoEnc").ToString : lArtigo = True
                    If oReg.GetValue("ArtSubs") > "" Then oDt.Rows(0).Item("ArtSubst") = oReg.GetValue("ArtSubs").ToString : lArtigo = True
                    If oReg.GetValue("ArtAssoc") > "" Then oDt.Rows(0).Item("ArtAssoc") = oReg.GetValue("ArtAssoc").ToString : lArtigo = True
                    If oReg.GetValue("Inativo") > "" Then oDt.Rows(0).Item("Inactivo") = oReg.GetValue("Inativo").ToString : lArtigo = True
                    If oReg.GetValue("DescontoCompra") > "" Then oDt.Rows(0).Item("Desconto_Compra") = oReg.GetValue("DescontoCompra").ToString : lArtigo = True
                    If oReg.GetValue("PVP2") > "" Then oDt.Rows(0).Item("PVALSIVA") = oReg.GetValue("PVP2").ToString : lArtigo = True
                    If oReg.GetValue("PVP3") > "" Then oDt.Rows(0).Item("PVP3_SEM_IVA") = oReg.GetValue("PVP3").ToString : lArtigo = True
                    If oReg.GetValue("PrzEntVn") > "" Then oDt.Rows(0).Item("PrzEntVn") = oReg.GetValue("PrzEntVn").ToString : lArtigo = True
                    ' Written only if at least one cell above was non-empty.
                    If lArtigo Then oDados.UpdateArtigo_ABA(oDt, oReg.GetValue("Codigo").ToString)
                End If

                'Linhas de Preços 2 e 3 (EUR)
                For iLinha = 2 To 3
                    If oReg.GetValue("PVP" & iLinha) > "" Then
                        oDt = oDados.LerLinhaPrecos(oReg.GetValue("Codigo").ToString, "EUR", iLinha)
                        If oDt.Rows.Count > 0 Then
                            oDt.Rows(0)("PVP") = oReg.GetValue("PVP" & iLinha).ToString
                            ' An existing price line gets the cell's text. The insert path below
                            ' converts the value with TransformaEmDecimal first.
                            oDados.UpdateLinhaPrecos_ABA(oDt, oReg.GetValue("Codigo").ToString, iLinha)
                        Else
                            oDr = oDt.NewRow()
                            ' PreparaRegistoPrecos receives the new row, the article code, the
                            ' line number and the converted price, and fills the row in place
                            ' before it is added.
                            PreparaRegistoPrecos(oDr, oReg.GetValue("Codigo").ToString, iLinha, TransformaEmDecimal(oReg.GetValue("PVP" & iLinha).ToString))
                            oDt.Rows.Add(oDr)
                            ' Unlike the update call, GravaLinhaPrecos_ABA takes only the table.
                            oDados.GravaLinhaPrecos_ABA(oDt)
                        End If
                    End If
                Next

                'Ajuda de Compra
                Gravar = False
                ' A purchase-aid record needs a supplier code. The article code comes from the
                ' Codigo cell already used above.
                If oReg.GetValue("Forneced") > "" Then
                    oDt = oDados.LerAjudaCompra(oReg.GetValue("Codigo").ToString, oReg.GetValue("Forneced"))
                    If oDt.Rows.Count = 0 Then
                        Gravar = True
                        oDr = oDt.NewRow()
                        oDr("Artigo") = oReg.GetValue("Codigo").ToString
                        oDr("Forneced") = oReg.GetValue("Forneced").ToString
                        oDr("RefArt") = oReg.GetValue("RefArt").ToString
                        ' Mid keeps at most the first 50 characters of the name. A 60-character
                        ' name is cut to 50, and a shorter one is copied whole.
                        oDr("Descr") = Mid(oReg.GetValue("Nome").ToString, 1, 50)
                        oDr("PrUltFor") = 0
                        oDr("EncUltCp") = 0
                        oDr("Desconto") = 0
                        oDr("Qtd") = 0
                        oDr("Doc") = ""
                        oDr("Moeda") = ""
                        ' On insert, the next price and discount go through TransformaEmDecimal.
                        ' On update, further down, the cell text is assigned directly.
                        oDr("Prprox") = TransformaEmDecimal(oReg.GetValue("PrProx").ToString)
                        oDr("DescProx") = TransformaEmDecimal(oReg.GetValue("DescProx").ToString)
                        oDr("CustAd1") = 0
                        oDr("CustAd2") = 0
                        oDr("CustAd3") = 0
                        oDr("CustAd4") = 0
                        oDr("CustAd5") = 0
                        oDr("PrazoEnt") = 0
                        oDr("EANART") = ""
                        oDt.Rows.Add(oDr)
                    Else
                        ' Costs, quantities and the description of an existing purchase-aid record
                        ' are left as stored. Only the reference, the next price and the discount
                        ' can change.
                        If oReg.GetValue("RefArt") > "" Then oDt.Rows(0).Item("RefArt") = oReg.GetValue("RefArt").ToString : Gravar = True
                        If oReg.GetValue("PrProx") > "" Then oDt.Rows(0).Item("Prprox") = oReg.GetValue("PrProx").ToString : Gravar = True
                        If oReg.GetValue("DescProx") > "" Then oDt.Rows(0).Item("DescProx") = oReg.GetValue("DescProx").ToString : Gravar = True
                    End If
                    ' Written only when the record is new or at least one of the three cells was
                    ' filled.
                    If Gravar Then oDados.GravarAjudaCompra(oDt, oReg.GetValue("Codigo").ToString, oReg.GetValue("Forneced"))
                End If

                'Codigo Barras
                If oReg.GetValue("Barras") > "" Then
                    ' The lookup uses the code pair, so one article can hold several barcodes and
                    ' only an unseen pair is added.
                    oDt = oDados.LerCodBarras(oReg.GetValue("Codigo").ToString, oReg.GetValue("Barras").ToString)
                    If oDt.Rows.Count = 0 Then
                        'Novo Codigo Barra
                        oDr = oDt.NewRow()
                        oDr("Codigo") = oReg.GetValue("Barras")
                        oDr("Artigo") = oReg.GetValue("Codigo")
                        oDr("Imprime") = -1
                        ' A blank QtdBarras cell gives a quantity of 1.
                        If oReg.GetValue("QtdBarras") > "" Then oDr("Qtd") = oReg.GetValue("QtdBarras") Else oDr("Qtd") = 1
                        oDr("Agrupa") = 0
                        ' This layout takes the barcode unit from the UnBarras cell, not from
                        ' UnBase.
                        oDr("Unid") = oReg.GetValue("UnBarras")
                        oDr("Tipo") = 3
                        'Por o Outros Codigos de Barras a nao impirmir
                        oDados.LimpaAtiva(oReg.GetValue("Codigo").ToString)
                        oDt.Rows.Add(oDr)
                        oDados.GravarCodBarras(oDt, oReg.GetValue("Codigo").ToString, oReg.GetValue("Barras"))
                    End If
                End If

                'Campos Livres CL05 e CL06
                Gravar = False
                ' Only Cl05 and Cl06 come from the grid in this layout.
                oDt = oDados.LerCamposLivres(oReg.GetValue("Codigo").ToString)
                If oDt.Rows.Count = 0 Then
                    Gravar = True
                    oDr = oDt.NewRow()
                    oDr("Codigo") = oReg.GetValue("Codigo").ToString
                    ' A new custom-field record starts with empty strings in every field except
                    ' Cl05 and Cl06, which take CLA05 and CLA06 even when those cells are blank.
                    oDr("Cl01") = ""
                    oDr("Cl02") = ""
                    oDr("Cl03") = ""
                    oDr("Cl04") = ""
                    oDr("Cl05") = oReg.GetValue("CLA05").ToString
                    oDr("Cl06") = oReg.GetValue("CLA06").ToString
                    oDr("Cl07") = ""
                    oDr("Cl08") = ""
                    oDr("Cl09") = ""
                    oDr("Cl10") = ""
                    oDt.Rows.Add(oDr)
                Else
                    ' An existing record keeps its stored Cl05 and Cl06 unless the matching cell
                    ' is non-empty. The other eight fields are never touched.
                    If oReg.GetValue("CLA05") > "" Then oDt.Rows(0).Item("Cl05") = oReg.GetValue("CLA05").ToString : Gravar = True
                    If oReg.GetValue("CLA06") > "" Then oDt.Rows(0).Item("Cl06") = oReg.GetValue("CLA06").ToString : Gravar = True
                End If
                ' The insert path always writes. The update path writes only if CLA05 or CLA06 had
                ' a value.
                If Gravar Then oDados.GravarCamposLivres(oDt, oReg.GetValue("Codigo").ToString)

            End If
        Next

    End Sub

End Class
