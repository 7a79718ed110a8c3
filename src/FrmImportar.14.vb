Imports Syncfusion.Windows.Forms.Grid.Grouping


Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form


    Public Sub Grava_MibeVel()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim oDr As DataRow
        Dim oDc As DataColumn
        Dim i As Long
        Dim imax As Long
        Dim lExiste As Boolean = True
        Dim dtDefeito As System.Data.DataTable
        Dim lArtigo As Boolean = False
        Dim Numero As Long

        'Obter o Artigo de Defeito 
        dtDefeito = oDados.LerArtigo(sArtDef)
        ' Stops before any row is written, because every new item copies its other fields from
        ' this template row.
        If dtDefeito.Rows.Count = 0 Then
            MsgBox("O Artigo de Defeito não existe!", MsgBoxStyle.Critical, "Importar Artigos Precos")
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
                            oDr("CodBarra") = oReg.GetValue("Barras").ToString
                        Case UCase("Nome")
                            oDr("Nome") = oReg.GetValue("Descr").ToString
                        Case UCase("Grupo")
                            oDr("Grupo") = oReg.GetValue("Grupo").ToString
                        Case UCase("Familia")
                            oDr("Familia") = oReg.GetValue("Familia").ToString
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
                oDt.Rows.Add(oDr)
                'Append
                oDados.GravarArtigo(oDt, oReg.GetValue("Artigo").ToString)
            Else 'Artigo Existe
                'Nome
                If Not IsDBNull(oReg.GetValue("Descr")) And oReg.GetValue("Descr") > "" Then
                    oDt.Rows(0)("Nome") = oReg.GetValue("Descr").ToString
                    lArtigo = True
                End If
                'Grupo
                If Not IsDBNull(oReg.GetValue("Grupo")) And oReg.GetValue("Grupo") > "" Then
                    oDt.Rows(0)("Grupo") = oReg.GetValue("Grupo").ToString
                    lArtigo = True
                End If
                'Familia
                If Not IsDBNull(oReg.GetValue("Familia")) And oReg.GetValue("Familia") > "" Then
                    oDt.Rows(0)("Familia") = oReg.GetValue("Familia").ToString
                    lArtigo = True
                End If
                'PVP
                If IsDBNull(oReg.GetValue("PVPsIVA")) Or oReg.GetValue("PVPsIVA").ToString = "" Then
                Else
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPsIVA").ToString
                    lArtigo = True
                End If
                'Unidades
                If Not IsDBNull(oReg.GetValue("Unidade")) And oReg.GetValue("Unidade") > "" Then
                    oDt.Rows(0)("UnidadeV") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnBase") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnCmp") = oReg.GetValue("Unidade").ToString
                    oDt.Rows(0)("UnVnd") = oReg.GetValue("Unidade").ToString
                    lArtigo = True
                End If
                'Codigo Barras
                If Not IsDBNull(oReg.GetValue("Barras")) And oReg.GetValue("Barras") > "" Then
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
            If Not IsDBNull(oReg.GetValue("Barras")) And oReg.GetValue("Barras") > "" Then
                'Ler Codigos de Barras
                oDt = oDados.LerCodBarras(oReg.GetValue("Artigo").ToString, oReg.GetValue("Barras").ToString)
                ' A barcode already linked to this item is not added again.
                If oDt.Rows.Count = 0 Then
                    'Novo Codigo Barra
                    oDr = oDt.NewRow()
                    oDr("Codigo") = oReg.GetValue("Barras")
                    oDr("Artigo") = oReg.GetValue("Artigo")
                    oDr("Imprime") = -1
                    oDr("Qtd") = 1
                    oDr("Agrupa") = 0
                    oDr("Unid") = oReg.GetValue("Unidade")
                    oDr("Tipo") = 3
                    'Por o Outros Codigos de Barras a nao impirmir
                    oDados.LimpaAtiva(oReg.GetValue("Artigo").ToString)
                    oDt.Rows.Add(oDr)
                    'Apend Codigos de Barras
                    oDados.GravarCodBarras(oDt, oReg.GetValue("Artigo").ToString, oReg.GetValue("Barras"))
                End If
            End If

        Next

    End Sub

    Public Sub Grava_Torlelor()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        ' Short counters cap the grid at 32,768 records.
        Dim imax As Short
        Dim i As Short

        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            oReg = Me.Grid.Table.Records(i)

            ' Only rows marked Existe = 0 are processed. Items not found in the database are
            ' skipped, never created.
            If oReg.GetValue("Existe") = 0 Then

                oDt = oDados.LerArtigo(oReg.GetValue("Artigo").ToString)
                'todo que exista ok
                If oDt.Rows.Count > 0 Then
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPSIVA")
                    oDt.Rows(0)("PVPCIVA") = oReg.GetValue("PVPCIVA")
                    oDados.UpdateArtigo_Torlelor(oDt, oReg.GetValue("Artigo").ToString)
                End If

            End If

        Next

    End Sub

    Public Sub Grava_JalveLia()

        Dim oReg As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim imax As Short
        Dim i As Short

        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            oReg = Me.Grid.Table.Records(i)

            If oReg.GetValue("Existe") = 0 Then

                oDt = oDados.LerArtigo(oReg.GetValue("Artigo").ToString)
                'todo que exista ok
                If oDt.Rows.Count > 0 Then
                    ' This layout updates only the price without VAT. The Torlelor layout sets
                    ' both prices.
                    oDt.Rows(0)("PVPSIVA") = oReg.GetValue("PVPsIVA")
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
        Dim oDt, dtDefeito As DataTable
        Dim oDr As DataRow
        Dim i, imax, Numero As Long
        Dim sArtigo, p() As String
        Dim ss, bNovo As Boolean
        ' Artigos column = grid column; the first list holds text, the second numbers.
        Dim Textos() As String = {"Nome=Nome", "Abrev=Abrev", "Observ=Observ", "BlNotas=BlNotas", "Grupo=Grupo", "Familia=Familia", "SubFamil=SubFamil", "CodPauta=CodPautal", "Fornec=Fornec", "UnBase=UnBase", "ArtSubst=ArtSubs", "ArtAssoc=ArtAssoc"}
        Dim Numeros() As String = {"IVA=IVA", "CtrStock=CtrStock", "Peso=Peso", "PesoLiq=PesoLiq", "QtdMinEn=QtdMinEn", "PVPSIVA=PVPsIVA", "PCMPSIVA=PCPsIVA", "STMIN=StkMin", "STMAX=StkMax", "PontoEnc=PontoEnc", "Inactivo=Inativo", "Desconto_Compra=DescontoCompra", "PVALSIVA=PVP2", "PVP3_SEM_IVA=PVP3", "PrzEntVn=PrzEntVn"}

        dtDefeito = oDados.LerArtigo(sArtDef)
        If dtDefeito.Rows.Count = 0 Then
            MsgBox("O Artigo de Defeito não existe!", MsgBoxStyle.Critical, "Importar Artigos Precos")
            Exit Sub
        End If
        Numero = ProximoNumero()

        imax = Me.Grid.Table.Records.Count - 1
        For i = 0 To imax
            oReg = Me.Grid.Table.Records(i)
            If oReg.GetValue("Existe") = 0 Then
                sArtigo = oReg.GetValue("Codigo").ToString
                oDt = oDados.LerArtigo(sArtigo)
                bNovo = oDt.Rows.Count = 0
                If bNovo Then
                    oDr = oDt.NewRow()
                    Numero = Numero + 1
                    For Each oDc As DataColumn In dtDefeito.Columns
                        Select Case oDc.ColumnName
                            Case UCase("Codigo") : oDr("Codigo") = sArtigo
                            Case UCase("Numero") : oDr("Numero") = Numero
                            Case UCase("DBTS")
                            Case Else : oDr(oDc.ColumnName) = dtDefeito.Rows(0)(oDc.ColumnName)
                        End Select
                    Next
                Else
                    oDr = oDt.Rows(0)
                End If
                For Each sPar As String In Textos
                    p = Split(sPar, "=")
                    If bNovo Or oReg.GetValue(p(1)).ToString > "" Then oDr(p(0)) = oReg.GetValue(p(1)).ToString
                Next
                For Each sPar As String In Numeros
                    p = Split(sPar, "=")
                    If oReg.GetValue(p(1)).ToString > "" Then oDr(p(0)) = oReg.GetValue(p(1)).ToString Else If bNovo Then oDr(p(0)) = 0
                Next
                If bNovo Then
                    oDt.Rows.Add(oDr)
                    oDados.GravarArtigo(oDt, sArtigo)
                Else
                    oDados.UpdateArtigo_ABA(oDt, sArtigo)
                End If

                'Linhas de Preços 2 e 3 (EUR)
                For Each iLinha As Int16 In New Int16() {2, 3}
                    If oReg.GetValue("PVP" & iLinha).ToString > "" Then
                        oDt = oDados.LerLinhaPrecos(sArtigo, "EUR", iLinha)
                        If oDt.Rows.Count > 0 Then
                            oDt.Rows(0)("PVP") = oReg.GetValue("PVP" & iLinha).ToString
                            oDados.UpdateLinhaPrecos_ABA(oDt, sArtigo, iLinha)
                        Else
                            oDr = oDt.NewRow()
                            PreparaRegistoPrecos(oDr, sArtigo, iLinha, TransformaEmDecimal(oReg.GetValue("PVP" & iLinha).ToString))
                            oDt.Rows.Add(oDr)
                            oDados.GravaLinhaPrecos_ABA(oDt)
                        End If
                    End If
                Next

                'Ajuda de Compra
                If oReg.GetValue("Forneced") > "" Then
                    ss = False
                    oDt = oDados.LerAjudaCompra(sArtigo, oReg.GetValue("Forneced"))
                    If oDt.Rows.Count = 0 Then
                        ss = True
                        oDr = oDt.NewRow()
                        oDr("Artigo") = sArtigo
                        oDr("Forneced") = oReg.GetValue("Forneced").ToString
                        oDr("RefArt") = oReg.GetValue("RefArt").ToString
                        oDr("Descr") = Mid(oReg.GetValue("Nome").ToString, 1, 50)
                        oDr("PrUltFor") = 0
                        oDr("EncUltCp") = 0
                        oDr("Desconto") = 0
                        oDr("Qtd") = 0
                        oDr("Doc") = ""
                        oDr("Moeda") = ""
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
                        If oReg.GetValue("RefArt") > "" Then oDt.Rows(0).Item("RefArt") = oReg.GetValue("RefArt").ToString : ss = True
                        If oReg.GetValue("PrProx") > "" Then oDt.Rows(0).Item("Prprox") = oReg.GetValue("PrProx").ToString : ss = True
                        If oReg.GetValue("DescProx") > "" Then oDt.Rows(0).Item("DescProx") = oReg.GetValue("DescProx").ToString : ss = True
                    End If
                    If ss Then oDados.GravarAjudaCompra(oDt, sArtigo, oReg.GetValue("Forneced"))
                End If

                'Codigo Barras
                If oReg.GetValue("Barras") > "" Then
                    oDt = oDados.LerCodBarras(sArtigo, oReg.GetValue("Barras").ToString)
                    If oDt.Rows.Count = 0 Then
                        oDr = oDt.NewRow()
                        oDr("Codigo") = oReg.GetValue("Barras")
                        oDr("Artigo") = sArtigo
                        oDr("Imprime") = -1
                        If oReg.GetValue("QtdBarras") > "" Then oDr("Qtd") = oReg.GetValue("QtdBarras") Else oDr("Qtd") = 1
                        oDr("Agrupa") = 0
                        oDr("Unid") = oReg.GetValue("UnBarras")
                        oDr("Tipo") = 3
                        oDados.LimpaAtiva(sArtigo)
                        oDt.Rows.Add(oDr)
                        oDados.GravarCodBarras(oDt, sArtigo, oReg.GetValue("Barras"))
                    End If
                End If

                'Campos Livres CL05 e CL06
                ss = False
                oDt = oDados.LerCamposLivres(sArtigo)
                If oDt.Rows.Count = 0 Then
                    ss = True
                    oDr = oDt.NewRow()
                    oDr("Codigo") = sArtigo
                    For Each sCl As String In {"Cl01", "Cl02", "Cl03", "Cl04", "Cl07", "Cl08", "Cl09", "Cl10"}
                        oDr(sCl) = ""
                    Next
                    oDr("Cl05") = oReg.GetValue("CLA05").ToString
                    oDr("Cl06") = oReg.GetValue("CLA06").ToString
                    oDt.Rows.Add(oDr)
                Else
                    If oReg.GetValue("CLA05") > "" Then oDt.Rows(0).Item("Cl05") = oReg.GetValue("CLA05").ToString : ss = True
                    If oReg.GetValue("CLA06") > "" Then oDt.Rows(0).Item("Cl06") = oReg.GetValue("CLA06").ToString : ss = True
                End If
                If ss Then oDados.GravarCamposLivres(oDt, sArtigo)

            End If
        Next

    End Sub

End Class
