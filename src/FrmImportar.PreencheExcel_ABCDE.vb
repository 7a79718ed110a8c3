' Builds the import preview by reading the spreadsheet rows already loaded into dtExcel and adding
' one row per usable line to myExcel, with one method for each supplier or client layout. Each
' method skips the first row as the header and drops any line whose key cell is empty. It checks
' codes against the database through oDados and marks each preview row with EXISTE, and in most
' layouts with Erro. The shared flag bTudoOk is set to True at the start of a run and cleared by
' any failed check. myExcel must already have every column that the chosen method writes, or the
' assignments fail.
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

#Region "Excel - Grilo Artigos"

    ''' <summary>
    ''' Grilo article layout: column 0 is the article, and columns 1 to 8 are stock limits, reorder
    ''' point, day counts and minimum quantities. Descr holds the article name or the error.
    ''' </summary>
    Public Sub PreencheExcel_Grilo_Artigos()

        Dim dt As DataTable


        Dim nCont As Int64
        Dim Mensagem As String = ""
        Dim Existe As String
        Dim Reg As DataRow

        ' nCont starts at -1, so the first row read gets 0 and is skipped as the header, while
        ' every later row gets 1 or more and is processed.
        nCont = -1
        bTudoOk = True

        'no caso do EXcel, começar com o foreach da datatable 
        For Each row As DataRow In dtExcel.Rows

            nCont = nCont + 1

            If nCont > 0 Then          'para saltar cabeçalho

                Reg = myExcel.NewRow()

                ' A line whose article cell is DBNull adds nothing to myExcel, so the preview can
                ' have fewer rows than the sheet.
                If IsDBNull(row(0)) = False Then
                    Existe = 0

                    ' The lookup uses the untrimmed cell text; only the stored Artigo is trimmed
                    ' and cut to 15 characters.
                    dt = oDados.LerArtigo(row(0).ToString)

                    If dt.Rows.Count > 0 Then
                        Existe = 0
                        Mensagem = dt.Rows(0)("Nome")
                    Else
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Artigo não existente!"
                    End If

                    'verifica o Artigo
                    If Len(Trim(row(0))) > 15 Then
                        ' This runs after the lookup, so an over-long code replaces the lookup's
                        ' message, e.g. a 16-character code that also does not exist shows "Artigo
                        ' errado!".
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Artigo errado!"
                    End If

                    ' Mid keeps the first 15 characters of the trimmed code, so an invalid long
                    ' code is still stored, cut down, beside its error message.
                    Reg("Artigo") = Mid(Trim(row(0)), 1, 15)
                    Reg("Descr") = Mensagem

                    ' Cell text is stored with the point changed to a comma, e.g. "12.5" becomes
                    ' "12,5"; empty cells give empty text.
                    Reg("StkMin") = Replace(row(1).ToString, ".", ",")
                    Reg("DiasStkMin") = Replace(row(2).ToString, ".", ",")

                    Reg("PontoEnc") = Replace(row(3).ToString, ".", ",")
                    Reg("DiasPontoEnc") = Replace(row(4).ToString, ".", ",")

                    Reg("StkMax") = Replace(row(5).ToString, ".", ",")
                    Reg("DiasStkMax") = Replace(row(6).ToString, ".", ",")

                    Reg("QtdMinEnc") = Replace(row(7).ToString, ".", ",")
                    Reg("QtdMinApr") = Replace(row(8).ToString, ".", ",")

                    ' Existe is a String holding "0" or "1"; this layout writes no Erro column.
                    Reg("EXISTE") = Existe
                    myExcel.Rows.Add(Reg)

                End If
            End If

        Next

    End Sub

#End Region

