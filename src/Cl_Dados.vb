''' <summary>
''' Reads and writes article data and its related records (prices, suppliers, warehouses, barcodes,
''' free fields, accounting settings) by building each SQL text through string concatenation. Every
''' method creates a fresh Geral.AcessoDados, gives it mySession.ConnectionString and makes one
''' call: DataTable_Get for reads, ExecutaSqlEmTransacao with a list of statements for the
''' UpdateArtigo_*, price and LimpaAtiva writes, or DataTable_Set with the caller's DataTable plus a
''' keyed SELECT for the Gravar* writes. Text values pass through TextoSQL before being placed
''' between quotes, while Int16 arguments are appended as bare numbers. The class holds no fields,
''' so its methods can be called in any order, and each returns exactly what the access object's
''' call returns.
''' </summary>
Public Class Cl_Dados
    ''' <summary>
    ''' Turns any value into text and doubles every single quote so the result can sit inside a
    ''' '...' literal; for example d'agua becomes d''agua, which the database reads back as d'agua.
    ''' Concatenating with an empty string first makes Nothing come out as an empty string.
    ''' </summary>
    Private Function TextoSQL(ByVal oValor As Object) As String
        Return Replace("" & oValor, "'", "''")
    End Function
    Public Function LerArtigo(ByVal sCodigo As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        ' The N before the quoted code marks a national (Unicode) string literal; the statement
        ' text reads SELECT * From Artigos WHERE Codigo = N'...'.
        stSQL = "SELECT * "
        stSQL += " From Artigos"
        stSQL += " WHERE Codigo = N'" & TextoSQL(sCodigo) & "' "

        ' Each call builds its own access object from the session connection string and drops the
        ' reference after the read; every reader below repeats these same steps, so a change to
        ' how connections are made has to be applied in each method.
        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado

    End Function
    ''' <summary>
    ''' Reads the LinPrc row whose Linha equals the argument.
    ''' </summary>
    Public Function LerLinhaPreco(ByVal iLinha As Int16) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        ' iLinha is appended as a bare number, so 3 produces WHERE Linha=3 without quotes; being
        ' Int16 it can only ever contribute digits and a minus sign.
        stSQL = "Select * from LinPrc where Linha=" & iLinha & " "
        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado

    End Function
    ''' <summary>
    ''' Filters Precos on article, currency and price line together; LerLinhaPrecos builds the same
    ''' filter apart from spacing.
    ''' </summary>
    Public Function LerPrecos(ByVal sArt As String, ByVal sMoeda As String, ByVal iLinha As Int16) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "Select * from Precos where Artigo='" & TextoSQL(sArt) & "' and Moeda='" & TextoSQL(sMoeda) & "' and LinPrc=" & iLinha & " "
        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado

    End Function

    ''' <summary>
    ''' bNovo applies to the whole table at once: True turns every row into an INSERT, False turns
    ''' every row into an UPDATE, and nothing checks per row whether a price already exists.
    ''' </summary>
    Public Function GravaPrecos(ByVal dtIn As DataTable, ByVal bNovo As Boolean) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False
        Dim myListaSQL As New List(Of String)


        ' One statement per row; an empty table leaves the list empty, and that empty list is
        ' still passed to ExecutaSqlEmTransacao.
        For Each row As DataRow In dtIn.Rows
            If bNovo = False Then
                stSQL = " UPDATE Precos "
                ' The SET list rewrites Artigo, Moeda and LinPrc with the very values the WHERE
                ' clause matches on, so the key of the matched row stays the same; only DatInic,
                ' PVP and PVPIVA carry new data.
                stSQL += " Set Artigo = '" & TextoSQL(row.Item("Artigo")) & "' ,"
                stSQL += " Moeda = '" & TextoSQL(row.Item("Moeda")) & "' ,"
                ' LinPrc is sent here as quoted text built from the row, whereas LerPrecos and
                ' LerLinhaPreco append the line as a bare number.
                stSQL += " LinPrc = '" & TextoSQL(row.Item("LinPrc")) & "' ,"
                ' Format renders the date as four-digit year, two-digit month and two-digit day
                ' joined by hyphens, so the text does not follow the machine's date order.
                stSQL += " DatInic = '" & TextoSQL(Format(row.Item("DatInic"), "yyyy-MM-dd")) & "' ,"
                ' Turning the price into text follows the current culture, so in a comma-decimal
                ' culture 12,5 becomes "12,5"; Replace then yields "12.5", with a point as the
                ' decimal separator.
                stSQL += " PVP = '" & TextoSQL(Replace((row.Item("PVP")), ",", ".")) & "' ,"
                stSQL += " PVPIVA = '" & TextoSQL(Replace((row.Item("PVPIVA")), ",", ".")) & "' "
                stSQL += " WHERE Artigo='" & TextoSQL(row.Item("Artigo")) & "' and Moeda= '" & TextoSQL(row.Item("Moeda")) & "' and LinPrc='" & TextoSQL(row.Item("LinPrc")) & "' "
            Else
                ' The INSERT lists DatInic first, unlike the UPDATE above, and the VALUES below
                ' follow that same column order.
                stSQL = " INSERT INTO Precos "
                stSQL += " (DatInic,Artigo ,Moeda,LinPrc,PVP, PVPIVA) "
                stSQL += " VALUES "
                stSQL += "('" & TextoSQL(Format(row.Item("DatInic"), "yyyy-MM-dd")) & "' ,"
                stSQL += "'" & TextoSQL(row.Item("Artigo")) & "' ,"
                stSQL += "'" & TextoSQL(row.Item("Moeda")) & "' ,"
                stSQL += "'" & TextoSQL(row.Item("LinPrc")) & "' ,"
                stSQL += "'" & TextoSQL(Replace((row.Item("PVP")), ",", ".")) & "' ,"
                stSQL += "'" & TextoSQL(Replace((row.Item("PVPIVA")), ",", ".")) & "' )"

            End If
            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        ' All statements travel in a single call, and the Boolean it returns becomes the method's
        ' result.
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function
    ''' <summary>
    ''' Same lookup as LerArtigo, applied to the Fornec table.
    ''' </summary>
    Public Function LerFornecedor(ByVal sCodigo As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Fornec"
        stSQL += " WHERE Codigo = N'" & TextoSQL(sCodigo) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Same lookup as LerArtigo, applied to the Armazens table.
    ''' </summary>
    Public Function LerArmazem(ByVal sCodigo As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Armazens"
        stSQL += " WHERE Codigo = N'" & TextoSQL(sCodigo) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Writing is left entirely to DataTable_Set: this method supplies the caller's table and a
    ''' SELECT of the Artigos rows keyed by sCodigo, and returns its Boolean.
    ''' </summary>
    Public Function GravarArtigo(ByVal dtIn As DataTable, ByVal sCodigo As String) As Boolean

        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        ' Only this SELECT text ties the write to a table and key; its filter matches the one in
        ' LerArtigo.
        stSQL = "SELECT * "
        stSQL += "From Artigos "
        stSQL += " WHERE (Codigo = N'" & TextoSQL(sCodigo) & "')"

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado
    End Function
    ''' <summary>
    ''' Returns a single row holding the highest Numero in Artigos, not an incremented value; on an
    ''' empty table the aggregate still yields one row, with Numero as NULL, which arrives in the
    ''' DataTable as DBNull.
    ''' </summary>
    Public Function PrxNumeroArtigo() As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT Max(Numero) as Numero "
        stSQL += " From Artigos"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado

    End Function
    ''' <summary>
    ''' Keyed by article code and supplier column Forneced; LerAjudaCompra builds the identical
    ''' SELECT text.
    ''' </summary>
    Public Function GravarAjudaCompra(ByVal dtIn As DataTable, ByVal sArt As String, ByVal sForn As String) As Boolean

        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        stSQL = "SELECT * "
        stSQL += " From AjudaCmp"
        stSQL += " WHERE Artigo = N'" & TextoSQL(sArt) & "' and Forneced= N'" & TextoSQL(sForn) & "'"

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado
    End Function
    ''' <summary>
    ''' Reads the AjudaCmp rows for one article and supplier pair.
    ''' </summary>
    Public Function LerAjudaCompra(ByVal sArt As String, ByVal sForn As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From AjudaCmp"
        stSQL += " WHERE Artigo = N'" & TextoSQL(sArt) & "' and Forneced= N'" & TextoSQL(sForn) & "'"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Reads ClArt by Codigo; GravarCamposLivres writes against the same filter.
    ''' </summary>
    Public Function LerCamposLivres(ByVal sArt As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From ClArt"
        stSQL += " WHERE Codigo = N'" & TextoSQL(sArt) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Filters on column CL09 instead of the key Codigo, so nothing limits the result to a single
    ''' row.
    ''' </summary>
    Public Function LerArtigo_CLivre(ByVal sRefArt As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From ClArt"
        stSQL += " WHERE CL09 = N'" & TextoSQL(sRefArt) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Same DataTable_Set route as GravarArtigo, over the ClArt rows whose Codigo equals sArt.
    ''' </summary>
    Public Function GravarCamposLivres(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean

        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        stSQL = "SELECT * "
        stSQL += " From ClArt"
        stSQL += " WHERE Codigo = N'" & TextoSQL(sArt) & "' "

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado
    End Function
    ''' <summary>
    ''' Every row of dtIn becomes an UPDATE aimed at the same article, because the WHERE uses sArt
    ''' and not a column of the row; a table with two rows writes the same Artigos record twice.
    ''' </summary>
    Public Function UpdateArtigo_Valritec(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            ' Text fields are only quote-escaped, so a comma in Nome is kept exactly as typed.
            stSQL += " Set Nome = '" & TextoSQL(row.Item("Nome")) & "' ,"
            stSQL += " Fornec = '" & TextoSQL(row.Item("Fornec")) & "' ,"
            stSQL += " Grupo = '" & TextoSQL(row.Item("Grupo")) & "' ,"
            stSQL += " Familia = '" & TextoSQL(row.Item("Familia")) & "' ,"
            stSQL += " SubFamil = '" & TextoSQL(row.Item("SubFamil")) & "' ,"
            ' Inactivo is converted to text and quoted like the text fields.
            stSQL += " Inactivo = '" & TextoSQL(row.Item("Inactivo")) & "' ,"
            ' From here on the numeric columns get the comma-to-point Replace before escaping, so
            ' 3,75 is sent as '3.75'.
            stSQL += " UltPrCom = '" & TextoSQL(Replace(row.Item("UltPrCom"), ",", ".")) & "' ,"
            stSQL += " PRSTND = '" & TextoSQL(Replace(row.Item("PRSTND"), ",", ".")) & "' ,"
            stSQL += " PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "' ,"
            stSQL += " PVPCIVA = '" & TextoSQL(Replace(row.Item("PVPCIVA"), ",", ".")) & "' , "
            stSQL += " PCMPSIVA = '" & TextoSQL(Replace(row.Item("PCMPSIVA"), ",", ".")) & "' , "
            stSQL += " PCMPCIVA = '" & TextoSQL(Replace(row.Item("PCMPCIVA"), ",", ".")) & "' , "
            stSQL += " STMIN = '" & TextoSQL(Replace(row.Item("STMIN"), ",", ".")) & "' , "
            stSQL += " STMAX = '" & TextoSQL(Replace(row.Item("STMAX"), ",", ".")) & "'  "
            ' The key comes from the sArt argument, not from the row.
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    ''' <summary>
    ''' Grupos, like Familia, SubFamil and Unid below, uses the key column Cod instead of Codigo.
    ''' </summary>
    Public Function LerGrupo(ByVal sCodigo As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Grupos"
        stSQL += " WHERE Cod = N'" & TextoSQL(sCodigo) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado

    End Function
    ''' <summary>
    ''' Matches the family code together with its group; only the Cod literal carries the N prefix,
    ''' while the group is a plain quoted literal.
    ''' </summary>
    Public Function LerFamilia(ByVal sGrp As String, ByVal sFam As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Familia"
        stSQL += " WHERE Cod = N'" & TextoSQL(sFam) & "' and Grupo='" & TextoSQL(sGrp) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Adds the family as a third key on top of group and code.
    ''' </summary>
    Public Function LerSubFamilia(ByVal sGrp As String, ByVal sFam As String, ByVal sSubFam As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From SubFamil"
        stSQL += " WHERE Cod = N'" & TextoSQL(sSubFam) & "' and Grupo='" & TextoSQL(sGrp) & "'  and Familia='" & TextoSQL(sFam) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Reads one unit row by Cod.
    ''' </summary>
    Public Function LerUnidade(ByVal sCodigo As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Unid"
        stSQL += " WHERE Cod = N'" & TextoSQL(sCodigo) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function

    ''' <summary>
    ''' Writes name, family, group, unit fields and barcode; of these nine values only PVPSIVA gets
    ''' the comma-to-point Replace.
    ''' </summary>
    Public Function UpdateArtigo_MibeVel(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set Nome = '" & TextoSQL(row.Item("Nome")) & "' ,"
            stSQL += " Familia = '" & TextoSQL(row.Item("Familia")) & "' ,"
            stSQL += " Grupo = '" & TextoSQL(row.Item("Grupo")) & "' ,"
            stSQL += " UnidadeV = '" & TextoSQL(row.Item("UnidadeV")) & "' ,"
            stSQL += " UnBase = '" & TextoSQL(row.Item("UnBase")) & "' ,"
            ' The row is read through column UNCmp while the table column is UnCmp; DataRow lookup
            ' by name falls back to a case-insensitive match, so either spelling finds the same
            ' column.
            stSQL += " UnCmp = '" & TextoSQL(row.Item("UNCmp")) & "' ,"
            stSQL += " UnVnd = '" & TextoSQL(row.Item("UnVnd")) & "' ,"
            stSQL += " CodBarra = '" & TextoSQL(row.Item("CodBarra")) & "' ,"
            stSQL += " PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "' "
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    ''' <summary>
    ''' The CBarras Codigo column is compared with sBarras and the Artigo column with sCodigo, so
    ''' argument names and column names are crossed.
    ''' </summary>
    Function LerCodBarras(ByVal sCodigo As String, ByVal sBarras As String) As DataTable
        Dim stResultado As DataTable
        Dim StSQL As String = String.Empty

        StSQL = "SELECT * "
        StSQL += " From CBarras"
        StSQL += " WHERE Codigo = N'" & TextoSQL(sBarras) & "' and Artigo='" & TextoSQL(sCodigo) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(StSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' The key SELECT crosses arguments and columns in the same way as LerCodBarras, so both
    ''' methods address the same barcode row.
    ''' </summary>
    Public Function GravarCodBarras(ByVal dtIn As DataTable, ByVal sCodigo As String, ByVal sBarras As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        stSQL = "SELECT * "
        stSQL += "From CBarras "
        stSQL += " WHERE (Codigo = N'" & TextoSQL(sBarras) & "') and Artigo='" & TextoSQL(sCodigo) & "'  "

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado
    End Function
    ''' <summary>
    ''' Sets Imprime to 0 on every CBarras row whose Codigo column equals the argument, however many
    ''' there are; the single statement still goes through the list-based ExecutaSqlEmTransacao
    ''' call.
    ''' </summary>
    Public Function LimpaAtiva(ByVal sCodigo As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False
        Dim myListaSQL As New List(Of String)

        stSQL = " UPDATE CBarras "
        stSQL += " Set Imprime = 0 "
        stSQL += " WHERE Codigo='" & TextoSQL(sCodigo) & "' "

        myListaSQL.Add(stSQL)

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function
    ''' <summary>
    ''' No filter: returns every row of Empresa.
    ''' </summary>
    Public Function LerEmpresa() As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Empresa"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' No filter: returns every row of ParamApl.
    ''' </summary>
    Public Function LerParamApl() As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From ParamApl"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Only rows with Imprime = -1 come back; after LimpaAtiva runs for the same Codigo value this
    ''' finds nothing until Imprime is set to -1 again.
    ''' </summary>
    Function LerCodBarrasbyImprime(ByVal sBarras As String) As DataTable
        Dim stResultado As DataTable
        Dim StSQL As String = String.Empty

        StSQL = "SELECT * "
        StSQL += " From CBarras"
        StSQL += " WHERE Codigo = N'" & TextoSQL(sBarras) & "' and Imprime=-1 "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(StSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Writes only the two price columns PVPSIVA and PVPCIVA, each with the comma-to-point
    ''' conversion.
    ''' </summary>
    Public Function UpdateArtigo_Torlelor(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            ' Both values share one SET clause separated by a comma; the space before WHERE comes
            ' from the next line.
            stSQL += " Set PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "',PVPCIVA='" & TextoSQL(Replace(row.Item("PVPCIVA"), ",", ".")) & "' "
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    ''' <summary>
    ''' Only PVPSIVA is written. UpdateArtigo_SOLSANO builds the same statement.
    ''' </summary>
    Public Function UpdateArtigo_JalveLia(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            ' The closing quote has no trailing space, but the WHERE text starts with one, so the
            ' two parts do not run together.
            stSQL += " Set PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "'"
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    Public Function UpdateArtigo_SOLSANO(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "'"
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function

    ''' <summary>
    ''' sRegIva has no declared type and so arrives as Object; TextoSQL accepts Object, so a number
    ''' or a string both end up as quoted text.
    ''' </summary>
    Public Function LerRgIvaNac(ByVal sRegIva) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From RgIva"
        ' Plain quoted literal here, without the N prefix the other code lookups use.
        stSQL += " WHERE Codigo = '" & TextoSQL(sRegIva) & "' "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Writes eight numeric columns, each through the comma-to-point Replace and then quoted.
    ''' </summary>
    Public Function UpdateArtigo_Grilo(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set StMin = '" & TextoSQL(Replace(row.Item("StMin"), ",", ".")) & "' ,"
            stSQL += " DiasSKRs = '" & TextoSQL(Replace(row.Item("DiasSKRs"), ",", ".")) & "' ,"
            stSQL += " PontoEnc = '" & TextoSQL(Replace(row.Item("PontoEnc"), ",", ".")) & "' ,"
            stSQL += " DiasPEnc = '" & TextoSQL(Replace(row.Item("DiasPEnc"), ",", ".")) & "' ,"
            stSQL += " StMax = '" & TextoSQL(Replace(row.Item("StMax"), ",", ".")) & "' , "
            stSQL += " DiasSkMx = '" & TextoSQL(Replace(row.Item("DiasSkMx"), ",", ".")) & "' , "
            stSQL += " QtdMinEn = '" & TextoSQL(Replace(row.Item("QtdMinEn"), ",", ".")) & "' , "
            stSQL += " QtMinCom = '" & TextoSQL(Replace(row.Item("QtMinCom"), ",", ".")) & "'  "
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    ''' <summary>
    ''' Same table as LerAjudaCompra, but matched on RefArt instead of Artigo, together with the
    ''' supplier.
    ''' </summary>
    Public Function LerAjudaCompraRef(ByVal sRefArt As String, ByVal sForn As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From AjudaCmp"
        stSQL += " WHERE RefArt = N'" & TextoSQL(sRefArt) & "' and Forneced= N'" & TextoSQL(sForn) & "'"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' The widest article update: text fields are escaped and quoted unchanged, numeric ones go
    ''' through the comma-to-point Replace first.
    ''' </summary>
    Public Function UpdateArtigo_ABA(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set Nome = '" & TextoSQL(row.Item("Nome")) & "' ,"
            stSQL += " Abrev = '" & TextoSQL(row.Item("Abrev")) & "' ,"
            stSQL += " Fornec = '" & TextoSQL(row.Item("Fornec")) & "' ,"
            stSQL += " Grupo = '" & TextoSQL(row.Item("Grupo")) & "' ,"
            stSQL += " Familia = '" & TextoSQL(row.Item("Familia")) & "' ,"
            stSQL += " SubFamil = '" & TextoSQL(row.Item("SubFamil")) & "' ,"
            stSQL += " Observ = '" & TextoSQL(row.Item("Observ")) & "' ,"
            stSQL += " BlNotas = '" & TextoSQL(row.Item("BlNotas")) & "' ,"
            stSQL += " Inactivo = '" & TextoSQL(row.Item("Inactivo")) & "' ,"
            ' IVA and CtrStock are sent as escaped text with no decimal conversion.
            stSQL += " IVA = '" & TextoSQL(row.Item("IVA")) & "' ,"
            stSQL += " CtrStock = '" & TextoSQL(row.Item("CtrStock")) & "' ,"
            stSQL += " CodPauta = '" & TextoSQL(row.Item("CodPauta")) & "' ,"
            stSQL += " UnBase = '" & TextoSQL(row.Item("UnBase")) & "' ,"
            stSQL += " ArtSubst = '" & TextoSQL(row.Item("ArtSubst")) & "' ,"
            stSQL += " ArtAssoc = '" & TextoSQL(row.Item("ArtAssoc")) & "' ,"
            stSQL += " Peso = '" & TextoSQL(Replace(row.Item("Peso"), ",", ".")) & "' ,"
            stSQL += " PesoLiq = '" & TextoSQL(Replace(row.Item("PesoLiq"), ",", ".")) & "' ,"
            stSQL += " PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "' ,"
            stSQL += " PCMPSIVA = '" & TextoSQL(Replace(row.Item("PCMPSIVA"), ",", ".")) & "' , "
            stSQL += " QtdMinEn = '" & TextoSQL(Replace(row.Item("QtdMinEn"), ",", ".")) & "' , "
            stSQL += " PontoEnc = '" & TextoSQL(Replace(row.Item("PontoEnc"), ",", ".")) & "' , "
            ' The SET names STMIN and STMAX while the row is read as StMin and StMax; the row
            ' lookup tolerates the case difference.
            stSQL += " STMIN = '" & TextoSQL(Replace(row.Item("StMin"), ",", ".")) & "' , "
            stSQL += " STMAX = '" & TextoSQL(Replace(row.Item("StMax"), ",", ".")) & "' , "
            ' PrzEntVn is quoted without the Replace, unlike the three numeric fields before it,
            ' so any comma in it is kept.
            stSQL += " Desconto_Compra = '" & TextoSQL(Replace(row.Item("Desconto_Compra"), ",", ".")) & "' ,PVALSIVA = '" & TextoSQL(Replace(row.Item("PVALSIVA"), ",", ".")) & "' , PVP3_SEM_IVA = '" & TextoSQL(Replace(row.Item("PVP3_SEM_IVA"), ",", ".")) & "', PrzEntVn='" & TextoSQL(row.Item("PrzEntVn")) & "'"
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado

    End Function
    ''' <summary>
    ''' Rewrites only the group, family and subfamily codes of the article.
    ''' </summary>
    Public Function UpdateArtigo_Zenrilio(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set Grupo = '" & TextoSQL(row.Item("Grupo")) & "', Familia = '" & TextoSQL(row.Item("Familia")) & "',SubFamil = '" & TextoSQL(row.Item("SubFamil")) & "'"
            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function
    ''' <summary>
    ''' Like UpdateArtigo_Valritec for the text fields, plus PVPSIVA, PVP3_SEM_IVA and QtMinCom with
    ''' the comma-to-point conversion.
    ''' </summary>
    Public Function UpdateArtigo_GALRONIX(ByVal dtIn As DataTable, ByVal sArt As String) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Artigos "
            stSQL += " Set Nome = '" & TextoSQL(row.Item("Nome")) & "' ,"
            stSQL += " Fornec = '" & TextoSQL(row.Item("Fornec")) & "' ,"
            stSQL += " Grupo = '" & TextoSQL(row.Item("Grupo")) & "' ,"
            stSQL += " Familia = '" & TextoSQL(row.Item("Familia")) & "' ,"
            stSQL += " SubFamil = '" & TextoSQL(row.Item("SubFamil")) & "' ,"
            stSQL += " Inactivo = '" & TextoSQL(row.Item("Inactivo")) & "' ,"
            stSQL += " PVPSIVA = '" & TextoSQL(Replace(row.Item("PVPSIVA"), ",", ".")) & "' ,"
            stSQL += " PVP3_SEM_IVA = '" & TextoSQL(Replace(row.Item("PVP3_SEM_IVA"), ",", ".")) & "',"
            stSQL += " QtMinCom = '" & TextoSQL(Replace(row.Item("QtMinCom"), ",", ".")) & "'  "

            stSQL += " WHERE Codigo='" & TextoSQL(sArt) & "' "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado


    End Function
    ''' <summary>
    ''' The three Int16 keys are appended unquoted and only Chave1 is text; the stray " " &amp; " "
    ''' merely adds an extra space.
    ''' </summary>
    Public Function LerParamCTB(ByVal sArt As String, iExer As Int16, iCampo As Int16, iEntidade As Int16) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From PARAMETRIZACOES_CTB"
        stSQL += " WHERE Entidade=" & iEntidade & " " & " and Chave1 = '" & TextoSQL(sArt) & "' and Exercicio=" & iExer & " and Campo=" & iCampo & " "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Uses the same filter as LerParamCTB, so the SELECT given to DataTable_Set selects the rows
    ''' LerParamCTB returns for the same arguments.
    ''' </summary>
    Public Function GravarParamCTB(ByVal dtIn As DataTable, ByVal sArt As String, iExer As Int16, iCampo As Int16, iEntidade As Int16) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        stSQL = "SELECT * "
        stSQL += " From PARAMETRIZACOES_CTB"
        stSQL += " WHERE Entidade=" & iEntidade & " " & " and Chave1 = '" & TextoSQL(sArt) & "' and Exercicio=" & iExer & " and Campo=" & iCampo & " "

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado

    End Function
    ''' <summary>
    ''' Produces the same filter as LerPrecos apart from spacing.
    ''' </summary>
    Public Function LerLinhaPrecos(ByVal sArt As String, ByVal sMoeda As String, ByVal iLinha As Int16) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From Precos"
        stSQL += " WHERE  Artigo = '" & TextoSQL(sArt) & "' and Moeda='" & TextoSQL(sMoeda) & "' and LinPrc=" & iLinha & " "

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' The currency is fixed to EUR in the WHERE whatever Moeda the rows hold; only PVP is written,
    ''' and every row targets the same article and line.
    ''' </summary>
    Public Function UpdateLinhaPrecos_ABA(ByVal dtIn As DataTable, ByVal sArt As String, iLinha As Int16) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " UPDATE Precos "
            stSQL += " Set PVP = '" & TextoSQL(Replace(row.Item("PVP"), ",", ".")) & "'"
            stSQL += " WHERE Artigo='" & TextoSQL(sArt) & "' and Moeda='EUR' and LinPrc=" & iLinha & " "

            myListaSQL.Add(stSQL)

        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function
    ''' <summary>
    ''' Inserts only Artigo, Moeda, LinPrc and PVP, leaving out DatInic and PVPIVA that GravaPrecos
    ''' sends, so those columns take their default or NULL.
    ''' </summary>
    Public Function GravaLinhaPrecos_ABA(ByVal dtIn As DataTable) As Boolean
        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        Dim myListaSQL As New List(Of String)
        For Each row As DataRow In dtIn.Rows
            stSQL = " INSERT INTO Precos "
            stSQL += " (Artigo ,Moeda,LinPrc,PVP) "
            stSQL += " VALUES "
            stSQL += "( "
            stSQL += "'" & TextoSQL(row.Item("Artigo")) & "' ,"
            stSQL += "'" & TextoSQL(row.Item("Moeda")) & "' ,"
            ' LinPrc comes from the row and is quoted as text, as in GravaPrecos.
            stSQL += "'" & TextoSQL(row.Item("LinPrc")) & "' ,"
            stSQL += "'" & TextoSQL(Replace(row.Item("PVP"), ",", ".")) & "' )"

            myListaSQL.Add(stSQL)
        Next

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.ExecutaSqlEmTransacao(myListaSQL)
        cAcessoDados = Nothing
        Return bResultado
    End Function
    ''' <summary>
    ''' Reads the ArtArm row for one article in one warehouse.
    ''' </summary>
    Public Function LerArtArm(ByVal sArt As String, sArm As String) As DataTable
        Dim stResultado As DataTable
        Dim stSQL As String = String.Empty

        stSQL = "SELECT * "
        stSQL += " From ArtArm"
        stSQL += " WHERE Artigo = N'" & TextoSQL(sArt) & "' and Armazem= N'" & TextoSQL(sArm) & "'"

        Dim cAcesso As New Geral.AcessoDados()
        cAcesso.ConectionString = mySession.ConnectionString
        stResultado = cAcesso.DataTable_Get(stSQL)
        cAcesso = Nothing
        Return stResultado
    End Function
    ''' <summary>
    ''' Uses the same article-and-warehouse SELECT as LerArtArm as the key handed to DataTable_Set.
    ''' </summary>
    Public Function GravarArtArm(ByVal dtIn As DataTable, ByVal sArt As String, sArm As String) As Boolean

        Dim stSQL As String = String.Empty
        Dim bResultado As Boolean = False

        stSQL = "SELECT * "
        stSQL += " From ArtArm"
        stSQL += " WHERE Artigo = N'" & TextoSQL(sArt) & "' and Armazem= N'" & TextoSQL(sArm) & "'"

        Dim cAcessoDados As New Geral.AcessoDados
        cAcessoDados.ConectionString = mySession.ConnectionString
        bResultado = cAcessoDados.DataTable_Set(dtIn, stSQL)

        Return bResultado
    End Function
End Class
