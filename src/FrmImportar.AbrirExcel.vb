' Reads the connection settings into mySession, lets the user pick an Excel workbook, loads one of
' its sheets into dtExcel with Syncfusion XlsIO, then rebuilds that data as a layout-specific
' table in myExcel for the grid. A load runs from Bt_Folder_Click to EscolheFolder, which calls
' OpenFile_Excel, then AbrirExcel, then CarregaGrelha. CarregaGrelha uses sVersaoAPP to choose a
' CriaExcel_ routine, a PreencheExcel_ routine and an ActGrelhaCampos_ routine. These methods
' share the form-level dtExcel (raw sheet rows), myExcel (rows built for display), bTudoOk
' (validation result) and bOk (load success). BtConf and Bt_Excel are disabled before each load
' and are only re-enabled inside CarregaGrelha.
Imports Syncfusion.XlsIO

Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds mySession from the settings file. Geral.Base.Ligacaodados_Criar is called first to
    ''' ask for connection data when the file does not exist, when bPedeBD is True, or when any of
    ''' the four SQL keys is empty. If that call returns False, End terminates the whole
    ''' application. Otherwise LigacaoBaseDados reads the connection details from the same file.
    ''' </summary>
    Private Sub LigaBD(ByVal bPedeBD As Boolean)
        Dim sFile As String = String.Empty
        ' Lets the form see key presses before the focused control does, which FrmImportar_KeyDown
        ' depends on.
        Me.KeyPreview = True

        Dim oPastas As New Geral.Base()
        ' Creates the Lorveno folder under the user profile so that the settings file path built
        ' from it below has a directory to live in.
        oPastas.Directoria_Criar(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno")
        oPastas = Nothing

        ' Settings live in <user profile>\Lorveno\<sFicheiroisi>.isi.
        sFile = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno\" & sFicheiroisi & ".isi"

        ' mySession is replaced on every call, so any connection values from a previous call are
        ' dropped until LigacaoBaseDados succeeds again.
        mySession = New cl_sessao With {.FicheiroIni = sFile}

        Dim stringdeLigacaoDados As String = String.Empty
        Dim sServidor As String = String.Empty
        Dim sUsername As String = String.Empty
        Dim sPassword As String = String.Empty
        Dim sBaseDados As String = String.Empty

        'isi
        Dim oArqDefs As New Geral.ini With {.FicheiroIni = sFile}
        Dim oS As Geral.Base

        ' A missing settings file always prompts for connection data, whatever bPedeBD says.
        If Not System.IO.File.Exists(mySession.FicheiroIni) Then

            oS = New Geral.Base
            ' If the user cancels or creation fails, End shuts down the application immediately
            ' rather than continuing without connection settings.
            If Not oS.Ligacaodados_Criar(mySession.FicheiroIni) Then
                oS = Nothing
                End
            End If
        Else

            If bPedeBD = False Then

                ' Or evaluates all four reads even when the first key is already empty. Any one
                ' empty value is enough to re-prompt for connection data.
                If oArqDefs.Ler("SQL", "Servidor", False) = "" Or
                    oArqDefs.Ler("Sql", "Username", False) = "" Or
                    oArqDefs.Ler("Sql", "Password", False) = "" Or
                    oArqDefs.Ler("Sql", "Empresa", False) = "" Then

                    oS = New Geral.Base

                    If Not oS.Ligacaodados_Criar(mySession.FicheiroIni) Then
                        oS = Nothing
                        End
                    End If

                End If

            Else

                ' When bPedeBD is True the prompt is forced, even if the file is complete.
                oS = New Geral.Base

                If Not oS.Ligacaodados_Criar(mySession.FicheiroIni) Then
                    oS = Nothing
                    End
                End If

            End If

        End If

        ' Every path that did not end the application reaches this point, so the connection is
        ' always attempted after the prompts above.
        oS = New Geral.Base

        ' The five empty strings are handed to LigacaoBaseDados. They are copied into mySession
        ' only when it returns True; on False, mySession keeps just FicheiroIni.
        If oS.LigacaoBaseDados(stringdeLigacaoDados, sServidor, sUsername, sPassword, sBaseDados,
               mySession.FicheiroIni) Then
            With mySession
                .ConnectionString = stringdeLigacaoDados
                .Servidor = sServidor
                .SqlUser = sUsername
                .SqlPassword = sPassword
                .NomeBaseDados = sBaseDados
                .FicheiroIni = sFile

            End With
        End If

        oS = Nothing

    End Sub

    ''' <summary>
    ''' Makes Enter act as Tab and Escape as Shift+Tab, moving focus forward or back, and records
    ''' the direction in bValidar. KeyData includes modifiers, so Shift+Enter, for example, matches
    ''' neither case.
    ''' </summary>
    Private Sub FrmImportar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyData = Keys.Enter Then
            ' Stops the original key from reaching the focused control, so only the simulated Tab
            ' is processed.
            e.SuppressKeyPress = True
            System.Windows.Forms.SendKeys.Send("{TAB}")
            bValidar = True
        End If

        If e.KeyData = Keys.Escape Then
            e.SuppressKeyPress = True
            System.Windows.Forms.SendKeys.Send("+{TAB}")
            bValidar = False
        End If

    End Sub

    ''' <summary>
    ''' Asks for a workbook, loads it into dtExcel, and builds the grid only when the load succeeded
    ''' and the sheet has data rows.
    ''' </summary>
    Sub EscolheFolder()

        Dim f As String
        Dim bOk As Boolean = True
        ' On cancel OpenFile_Excel returns Nothing. VB compares Nothing with "" as equal, so the
        ' If below skips all the work.
        f = OpenFile_Excel()

        Try
            If f <> "" Then
                Tb_Folder.Text = f
                AbrirExcel(f, bOk)
                ' AbrirExcel sets this to False when the required sheet is missing or the sheet
                ' can't be read. Both cases have already shown their own message.
                If bOk Then
                    ' AbrirExcel exports the sheet with its first used row as column names, so a
                    ' sheet that holds only a header row gives zero rows here.
                    If dtExcel.Rows.Count > 0 Then
                        CarregaGrelha()

                    Else
                        MsgBox("Excel sem conteúdo!", vbCritical, sNomeAplicacao)
                    End If
                End If
            End If
        Catch ex As Exception
            ' This catches exceptions from the workbook Open call, which sits outside AbrirExcel's
            ' own Try, and from CarregaGrelha. The path box is then cleared and focus goes back to
            ' the button.
            MsgBox(ex.Message, vbCritical, sNomeAplicacao)
            Tb_Folder.Text = ""
            Bt_Folder.Select()
        End Try

    End Sub

    Private Sub Bt_Folder_Click(sender As System.Object, e As System.EventArgs) Handles Bt_Folder.Click

        ' Disabled before loading so the confirm and Excel buttons cannot act on the grid of a
        ' previous file; CarregaGrelha turns them back on when the new rows pass.
        BtConf.Enabled = False
        Bt_Excel.Enabled = False
        EscolheFolder()

    End Sub

    ''' <summary>
    ''' Shows a single-file dialog and returns the chosen path, or Nothing if the user cancels.
    ''' </summary>
    Public Function OpenFile_Excel() As String

        ' Open Dialog
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog()
        With OpenFileDialog1

            .AddExtension = True
            'With the AddExtension property set to True,
            'the file extension is automatically added after the file name is typed
            .Filter = "Excel |*.xls*"
            .Multiselect = False
            .Title = "Selecione um Ficheiro"
            ' With CheckFileExists off, a typed name that does not exist is accepted. Opening it
            ' then fails in AbrirExcel and the error surfaces in EscolheFolder's Catch.
            .CheckFileExists = False
            .CheckPathExists = True
            .FileName = ""
        End With

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Return OpenFileDialog1.FileName

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Opens the workbook with a new XlsIO engine and exports one worksheet into dtExcel. It sets
    ''' bOk to False when the wrong sheet is given or the export fails. Open is outside the Try, so
    ''' a file that cannot be opened throws to the caller.
    ''' </summary>
    Public Sub AbrirExcel(ByVal sFile As String, ByRef bOk As Boolean)

        Dim excelEngine As New ExcelEngine
        Dim application As IApplication = excelEngine.Excel
        Dim workbook As IWorkbook = application.Workbooks.Open(sFile)

        Try
            Dim worksheet As IWorksheet

            ' For sVersaoAPP "J" the sheet must be named Sage. Every other version takes the first
            ' worksheet, whatever its name.
            If sVersaoAPP = "J" Then
                worksheet = workbook.Worksheets.Item("Sage")

                If IsNothing(worksheet) Then
                    MsgBox("Folha de Excel errada!", vbCritical, sNomeAplicacao)
                    bOk = False
                    ' bOk is already False here, so EscolheFolder skips CarregaGrelha after this
                    ' message.
                    Exit Sub
                End If

            Else
                worksheet = workbook.Worksheets(0)
            End If

            ' UsedRange limits the export to cells that contain data. With the ColumnNames option,
            ' the range's first row becomes the DataTable headers, so dtExcel's rows start at the
            ' sheet's second used row.
            dtExcel = worksheet.ExportDataTable(worksheet.UsedRange, ExcelExportDataTableOptions.ColumnNames)

            workbook.Close()
            ' Turns off the exception the engine would otherwise raise on disposal because the
            ' workbook was opened but never saved.
            excelEngine.ThrowNotSavedOnDestroy = False
            excelEngine.Dispose()

        Catch ex As Exception
            ' Export or sheet errors are reported here, and bOk tells EscolheFolder not to build
            ' the grid.
            MsgBox(ex.Message, vbCritical, sNomeAplicacao)
            bOk = False
            Tb_Folder.Text = ""
            Bt_Folder.Select()
        End Try


    End Sub

    ''' <summary>
    ''' Makes the grid visible, then runs four steps for the current sVersaoAPP: CriaExcel_ creates
    ''' a fresh myExcel schema, PreencheExcel_ fills and checks it from dtExcel, ActGrelha(False,
    ''' False, False) runs, and ActGrelhaCampos_ runs. The order matters because filling writes into
    ''' the table that CriaExcel_ has just created.
    ''' </summary>
    Sub CarregaGrelha()

        Grid.Visible = True

        Select Case sVersaoAPP

            Case "A"
                ' Version A has two layouts: an empty sSinalArtigos selects the price-line layout,
                ' and any other value selects the stock-parameter layout.
                If sSinalArtigos = "" Then

                    CriaExcel_Grilo()

                    PreencheExcel_Grilo()

                    ActGrelha(False, False, False)
                    ActGrelhaCampos_Grilo()

                Else

                    CriaExcel_Grilo_Artigos()

                    PreencheExcel_Grilo_Artigos()

                    ActGrelha(False, False, False)
                    ActGrelhaCampos_Grilo_Artigos()

                End If


            Case "B"

                CriaExcel_Valritec()

                PreencheExcel_Valritec()

                ActGrelha(False, False, False)
                ActGrelhaCampos_Valritec()

            Case "C"

                CriaExcel_MibeVel()

                PreencheExcel_MibeVel()

                ActGrelha(False, False, False)
                ActGrelhaCampos_MibeVel()

            Case "D"

                CriaExcel_Torlelor()

                PreencheExcel_Torlelor()

                ActGrelha(False, False, False)
                ActGrelhaCampos_Torlelor()

            Case "E"

                CriaExcel_JalveLia()

                PreencheExcel_JalveLia()

                ActGrelha(False, False, False)
                ActGrelhaCampos_JalveLia()

            Case "F"

                CriaExcel_ABA()

                PreencheExcel_ABA()

                ActGrelha(False, False, False)
                ActGrelhaCampos_ABA()

            Case "G"

                CriaExcel_Zenrilio()

                PreencheExcel_Zenrilio()

                ActGrelha(False, False, False)
                ActGrelhaCampos_Zenrilio()

            Case "H"

                CriaExcel_SOLSANO()

                PreencheExcel_SOLSANO()

                ActGrelha(False, False, False)
                ActGrelhaCampos_SOLSANO()

            Case "I"

                CriaExcel_GALRONIX()

                PreencheExcel_GALRONIX()

                ActGrelha(False, False, False)
                ActGrelhaCampos_GALRONIX()

            Case "J"

                CriaExcel_ralveRo()

                PreencheExcel_ralveRo()

                ActGrelha(False, False, False)
                ActGrelhaCampos_ralveRo()

        End Select

        ' If sVersaoAPP matches none of the cases, myExcel is not rebuilt, and this count reads
        ' whatever table it held before.
        If myExcel.Rows.Count > 0 Then

            ' bTudoOk is False when any row failed a check. For versions D to H the buttons are
            ' still enabled, so anomalous rows can be confirmed. For the other versions the
            ' buttons stay disabled from Bt_Folder_Click and the grid only shows the anomalies.
            If bTudoOk = False Then
                MsgBox("Existem anomalias na importação!", vbCritical, sNomeAplicacao)
                If sVersaoAPP = "D" Or sVersaoAPP = "E" Or sVersaoAPP = "F" Or sVersaoAPP = "G" Or sVersaoAPP = "H" Then
                    Grid.Visible = True
                    BtConf.Enabled = True
                    Bt_Excel.Enabled = True
                End If
            Else
                Grid.Visible = True
                BtConf.Enabled = True
                Bt_Excel.Enabled = True
            End If

        Else
            MsgBox("Não existem linhas a importar!", vbCritical, sNomeAplicacao)
        End If


    End Sub

    ''' <summary>
    ''' Price-line layout for version A. Linha is Int16, DataInicio is Date and both prices are
    ''' Decimal, so values stored here must convert to those types. Existe holds the row's check
    ''' code.
    ''' </summary>
    Sub CriaExcel_Grilo()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("Moeda", GetType(String))
        myExcel.Columns.Add("Linha", GetType(Int16))
        myExcel.Columns.Add("DataInicio", GetType(Date))
        myExcel.Columns.Add("PVP", GetType(Decimal))
        myExcel.Columns.Add("PVPIVA", GetType(Decimal))

        myExcel.Columns.Add("Existe", GetType(String))


    End Sub

    ''' <summary>
    ''' Stock-parameter layout for version A. Every column is String, so any cell text can be stored
    ''' without a conversion error.
    ''' </summary>
    Sub CriaExcel_Grilo_Artigos()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("StkMin", GetType(String))
        myExcel.Columns.Add("DiasStkMin", GetType(String))
        myExcel.Columns.Add("PontoEnc", GetType(String))
        myExcel.Columns.Add("DiasPontoEnc", GetType(String))
        myExcel.Columns.Add("StkMax", GetType(String))
        myExcel.Columns.Add("DiasStkMax", GetType(String))
        myExcel.Columns.Add("QtdMinEnc", GetType(String))
        myExcel.Columns.Add("QtdMinApr", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))


    End Sub

    ''' <summary>
    ''' Layout for version B. From this layout onward, every layout ends with both Existe and Erro,
    ''' whereas the two version A layouts have only Existe.
    ''' </summary>
    Sub CriaExcel_Valritec()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("Fornec", GetType(String))
        myExcel.Columns.Add("UltPCompra", GetType(String))
        myExcel.Columns.Add("PrStandard", GetType(String))
        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("PVPcIVA", GetType(String))
        myExcel.Columns.Add("PCPsIVA", GetType(String))
        myExcel.Columns.Add("PCPcIVA", GetType(String))
        myExcel.Columns.Add("StkMin", GetType(String))
        myExcel.Columns.Add("StkMax", GetType(String))
        myExcel.Columns.Add("Fam", GetType(String))
        myExcel.Columns.Add("SubFam", GetType(String))
        myExcel.Columns.Add("Grupo", GetType(String))
        myExcel.Columns.Add("Inativo", GetType(String))
        myExcel.Columns.Add("ACFornec", GetType(String))
        myExcel.Columns.Add("ACRef", GetType(String))
        myExcel.Columns.Add("ACDescr", GetType(String))
        myExcel.Columns.Add("CLAssociado", GetType(String))
        myExcel.Columns.Add("CLSubstituto", GetType(String))
        myExcel.Columns.Add("CLUDI", GetType(String))
        myExcel.Columns.Add("CLCDM", GetType(String))
        myExcel.Columns.Add("CLAESCULAP", GetType(String))
        myExcel.Columns.Add("CLNOPA", GetType(String))
        myExcel.Columns.Add("CLNPDM", GetType(String))
        myExcel.Columns.Add("CLDataCriar", GetType(String))
        myExcel.Columns.Add("CLGarantia", GetType(String))
        myExcel.Columns.Add("CLMarca", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    Sub CriaExcel_MibeVel()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("Grupo", GetType(String))
        myExcel.Columns.Add("Familia", GetType(String))
        myExcel.Columns.Add("Unidade", GetType(String))
        myExcel.Columns.Add("Barras", GetType(String))
        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version D. It keeps both the code as read (ArtigoLido) and the barcode alongside
    ''' the resolved Artigo.
    ''' </summary>
    Sub CriaExcel_Torlelor()

        myExcel = New DataTable
        myExcel.Columns.Add("ArtigoLido", GetType(String))
        myExcel.Columns.Add("CodBarras", GetType(String))
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        ' Unlike most formats, Torlelor keeps its prices as Decimal, not text.
        myExcel.Columns.Add("PVPSIVA", GetType(Decimal))
        myExcel.Columns.Add("PVPCIVA", GetType(Decimal))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version E. It has the same six columns, in the same order, as the version H
    ''' layout in CriaExcel_SOLSANO.
    ''' </summary>
    Sub CriaExcel_JalveLia()

        myExcel = New DataTable
        myExcel.Columns.Add("RefArtigo", GetType(String))
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version F and the widest one. It holds article data, suppliers, prices, stock
    ''' levels and barcode fields, all as text.
    ''' </summary>
    Sub CriaExcel_ABA()

        myExcel = New DataTable
        myExcel.Columns.Add("Codigo", GetType(String))
        myExcel.Columns.Add("Abrev", GetType(String))
        myExcel.Columns.Add("Nome", GetType(String))
        myExcel.Columns.Add("IVA", GetType(String))
        myExcel.Columns.Add("Observ", GetType(String))
        myExcel.Columns.Add("BlNotas", GetType(String))
        myExcel.Columns.Add("Grupo", GetType(String))
        myExcel.Columns.Add("Familia", GetType(String))
        myExcel.Columns.Add("SubFamil", GetType(String))
        myExcel.Columns.Add("CtrStock", GetType(String))
        myExcel.Columns.Add("CodPautal", GetType(String))
        myExcel.Columns.Add("Peso", GetType(String))
        myExcel.Columns.Add("PesoLiq", GetType(String))
        myExcel.Columns.Add("Fornec", GetType(String))
        myExcel.Columns.Add("QtdMinEn", GetType(String))
        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("PCPsIVA", GetType(String))
        myExcel.Columns.Add("RefArt", GetType(String))
        myExcel.Columns.Add("Forneced", GetType(String))
        myExcel.Columns.Add("UnBase", GetType(String))
        myExcel.Columns.Add("PrProx", GetType(String))
        myExcel.Columns.Add("DescProx", GetType(String))
        myExcel.Columns.Add("StkMin", GetType(String))
        myExcel.Columns.Add("StkMax", GetType(String))
        myExcel.Columns.Add("PontoEnc", GetType(String))
        myExcel.Columns.Add("ArtSubs", GetType(String))
        myExcel.Columns.Add("ArtAssoc", GetType(String))
        myExcel.Columns.Add("Inativo", GetType(String))
        myExcel.Columns.Add("DescontoCompra", GetType(String))
        myExcel.Columns.Add("PVP2", GetType(String))
        myExcel.Columns.Add("PVP3", GetType(String))
        myExcel.Columns.Add("CLA05", GetType(String))
        myExcel.Columns.Add("CLA06", GetType(String))
        myExcel.Columns.Add("PrzEntVn", GetType(String))
        myExcel.Columns.Add("Barras", GetType(String))
        myExcel.Columns.Add("QtdBarras", GetType(String))
        myExcel.Columns.Add("UnBarras", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version G. It has no description column, and it carries ten classification
    ''' columns plus the accounting fields.
    ''' </summary>
    Sub CriaExcel_Zenrilio()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Grupo", GetType(String))
        myExcel.Columns.Add("Familia", GetType(String))
        myExcel.Columns.Add("SubFamilia", GetType(String))
        myExcel.Columns.Add("CL01", GetType(String))
        myExcel.Columns.Add("CL02", GetType(String))
        myExcel.Columns.Add("CL03", GetType(String))
        myExcel.Columns.Add("CL04", GetType(String))
        myExcel.Columns.Add("CL05", GetType(String))
        myExcel.Columns.Add("CL06", GetType(String))
        myExcel.Columns.Add("CL07", GetType(String))
        myExcel.Columns.Add("CL08", GetType(String))
        myExcel.Columns.Add("CL09", GetType(String))
        myExcel.Columns.Add("CL10", GetType(String))
        myExcel.Columns.Add("Exercicio", GetType(String))
        myExcel.Columns.Add("ContaInv", GetType(String))
        myExcel.Columns.Add("ContaVendas", GetType(String))
        myExcel.Columns.Add("ContaCompras", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))

        myExcel.Columns.Add("Erro", GetType(String))


    End Sub

    ''' <summary>
    ''' Layout for version H, identical in columns to CriaExcel_JalveLia.
    ''' </summary>
    Sub CriaExcel_SOLSANO()

        myExcel = New DataTable
        myExcel.Columns.Add("RefArtigo", GetType(String))
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version I, all String columns, including one named Vazio.
    ''' </summary>
    Sub CriaExcel_GALRONIX()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Grupo", GetType(String))
        myExcel.Columns.Add("Familia", GetType(String))
        myExcel.Columns.Add("SubFamilia", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("PVP1", GetType(String))
        myExcel.Columns.Add("Inativo", GetType(String))
        myExcel.Columns.Add("QtdEmb", GetType(String))
        myExcel.Columns.Add("Forn", GetType(String))
        myExcel.Columns.Add("DataPr", GetType(String))
        myExcel.Columns.Add("PrecoPr", GetType(String))
        myExcel.Columns.Add("DescPr", GetType(String))
        myExcel.Columns.Add("PVP3", GetType(String))
        myExcel.Columns.Add("Vazio", GetType(String))
        myExcel.Columns.Add("ArtigoArm", GetType(String))
        myExcel.Columns.Add("Arm", GetType(String))
        myExcel.Columns.Add("StkMin", GetType(String))
        myExcel.Columns.Add("StkMax", GetType(String))
        myExcel.Columns.Add("Cont", GetType(String))
        myExcel.Columns.Add("FornAjuda", GetType(String))
        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Layout for version J, the version whose rows come from the worksheet named Sage in
    ''' AbrirExcel.
    ''' </summary>
    Sub CriaExcel_ralveRo()

        myExcel = New DataTable
        myExcel.Columns.Add("Artigo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))

        myExcel.Columns.Add("PVPsIVA", GetType(String))
        myExcel.Columns.Add("M2", GetType(String))

        myExcel.Columns.Add("Comp", GetType(String))
        myExcel.Columns.Add("Larg", GetType(String))

        myExcel.Columns.Add("Existe", GetType(String))
        myExcel.Columns.Add("Erro", GetType(String))

    End Sub

    ''' <summary>
    ''' Copies each dtExcel row into myExcel under the price-line layout and checks it. Sheet
    ''' columns are read by position: 0 article, 1 currency, 2 price line, 3 start date, 4 price, 5
    ''' price with VAT. Every checked row is added, failing or not, so the grid can show each
    ''' anomaly in Descr.
    ''' </summary>
    Sub PreencheExcel_Grilo()

        Dim Dt As DataTable
        Dim NewRow As DataRow
        Dim sMotivo As String = ""
        Dim Existe As String

        Dim iMes As Int16, iAno As Int16, iDia As Int16, iLinha As Int16
        ' cont starts at -1, so the first row of dtExcel gets 0 and is skipped by the test below.
        ' For example, 5 rows in dtExcel give at most 4 rows in myExcel.
        Dim cont As Long = -1

        ' Starts optimistic; any failing check sets bTudoOk False, and CarregaGrelha reads it
        ' afterwards.
        bTudoOk = True

        For Each Row As DataRow In dtExcel.Rows

            cont += 1

            If cont > 0 Then

                NewRow = myExcel.NewRow()

                ' Rows whose article cell is null are left out of myExcel entirely.
                If IsDBNull(Row(0)) = False Then

                    ' Existe is text holding 0, 1 or 2, later compared with numbers through implicit
                    ' conversion. Each check below overwrites Existe and sMotivo, so the row shows
                    ' the message and code of the last failing check.
                    Existe = 0

                    ' When the article exists, its Nome goes into sMotivo, so a row that passes
                    ' every check shows the article name in Descr.
                    Dt = oDados.LerArtigo(Row(0).ToString)
                    If Dt.Rows.Count > 0 Then

                        Existe = 0
                        sMotivo = Dt.Rows(0).Item("Nome")

                    Else
                        bTudoOk = False
                        Existe = 1
                        sMotivo = "Artigo não existente!"
                    End If

                    ' Codes longer than 15 characters after trimming fail, although the first 15
                    ' characters are still stored in Artigo below.
                    If Len(Trim(Row(0))) > 15 Then
                        bTudoOk = False
                        Existe = 1
                        sMotivo = "Artigo errado!"
                    End If

                    ' The date text must be exactly ten characters, with dashes at positions 3 and
                    ' 6, for example 05-03-2021.
                    If Len(Trim(Row(3))) = 10 And Mid(Row(3), 3, 1) = "-" And Mid(Row(3), 6, 1) = "-" Then
                    Else
                        bTudoOk = False
                        Existe = 2
                        sMotivo = "Data errada!"
                    End If

                    ' Mid is 1-based, so 05-03-2021 gives day 5, month 3 and year 2021.
                    iAno = TransformaEmInteiro(Mid(Row(3), 7, 4))
                    iMes = TransformaEmInteiro(Mid(Row(3), 4, 2))
                    iDia = TransformaEmInteiro(Mid(Row(3), 1, 2))

                    ' The year must be 2020 or later, the month 1 to 12 and the day one that the
                    ' month has.
                    If iAno >= 2020 AndAlso iMes > 0 AndAlso iMes <= 12 AndAlso iDia > 0 AndAlso iDia <= Date.DaysInMonth(iAno, iMes) Then
                    Else
                        bTudoOk = False
                        Existe = 2
                        sMotivo = "Data errada!"
                    End If

                    ' The price line number in column 2 must match a row that LerLinhaPreco
                    ' returns.
                    iLinha = TransformaEmInteiro(Trim(Row(2)))
                    Dt = oDados.LerLinhaPreco(iLinha)
                    If Dt.Rows.Count = 0 Then
                        bTudoOk = False
                        Existe = 2
                        sMotivo = "Linha de Preços não existe!"
                    End If

                    If IsNumeric(Row(4)) And IsNumeric(Row(5)) Then
                    Else
                        bTudoOk = False
                        Existe = 1
                        sMotivo = "Preço errado!"
                    End If

                    NewRow("Artigo") = Mid(Trim(Row(0)), 1, 15)
                    NewRow("Descr") = sMotivo

                    ' A null or empty currency defaults to EUR; otherwise the first three
                    ' characters of the trimmed text are kept.
                    If IsDBNull(Row(1)) OrElse Row(1) = "" Then
                        NewRow("Moeda") = "EUR"
                    Else
                        NewRow("Moeda") = Mid(Trim(Row(1)), 1, 3)
                    End If

                    NewRow("Linha") = iLinha

                    ' When the last failing check set code 2 (a date or price line failure), the
                    ' start date is left null instead of storing bad text in the Date column.
                    If Existe = 2 Then
                        bTudoOk = False
                        NewRow("DataInicio") = DBNull.Value
                    Else
                        NewRow("DataInicio") = Mid(Trim(Row(3)), 1, 10)
                    End If

                    ' Dots are turned into commas before conversion, so a price read as 12.50 is
                    ' passed on as 12,50.
                    NewRow("PVP") = TransformaEmDecimal(Replace(Row(4), ".", ","))
                    NewRow("PVPIVA") = TransformaEmDecimal(Replace(Row(5), ".", ","))

                    ' DataTable column lookup falls back to a case-insensitive match, so EXISTE
                    ' reaches the Existe column.
                    NewRow("EXISTE") = Existe


                    myExcel.Rows.Add(NewRow)

                End If

            End If

        Next

    End Sub

End Class
