' Writes the imported grid rows back to stored articles through oDados. Each Grid record whose
' "Existe" value is 0 has its article read by code, and only articles that are found get written.
' Grava_Zenrilio copies group, family and subfamily onto the article, then creates or fills its
' free-field row (CL01 to CL10), then, when an exercise is given, creates or updates up to three
' accounting parameter rows. Grava_SOLSANO only copies the price column. Both need Grid to be
' loaded with the column names read here, and they write each row as it is reached rather than in
' one batch at the end.
Imports Syncfusion.Grouping

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

#Region "Grava Zenrilio e SOLSANO"


    ''' <summary>
    ''' Rows whose article is not returned by LerArtigo are skipped entirely, so no free fields or
    ''' accounting rows are created for them. The oDt variable is reused for three different tables
    ''' within one grid row.
    ''' </summary>
    Public Sub Grava_Zenrilio()
        Dim oLinha As Record
        Dim oDt As DataTable
        Dim Actualiza As Boolean = False
        Dim n As Short
        For n = 0 To Grid.Table.Records.Count - 1
            oLinha = Grid.Table.Records(n)

            If oLinha.GetValue("Existe") = 0 Then ' Se existe nao faz nada
                oDt = oDados.LerArtigo(oLinha.GetValue("Artigo").ToString)

                If oDt.Rows.Count > 0 Then
                    Actualiza = False
                    ' A blank or DBNull grid value clears the column to "" instead of keeping the
                    ' stored value. Since Actualiza is set True after each of the three
                    ' assignments, UpdateArtigo_Zenrilio always runs for a found article. The > ""
                    ' test is a string comparison, so any non-empty text counts as present.
                    If Not IsDBNull(oLinha.GetValue("Grupo")) AndAlso oLinha.GetValue("Grupo") > "" Then oDt.Rows(0).Item("Grupo") = oLinha.GetValue("Grupo").ToString Else oDt.Rows(0).Item("Grupo") = ""
                    Actualiza = True
                    If Not IsDBNull(oLinha.GetValue("Familia")) AndAlso oLinha.GetValue("Familia") > "" Then oDt.Rows(0).Item("Familia") = oLinha.GetValue("Familia").ToString Else oDt.Rows(0).Item("Familia") = ""
                    Actualiza = True
                    If Not IsDBNull(oLinha.GetValue("SubFamilia")) AndAlso oLinha.GetValue("SubFamilia") > "" Then oDt.Rows(0).Item("SubFamil") = oLinha.GetValue("SubFamilia").ToString Else oDt.Rows(0).Item("SubFamil") = ""
                    Actualiza = True
                    If Actualiza = True Then oDados.UpdateArtigo_Zenrilio(oDt, oLinha.GetValue("Artigo").ToString)

                    ' From here oDt holds the free-field row for the article, not the article row
                    ' read above.
                    oDt = oDados.LerCamposLivres(oLinha.GetValue("Artigo").ToString)
                    ' When the article has no free-field row yet, a new one is built with all ten
                    ' values converted to strings, blank ones included, and Actualiza is already
                    ' True so it is saved.
                    If oDt.Rows.Count = 0 Then
                        Actualiza = True
                        Dim _Linha As DataRow = oDt.NewRow
                        _Linha("Codigo") = oLinha.GetValue("Artigo").ToString
                        _Linha("Cl01") = oLinha.GetValue("CL01").ToString
                        _Linha("Cl02") = oLinha.GetValue("CL02").ToString
                        _Linha("Cl03") = oLinha.GetValue("CL03").ToString
                        _Linha("Cl04") = oLinha.GetValue("CL04").ToString
                        _Linha("Cl05") = oLinha.GetValue("CL05").ToString
                        _Linha("Cl06") = oLinha.GetValue("CL06").ToString
                        _Linha("Cl07") = oLinha.GetValue("CL07").ToString
                        _Linha("Cl08") = oLinha.GetValue("CL08").ToString
                        _Linha("Cl09") = oLinha.GetValue("CL09").ToString
                        _Linha("Cl10") = oLinha.GetValue("CL10").ToString
                        oDt.Rows.Add(_Linha)
                    Else
                        ' For an existing free-field row, only non-blank grid cells overwrite
                        ' stored values and blank cells leave them untouched, unlike the group
                        ' fields above, which are cleared. For example, if only CL03 holds "X",
                        ' just Cl03 changes and one True is enough to trigger the save.
                        Actualiza = False
                        If Not IsDBNull(oLinha.GetValue("CL01")) AndAlso oLinha.GetValue("CL01") > "" Then oDt.Rows(0).Item("Cl01") = oLinha.GetValue("CL01").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL02")) AndAlso oLinha.GetValue("CL02") > "" Then oDt.Rows(0).Item("CL02") = oLinha.GetValue("CL02").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL03")) AndAlso oLinha.GetValue("CL03") > "" Then oDt.Rows(0).Item("CL03") = oLinha.GetValue("CL03").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL04")) AndAlso oLinha.GetValue("CL04") > "" Then oDt.Rows(0).Item("CL04") = oLinha.GetValue("CL04").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL05")) AndAlso oLinha.GetValue("CL05") > "" Then oDt.Rows(0).Item("CL05") = oLinha.GetValue("CL05").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL06")) AndAlso oLinha.GetValue("CL06") > "" Then oDt.Rows(0).Item("CL06") = oLinha.GetValue("CL06").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL07")) AndAlso oLinha.GetValue("CL07") > "" Then oDt.Rows(0).Item("CL07") = oLinha.GetValue("CL07").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL08")) AndAlso oLinha.GetValue("CL08") > "" Then oDt.Rows(0).Item("CL08") = oLinha.GetValue("CL08").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("Cl09")) AndAlso oLinha.GetValue("CL09") > "" Then oDt.Rows(0).Item("CL09") = oLinha.GetValue("CL09").ToString : Actualiza = True
                        If Not IsDBNull(oLinha.GetValue("CL10")) AndAlso oLinha.GetValue("CL10") > "" Then oDt.Rows(0).Item("CL10") = oLinha.GetValue("CL10").ToString : Actualiza = True
                    End If

                    ' The article value is passed as read from the grid, without ToString, unlike
                    ' the read calls.
                    If Actualiza = True Then oDados.GravarCamposLivres(oDt, oLinha.GetValue("Artigo"))
                    ' Accounting rows are written only when an exercise is given. Each of the
                    ' three accounts is then handled on its own, so a blank account cell leaves
                    ' that parameter row unchanged.
                    If Not IsDBNull(oLinha.GetValue("Exercicio")) AndAlso oLinha.GetValue("Exercicio") > "" Then
                        If Not IsDBNull(oLinha.GetValue("ContaInv")) AndAlso oLinha.GetValue("ContaInv") > "" Then
                            ' The row is keyed by article, exercise (converted by
                            ' TransformaEmInteiro), field 34 and entity 8. The same four values go
                            ' to GravarParamCTB below, so the read and the write address the same
                            ' row.
                            oDt = oDados.LerParamCTB(oLinha.GetValue("Artigo").ToString, TransformaEmInteiro(oLinha.GetValue("Exercicio")), 34, 8)
                            ' A missing row is created with Chave2 and Chave3 empty and the key
                            ' values repeated in its columns. Otherwise only Conta is replaced on
                            ' the first row returned.
                            If oDt.Rows.Count = 0 Then
                                Dim _Linha As DataRow = oDt.NewRow
                                _Linha("Entidade") = 8
                                _Linha("Chave1") = oLinha.GetValue("Artigo").ToString
                                _Linha("Chave2") = ""
                                _Linha("Chave3") = ""
                                _Linha("Exercicio") = TransformaEmInteiro(oLinha.GetValue("Exercicio"))
                                _Linha("Campo") = 34
                                _Linha("Conta") = oLinha.GetValue("ContaInv")
                                oDt.Rows.Add(_Linha)
                            Else
                                oDt.Rows(0).Item("Conta") = oLinha.GetValue("ContaInv").ToString
                            End If
                            oDados.GravarParamCTB(oDt, oLinha.GetValue("Artigo"), TransformaEmInteiro(oLinha.GetValue("Exercicio")), 34, 8)
                        End If
                        ' Same read-create-or-update-write sequence as above, with field 62 and
                        ' the ContaVendas cell.
                        If Not IsDBNull(oLinha.GetValue("ContaVendas")) AndAlso oLinha.GetValue("ContaVendas") > "" Then
                            oDt = oDados.LerParamCTB(oLinha.GetValue("Artigo").ToString, TransformaEmInteiro(oLinha.GetValue("Exercicio")), 62, 8)
                            If oDt.Rows.Count = 0 Then
                                Dim _Linha As DataRow = oDt.NewRow
                                _Linha("Entidade") = 8
                                _Linha("Chave1") = oLinha.GetValue("Artigo").ToString
                                _Linha("Chave2") = ""
                                _Linha("Chave3") = ""
                                _Linha("Exercicio") = TransformaEmInteiro(oLinha.GetValue("Exercicio"))
                                _Linha("Campo") = 62
                                _Linha("Conta") = oLinha.GetValue("ContaVendas")
                                oDt.Rows.Add(_Linha)
                            Else
                                oDt.Rows(0).Item("Conta") = oLinha.GetValue("ContaVendas").ToString
                            End If
                            oDados.GravarParamCTB(oDt, oLinha.GetValue("Artigo"), TransformaEmInteiro(oLinha.GetValue("Exercicio")), 62, 8)
                        End If
                        ' Same sequence again, with field 63 and the ContaCompras cell.
                        If Not IsDBNull(oLinha.GetValue("ContaCompras")) AndAlso oLinha.GetValue("ContaCompras") > "" Then
                            oDt = oDados.LerParamCTB(oLinha.GetValue("Artigo").ToString, TransformaEmInteiro(oLinha.GetValue("Exercicio")), 63, 8)
                            If oDt.Rows.Count = 0 Then
                                Dim _Linha As DataRow = oDt.NewRow
                                _Linha("Entidade") = 8
                                _Linha("Chave1") = oLinha.GetValue("Artigo").ToString
                                _Linha("Chave2") = ""
                                _Linha("Chave3") = ""
                                _Linha("Exercicio") = TransformaEmInteiro(oLinha.GetValue("Exercicio"))
                                _Linha("Campo") = 63
                                _Linha("Conta") = oLinha.GetValue("ContaCompras")
                                oDt.Rows.Add(_Linha)
                            Else
                                oDt.Rows(0).Item("Conta") = oLinha.GetValue("ContaCompras").ToString
                            End If
                            oDados.GravarParamCTB(oDt, oLinha.GetValue("Artigo"), TransformaEmInteiro(oLinha.GetValue("Exercicio")), 63, 8)
                        End If
                    End If

                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' For each grid record whose "Existe" value is 0 and whose article is found, copies the
    ''' PVPsIVA grid value onto the article's PVPSIVA column and saves it with UpdateArtigo_SOLSANO.
    ''' </summary>
    Public Sub Grava_SOLSANO()
        Dim oLinha As Record
        Dim oDt As DataTable
        Dim n As Short

        ' The counter is a Short, with the same 32,767-record limit as Grava_Zenrilio.
        For n = 0 To Grid.Table.Records.Count - 1
            oLinha = Grid.Table.Records(n)

            If oLinha.GetValue("Existe") = 0 Then ' Se existe nao faz nada
                oDt = oDados.LerArtigo(oLinha.GetValue("Artigo").ToString)
                If oDt.Rows.Count > 0 Then
                    ' The value is assigned as-is with no blank or DBNull check, so an empty grid
                    ' cell is written over the stored price, unlike the guarded fields in
                    ' Grava_Zenrilio.
                    oDt.Rows(0).Item("PVPSIVA") = oLinha.GetValue("PVPsIVA")
                    oDados.UpdateArtigo_SOLSANO(oDt, oLinha.GetValue("Artigo").ToString)
                End If

            End If
        Next

    End Sub

#End Region

End Class