#Region "Excel - VALRITEC"

    ''' <summary>
    ''' Valritec layout: it validates article length, supplier, purchase-aid supplier, creation date,
    ''' group, family and subfamily. Prices, stock limits and the CL fields are then copied into the
    ''' preview.
    ''' </summary>
    Public Sub PreencheExcel_Valritec()

        Dim dt As DataTable


        Dim nCont As Int64
        Dim Mensagem As String = ""
        Dim Existe As String
        Dim Reg As DataRow
        Dim Ano As Short
        Dim Mes As Short
        Dim Dia As Short

        nCont = -1
        bTudoOk = True

        'no caso do EXcel, começar com o foreach da datatable 
        For Each row As DataRow In dtExcel.Rows

            nCont = nCont + 1

            If nCont > 0 Then          'para saltar cabeçalho

                Reg = myExcel.NewRow()

                ' Here the article is in column 1, and column 0 is not read; lines with no article
                ' are skipped.
                If IsDBNull(row(1)) = False Then
                    Existe = 0

                    'verifica o Artigo 
                    If Len(Trim(row(1))) > 15 Then
                        ' Each failed check overwrites Mensagem, so when several checks fail Descr
                        ' shows the last one in the order below.
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Artigo errado!"
                    End If

                    'verifica se existe o Fornecedor
                    If row(3).ToString > "" Then
                        dt = oDados.LerFornecedor(row(3).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            Mensagem = "Fornecedor não existente!"
                        End If
                    End If

                    'verifca se o Fornecedor Ajuda Compra  se existe
                    If row(5).ToString > "" Or row(6).ToString > "" Then
                        ' The reference in column 5 or the description in column 6 makes the
                        ' purchase-aid supplier in column 4 required, and it is looked up even
                        ' when column 4 is empty.
                        dt = oDados.LerFornecedor(row(4).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            Mensagem = "Fornecedor Ajuda Compra não existente!"
                        End If
                    End If

                    'verifca se a data é valida
                    If IsDBNull(row(22)) = False Then
                        Ano = TransformaEmInteiro(Mid(row(22), 7, 4))
                        Mes = TransformaEmInteiro(Mid(row(22), 4, 2))
                        Dia = TransformaEmInteiro(Mid(row(22), 1, 2))

                        ' The date is read as dd/mm/yyyy text by position, e.g. "05/03/2021" gives
                        ' Dia 5, Mes 3, Ano 2021. Years before 2020 and impossible day or month
                        ' numbers are rejected, as is a day that the month does not have.
                        If Ano >= 2020 AndAlso Mes > 0 AndAlso Mes <= 12 AndAlso Dia > 0 AndAlso Dia <= Date.DaysInMonth(Ano, Mes) Then
                        Else
                            ' Existe 2 marks a date error, apart from the lookup errors that use
                            ' 1. The AndAlso chain stops at the first false test, so
                            ' Date.DaysInMonth is only called once Mes is between 1 and 12; it
                            ' throws for any other month.
                            bTudoOk = False
                            Existe = 2
                            Mensagem = "Data criação CL errada!"
                        End If
                    End If

                    'verifica se existe o Grupo
                    If row(28).ToString > "" Then
                        dt = oDados.LerGrupo(row(28).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            Mensagem = "Grupo não existente!"
                        End If
                    End If

                    'verifica se existe a Familia
                    If row(25).ToString > "" Then
                        If row(28).ToString > "" Then
                            ' The family is checked only together with its group, so a family
                            ' given without a group is accepted unchecked.
                            dt = oDados.LerFamilia(row(28).ToString, row(25).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Grupo/Família não existente!"
                            End If
                        End If
                    End If

                    'verifica se existe a SubFamilia
                    If row(26).ToString > "" Then
                        If row(28).ToString > "" And row(25).ToString > "" Then
                            ' The subfamily is checked only when both group and family are filled;
                            ' otherwise it is stored without a check.
                            dt = oDados.LerSubFamilia(row(28).ToString, row(25).ToString, row(26).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Grupo/Família/SubFamília não existente!"
                            End If
                        End If
                    End If

                    Reg("Artigo") = Mid(Trim(row(1)), 1, 15)
                    ' Existe is a String, and comparing it with 0 converts it to a number, so both
                    ' error values 1 and 2 take the Else branch and show the message instead of
                    ' the article description.
                    If Existe = 0 Then
                        Reg("Descr") = Mid(Trim(row(2).ToString), 1, 80)
                    Else
                        Reg("Descr") = Mensagem
                    End If

                    Reg("Fornec") = Mid(Trim(row(3).ToString), 1, 15)
                    Reg("UltPCompra") = Replace(row(7).ToString, ".", ",")
                    Reg("PrStandard") = Replace(row(8).ToString, ".", ",")

                    Reg("PVPsIVA") = Replace(row(9).ToString, ".", ",")
                    Reg("PVPcIVA") = Replace(row(10).ToString, ".", ",")

                    Reg("PCPsIVA") = Replace(row(11).ToString, ".", ",")
                    Reg("PCPcIVA") = Replace(row(12).ToString, ".", ",")

                    Reg("StkMin") = Replace(row(13).ToString, ".", ",")
                    Reg("StkMax") = Replace(row(14).ToString, ".", ",")

                    Reg("Grupo") = Mid(Trim(row(28).ToString), 1, 6)
                    Reg("Fam") = Mid(Trim(row(25).ToString), 1, 6)
                    Reg("SubFam") = Mid(Trim(row(26).ToString), 1, 6)

                    ' An empty cell stores an empty string. The text "0" or "-1" is compared as a
                    ' number and stored as that value, and any other numeric value leaves Inativo
                    ' unassigned.
                    If IsDBNull(row(27)) = True Then
                        Reg("Inativo") = ""
                    Else
                        If row(27).ToString = 0 Then
                            Reg("Inativo") = 0
                        ElseIf row(27).ToString = -1 Then
                            Reg("Inativo") = -1
                        End If
                    End If
                    ' The purchase-aid fields are cut to 15, 15 and 50 characters; the reference
                    ' goes through TransformaEmString and the others through ToString.
                    Reg("ACFornec") = Mid(row(4).ToString, 1, 15)
                    Reg("ACRef") = Mid(TransformaEmString(row(5)), 1, 15)
                    Reg("ACDescr") = Mid(row(6).ToString, 1, 50)

                    'variaveis CL
                    Reg("CLAssociado") = row(15).ToString
                    ' The CL cells are copied as plain text with no trimming, truncation or
                    ' decimal conversion; column 22 is stored as read even when the date check
                    ' failed.
                    Reg("CLSubstituto") = row(16).ToString
                    Reg("CLUDI") = row(17).ToString
                    Reg("CLCDM") = row(18).ToString
                    Reg("CLAESCULAP") = row(19).ToString
                    Reg("CLNOPA") = row(20).ToString
                    Reg("CLNPDM") = row(21).ToString
                    Reg("CLDataCriar") = row(22).ToString
                    Reg("CLGarantia") = row(23).ToString
                    Reg("CLMarca") = row(24).ToString

                    Reg("EXISTE") = Existe

                    ' Erro holds "Erro" for both error values of Existe and an empty string
                    ' otherwise.
                    If Existe > 0 Then
                        Reg("Erro") = "Erro"
                    Else
                        Reg("Erro") = ""
                    End If

                    myExcel.Rows.Add(Reg)

                End If
            End If

        Next

    End Sub

#End Region

#Region "Excel - MibeVel"

    ''' <summary>
    ''' MibeVel layout: article, description, group, family, unit, barcode and price without VAT,
    ''' with group, family and unit checked against the database.
    ''' </summary>
    Public Sub PreencheExcel_MibeVel()

        Dim dt As DataTable

        Dim nCont As Int64
        Dim Mensagem As String = ""
        Dim Existe As String
        Dim Reg As DataRow

        nCont = -1
        bTudoOk = True

        'no caso do EXcel, começar com o foreach da datatable 
        For Each row As DataRow In dtExcel.Rows

            nCont = nCont + 1

            If nCont > 0 Then          'para saltar cabeçalho

                Reg = myExcel.NewRow()

                ' In this layout the article code, description, group, family, unit, barcode and
                ' price are columns 0 to 6.
                If IsDBNull(row(0)) = False Then
                    Existe = 0

                    'verifica o Artigo 
                    If Len(Trim(row(0))) > 15 Then
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Artigo errado!"
                    End If

                    'verifica se existe o Grupo
                    If row(2).ToString > "" Then
                        dt = oDados.LerGrupo(row(2).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            Mensagem = "Grupo não existente!"
                        End If
                    End If

                    'verifica se existe a Familia
                    If row(3).ToString > "" Then
                        If row(2).ToString > "" Then
                            ' As in the Valritec layout, the family is checked only when a group
                            ' is also given.
                            dt = oDados.LerFamilia(row(2).ToString, row(3).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Grupo/Família não existente!"
                            End If
                        End If
                    End If

                    'verifica se existe a Unidade
                    If row(4).ToString > "" Then
                        ' The unit is checked against the database but stored cut to 3 characters,
                        ' and unlike the group and family it is not trimmed.
                        dt = oDados.LerUnidade(row(4).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            Existe = 1
                            Mensagem = "Unidade não existente!"
                        End If
                    End If

                    Reg("Artigo") = Mid(Trim(row(0)), 1, 15)
                    ' With no failed check Descr takes the sheet description cut to 80 characters;
                    ' otherwise it takes the last error message.
                    If Existe = 0 Then
                        Reg("Descr") = Mid(Trim(row(1).ToString), 1, 80)
                    Else
                        Reg("Descr") = Mensagem
                    End If

                    Reg("Grupo") = Mid(Trim(row(2).ToString), 1, 6)
                    Reg("Familia") = Mid(Trim(row(3).ToString), 1, 6)
                    Reg("Unidade") = Mid(row(4).ToString, 1, 3)

                    Reg("Barras") = Mid(row(5).ToString, 1, 40)

                    Reg("PVPsIVA") = Replace(row(6).ToString, ".", ",")

                    Reg("EXISTE") = Existe

                    If Existe > 0 Then
                        Reg("Erro") = "Erro"
                    Else
                        Reg("Erro") = ""
                    End If

                    myExcel.Rows.Add(Reg)

                End If
            End If

        Next

    End Sub

#End Region

#Region "Excel - TORLELOR"

    ''' <summary>
    ''' Torlelor layout: Ref and a price without VAT. The price with VAT is derived from the
    ''' article's VAT code and the national regime rates.
    ''' </summary>
    Public Sub PreencheExcel_Torlelor()

        Dim dt As DataTable

        Dim nCont As Int64
        Dim Mensagem As String = ""
        Dim Existe As String = 0
        Dim Reg As DataRow

        Dim ArtigoNV As String = ""
        Dim DescrNV As String = ""
        Dim CodBarrasNV As String = ""
        Dim IvaArtigo As Short
        Dim TxIva(4) As Decimal
        Dim TxIvaArtigo As Decimal

        'IVA
        dt = oDados.LerRgIvaNac(sRegIvaNc)
        ' The four rates of the national regime in sRegIvaNc are read once, before the loop, and
        ' TxIva is indexed 1 to 4 by the article's VAT code. Slot 0 stays 0, so a code of 0 adds
        ' no VAT.
        If dt.Rows.Count > 0 Then
            TxIva(1) = dt.Rows(0)("TX1") 'Baixa
            TxIva(2) = dt.Rows(0)("TX2") 'Intermédia
            TxIva(3) = dt.Rows(0)("TX3") 'Média
            TxIva(4) = dt.Rows(0)("TX4") 'Alta
        Else
            ' With no regime row every rate is 0, so each PVPcIVA equals its PVPsIVA.
            TxIva(1) = 0 'Baixa
            TxIva(2) = 0 'Intermédia
            TxIva(3) = 0 'Média
            TxIva(4) = 0 'Alta
        End If


        nCont = -1
        bTudoOk = True

        'no caso do EXcel, começar com o foreach da datatable 
        For Each row As DataRow In dtExcel.Rows

            nCont = nCont + 1

            If nCont > 0 Then          'para saltar cabeçalho

                Reg = myExcel.NewRow()
                ' These values are reset for every line so that one line's article, error or rate
                ' does not carry into the next.
                ArtigoNV = ""
                Existe = 0
                TxIvaArtigo = 0

                'verifica se existe PVP
                If IsDBNull(row(1)) = False Then


                    'verifica se campo Ref é Artigo ou Codigo Barras
                    If IsDBNull(row(0)) = False Then

                        ' The radio button chooses how Ref is read: as an article code, given the
                        ' prefix typed in Tb_Campo, or as a barcode looked up in the database.
                        If Rb_Artigos.Checked = True Then
                            'verifica o Artigo 
                            If Len(Trim(row(0))) > 15 Then
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Artigo errado!"
                            End If
                            ' The 15-character check above is made on the cell alone, before the
                            ' prefix is added.
                            ArtigoNV = Tb_Campo.Text & row(0)
                        Else
                            'vai ler na base de dados
                            dt = oDados.LerCodBarrasbyImprime(row(0))
                            ' On a barcode hit the article code comes from the found row; on a
                            ' miss ArtigoNV stays empty and the lookup below also fails.
                            If dt.Rows.Count > 0 Then
                                ArtigoNV = dt.Rows(0)("Artigo")
                            Else
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Artigo errado!"
                            End If
                        End If


                        ' The article found supplies the description and the VAT code, whose rate
                        ' is taken from TxIva.
                        dt = oDados.LerArtigo(ArtigoNV)
                        If dt.Rows.Count > 0 Then
                            Mensagem = dt.Rows(0)("Nome")
                            IvaArtigo = dt.Rows(0)("IVA")
                            TxIvaArtigo = TxIva(IvaArtigo)
                        Else
                            ' When the direct lookup fails, EncontrarArtigos_Torlelor is tried. If
                            ' it leaves CodBarrasNV non-empty, that value becomes the article and
                            ' DescrNV the description, and IvaArtigo picks the rate.
                            EncontrarArtigos_Torlelor(ArtigoNV, DescrNV, CodBarrasNV, IvaArtigo)
                            If CodBarrasNV > "" Then
                                Mensagem = DescrNV
                                ArtigoNV = CodBarrasNV
                                TxIvaArtigo = TxIva(IvaArtigo)
                            Else
                                bTudoOk = False
                                Existe = 1
                                Mensagem = "Artigo não existente!"
                            End If
                        End If

                        ' Both branches fill the same columns. Article mode records the read code
                        ' in ArtigoLido and leaves CodBarras empty, and barcode mode does the
                        ' reverse, with a 40-character limit.
                        If Rb_Artigos.Checked = True Then
                            Reg("ArtigoLido") = Mid(Trim(row(0).ToString), 1, 15)
                            Reg("Artigo") = Mid(Trim(ArtigoNV), 1, 15)
                            Reg("CodBarras") = ""
                            Reg("Descr") = Mid(Trim(Mensagem), 1, 80)
                            Reg("PVPsIVA") = TransformaEmDecimal(Replace(row(1).ToString, ".", ","))
                            ' The price with VAT is rounded to two decimals, e.g. 9.99 at a rate
                            ' of 6 gives 9.99 × 1.06 = 10.5894, stored as 10,59. Math.Round uses
                            ' banker's rounding at an exact midpoint.
                            Reg("PVPcIVA") = TransformaEmDecimal(Replace(Math.Round(row(1) * (1 + (TxIvaArtigo / 100)), 2).ToString, ".", ","))
                        Else
                            Reg("ArtigoLido") = ""
                            Reg("Artigo") = Mid(Trim(ArtigoNV), 1, 15)
                            Reg("CodBarras") = Mid(Trim(row(0).ToString), 1, 40)
                            Reg("Descr") = Mid(Trim(Mensagem), 1, 80)
                            Reg("PVPsIVA") = TransformaEmDecimal(Replace(row(1).ToString, ".", ","))
                            Reg("PVPcIVA") = TransformaEmDecimal(Replace(Math.Round(row(1) * (1 + (TxIvaArtigo / 100)), 2).ToString, ".", ","))
                        End If

                        Reg("EXISTE") = Existe

                        If Existe > 0 Then
                            Reg("Erro") = "Erro"
                        Else
                            Reg("Erro") = ""
                        End If

                        ' A row is added only when both the price in column 1 and Ref in column 0
                        ' are present; a line missing either is dropped.
                        myExcel.Rows.Add(Reg)
                    End If
                End If
            End If

        Next

    End Sub

#End Region

#Region "Excel - JALVELIA"

    ''' <summary>
    ''' JalveLia layout: a supplier reference of up to 20 characters and a price. The reference is
    ''' resolved to an article through the supplier in Tb_Fornec.
    ''' </summary>
    Public Sub PreencheExcel_JalveLia()


        Dim dt As DataTable

        Dim nCont As Int64
        Dim Mensagem As String = ""
        Dim Existe As String
        Dim Reg As DataRow

        nCont = -1

        ' Without a supplier the method returns before the loop, leaving myExcel and bTudoOk as
        ' they were.
        If Tb_Fornec.Text = "" Then
            MsgBox("Deve preencher o Fornecedor!", MsgBoxStyle.Information, sNomeAplicacao)
            Exit Sub
        End If

        bTudoOk = True

        'no caso do EXcel, começar com o foreach da datatable 
        For Each row As DataRow In dtExcel.Rows

            nCont = nCont + 1

            If nCont > 0 Then          'para saltar cabeçalho

                Reg = myExcel.NewRow()

                If IsDBNull(row(0)) = False Then
                    Existe = 0

                    'verifica o Artigo 
                    If Len(Trim(row(0))) > 20 Then
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Referência Artigo errado!"
                    End If

                    ' The reference is first resolved to an article through the supplier's
                    ' purchase-aid entries, then that article is read for its code and name.
                    dt = oDados.LerAjudaCompraRef(row(0), Tb_Fornec.Text)
                    If dt.Rows.Count = 0 Then
                        Existe = 1
                        Mensagem = "Artigo não existente!"
                        Reg("Artigo") = ""
                        ' The reference read from the sheet is kept even when no article is found,
                        ' so the row can still be seen in the preview.
                        Reg("RefArtigo") = row(0)
                    Else
                        dt = oDados.LerArtigo(dt.Rows(0)("Artigo"))
                        If dt.Rows.Count = 0 Then
                            Existe = 1
                            Reg("Artigo") = ""
                            Reg("RefArtigo") = row(0)
                            Mensagem = "Artigo não existente!"
                        Else
                            Reg("RefArtigo") = row(0)
                            Reg("Artigo") = dt.Rows(0)("Codigo")
                            Mensagem = dt.Rows(0)("Nome")
                        End If
                    End If


                    'verifica se existe Preço
                    If IsNumeric(row(1)) = True Then
                        Reg("PVPsIVA") = Replace(row(1).ToString, ".", ",")
                    Else
                        ' A non-numeric price leaves PVPsIVA unassigned, and its message replaces
                        ' any article message set above.
                        bTudoOk = False
                        Existe = 1
                        Mensagem = "Preço errado!"
                    End If


                    ' Descr holds either the article name or the last error message for the line.
                    Reg("Descr") = Mensagem

                    Reg("EXISTE") = Existe

                    If Existe > 0 Then
                        Reg("Erro") = "Erro"
                        ' A failed reference lookup sets Existe but not bTudoOk, so bTudoOk is
                        ' cleared here for every row with an error.
                        bTudoOk = False
                    Else
                        Reg("Erro") = ""
                    End If

                    myExcel.Rows.Add(Reg)

                End If
            End If

        Next


    End Sub
#End Region

End Class
