' Copies the rows of dtExcel into the temporary table myExcel, checks each row against lookups in
' oDados, and sets up the Syncfusion grouping grid that shows the result. Each PreencheExcel_
' method walks dtExcel and skips its first row. For every other row it fills a new myExcel row
' with trimmed, cut or converted values, stores an error code in EXISTE with error text, and
' clears the shared flag bTudoOk when the row fails. ActGrelha sets the grid's look and edit
' rights. ActGrelhaCampos_Grilo binds myExcel and configures columns by name, so myExcel must
' already have those columns.
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Grouping

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validates and copies the twenty spreadsheet columns, 0 to 19, into myExcel. Lookup failures
    ''' append text to sDescr, and that text replaces the article description in Descr, so the grid
    ''' shows why a row failed.
    ''' </summary>
    Sub PreencheExcel_GALRONIX()
        Dim dt As DataTable
        Dim sDescr = ""
        Dim sExiste As String
        Dim iAno, iMes, iDia As Int16
        ' Starts at -1 so the first row counts as 0 and is skipped by the test below; every later
        ' row is processed.
        Dim lContador As Long = -1

        ' Reset once per import; any failing row sets it to False and nothing in the loop sets it
        ' back, so it ends True only if every row passed.
        bTudoOk = True

        For Each drExcel As DataRow In dtExcel.Rows
            lContador = lContador + 1
            If lContador > 0 Then
                'MOVER DADOS DO EXCEL PARA DBANCO DE DADOS
                Dim row As DataRow

                ' The new row only joins myExcel if the emptiness test below passes; otherwise it
                ' is simply discarded.
                row = myExcel.NewRow()
                ' A row is kept when either the article (column 0) or the warehouse article
                ' (column 14) has a value; rows with both empty are dropped without any error.
                If Not IsDBNull(drExcel.Item(0)) Or Not IsDBNull(drExcel.Item(14)) Then

                    ' Error code per row: 0 means no problem, 1 a failed lookup or an overlong
                    ' article, 2 a bad DataPr. The date check runs last, so a bad date leaves 2
                    ' even after earlier errors.
                    sExiste = 0
                    sDescr = ""

                    'VERIFICAR ERROS

                    'Artigo
                    If Len(Trim(TransformaEmString(drExcel.Item(0)))) > 15 Then
                        ' An overlong article is flagged, but the stored Artigo is still cut to
                        ' its first 15 characters.
                        bTudoOk = False
                        sExiste = 1
                        sDescr = sDescr & "Artigo errado;"
                    End If

                    'Fornecedor 
                    If drExcel.Item(8).ToString > "" Then
                        ' An empty supplier cell skips the check; a filled one must return at
                        ' least one row. Each failure message ends with ';' so several can be
                        ' chained, e.g. "Fornecedor não existente;Grupo não existente;".
                        dt = oDados.LerFornecedor(drExcel.Item(8).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            sExiste = 1
                            sDescr = sDescr & "Fornecedor não existente;"
                        End If
                    End If
                    'Armazem
                    If drExcel.Item(15).ToString > "" Then
                        dt = oDados.LerArmazem(drExcel.Item(15).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            sExiste = 1
                            sDescr = sDescr & "Armazém não existente;"
                        End If
                    End If

                    'GRUPO
                    If drExcel.Item(1).ToString > "" Then
                        dt = oDados.LerGrupo(drExcel.Item(1).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            sExiste = 1
                            sDescr = sDescr & "Grupo não existente;"
                        End If
                    End If
                    'FAMILIA
                    If drExcel.Item(2).ToString > "" Then
                        If drExcel.Item(1).ToString > "" Then
                            ' A family is looked up together with its group and only when the
                            ' group cell is filled; a family without a group is not checked.
                            dt = oDados.LerFamilia(drExcel.Item(1).ToString, drExcel.Item(2).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                sExiste = 1
                                sDescr = sDescr & "Grupo/Família não existente;"
                            End If
                        End If
                    End If
                    'SubFamilia
                    If drExcel.Item(3).ToString > "" Then
                        If drExcel.Item(1).ToString > "" And drExcel.Item(2).ToString > "" Then
                            ' A subfamily is only checked when group and family are both filled,
                            ' and is looked up under that pair.
                            dt = oDados.LerSubFamilia(drExcel.Item(1).ToString, drExcel.Item(2).ToString, drExcel.Item(3).ToString)
                            If dt.Rows.Count > 0 Then
                            Else
                                bTudoOk = False
                                sExiste = 1
                                sDescr = sDescr & "Grupo/Família/SubFamília não existente;"
                            End If
                        End If
                    End If
                    'Fornecedor Ajuda
                    If drExcel.Item(19).ToString > "" Then
                        ' Column 19 is checked against the same supplier lookup as column 8.
                        dt = oDados.LerFornecedor(drExcel.Item(19).ToString)
                        If dt.Rows.Count > 0 Then
                        Else
                            bTudoOk = False
                            sExiste = 1
                            sDescr = sDescr & "Fornecedor Ajuda não existente;"
                        End If
                    End If

                    'VERIFICAR DATA
                    'preencher registos
                    row("Artigo") = Mid(Trim(TransformaEmString(drExcel.Item(0))), 1, 15)
                    ' Group, family and subfamily are trimmed and cut to 6 characters; longer
                    ' codes are stored cut without raising an error.
                    row("Grupo") = Mid(Trim(drExcel.Item(1).ToString), 1, 6)
                    row("Familia") = Mid(Trim(drExcel.Item(2).ToString), 1, 6)
                    row("SubFamilia") = Mid(Trim(drExcel.Item(3).ToString), 1, 6)
                    ' Numeric text is stored with dots turned into commas, e.g. "12.50" becomes
                    ' "12,50"; no numeric check is made here.
                    row("PVP1") = Replace(drExcel.Item(5).ToString, ".", ",")
                    ' A null cell or one whose text is empty both store an empty string.
                    If IsDBNull(drExcel.Item(6)) Or TransformaEmString(drExcel.Item(6)) = "" Then
                        row("Inativo") = ""
                    Else
                        row("Inativo") = drExcel.Item(6)
                    End If
                    row("QtdEmb") = Replace(drExcel.Item(7).ToString, ".", ",")
                    row("Forn") = Mid(Trim(drExcel.Item(8).ToString), 1, 15)
                    If Not IsDBNull(drExcel.Item(9)) Then
                        ' Reads the cell as dd/mm/yyyy by position: for "25/12/2024" the year is
                        ' taken from characters 7 to 10 ("2024"), the month from 4 to 5 ("12") and
                        ' the day from 1 to 2 ("25").
                        iAno = TransformaEmInteiro(Mid(drExcel.Item(9), 7, 4))
                        iMes = TransformaEmInteiro(Mid(drExcel.Item(9), 4, 2))
                        iDia = TransformaEmInteiro(Mid(drExcel.Item(9), 1, 2))
                        ' Accepts years from 2020 on, months 1 to 12 and the days that the month has.
                        If iAno >= 2020 AndAlso iMes > 0 AndAlso iMes <= 12 AndAlso iDia > 0 AndAlso iDia <= Date.DaysInMonth(iAno, iMes) Then
                        Else
                            ' AndAlso stops before Date.DaysInMonth when the month is outside 1 to
                            ' 12, so that call never gets a bad month. E.g. "31/04/2024" fails
                            ' because April has 30 days, and the row gets code 2.
                            bTudoOk = False
                            sExiste = 2
                            sDescr = sDescr & "DataPr errada"
                        End If
                    End If
                    ' The date text is stored as read, cut to 15 characters, whether or not it
                    ' passed the check.
                    row("DataPr") = Mid(Trim(drExcel.Item(9).ToString), 1, 15)
                    row("PrecoPr") = Replace(drExcel.Item(10).ToString, ".", ",")
                    row("DescPr") = Replace(drExcel.Item(11).ToString, ".", ",")
                    row("PVP3") = Replace(drExcel.Item(12).ToString, ".", ",")
                    row("Vazio") = ""
                    row("ArtigoArm") = Mid(drExcel.Item(14).ToString, 1, 15)
                    row("Arm") = Mid(drExcel.Item(15).ToString, 1, 15)


                    row("StkMin") = Replace(drExcel.Item(16).ToString, ".", ",")
                    row("StkMax") = Replace(drExcel.Item(17).ToString, ".", ",")
                    If IsDBNull(drExcel.Item(18)) Or TransformaEmString(drExcel.Item(18)) = "" Then
                        row("Cont") = ""
                    Else
                        row("Cont") = drExcel.Item(18)
                    End If
                    row("FornAjuda") = Mid(Trim(drExcel.Item(19).ToString), 1, 15)

                    'Descricao
                    If sExiste = 0 Then
                        ' Descr holds the description cut to 80 characters only for a clean row;
                        ' otherwise it holds the collected error messages.
                        row("Descr") = Mid(Trim(drExcel.Item(4).ToString), 1, 80)
                    Else
                        row("Descr") = sDescr
                    End If

                    row("EXISTE") = sExiste

                    ' Any nonzero code, 1 or 2, marks the row with "Erro".
                    If sExiste > 0 Then
                        row("Erro") = "Erro"
                    Else
                        row("Erro") = ""
                    End If
                    'ADICIONAR 
                    myExcel.Rows.Add(row)

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Checks spreadsheet rows of article, two prices, length and width. Every non-empty article is
    ''' kept, and errors go into Erro rather than Descr.
    ''' </summary>
    Sub PreencheExcel_ralveRo()
        Dim dt As DataTable

        Dim sDescr = ""
        Dim sExiste As String
        Dim lContador As Long = -1
        bTudoOk = True

        For Each drExcel As DataRow In dtExcel.Rows
            lContador = lContador + 1
            ' As in PreencheExcel_GALRONIX, row 0 of dtExcel is skipped.
            If lContador > 0 Then
                'MOVER DADOS DO EXCEL PARA DBANCO DE DADOS
                Dim row As DataRow

                row = myExcel.NewRow()
                ' Only the article cell decides whether a row is kept; a null article drops the
                ' row silently.
                If Not IsDBNull(drExcel.Item(0)) Then

                    sExiste = 0

                    'VERIFICAR ERROS
                    dt = oDados.LerArtigo(drExcel.Item(0))
                    ' A missing article still keeps the row with code 1, but bTudoOk is only
                    ' cleared later, once sExiste is tested.
                    If dt.Rows.Count = 0 Then
                        sExiste = 1
                        row("Artigo") = drExcel.Item(0)
                        row("Erro") = "Artigo não existente!"
                    Else
                        row("Artigo") = drExcel.Item(0)
                        ' The description comes from the Nome field of the first row returned by
                        ' the lookup.
                        sDescr = dt.Rows(0).Item("Nome")
                        row("Descr") = sDescr
                    End If

                    If Not IsDBNull(drExcel.Item(1)) And Not drExcel.Item(1) Is Nothing Then
                        ' Only text that IsNumeric accepts is stored, with dots turned into
                        ' commas; "abc" stores nothing and flags the row.
                        If IsNumeric(drExcel.Item(1)) Then
                            row("PVPsIVA") = Replace(drExcel.Item(1).ToString, ".", ",")
                        Else
                            bTudoOk = False
                            sExiste = 1
                            ' Erro keeps only the last message written: if the article is missing
                            ' and the PVP is not numeric, Erro ends as "Preço PVP errado!".
                            row("Erro") = "Preço PVP errado!"
                        End If
                    End If

                    If Not IsDBNull(drExcel.Item(2)) And Not drExcel.Item(2) Is Nothing Then
                        If IsNumeric(drExcel.Item(2)) Then
                            row("M2") = Replace(drExcel.Item(2).ToString, ".", ",")
                        Else
                            bTudoOk = False
                            sExiste = 1
                            row("Erro") = "Preço M2 errado!"
                        End If
                    End If
                    ' Length and width get the same dot-to-comma change but no numeric check.
                    row("Comp") = Replace(drExcel.Item(3).ToString, ".", ",")
                    row("Larg") = Replace(drExcel.Item(4).ToString, ".", ",")
                    row("EXISTE") = sExiste

                    ' Code 1 from any check clears bTudoOk here; a clean row has any earlier Erro
                    ' text cleared.
                    If sExiste > 0 Then
                        bTudoOk = False
                    Else
                        row("Erro") = ""
                    End If
                    'ADICIONAR 
                    myExcel.Rows.Add(row)

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the grid's common appearance and lets the caller choose whether rows can be added,
    ''' removed or edited.
    ''' </summary>
    Sub ActGrelha(bPodeAdicionar As Boolean, bPodeApagar As Boolean, bPodeEditar As Boolean)
        With Grid
            .GridVisualStyles = GridVisualStyles.Office2016Colorful

            ' Enable Autosize of columns to the content.
            .EnableAutoSize = True

            ' Sets the Row Height to 20pixels 
            .Table.DefaultRecordRowHeight = 20
            .Table.DefaultColumnHeaderRowHeight = 20

            'Preferencias da lista
            .AllowedOptimizations = EngineOptimizations.DisableCounters
            ' One row at a time can be selected, drawn in the selection colour.
            .TableOptions.ListBoxSelectionMode = SelectionMode.One
            .TableOptions.ListBoxSelectionColorOptions = GridListBoxSelectionColorOptions.ApplySelectionColor
            ' The three flags map straight to the table descriptor's edit, add and remove
            ' permissions.
            .TableDescriptor.AllowEdit = bPodeEditar
            .TableDescriptor.AllowNew = bPodeAdicionar
            .TableDescriptor.AllowRemove = bPodeApagar

            .TopLevelGroupOptions.ShowCaption = False
            .BorderStyle = BorderStyle.None

        End With
    End Sub

    ''' <summary>
    ''' Binds myExcel to the grid and sets width, header, alignment and format for each named
    ''' column. These names must match columns of myExcel for the lookups to find them.
    ''' </summary>
    Sub ActGrelhaCampos_Grilo()
        Dim tcds As GridConditionalFormatDescriptor
        With Grid
            'Como fonte de dados coloca-se a tabela temporaria
            .DataSource = myExcel

            ' Selection is by whole row and alpha-blended with BlueViolet, so the red error colour
            ' still shows through a selected row.
            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet

            .TopLevelGroupOptions.ShowCaption = False


            'Condições ao modo de aparecimento pode fazer se por cada setor ou totalmente pela mesma condiçao.
            'O campo existe deve estar sempre a 0 nos determinados setores
            tcds = New GridConditionalFormatDescriptor()
            tcds.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(Color.Red)
            tcds.Appearance.AnyRecordFieldCell.TextColor = Color.White
            ' Both error codes, 1 and 2, match this expression, so any failed row is shown red
            ' with white text.
            tcds.Expression = "[Existe] >0"
            .TableDescriptor.ConditionalFormats.Add(tcds)


            '------------------------------------------------------------------------------------------------------------------------------------------------------------
            'campos visiveis
            '------------------------------------------------------------------------------------------------------------------------------------------------------------
            .TableDescriptor.Columns("Artigo").Width = 100

            .TableDescriptor.Columns("Artigo").HeaderText = "Artigo"
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Artigo").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            '-----------------------
            .TableDescriptor.Columns("Descr").Width = 490

            .TableDescriptor.Columns("Descr").HeaderText = "Descrição Artigo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            '-----------------------
            .TableDescriptor.Columns("Moeda").Width = 60

            .TableDescriptor.Columns("Moeda").HeaderText = "Moeda"
            .TableDescriptor.Columns("Moeda").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Moeda").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            '---------------------
            .TableDescriptor.Columns("Linha").Width = 40

            .TableDescriptor.Columns("Linha").HeaderText = "Linha"
            .TableDescriptor.Columns("Linha").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("Linha").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            '-----------------------
            .TableDescriptor.Columns("DataInicio").Width = 80 'campos da grelha

            .TableDescriptor.Columns("DataInicio").HeaderText = "Data Início"
            .TableDescriptor.Columns("DataInicio").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("DataInicio").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("DataInicio").Appearance.AnyRecordFieldCell.ShowButtons = GridShowButtons.Show
            '-----------------------
            .TableDescriptor.Columns("PVP").Width = 90

            .TableDescriptor.Columns("PVP").HeaderText = "PVP s/IVA"
            .TableDescriptor.Columns("PVP").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVP").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' In the three-section format the empty middle section lets negatives use the first
            ' pattern, and the third section shows zero as a blank.
            .TableDescriptor.Columns("PVP").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            '-----------------------
            .TableDescriptor.Columns("PVPIVA").Width = 90

            .TableDescriptor.Columns("PVPIVA").HeaderText = "PVP c/IVA"
            .TableDescriptor.Columns("PVPIVA").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            .TableDescriptor.Columns("PVPIVA").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("PVPIVA").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            '-----------------------
            .TableDescriptor.Columns("Existe").Width = 80

            .TableDescriptor.Columns("Existe").HeaderText = "Existe"
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Existe").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            ' Existe stays in the table descriptor, which the conditional format needs, but is
            ' hidden from view.
            .TableDescriptor.VisibleColumns.Remove("Existe")

            '-----------------------
        End With

    End Sub


End Class
