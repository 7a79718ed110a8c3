' Turns the rows of the sheet in dtExcel into rows of myExcel, with one routine for each import
' layout: an article sheet, a sheet of grouping and classification codes, and a price sheet keyed
' by article reference. Each routine skips the first row of dtExcel and any row whose first column
' is null. It checks codes against oDados lookups, then copies values into named columns, trimmed,
' capped in length or with decimal commas. A failed check sets EXISTE to 1, fills Erro, puts a
' message in a text column and clears the shared bTudoOk flag. Each routine resets that flag to
' True when it starts, so the flag reflects only the last routine run.
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    Public Sub PreencheExcel_ABA()
        Dim dt As DataTable

        Dim MensagemErro As String = ""
        Dim Existe As String


        ' nCont counts rows from 0, so the test below drops only the first row of dtExcel and
        ' every later row is a candidate.
        Dim nCont As Long = -1
        ' Reset for this pass only. Any failed check in any row sets it to False and nothing sets
        ' it back, so one bad row marks the whole import.
        bTudoOk = True

        Dim LinhaNova As DataRow

        For Each row As DataRow In dtExcel.Rows
            nCont += 1
            If nCont > 0 Then

                ' A new row is created for every candidate, but it is only added to myExcel
                ' further down when column 0 has a value.
                LinhaNova = myExcel.NewRow

                If Not IsDBNull(row(0)) Then
                    ' Existe becomes 1 when any check fails, and the later checks still run.
                    ' MensagemErro therefore ends up with the message of the last failing check:
                    ' an unknown supplier plus an unknown group reports only the group.
                    Existe = 0
                    'verificar se já existe
                    '----------------------
                    If Len(Trim(row(0))) > 15 Then
                        ' A code longer than 15 characters after trimming is flagged here, yet it
                        ' is still stored in Codigo cut to its first 15 characters.
                        bTudoOk = False
                        Existe = 1
                        MensagemErro = "Artigo errado!"
                    End If

                    ' Columns 13 and 19 are supplier codes, checked only when filled. An empty
                    ' cell passes, and a lookup that returns no rows marks the error.
                    If row(13).ToString > "" Then
                        'ir buscar o Fornecedor
                        dt = oDados.LerFornecedor(row(13).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            MensagemErro = "Fornecedor não existente!"
                        End If
                    End If
                    If row(19).ToString > "" Then
                        dt = oDados.LerFornecedor(row(19).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            MensagemErro = "Fornecedor Ajuda Compra não existente!"
                        End If
                    End If

                    ' Group, family and subfamily are checked as a hierarchy. The family lookup
                    ' takes group and family, the subfamily lookup takes all three, and each level
                    ' is checked only when all the cells it needs are filled.
                    If row(6).ToString > "" Then
                        dt = oDados.LerGrupo(row(6).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            MensagemErro = "Grupo não existente!"
                        End If
                    End If

                    If row(6).ToString > "" Then
                        If row(7).ToString > "" Then
                            dt = oDados.LerFamilia(row(6).ToString, row(7).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                MensagemErro = "Grupo/Família não existente!"
                            End If
                        End If
                    End If

                    If row(6).ToString > "" Then
                        If row(7).ToString > "" And row(8).ToString > "" Then
                            dt = oDados.LerSubFamilia(row(6).ToString, row(7).ToString, row(8).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                MensagemErro = "Grupo/Família/SubFamília não existente!"
                            End If
                        End If
                    End If

                    '-----------------------

                    LinhaNova("Codigo") = Mid(Trim(row(0)), 1, 15)

                    ' A null abbreviation is stored as an empty string rather than DBNull.
                    If IsDBNull(row(1)) Then
                        LinhaNova("Abrev") = ""
                    Else
                        LinhaNova("Abrev") = Mid(Trim(row(1)), 1, 15)
                    End If

                    ' On error the article name is replaced by the error message, so Nome shows
                    ' why the row was rejected.
                    If Existe = 0 Then
                        LinhaNova("Nome") = Mid(Trim(row(2).ToString), 1, 80)
                    Else
                        LinhaNova("Nome") = MensagemErro
                    End If
                    ' IIf evaluates both branches, but ToString on DBNull gives an empty string,
                    ' so nothing fails. A null VAT cell defaults to "1"; otherwise only the first
                    ' character is kept.
                    LinhaNova("IVA") = IIf(IsDBNull(row(3)), "1", Mid(Trim(row(3).ToString), 1, 1))
                    LinhaNova("Observ") = IIf(IsDBNull(row(4)), "", Mid(Trim(row(4).ToString), 1, 35))
                    ' Notes are copied as they are, with no trim or length cap.
                    LinhaNova("BlNotas") = IIf(IsDBNull(row(5)), "", row(5))

                    'Aba1 A a N (0 a 13)

                    LinhaNova("Grupo") = IIf(IsDBNull(row(6)), "", Mid(Trim(row(6).ToString), 1, 6))
                    LinhaNova("Familia") = IIf(IsDBNull(row(7)), "", Mid(Trim(row(7).ToString), 1, 6))
                    LinhaNova("SubFamil") = IIf(IsDBNull(row(8)), "", Mid(Trim(row(8).ToString), 1, 6))

                    ' For this flag, a cell equal to zero stores 0, any other value stores -1 (1
                    ' gives -1), and a null cell stores an empty string. The comparison converts
                    ' the cell text to a number.
                    If IsDBNull(row(9)) Then
                        LinhaNova("CtrStock") = ""
                    Else
                        If row(9).ToString = 0 Then
                            LinhaNova("CtrStock") = 0
                        Else
                            LinhaNova("CtrStock") = -1
                        End If
                    End If

                    LinhaNova("CodPautal") = IIf(IsDBNull(row(10)), "", Mid(Trim(row(10).ToString), 1, 15))
                    ' Numbers are stored as text with every dot turned into a comma, so 12.5
                    ' becomes "12,5". Null cells become "".
                    LinhaNova("Peso") = IIf(IsDBNull(row(11)), "", Replace(row(11).ToString, ".", ",", 1))
                    LinhaNova("PesoLiq") = IIf(IsDBNull(row(12)), "", Replace(row(12).ToString, ".", ",", 1))
                    'Aba1 O a Q (13 a 16)

                    LinhaNova("Fornec") = IIf(IsDBNull(row(13)), "", Mid(Trim(row(13).ToString), 1, 15))
                    LinhaNova("UnBase") = IIf(IsDBNull(row(14)), "", Mid(Trim(row(14).ToString), 1, 3))
                    LinhaNova("QtdMinEn") = IIf(IsDBNull(row(15)), "", Replace(row(15).ToString, ".", ",", 1))
                    LinhaNova("PVPsIVA") = IIf(IsDBNull(row(16)), "", Replace(row(16).ToString, ".", ",", 1))
                    LinhaNova("PCPsIVA") = IIf(IsDBNull(row(17)), "", Replace(row(17).ToString, ".", ",", 1))

                    'ref Fornec
                    LinhaNova("RefArt") = IIf(IsDBNull(row(18)), "", Mid(Trim(row(18).ToString), 1, 20))

                    'Aba2 S a Y (18 a23)

                    LinhaNova("Forneced") = IIf(IsDBNull(row(19)), "", Mid(Trim(row(19).ToString), 1, 15))
                    LinhaNova("PrProx") = IIf(IsDBNull(row(20)), "", Replace(row(20).ToString, ".", ",", 1))
                    LinhaNova("DescProx") = IIf(IsDBNull(row(21)), "", Replace(row(21).ToString, ".", ",", 1))
                    LinhaNova("StkMin") = IIf(IsDBNull(row(22)), "", Replace(row(22).ToString, ".", ",", 1))
                    LinhaNova("StkMax") = IIf(IsDBNull(row(23)), "", Replace(row(23).ToString, ".", ",", 1))
                    LinhaNova("PontoEnc") = IIf(IsDBNull(row(24)), "", Replace(row(24).ToString, ".", ",", 1))
                    'Aba2 Z a AD (24 a 29)

                    LinhaNova("ArtSubs") = IIf(IsDBNull(row(25)), "", Mid(Trim(row(25).ToString), 1, 15))
                    LinhaNova("ArtAssoc") = IIf(IsDBNull(row(26)), "", Mid(Trim(row(26).ToString), 1, 15))

                    ' Inativo follows the same 0 / -1 / empty rule as CtrStock.
                    If IsDBNull(row(27)) Then
                        LinhaNova("Inativo") = ""
                    Else
                        If row(27).ToString = 0 Then
                            LinhaNova("Inativo") = 0
                        Else
                            LinhaNova("Inativo") = -1
                        End If
                    End If

                    'aba2 AG a AP (28 a 35)

                    LinhaNova("DescontoCompra") = IIf(IsDBNull(row(28)), "", Replace(row(28).ToString, ".", ",", 1))
                    LinhaNova("PVP2") = IIf(IsDBNull(row(29)), "", Replace(row(29).ToString, ".", ",", 1))
                    LinhaNova("PVP3") = IIf(IsDBNull(row(30)), "", Replace(row(30).ToString, ".", ",", 1))
                    LinhaNova("CLA05") = IIf(IsDBNull(row(31)), "", Replace(row(31).ToString, ".", ",", 1))
                    LinhaNova("CLA06") = IIf(IsDBNull(row(32)), "", Mid(Trim(row(32).ToString), 1, 50))
                    LinhaNova("PrzEntVn") = IIf(IsDBNull(row(33)), "", Replace(row(33).ToString, ".", ",", 1))
                    'Aba2 Aq a AS (36 a 37)

                    LinhaNova("Barras") = IIf(IsDBNull(row(34)), "", Mid(Trim(row(34).ToString), 1, 40))
                    LinhaNova("QtdBarras") = IIf(IsDBNull(row(35)), "", Replace(row(35).ToString, ".", ",", 1))
                    LinhaNova("UnBarras") = IIf(IsDBNull(row(36)), "", Mid(Trim(row(36).ToString), 1, 3))
                    '-------------------------------------------

                    LinhaNova("EXISTE") = Existe
                    ' Erro holds only the marker "Erro"; the message itself went into Nome.
                    If Existe > 0 Then
                        LinhaNova("Erro") = "Erro"
                    Else
                        LinhaNova("Erro") = ""
                    End If

                    ' Only rows with a non-null first column reach this point. The others are
                    ' dropped without being counted as errors.
                    myExcel.Rows.Add(LinhaNova)

                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Column 0 is the article, 1 to 3 group, family and subfamily, 4 to 13 CL01 to CL10, and 14 to
    ''' 17 Exercicio and the three account columns.
    ''' </summary>
    Public Sub PreencheExcel_Zenrilio()
        Dim dt As DataTable

        Dim MensagemErro As String = ""
        Dim Existe As String


        Dim nCont As Long = -1
        bTudoOk = True

        Dim LinhaNova As DataRow

        For Each row As DataRow In dtExcel.Rows
            nCont += 1
            If nCont > 0 Then

                LinhaNova = myExcel.NewRow

                If Not IsDBNull(row(0)) Then
                    Existe = 0
                    'verificar se já existe
                    '----------------------
                    If Len(Trim(row(0))) > 15 Then
                        ' Articles longer than 15 characters are flagged, yet they are still
                        ' stored in Artigo cut to 15 characters.
                        bTudoOk = False
                        Existe = 1
                        MensagemErro = "Artigo errado!"
                    End If


                    If row(1).ToString > "" Then
                        dt = oDados.LerGrupo(row(1).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            MensagemErro = "Grupo não existente!"
                        End If
                    End If

                    ' A family is checked only when the group is also present, and a subfamily
                    ' only when group and family are both present. A family without a group passes
                    ' unchecked.
                    If row(2).ToString > "" Then
                        If row(1).ToString > "" Then
                            dt = oDados.LerFamilia(row(1).ToString, row(2).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                MensagemErro = "Grupo/Família não existente!"
                            End If
                        End If
                    End If

                    If row(3).ToString > "" Then
                        If row(1).ToString > "" And row(2).ToString > "" Then
                            dt = oDados.LerSubFamilia(row(1).ToString, row(2).ToString, row(3).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                MensagemErro = "Grupo/Família/SubFamília não existente!"
                            End If
                        End If
                    End If


                    LinhaNova("Artigo") = Mid(Trim(row(0)), 1, 15)


                    If Existe = 0 Then
                    Else
                        LinhaNova("Erro") = MensagemErro
                    End If


                    ' Unlike PreencheExcel_ABA, these columns are not tested for null. ToString
                    ' turns a null cell into "", so Trim and Mid still work.
                    LinhaNova("Grupo") = Mid(Trim(row(1).ToString), 1, 6)
                    LinhaNova("Familia") = Mid(Trim(row(2).ToString), 1, 6)
                    LinhaNova("SubFamilia") = Mid(Trim(row(3).ToString), 1, 6)

                    ' Classification, exercise and account values are copied as text, with no trim
                    ' or length cap.
                    LinhaNova("CL01") = row(4).ToString
                    LinhaNova("CL02") = row(5).ToString
                    LinhaNova("CL03") = row(6).ToString
                    LinhaNova("CL04") = row(7).ToString
                    LinhaNova("CL05") = row(8).ToString
                    LinhaNova("CL06") = row(9).ToString
                    LinhaNova("CL07") = row(10).ToString
                    LinhaNova("CL08") = row(11).ToString
                    LinhaNova("CL09") = row(12).ToString
                    LinhaNova("CL10") = row(13).ToString

                    LinhaNova("Exercicio") = row(14).ToString
                    LinhaNova("ContaInv") = row(15).ToString
                    LinhaNova("ContaVendas") = row(16).ToString
                    LinhaNova("ContaCompras") = row(17).ToString

                    LinhaNova("EXISTE") = Existe
                    ' Here Erro carries the full message, replacing the one set above, and it is
                    ' emptied for valid rows.
                    If Existe > 0 Then
                        LinhaNova("Erro") = MensagemErro
                    Else
                        LinhaNova("Erro") = ""
                    End If

                    myExcel.Rows.Add(LinhaNova)

                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Column 0 is an article reference of up to 50 characters, and column 1 is the price without
    ''' VAT.
    ''' </summary>
    Public Sub PreencheExcel_SOLSANO()
        Dim dt As DataTable
        Dim MensagemErro As String = ""
        Dim Existe As String
        Dim nCont As Long = -1
        bTudoOk = True

        Dim LinhaNova As DataRow
        Dim RefArt As String

        For Each row As DataRow In dtExcel.Rows
            nCont += 1
            If nCont > 0 Then

                LinhaNova = myExcel.NewRow
                If Not IsDBNull(row(0)) Then
                    Existe = 0
                    'verificar se refari já existe
                    '----------------------
                    If Len(Trim(row(0))) > 50 Then
                        ' A reference longer than 50 characters is flagged, but it is still used
                        ' for the lookups below.
                        bTudoOk = False
                        Existe = 1
                        MensagemErro = "Referência Artigo errada!"
                    End If

                    RefArt = row(0)


                    ' The reference is resolved in two steps. LerArtigo_CLivre finds rows for it,
                    ' and the Codigo of its first returned row is then read with LerArtigo. If
                    ' either lookup returns no rows, the row is marked as an error and Artigo is
                    ' left empty.
                    dt = oDados.LerArtigo_CLivre(RefArt)
                    '-----------------------
                    If dt.Rows.Count = 0 Then
                        ' The lookup failures do not clear bTudoOk themselves; the check on Existe
                        ' at the end does.
                        Existe = 1
                        MensagemErro = "Referência não existente!"
                        LinhaNova("Artigo") = ""
                        LinhaNova("RefArtigo") = RefArt
                    Else
                        dt = oDados.LerArtigo(dt.Rows(0).Item("Codigo"))
                        If dt.Rows.Count = 0 Then
                            Existe = 1
                            LinhaNova("Artigo") = ""
                            LinhaNova("RefArtigo") = row(0)
                            MensagemErro = "Artigo não existente!"
                        Else
                            LinhaNova("RefArtigo") = row(0)
                            LinhaNova("Artigo") = dt.Rows(0).Item("Codigo")
                            ' On success MensagemErro is reused to carry the article's Nome, which
                            ' ends up in Descr.
                            MensagemErro = dt.Rows(0).Item("Nome")
                        End If
                    End If

                    ' A non-numeric price leaves PVPsIVA unwritten, and its message replaces any
                    ' message set by the lookups.
                    If IsNumeric(row(1)) Then
                        LinhaNova("PVPsIVA") = Replace(row(1).ToString, ".", ",", 1)
                    Else
                        bTudoOk = False
                        Existe = 1
                        MensagemErro = "Preço errado!"
                    End If

                    ' Descr receives whatever MensagemErro last held: the article name when the
                    ' lookups succeeded, otherwise the most recent error message.
                    LinhaNova("Descr") = MensagemErro

                    LinhaNova("EXISTE") = Existe
                    ' Every error in this routine clears bTudoOk here, including a missing
                    ' reference or article.
                    If Existe > 0 Then
                        LinhaNova("Erro") = "Erro"
                        bTudoOk = False
                    Else
                        LinhaNova("Erro") = ""
                    End If

                    myExcel.Rows.Add(LinhaNova)

                End If

            End If
        Next
    End Sub
End Class
