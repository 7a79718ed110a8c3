' Partial form code that checks the licence, reads and writes per-user settings, switches between
' company databases and writes grid values back to the article data. Settings live in a .isi file
' under the user profile, read and written through Geral.ini. A database switch writes the name
' into the SQL/Empresa key and then calls LigaBD(False). Module-level values such as sVersaoAPP,
' sSinalArtigos and sArtDef are filled here by Licenciamento, LerParametros_EspecificoGrilo and
' LerArtDef, so those must run before the code that reads them, such as LerEmpresa. Database reads
' and writes go through oDados.
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every grid record; for those whose Existe value is 0, it copies PVPsIVA into the
    ''' article's PVPSIVA and M2 into free field CL03. A DBNull cell skips that write, and lookups
    ''' use the Artigo cell as text.
    ''' </summary>
    Public Sub Grava_ralveRo()
        Dim oRecord As Syncfusion.Grouping.Record
        Dim oResults As DataTable
        Dim iRecords As Int16
        iRecords = Grid.Table.Records.Count - 1
        For i As Int16 = 0 To iRecords
            oRecord = Grid.Table.Records.Item(i)
            If oRecord.GetValue("Existe") = 0 Then
                If Not IsDBNull(oRecord.GetValue("PVPsIVA")) Then
                    oResults = oDados.LerArtigo(oRecord.GetValue("Artigo").ToString)
                    ' An article that LerArtigo does not return gets no price update, and nothing
                    ' is inserted for it.
                    If oResults.Rows.Count > 0 Then
                        oResults.Rows(0)("PVPSIVA") = oRecord.GetValue("PVPsIVA")
                        oDados.UpdateArtigo_JalveLia(oResults, oRecord.GetValue("Artigo").ToString)
                    End If
                End If
                If Not IsDBNull(oRecord.GetValue("M2")) Then
                    oResults = oDados.LerCamposLivres(oRecord.GetValue("Artigo").ToString)
                    If oResults.Rows.Count > 0 Then
                        oResults.Rows(0)("CL03") = oRecord.GetValue("M2")
                        oDados.GravarCamposLivres(oResults, oRecord.GetValue("Artigo").ToString)
                    Else
                        Dim oRow As DataRow = oResults.NewRow
                        oRow("Codigo") = oRecord.GetValue("Artigo")
                        oRow("CL01") = ""
                        oRow("CL02") = ""
                        oRow("CL03") = oRecord.GetValue("M2")
                        oRow("CL04") = ""
                        oRow("CL05") = ""
                        oRow("CL06") = ""
                        oRow("CL07") = ""
                        oRow("CL08") = ""
                        oRow("CL09") = ""
                        oRow("CL10") = ""
                        oResults.Rows.Add(oRow)
                        oDados.GravarCamposLivres(oResults, oRecord.GetValue("Artigo").ToString)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks the licence for application 51, the same value as iNumeroAplicacao, and for the
    ''' running assembly version. On failure it shows the message, and End stops the whole program.
    ''' </summary>
    Public Sub Licenciamento()
        Dim DiasRestantes As Long
        Dim objLic As New Geral.Licenca

        objLic.Aplicacao = 51
        objLic.VersaoApp = My.Application.Info.Version.ToString

        If objLic.VerificaLicenca = False Then
            MsgBox(objLic.Mensagem, MsgBoxStyle.Critical, sNomeAplicacao)
            Me.Close()
            End
        End If
        objLic.Info()
        ' DateDiff with "d" counts day boundaries from now to DataValidade, so a date 10 days
        ' ahead gives 10 and shows the warning. An expired date gives a negative number, which is
        ' also at most 15 and still warns.
        DiasRestantes = DateDiff("d", Now, objLic.DataValidade)
        If DiasRestantes <= 15 Then
            MsgBox("Faltam " & DiasRestantes & " dias para terminar a licença!", MsgBoxStyle.Information, sNomeAplicacao)
        End If
        ' Cliente and Versao are read after Info(); sVersaoAPP later chooses the window title in
        ' LerEmpresa.
        sLicenciamento = objLic.Cliente
        sVersaoAPP = objLic.Versao
    End Sub

    ''' <summary>
    ''' Loads the default article from section Artigo, key ArtigoDefeito. If it is empty, it prompts
    ''' until a non-empty value is typed, since Cancel returns "" and re-prompts, and then saves the
    ''' value back.
    ''' </summary>
    Public Sub LerArtDef()
        Dim sFicheiroIni, sCaminho As String
        sCaminho = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno\"
        sFicheiroIni = sCaminho & sFicheiroisi & ".isi"
        Dim Init As New Geral.ini
        Init.FicheiroIni = sFicheiroIni
        sArtDef = Init.Ler("Artigo", "ArtigoDefeito", False)
        If sArtDef = "" Then
            While sArtDef = ""
                sArtDef = InputBox("Artigo", "Artigo Defeito")
            End While
            Init.Escrever("Artigo", "ArtigoDefeito", sArtDef, False)
            Init = Nothing
        End If
    End Sub

    Public Function ProximoNumero() As Int64
        Dim oDt As DataTable
        Dim iNumero As Int64
        ' Returns the Numero column of the first row, or 0 when PrxNumeroArtigo yields no rows.
        oDt = oDados.PrxNumeroArtigo
        If oDt.Rows.Count > 0 Then
            iNumero = oDt.Rows(0)("Numero")
        Else
            iNumero = 0
        End If
        Return iNumero
    End Function

    Public Sub LerEmpresa()
        Dim oDt As DataTable = oDados.LerEmpresa
        If oDt.Rows.Count > 0 Then                      'CONTANDO QUE A TAB21 TENHA UMA LINHA E SÓ UMA
            ' Any version other than "A" gets the plain title. Version "A" chooses between two
            ' titles by whether sSinalArtigos is empty.
            If sVersaoAPP <> "A" Then
                Me.Text = "Importar (" & oDt.Rows(0)("Nome") & " )"
            Else
                If sSinalArtigos = "" Then
                    Me.Text = "Importar Preços (" & oDt.Rows(0)("Nome") & " )"
                Else
                    Me.Text = "Importar Valores Artigos (" & oDt.Rows(0)("Nome") & " )"
                End If
            End If
        End If
    End Sub

    Public Sub LerParamApl()
        Dim oDt As DataTable = oDados.LerParamApl()
        ' With no parameter row, sRegIvaNc keeps whatever value it held before.
        If oDt.Rows.Count > 0 Then
            sRegIvaNc = oDt.Rows(0)("RegIvaNc")
        End If
    End Sub

    Private Sub Bt_BD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_BD.Click
        ' After LigaBD runs with True, the title is rebuilt from the company row read afterwards.
        bPedeBD = True
        LigaBD(bPedeBD)
        LerEmpresa()
    End Sub

    ''' <summary>
    ''' Looks for an article whose code is the longest proper prefix of sArt, dropping one character
    ''' from the end on each pass; the full string itself is never tried. For "ABC12" it tries
    ''' "ABC1", "ABC", "AB" and "A". The first hit fills name, Iva and code; with no hit, or with
    ''' sArt shorter than two characters, all three outputs are cleared.
    ''' </summary>
    Public Sub EncontrarArtigos_Torlelor(ByVal sArt As String, ByRef sDes As String, ByRef sArtigo As String, ByRef iIva As Int16)
        Dim X, T As Int16
        T = Len(sArt)
        Dim sArtigoAux As String
        Dim oDt As DataTable
        For X = 1 To T - 1
            sArtigoAux = Mid(sArt, 1, T - X)
            oDt = oDados.LerArtigo(sArtigoAux)
            If oDt.Rows.Count > 0 Then
                sDes = oDt.Rows(0)("Nome")
                iIva = oDt.Rows(0)("Iva")
                sArtigo = sArtigoAux
                Exit Sub
            End If
        Next
        sArtigo = ""
        sDes = ""
        iIva = 0
    End Sub

    Private Sub Rb_Artigos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rb_Artigos.CheckedChanged
        ' Tb_Campo and Lb_Campo are shown only in article mode; the bar-code option hides them
        ' again.
        Me.Tb_Campo.Visible = True
        Me.Lb_Campo.Visible = True
    End Sub

    Private Sub Rb_Barras_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rb_Barras.CheckedChanged
        Me.Tb_Campo.Visible = False
        Me.Lb_Campo.Visible = False
    End Sub

    Public Sub LerParametros_EspecificoGrilo()
        Dim Init As New Geral.ini
        Init.FicheiroIni = mySession.FicheiroIni
        ' LerEmpresa uses this value to choose the title, so this method must run before it.
        sSinalArtigos = Init.Ler("Diversos", "Artigos", False)
        Init = Nothing
    End Sub

    ''' <summary>
    ''' Fills a price row for sArt at price line iLinha with dPreco as PVP and the currency fixed to
    ''' EUR. Both dates are DBNull, BcMoeda is empty and every other numeric field is 0; adding and
    ''' saving the row is left to the caller.
    ''' </summary>
    Public Sub PreparaRegistoPrecos(ByRef r As DataRow, ByVal sArt As String, ByVal iLinha As Int16, ByVal dPreco As Decimal)
        r("Artigo") = sArt
        r("Moeda") = "EUR"
        r("LinPrc") = iLinha
        r("DatInic") = DBNull.Value
        r("PVP") = dPreco
        r("PVPIVA") = 0
        r("PercCFig") = 0
        r("PercMMar") = 0
        r("Arredond") = 0
        r("AjustAM") = 0
        r("ButHist") = 0
        r("DatAct") = DBNull.Value
        r("BaseCalc") = 0
        r("TpCusto") = 0
        r("TpMargem") = 0
        r("BcMoeda") = ""
        r("BcLinha") = 0
        r("BaseCiva") = 0
    End Sub

    Private Sub Bt_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Excel.Click
        Dim sFicheiro As String
        sFicheiro = OpenFile_Excel()
        ' ".xlsx" is added unless the name's last part after a "." is XLS or XLSX, in any case.
        ' "C:\a.b\lista" ends in "b\lista", so it gets ".xlsx".
        Dim PartesFich() As String = Split(sFicheiro, ".")
        Try
            'Inserir extensao
            If sFicheiro <> "" Then
                If UBound(PartesFich) >= 1 Then
                    If UCase(PartesFich(UBound(PartesFich))) = "XLS" Or UCase(PartesFich(UBound(PartesFich))) = "XLSX" Then

                    Else
                        sFicheiro = sFicheiro & ".xlsx"
                    End If
                Else
                    sFicheiro = sFicheiro & ".xlsx"
                End If

                ' The filter bar is hidden only for the export. It is turned back on afterwards,
                ' or in the Catch if the export or the file opening throws.
                Grid.TopLevelGroupOptions.ShowFilterBar = False
                Dim grupExcelObj As New Syncfusion.GroupingGridExcelConverter.GroupingGridExcelConverterControl

                'exports cell style
                grupExcelObj.ExportStyle = True

                grupExcelObj.GroupingGridToExcel(Grid, sFicheiro, Syncfusion.GridExcelConverter.ConverterOptions.Default)
                ' Opens the exported workbook with the program associated with its extension.
                System.Diagnostics.Process.Start(sFicheiro, 1)
                Grid.TopLevelGroupOptions.ShowFilterBar = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, sNomeAplicacao)
            Grid.TopLevelGroupOptions.ShowFilterBar = True
        End Try
    End Sub

    ''' <summary>
    ''' Joins the non-empty keys BD01 to BD20 of section OutrasBDS into sBD_GALRONIX. Right("00"
    ''' &amp; X, 2) pads the number: X=3 gives "003" and then "03", while X=12 gives "12". With
    ''' BD01="A,S" and BD04="B,N" the joined text is "A,S;B,N;"; the trailing ";" is dropped and the
    ''' split yields two entries.
    ''' </summary>
    Public Sub CarregarBD(ByRef sBD_GALRONIX() As String)
        Dim X As Int16
        Dim sDados, sBD As String

        Dim sCaminho, sFicheiroIni As String
        Dim Init As New Geral.ini
        Dim sBD_Aux As String = ""

        sCaminho = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno\"
        sFicheiroIni = sCaminho & sFicheiroisi & ".isi"
        Init.FicheiroIni = sFicheiroIni
        sBD = ""
        For X = 1 To 20
            sBD_Aux = "BD" & Strings.Right("00" & X, 2)
            sDados = Init.Ler("OutrasBDS", sBD_Aux, False)
            If sDados > "" Then
                sBD = sBD & sDados & ";"
            End If
        Next
        sBD = Mid(sBD, 1, Len(sBD) - 1)
        sBD_GALRONIX = Split(sBD, ";")
    End Sub


    ''' <summary>
    ''' Each sDB entry is "name,flag", and only entries flagged "S" are checked for the default
    ''' article. It connects to each one in turn by writing its name to SQL/Empresa, and it reports
    ''' every missing database before returning.
    ''' </summary>
    Public Sub LerArtDef_GALRONIX(ByVal sDB() As String)
        Dim sFicheiroIni, sCaminho As String
        sCaminho = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno\"
        sFicheiroIni = sCaminho & sFicheiroisi & ".isi"
        Dim Init As New Geral.ini
        Init.FicheiroIni = sFicheiroIni
        sArtDef = Init.Ler("Artigo", "ArtigoDefeito", False)
        If sArtDef = "" Then
            While sArtDef = ""
                sArtDef = InputBox("Artigo", "Artigo Defeito")
            End While
            Init.Escrever("Artigo", "ArtigoDefeito", sArtDef, False)
        End If
        Dim y As String()
        Dim X As Int16
        Dim oDt As DataTable
        Dim bFaltaArtDef As Boolean = False
        For X = 0 To (UBound(sDB))
            y = Split(sDB(X), ",")
            If y(1) = "S" Then
                Init.Escrever("SQL", "Empresa", y(0), False)
                LigaBD(False)
                oDt = oDados.LerArtigo(sArtDef)
                If oDt.Rows.Count = 0 Then
                    MsgBox("O Artigo de Defeito não existe na BD " & y(0), MsgBoxStyle.Critical, sNomeAplicacao)
                    bFaltaArtDef = True
                End If
            End If
        Next
        ' If any check failed, the method returns still connected to the last database checked.
        ' Otherwise it reconnects to the first entry, whatever that entry's flag.
        If bFaltaArtDef = True Then
            Exit Sub
        End If
        y = Split(sDB(0), ",")
        Init.Escrever("SQL", "Empresa", y(0), False)
        LigaBD(False)
    End Sub

    Public Sub MudaBD(ByVal NomeBD As String)
        Dim sCaminho, sFicheiroIni As String
        Dim Init As New Geral.ini

        sCaminho = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Lorveno\"
        sFicheiroIni = sCaminho & sFicheiroisi & ".isi"
        Init.FicheiroIni = sFicheiroIni

        ' This is the same sequence as in LerArtDef_GALRONIX: the name goes into SQL/Empresa, then
        ' LigaBD(False) reconnects.
        Init.Escrever("SQL", "Empresa", NomeBD, False)
        LigaBD(False)
    End Sub

End Class
