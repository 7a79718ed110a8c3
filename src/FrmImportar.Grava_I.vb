' Copies the rows of the import grid into the article, purchase-aid and article-warehouse tables
' of each database listed in sBD_GALRONIX whose entry is enabled. Grava_GALRONIX makes each
' database active with MudaBD, then reads that database's reference article and next article
' number through oDados, so those reads depend on the switch made just before them. For each grid
' record whose Existe value is 0, each table step either builds a complete new row or overwrites
' only the fields the grid actually fills. The matching oDados write call runs only when something
' was set. When the loop ends, the first listed database is made active again.
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each sBD_GALRONIX entry is split on commas. Field 0 names the database passed to MudaBD, and
    ''' field 1 must be "S" for that database to be written at all. Field 2 set to "S" also enables
    ''' the article-warehouse step. For example, an entry shaped "X,S,N" gets articles and purchase
    ''' aids but no warehouse rows.
    ''' </summary>
    Public Sub Grava_GALRONIX()
        Dim oRecord As Syncfusion.Grouping.Record

        Dim oTabela As System.Data.DataTable

        Dim N As Long
        Dim NumReg As Long
        Dim oTabArtRef As System.Data.DataTable
        Dim NovoNumero As Long
        ' Gravar is set whenever a row is created or a field is overwritten, and it is reset
        ' before each table's step. Each table's write call runs only when it is True.
        Dim Gravar As Boolean = False
        Dim Indice As Short

        Dim DadosDef() As String

        For Indice = 0 To UBound(sBD_GALRONIX)


            DadosDef = Split(sBD_GALRONIX(Indice), ",")
            If DadosDef(1) = "S" Then
                ' MudaBD must come first, because the reference article and the starting number
                ' below are read from whichever database it makes active.
                MudaBD(DadosDef(0))

                ' This is the template for new articles. Every column of a new article that the
                ' Select below does not map is copied from the first row of this reference
                ' article. So sArtDef must exist in every enabled database, or reading Rows(0)
                ' fails.
                oTabArtRef = oDados.LerArtigo(sArtDef)

                ' The number is read after the switch, so numbering is kept separate for each
                ' database. It is raised before each use: if ProximoNumero returns 100, the first
                ' new article gets 101 and the next gets 102. Existing articles do not consume a
                ' number.
                NovoNumero = ProximoNumero()
                ' Count - 1 makes the loop index zero-based. An empty grid gives -1, so the inner
                ' loop does not run.
                NumReg = Grid.Table.Records.Count - 1

                For N = 0 To NumReg
                    Gravar = False
                    oRecord = Grid.Table.Records(N)

                    ' Only records with Existe equal to 0 are processed. Any other value skips the
                    ' article, purchase-aid and warehouse steps for that record in every database.
                    If oRecord.GetValue("Existe") = 0 Then
                        'Tabela de Artigos----------------------------------------------------------------
                        If oRecord.GetValue("Artigo") > "" Then
                            ' An empty result means the article is new and gets a full row.
                            ' Otherwise only the non-empty grid fields overwrite the existing row.
                            oTabela = oDados.LerArtigo(oRecord.GetValue("Artigo"))
                            Dim MyCol As System.Data.DataColumn
                            Dim RowX As System.Data.DataRow
                            If oTabela.Rows.Count = 0 Then
                                RowX = oTabela.NewRow
                                NovoNumero += 1
                                Gravar = True

                                ' The loop follows the reference table's columns, not the grid, so
                                ' a column the template lacks is never filled. DBTS keeps the new
                                ' row's default. Quantities and prices go through
                                ' TransformaEmDecimal, and a blank cell gives 0.
                                For Each MyCol In oTabArtRef.Columns
                                    'Nome da coluna
                                    Select Case MyCol.ColumnName
                                        Case UCase("Codigo") : RowX("Codigo") = oRecord.GetValue("Artigo").ToString()
                                        Case UCase("Numero") : RowX("Numero") = NovoNumero
                                        ' Apostrophes are doubled before storing, so "it's" is
                                        ' saved as "it''s".
                                        Case UCase("Nome") : RowX("Nome") = Replace(oRecord.GetValue("Descr").ToString(), "'", "''")
                                        Case UCase("Grupo") : RowX("Grupo") = oRecord.GetValue("Grupo").ToString()
                                        Case UCase("Familia") : RowX("Familia") = oRecord.GetValue("Familia").ToString()
                                        Case UCase("SubFamil") : RowX("SubFamil") = oRecord.GetValue("SubFamilia").ToString()
                                        Case UCase("Fornec") : RowX("Fornec") = oRecord.GetValue("Forn").ToString()
                                        Case UCase("QtMinCom") : If oRecord.GetValue("QtdEmb").ToString() = "" Then RowX("QtMinCom") = 0 Else RowX("QtMinCom") = TransformaEmDecimal(oRecord.GetValue("QtdEmb").ToString())
                                        Case UCase("PVPSIVA") : If oRecord.GetValue("PVP1").ToString() = "" Then RowX("PVPSIVA") = 0 Else RowX("PVPSIVA") = TransformaEmDecimal(oRecord.GetValue("PVP1").ToString())
                                        ' In a new row, "S" gives -1 and "N" or any other text
                                        ' gives 0.
                                        Case UCase("Inactivo") : If oRecord.GetValue("Inativo").ToString() = "N" Then RowX("Inactivo") = 0 Else If oRecord.GetValue("Inativo").ToString() = "S" Then RowX("Inactivo") = -1 Else RowX("Inactivo") = 0
                                        Case UCase("PVP3_SEM_IVA") : If oRecord.GetValue("PVP3").ToString() = "" Then RowX("PVP3_SEM_IVA") = 0 Else RowX("PVP3_SEM_IVA") = TransformaEmDecimal(oRecord.GetValue("PVP3").ToString())
                                        Case UCase("DBTS")

                                        ' Unmapped columns take the reference article's value.
                                        Case Else : RowX(MyCol.ColumnName) = oTabArtRef.Rows(0)(MyCol.ColumnName)
                                    End Select
                                Next
                                oTabela.Rows.Add(RowX)
                                ' A new article is saved with GravarArtigo under its code.
                                ' Existing articles go through UpdateArtigo_GALRONIX instead.
                                oDados.GravarArtigo(oTabela, oRecord.GetValue("Artigo").ToString())
                            Else

                                ' Each check skips DBNull and blank values. A blank grid cell
                                ' therefore leaves the stored value as it is; it never clears it.
                                If Not IsDBNull(oRecord.GetValue("Descr")) And TransformaEmString(oRecord.GetValue("Descr")) > "" Then
                                    oTabela.Rows(0).Item("Nome") = Replace(oRecord.GetValue("Descr").ToString(), "'", "''")
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("Grupo")) And TransformaEmString(oRecord.GetValue("Grupo")) > "" Then
                                    oTabela.Rows(0).Item("Grupo") = oRecord.GetValue("Grupo").ToString()
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("Familia")) And TransformaEmString(oRecord.GetValue("Familia")) > "" Then
                                    oTabela.Rows(0).Item("Familia") = oRecord.GetValue("Familia").ToString()
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("SubFamilia")) And TransformaEmString(oRecord.GetValue("SubFamilia")) > "" Then
                                    oTabela.Rows(0).Item("SubFamil") = oRecord.GetValue("SubFamilia").ToString()
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("Forn")) And TransformaEmString(oRecord.GetValue("Forn")) > "" Then
                                    oTabela.Rows(0).Item("Fornec") = oRecord.GetValue("Forn").ToString()
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("QtdEmb")) And TransformaEmString(oRecord.GetValue("QtdEmb")) > "" Then
                                    oTabela.Rows(0).Item("QtMinCom") = TransformaEmDecimal(oRecord.GetValue("QtdEmb").ToString())
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("PVP1")) And TransformaEmString(oRecord.GetValue("PVP1")) > "" Then
                                    oTabela.Rows(0).Item("PVPSIVA") = TransformaEmDecimal(oRecord.GetValue("PVP1").ToString())
                                    Gravar = True
                                End If

                                ' Here any non-empty Inativo other than "N" sets -1. So a value
                                ' such as "X" gives -1 for an existing article but 0 for a new
                                ' one.
                                If Not IsDBNull(oRecord.GetValue("Inativo")) And TransformaEmString(oRecord.GetValue("Inativo")) > "" Then
                                    If oRecord.GetValue("Inativo").ToString() = "N" Then
                                        oTabela.Rows(0).Item("Inactivo") = 0
                                        Gravar = True
                                    Else
                                        oTabela.Rows(0).Item("Inactivo") = -1
                                        Gravar = True
                                    End If
                                End If

                                If Not IsDBNull(oRecord.GetValue("PVP3")) And TransformaEmString(oRecord.GetValue("PVP3")) > "" Then
                                    oTabela.Rows(0).Item("PVP3_SEM_IVA") = TransformaEmDecimal(oRecord.GetValue("PVP3").ToString())
                                    Gravar = True
                                End If

                                ' The update runs only if at least one field above was
                                ' overwritten.
                                If Gravar Then
                                    oDados.UpdateArtigo_GALRONIX(oTabela, oRecord.GetValue("Artigo").ToString())
                                End If
                            End If
                        End If

                        'Tabela de Ajudas de Compra
                        Gravar = False
                        ' A purchase aid is handled only when the article and aid supplier are
                        ' filled and PrecoPr converts to a value above 0. Otherwise this step is
                        ' skipped, even for aids that already exist.
                        If oRecord.GetValue("Artigo") > "" And oRecord.GetValue("FornAjuda") > "" And TransformaEmDecimal(oRecord.GetValue("PrecoPr").ToString()) > 0 Then
                            ' The aid row is looked up by the article and the aid supplier
                            ' together, and it is written back under the same pair.
                            oTabela = oDados.LerAjudaCompra(oRecord.GetValue("Artigo"), oRecord.GetValue("FornAjuda"))
                            If oTabela.Rows.Count = 0 Then
                                Gravar = True
                                Dim RowX As System.Data.DataRow = oTabela.NewRow

                                RowX("Artigo") = oRecord.GetValue("Artigo").ToString()
                                RowX("Forneced") = oRecord.GetValue("FornAjuda").ToString()
                                RowX("RefArt") = ""
                                ' The description is cut to its first 50 characters before
                                ' apostrophes are doubled. A 50-character text with two
                                ' apostrophes is therefore stored as 52 characters.
                                RowX("Descr") = Replace(Mid(oRecord.GetValue("Descr").ToString(), 1, 50), "'", "''")
                                RowX("PrUltFor") = 0
                                RowX("EncUltCp") = 0
                                RowX("Desconto") = 0
                                RowX("Qtd") = 0
                                RowX("Doc") = ""
                                ' A new aid is fixed to EUR, with zero costs, last-purchase values
                                ' and lead time. Only the description, next price, next discount
                                ' and date come from the grid.
                                RowX("Moeda") = "EUR"
                                ' A missing or blank DataPr stores DBNull instead of a date.
                                If IsDBNull(oRecord.GetValue("DataPr")) Or TransformaEmString(oRecord.GetValue("DataPr")) = "" Then
                                    RowX("DataPart") = System.DBNull.Value
                                Else
                                    RowX("DataPart") = oRecord.GetValue("DataPr")
                                End If
                                ' PrecoPr is already known to be above 0 here, because the gate
                                ' above requires it.
                                RowX("Prprox") = TransformaEmDecimal(oRecord.GetValue("PrecoPr").ToString())
                                RowX("DescProx") = TransformaEmDecimal(oRecord.GetValue("DescPr").ToString())
                                RowX("CustAd1") = 0
                                RowX("CustAd2") = 0
                                RowX("CustAd3") = 0
                                RowX("CustAd4") = 0
                                RowX("CustAd5") = 0
                                RowX("PrazoEnt") = 0
                                RowX("EANART") = ""
                                oTabela.Rows.Add(RowX)
                            Else
                                ' For an existing aid, only non-empty grid values replace stored
                                ' ones. DescProx is assigned the grid text as it is, while the
                                ' new-row path converts it with TransformaEmDecimal.
                                If Not IsDBNull(oRecord.GetValue("Descr")) And TransformaEmString(oRecord.GetValue("Descr")) > "" Then
                                    oTabela.Rows(0).Item("Descr") = Replace(Mid(oRecord.GetValue("Descr").ToString(), 1, 50), "'", "''")
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("PrecoPr")) And TransformaEmString(oRecord.GetValue("PrecoPr")) > "" Then
                                    oTabela.Rows(0).Item("PrProx") = TransformaEmDecimal(oRecord.GetValue("PrecoPr").ToString())
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("DescPr")) And TransformaEmString(oRecord.GetValue("DescPr")) > "" Then
                                    oTabela.Rows(0).Item("DescProx") = oRecord.GetValue("DescPr").ToString()
                                    Gravar = True
                                End If

                                If Not IsDBNull(oRecord.GetValue("DataPr")) And TransformaEmString(oRecord.GetValue("DataPr")) > "" Then
                                    oTabela.Rows(0).Item("DataPart") = oRecord.GetValue("DataPr")
                                    Gravar = True
                                End If

                            End If
                            ' A new aid always reaches this call. An existing one reaches it only
                            ' if a field changed.
                            If Gravar Then
                                oDados.GravarAjudaCompra(oTabela, oRecord.GetValue("Artigo"), oRecord.GetValue("FornAjuda"))
                            End If
                        End If

                        ' Warehouse rows are touched only for databases whose third field is "S".
                        ' They use ArtigoArm and Arm rather than the Artigo column, so they do not
                        ' depend on the article step above.
                        If DadosDef(2) = "S" Then
                            ' Tabela Artigo Armazem-----------------------------------------------------------------
                            Gravar = False
                            ' Both the warehouse article and the warehouse code must be non-empty.
                            ' The row is keyed by that pair.
                            If TransformaEmString(oRecord.GetValue("ArtigoArm")) > "" And TransformaEmString(oRecord.GetValue("Arm")) > "" Then
                                oTabela = oDados.LerArtArm(oRecord.GetValue("ArtigoArm"), oRecord.GetValue("Arm"))
                                If oTabela.Rows.Count = 0 Then
                                    Gravar = True
                                    Dim RowX As System.Data.DataRow = oTabela.NewRow

                                    RowX("Artigo") = oRecord.GetValue("ArtigoArm")
                                    RowX("Armazem") = oRecord.GetValue("Arm")
                                    ' On creation, a blank or null stock limit defaults to 0.
                                    If Not IsDBNull(oRecord.GetValue("StkMin")) And TransformaEmString(oRecord.GetValue("StkMin")) > "" Then
                                        RowX("STCMinAr") = TransformaEmDecimal(oRecord.GetValue("StkMin"))
                                    Else
                                        RowX("STCMinAr") = 0
                                    End If

                                    If Not IsDBNull(oRecord.GetValue("StkMax")) And TransformaEmString(oRecord.GetValue("StkMax")) > "" Then
                                        RowX("STCMAXAr") = TransformaEmDecimal(oRecord.GetValue("StkMax"))
                                    Else
                                        RowX("STCMAXAr") = 0
                                    End If
                                    ' For a new row, Cont "S" gives 1, and "N" or any other text
                                    ' gives 0.
                                    If oRecord.GetValue("Cont").ToString() = "N" Then RowX("StcRepar") = 0 Else If oRecord.GetValue("Cont").ToString() = "S" Then RowX("StcRepar") = 1 Else RowX("StcRepar") = 0
                                    ' All running stock, cost and value fields start at zero. Only
                                    ' the two limits and the Cont flag come from the grid.
                                    RowX("Local") = ""
                                    RowX("QtdCont") = 0
                                    RowX("Existenc") = 0
                                    RowX("ExisMinP") = 0
                                    RowX("StresObr") = 0
                                    RowX("DifApura") = 0
                                    RowX("CustosAD") = 0
                                    RowX("VlrExist") = 0
                                    RowX("UltPcm") = 0
                                    RowX("UltPrCli") = 0
                                    RowX("UltPrcBr") = 0
                                    RowX("CntInv") = ""
                                    RowX("ArmEncFo") = 0
                                    RowX("ArmEncCl") = 0
                                    RowX("StResEnc") = 0
                                    RowX("Reserva_Obra") = 0
                                    RowX("Qtd_Aplicado") = 0
                                    RowX("ExistenciaZerar") = 0
                                    RowX("VlrExistZerar") = 0
                                    RowX("StCons") = 0
                                    RowX("VlCons") = 0
                                    oTabela.Rows.Add(RowX)
                                Else
                                    ' For an existing warehouse row, blank limits leave the stored
                                    ' limits unchanged.
                                    If Not IsDBNull(oRecord.GetValue("StkMin")) And TransformaEmString(oRecord.GetValue("StkMin")) > "" Then
                                        oTabela.Rows(0).Item("STCMinAr") = TransformaEmDecimal(oRecord.GetValue("StkMin"))
                                        Gravar = True
                                    End If

                                    If Not IsDBNull(oRecord.GetValue("StkMax")) And TransformaEmString(oRecord.GetValue("StkMax")) > "" Then
                                        oTabela.Rows(0).Item("STCMAXAr") = TransformaEmDecimal(oRecord.GetValue("StkMax"))
                                        Gravar = True
                                    End If

                                    If Not IsDBNull(oRecord.GetValue("Cont")) And TransformaEmString(oRecord.GetValue("Cont")) > "" Then
                                        ' For an existing row, any non-empty Cont other than "N"
                                        ' sets 1, so an unexpected letter counts as "S".
                                        If oRecord.GetValue("Cont").ToString() = "N" Then oTabela.Rows(0).Item("StcRepar") = 0 : Gravar = True Else oTabela.Rows(0).Item("StcRepar") = 1 : Gravar = True
                                    End If
                                End If
                                If Gravar Then
                                    ' Saved under the same article and warehouse pair used for the
                                    ' lookup.
                                    oDados.GravarArtArm(oTabela, oRecord.GetValue("ArtigoArm"), oRecord.GetValue("Arm"))
                                End If
                            End If
                        End If
                    End If
                Next N
            End If
        Next Indice
        ' After all databases are processed, the first listed entry's database is made active
        ' again, whether or not that entry was enabled. The method therefore ends on that database
        ' rather than on the last one written.
        DadosDef = Split(sBD_GALRONIX(0), ",")
        MudaBD(DadosDef(0))
    End Sub
End Class
