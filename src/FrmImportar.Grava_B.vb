' Imports the rows shown in the form's Syncfusion grid into three kinds of record: articles,
' purchase-aid records per supplier, and free-field records. Each record is created when absent;
' otherwise only the fields the grid supplies are overwritten. Data flows from each grid record
' through an oDados read method into a DataTable, which is edited in memory and then passed to the
' matching oDados save method. New articles take their unmapped column values from the default
' article named by sArtDef and are numbered in sequence after the value returned by ProximoNumero.
' Each record kind has its own Gravar flag, so one save never triggers another.
Partial Public Class FrmImportar

    Inherits System.Windows.Forms.Form

#Region "Grava_Valritec"

    ''' <summary>
    ''' Processes every grid record in order, but exits before touching anything if the default
    ''' article cannot be read, because new articles need it as a template.
    ''' </summary>
    Public Sub Grava_Valritec()
        Dim oLinha As Syncfusion.Grouping.Record
        Dim oDt, oDtL As DataTable
        Dim i, iC As Long
        Dim Gravar As Boolean = False

        ' The single row in oDtL supplies both the column list and the fallback values for any
        ' column the grid does not map.
        oDtL = oDados.LerArtigo(sArtDef)
        If oDtL.Rows.Count = 0 Then
            MsgBox("O Artigo de Defeito não existe!", MsgBoxStyle.Critical, sNomeAplicacao)
            Exit Sub
        End If

        ' Read once before the loop and then incremented in memory, so numbers issued within one
        ' run are consecutive: if ProximoNumero returns 100, the first new article gets 101 and
        ' the second gets 102.
        Dim vNum As Long = ProximoNumero()

        ' With an empty grid, iC is -1 and the loop body never runs.
        iC = Grid.Table.Records.Count - 1
        For i = 0 To iC
            Gravar = False
            oLinha = Grid.Table.Records(i)
            oDt = oDados.LerArtigo(oLinha.GetValue("Artigo"))
            ' No stored article has this code, so a new row is built on oDt's schema; existing
            ' articles take the Else branch.
            If oDt.Rows.Count = 0 Then
                Dim oRow As DataRow = oDt.NewRow()
                vNum = vNum + 1
                Gravar = True


                ' Loops over the template's columns, not the grid's, so only columns that exist in
                ' the article table are filled; each name is matched against the uppercased labels
                ' below.
                For Each dc As DataColumn In oDtL.Columns
                    Select Case dc.ColumnName
                        Case UCase("Codigo") : oRow("Codigo") = oLinha.GetValue("Artigo").ToString
                        Case UCase("Numero") : oRow("Numero") = vNum
                        Case UCase("CodBarra") : oRow("CodBarra") = vNum
                        Case UCase("Nome") : oRow("Nome") = oLinha.GetValue("Descr").ToString
                        Case UCase("Fornec") : oRow("Fornec") = oLinha.GetValue("Fornec").ToString
                        Case UCase("Grupo") : oRow("Grupo") = oLinha.GetValue("Grupo").ToString
                        Case UCase("Familia") : oRow("Familia") = oLinha.GetValue("Fam").ToString
                        Case UCase("SubFamil") : oRow("SubFamil") = oLinha.GetValue("SubFam").ToString
                        ' An empty grid cell becomes 0, so these numeric and flag columns never
                        ' receive empty text; any other text is stored and converted by the
                        ' DataRow.
                        Case UCase("Inactivo") : If oLinha.GetValue("Inativo").ToString = "" Then oRow("Inactivo") = 0 Else oRow("Inactivo") = oLinha.GetValue("Inativo").ToString
                        Case UCase("UltPrCom") : If oLinha.GetValue("UltPCompra").ToString = "" Then oRow("UltPrCom") = 0 Else oRow("UltPrCom") = oLinha.GetValue("UltPCompra").ToString
                        Case UCase("PRSTND") : If oLinha.GetValue("PrStandard").ToString = "" Then oRow("PRSTND") = 0 Else oRow("PRSTND") = oLinha.GetValue("PrStandard").ToString
                        Case UCase("PVPSIVA") : If oLinha.GetValue("PVPsIVA").ToString = "" Then oRow("PVPSIVA") = 0 Else oRow("PVPSIVA") = oLinha.GetValue("PVPsIVA").ToString
                        Case UCase("PVPCIVA") : If oLinha.GetValue("PVPcIVA").ToString = "" Then oRow("PVPCIVA") = 0 Else oRow("PVPCIVA") = oLinha.GetValue("PVPcIVA").ToString
                        Case UCase("PCMPSIVA") : If oLinha.GetValue("PCPsIVA").ToString = "" Then oRow("PCMPSIVA") = 0 Else oRow("PCMPSIVA") = oLinha.GetValue("PCPsIVA").ToString
                        Case UCase("PCMPCIVA") : If oLinha.GetValue("PCPcIVA").ToString = "" Then oRow("PCMPCIVA") = 0 Else oRow("PCMPCIVA") = oLinha.GetValue("PCPcIVA").ToString
                        Case UCase("STMiN") : If oLinha.GetValue("StkMin").ToString = "" Then oRow("STMiN") = 0 Else oRow("STMiN") = oLinha.GetValue("StkMin").ToString
                        Case UCase("STMAX") : If oLinha.GetValue("StkMax").ToString = "" Then oRow("STMAX") = 0 Else oRow("STMAX") = oLinha.GetValue("StkMax").ToString
                        ' DBTS is neither copied from the template nor set, so the new row keeps
                        ' its default for that column.
                        Case UCase("DBTS") : Continue For

                        ' Any column without a mapping inherits the default article's value, so
                        ' the new record is complete.
                        Case Else : oRow(dc.ColumnName) = oDtL.Rows(0).Item(dc.ColumnName)
                    End Select
                Next

                oDt.Rows.Add(oRow)
                ' Each new article is saved immediately, keyed by the grid's article code.
                oDados.GravarArtigo(oDt, oLinha.GetValue("Artigo").ToString)
            Else
                ' For an existing article, text fields are overwritten only when the grid cell is
                ' neither DBNull nor empty, so blank cells keep the stored value.
                If Not IsDBNull(oLinha.GetValue("Descr")) AndAlso oLinha.GetValue("Descr") > "" Then oDt.Rows(0).Item("Nome") = oLinha.GetValue("Descr").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("Fornec")) AndAlso oLinha.GetValue("Fornec") > "" Then oDt.Rows(0).Item("Fornec") = oLinha.GetValue("Fornec").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("Grupo")) AndAlso oLinha.GetValue("Grupo") > "" Then oDt.Rows(0).Item("Grupo") = oLinha.GetValue("Grupo").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("Fam")) AndAlso oLinha.GetValue("Fam") > "" Then oDt.Rows(0).Item("Familia") = oLinha.GetValue("Fam").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("SubFam")) AndAlso oLinha.GetValue("SubFam") > "" Then oDt.Rows(0).Item("SubFamil") = oLinha.GetValue("SubFam").ToString : Gravar = True
                ' Inativo is tested only for a non-empty string, with no DBNull check.
                If oLinha.GetValue("Inativo").ToString > "" Then oDt.Rows(0).Item("Inactivo") = oLinha.GetValue("Inativo").ToString : Gravar = True
                ' Price and stock fields use a looser rule: any non-DBNull value overwrites the
                ' stored one, including an empty string.
                If Not IsDBNull(oLinha.GetValue("UltPCompra")) Then oDt.Rows(0).Item("UltPrCom") = oLinha.GetValue("UltPCompra").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("PrStandard")) Then oDt.Rows(0).Item("PRSTND") = oLinha.GetValue("PrStandard").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("PVPsIVA")) Then oDt.Rows(0).Item("PVPSIVA") = oLinha.GetValue("PVPsIVA").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("PVPcIVA")) Then oDt.Rows(0).Item("PVPCIVA") = oLinha.GetValue("PVPcIVA").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("PCPsIVA")) Then oDt.Rows(0).Item("PCMPSIVA") = oLinha.GetValue("PCPsIVA").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("PCPcIVA")) Then oDt.Rows(0).Item("PCMPCIVA") = oLinha.GetValue("PCPcIVA").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("StkMin")) Then oDt.Rows(0).Item("STMiN") = oLinha.GetValue("StkMin").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("StkMax")) Then oDt.Rows(0).Item("STMAX") = oLinha.GetValue("StkMax").ToString : Gravar = True

                ' Saved only if at least one field was assigned above.
                If Gravar Then oDados.UpdateArtigo_Valritec(oDt, oLinha.GetValue("Artigo").ToString)
            End If

            ' Reset so the purchase-aid save below depends only on its own changes.
            Gravar = False

            ' The purchase-aid record is keyed by article plus supplier, so it is handled only
            ' when both cells are non-empty.
            If oLinha.GetValue("Artigo") > "" And oLinha.GetValue("ACFornec") > "" Then
                oDt = oDados.LerAjudaCompra(oLinha.GetValue("Artigo"), oLinha.GetValue("ACFornec"))
                If oDt.Rows.Count = 0 Then
                    Gravar = True
                    ' A new purchase-aid row takes the grid's reference and description; every
                    ' price, discount, cost and lead-time column starts at 0, and the text columns
                    ' start as empty strings.
                    Dim oRow As DataRow = oDt.NewRow()
                    oRow("Artigo") = oLinha.GetValue("Artigo").ToString
                    oRow("Forneced") = oLinha.GetValue("ACFornec").ToString
                    oRow("RefArt") = oLinha.GetValue("ACRef").ToString
                    oRow("Descr") = oLinha.GetValue("ACDescr").ToString
                    oRow("PrUltFor") = 0
                    oRow("EncUltCp") = 0
                    oRow("Desconto") = 0
                    oRow("Qtd") = 0
                    oRow("Doc") = ""
                    oRow("Moeda") = ""
                    oRow("Prprox") = 0
                    oRow("DescProx") = 0
                    oRow("CustAd1") = 0
                    oRow("CustAd2") = 0
                    oRow("CustAd3") = 0
                    oRow("CustAd4") = 0
                    oRow("CustAd5") = 0
                    oRow("PrazoEnt") = 0
                    oRow("EANART") = ""
                    oDt.Rows.Add(oRow)
                Else
                    ' An existing purchase-aid row keeps its prices; only the reference and
                    ' description are replaced, and only by non-empty grid values.
                    If Not IsDBNull(oLinha.GetValue("ACRef")) AndAlso oLinha.GetValue("ACRef") > "" Then oDt.Rows(0).Item("RefArt") = oLinha.GetValue("ACRef").ToString : Gravar = True
                    If Not IsDBNull(oLinha.GetValue("ACDescr")) AndAlso oLinha.GetValue("ACDescr") > "" Then oDt.Rows(0).Item("Descr") = oLinha.GetValue("ACDescr").ToString : Gravar = True
                End If
                ' Saves a new row in every case, and an existing row only when something changed.
                If Gravar Then oDados.GravarAjudaCompra(oDt, oLinha.GetValue("Artigo"), oLinha.GetValue("ACFornec"))
            End If

            Gravar = False
            ' Free fields are read for every grid record, with no check on the article code.
            oDt = oDados.LerCamposLivres(oLinha.GetValue("Artigo"))
            If oDt.Rows.Count = 0 Then
                Gravar = True
                ' A new free-field row copies all ten CL cells as text, blank or not; the mapping
                ' is not in numeric order, since CLNPDM goes to Cl05 and CLAESCULAP to Cl06.
                Dim oRow As DataRow = oDt.NewRow()
                oRow("Codigo") = oLinha.GetValue("Artigo").ToString
                oRow("Cl01") = oLinha.GetValue("CLAssociado").ToString
                oRow("Cl02") = oLinha.GetValue("CLSubstituto").ToString
                oRow("Cl03") = oLinha.GetValue("CLUDI").ToString
                oRow("Cl04") = oLinha.GetValue("CLCDM").ToString
                oRow("Cl06") = oLinha.GetValue("CLAESCULAP").ToString
                oRow("Cl07") = oLinha.GetValue("CLNOPA").ToString
                oRow("Cl05") = oLinha.GetValue("CLNPDM").ToString
                oRow("Cl08") = oLinha.GetValue("CLDataCriar").ToString
                oRow("Cl09") = oLinha.GetValue("CLGarantia").ToString
                oRow("Cl10") = oLinha.GetValue("CLMarca").ToString
                oDt.Rows.Add(oRow)
            Else
                ' Existing free fields follow the same rule as the article text fields: only
                ' non-null, non-empty values overwrite.
                If Not IsDBNull(oLinha.GetValue("CLAssociado")) AndAlso oLinha.GetValue("CLAssociado") > "" Then oDt.Rows(0).Item("Cl01") = oLinha.GetValue("CLAssociado").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLSubstituto")) AndAlso oLinha.GetValue("CLSubstituto") > "" Then oDt.Rows(0).Item("Cl02") = oLinha.GetValue("CLSubstituto").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLUDI")) AndAlso oLinha.GetValue("CLUDI") > "" Then oDt.Rows(0).Item("Cl03") = oLinha.GetValue("CLUDI").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLCDM")) AndAlso oLinha.GetValue("CLCDM") > "" Then oDt.Rows(0).Item("Cl04") = oLinha.GetValue("CLCDM").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLAESCULAP")) AndAlso oLinha.GetValue("CLAESCULAP") > "" Then oDt.Rows(0).Item("Cl06") = oLinha.GetValue("CLAESCULAP").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLNOPA")) AndAlso oLinha.GetValue("CLNOPA") > "" Then oDt.Rows(0).Item("Cl07") = oLinha.GetValue("CLNOPA").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLNPDM")) AndAlso oLinha.GetValue("CLNPDM") > "" Then oDt.Rows(0).Item("Cl05") = oLinha.GetValue("CLNPDM").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLDataCriar")) AndAlso oLinha.GetValue("CLDataCriar") > "" Then oDt.Rows(0).Item("Cl08") = oLinha.GetValue("CLDataCriar").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLGarantia")) AndAlso oLinha.GetValue("CLGarantia") > "" Then oDt.Rows(0).Item("Cl09") = oLinha.GetValue("CLGarantia").ToString : Gravar = True
                If Not IsDBNull(oLinha.GetValue("CLMarca")) AndAlso oLinha.GetValue("CLMarca") > "" Then oDt.Rows(0).Item("Cl10") = oLinha.GetValue("CLMarca").ToString : Gravar = True
            End If

            ' Runs for a new row, or when any free field changed.
            If Gravar Then oDados.GravarCamposLivres(oDt, oLinha.GetValue("Artigo"))

        Next

    End Sub

#End Region

End Class
