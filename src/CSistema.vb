Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' One database ("system") of an account: its connection, identity, licence data, settings
''' (so_settings), current user, script and tool registries.
''' </summary>
Friend Class CSistema

    ''' <summary>
    ''' TipoBackup below stores these values as a plain Integer.
    ''' </summary>
    Public Enum TipoBackupSistema
        NoBackup = 0
        CloseProgramBackup = 1
    End Enum

    ''' <summary>The fixed key of the one so_settings row.</summary>
    Private Const GGUIDSettaggi As String = "10000000-0000-0000-0000-000000000001"

#Region "Identity, connection and licence (MCP)"

    Public Property Settaggi As CPocketSell.CSettaggi
    Public Property NomeSistema As String = ""
    Public Property NomeFile As String = ""
    Public Property Etichetta As String = ""
    Public Property Seme As String = ""
    Public Property StringaDataBase As String = ""
    ''' <summary>Path of the system's .mdb (Access only).</summary>
    Public Property PercorsoDataBase As String = ""
    Public Property TipoDB As CDati.TipoDataBase = CDati.TipoDataBase.Access
    ''' <summary>
    ''' The single connection used by Tabella, EseguiSQL and the save methods. ApriSistema and
    ''' ControllaUtente open it, with **VOLUME** replaced in StringaDataBase.
    ''' </summary>
    Public Property CN As OleDbConnection
    Public Property DBCollegato As Boolean = False
    Public Property Amministratore As Boolean = False
    Public Property Eliminato As Boolean = False
    Public Property CartellaBackup As String = ""
    Public Property TipoBackup As Integer = TipoBackupSistema.NoBackup
    Public Property ChiaveCifratura As String = ""
    Public Property PortaChiavi As New JArray
    ''' <summary>
    ''' Loaded from the encrypted "LIM" settings key and written back encrypted by SalvaSettaggiSO.
    ''' </summary>
    Public Property LimitiDati As New JObject
    Public Property VersioneStandard As Boolean = False
    Public Property VersionePRO As Boolean = False

#End Region

#Region "Cloud"

    Public Property Cloud As Boolean = False
    Public Property DemoCloud As Boolean = False
    Public Property EliminatoCloud As Boolean = False
    ''' <summary>Cloud tier: "0", "s" or "m"; "" when not cloud.</summary>
    Public Property TaglioCloud As String = ""
    Public Property TokenSync As String = ""
    Public Property MailPropietario As String = ""
    Public Property IDPropietario As Integer = 0
    Public Property Prezzo_Per_Utenti As Boolean = False
    Public Property Quota_Utenti As Integer = 0
    Public Property TID As Double = 0
    Public Property TIDServer As Double = 0
    Public Property TIDRecord As Double = 0
    Public Property TIDXFile As Double = 0
    Public Property ScadenzaTid As Double = 0
    Public Property VerSync As Integer = 0
    ''' <summary>
    ''' Read from the REWORK2 setting. The sync extraction turns it into the "client" value of every
    ''' record.
    ''' </summary>
    Public Property RielaboraDatiCloud2 As Boolean = False
    Public Property SincronizzaSuApertura As Boolean = False
    Public Property SincronizzaSuSalva As Boolean = False
    ''' <summary>Minutes between automatic syncs (0 = off).</summary>
    Public Property SincronizzazioneAutomatica As Integer = 0
    Public Property OreCompensazioneSincronizzazione As Integer = 0

#End Region

#Region "Current user"

    Public Property NomeUtente As String = ""
    ''' <summary>
    ''' After ApriSistema, this holds the password_hash column of the user's row, not the typed
    ''' password, because RicaricaUtenteCorrente refills it.
    ''' </summary>
    Public Property PassWordUtente As String = ""
    Public Property UtenteDefault As String = ""
    Public Property IDUtente As Integer = 0
    Public Property GGUIDUtente As String = ""
    Public Property NomeVisUtente As String = ""
    Public Property InizialiUtente As String = ""
    Public Property CategoriaUtente As Double = 0
    Public Property OpzioniAdmin As Boolean = False
    Public Property OpzioniBase As Boolean = False
    Public Property UtenteEasy As Boolean = False
    ''' <summary>The current user's own settings (so_localusers.param): colours CS, CSF ... and more.</summary>
    Public Property ParametriUtente As New JObject
    Public Property CategorieUtenti As New List(Of CDati.DatCategoriaBitWise)
    ''' <summary>The users of the system: username → display name.</summary>
    Public Property ListaUtenti As New Dictionary(Of String, String)

#End Region

#Region "Settings (so_settings)"

    Public Property SalvaFileInDB As Boolean = True
    Public Property PercorsoSalvataggioFile As String = ""
    Public Property ScaricaFileSubito As Boolean = False
    Public Property CreaThumb As Boolean = True
    Public Property DimensioneThumb As Integer = 150
    ''' <summary>
    ''' Starts empty and is replaced only when the settings hold a CCOLORS array.
    ''' </summary>
    Public Property ColoriCustom As Integer() = New Integer() {}
    Public Property LinkLogo As String = ""
    Public Property TipoLogo As Integer = 0
    Public Property LinkGuida As String = ""
    ''' <summary>
    ''' Stays Nothing until the settings hold a VIDEO array; SalvaSettaggiSO then writes an empty
    ''' array in its place.
    ''' </summary>
    Public Property Video As JArray
    Public Property VediBenvenuto As Boolean = False
    ''' <summary>
    ''' Holds whatever JSON value BOXW contains, which is why it is typed Object.
    ''' </summary>
    Public Property BoxBenvenuto As Object = 0
    Public Property TitoloBenvenuto As String = ""
    Public Property DescrizioneBenvenuto As String = ""
    Public Property TestoPulsanteBenvenuto As String = ""
    Public Property TestoPulsanteBenvenuto2 As String = ""
    Public Property LinkPulsanteBenvenuto As String = ""
    Public Property AzionePulsanteBenvenuto As Object = 0
    Public Property AzionePulsanteBenvenuto2 As Object = 0
    Public Property ParametroPulsanteBenvenuto As String = ""
    Public Property ParametroPulsanteBenvenuto2 As String = ""
    Public Property IndiceImmagineBenvenuto As Integer = 0
    Public Property ColoreSfondoBenvenuto As Color = Color.White
    Public Property ColoreTitoloBenvenuto As Color = Color.Black
    Public Property ColoreDescrizioneBenvenuto As Color = Color.Black
    Public Property ColorePulsanteBenvenuto As Color = Color.SteelBlue
    Public Property ColorePulsanteBenvenuto2 As Color = Color.SteelBlue
    Public Property ColoreTestoPulsanteBenvenuto As Color = Color.White
    Public Property ColoreTestoPulsanteBenvenuto2 As Color = Color.White
    Public Property ColoreSfondoFasciaDB As Color = Color.FromArgb(45, 45, 48)
    Public Property ColoreTestoFasciaDB As Color = Color.White
    Public Property welcomewebview_linkweb As String = ""
    Public Property welcomewebview_html As String = ""
    Public Property welcomewebview_tabellahtml As String = ""
    Public Property welcomewebview_campohtml As String = ""
    Public Property welcomewebview_gguidrecord As String = ""
    Public Property welcomewebview_gguidscript As String = ""
    ''' <summary>
    ''' These three settings drive CaricaTraduzioneDataBase: the table, its key column and the
    ''' fallback text column.
    ''' </summary>
    Public Property TabellaTraduzioniDataBase As String = ""
    Public Property CampoChiaveTraduzioniDataBase As String = ""
    Public Property CampoSpecialeTraduzioniDataBase As String = ""
    Public Property ChiaveAI As String = ""
    Public Property ModelloAI As String = ""
    Public Property UtentiAI As String = ""
    Public Property ServiziAI As String = ""

#End Region

#Region "Registries"

    ''' <summary>Compiled scripts by "table-event" (program scripts: "**program-event").</summary>
    Public Property IndiceScript As New Dictionary(Of String, IScript)
    ''' <summary>
    ''' Unlike IndiceScript, which keeps only the first script per "table-type" key, this keeps
    ''' every Lua script for a key, in ind order.
    ''' </summary>
    Public Property IndiceScriptLUA As New Dictionary(Of String, List(Of CLUA.CScriptLUA))
    ''' <summary>Action scripts: {table, TipoScript, caption, IScript}.</summary>
    Public Property ElencoScript As New List(Of Object())
    Public Property ElencoScriptLUA As New List(Of CLUA.CScriptLUA)
    Public Property ListaToolEsterni As New Dictionary(Of String, IToolE)
    Public Property ListaSezioniEsterne As New Dictionary(Of String, ISectionE)
    ''' <summary>Values handed from Lua scripts to web pages, by module gguid.</summary>
    Public Property ParametriLUA As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Rebuilt by ProcedureInizio. InstallaPacchettoDati ignores any package whose table is not
    ''' listed here.
    ''' </summary>
    Public Property ListaTabelle As New List(Of String)

    ''' <summary>
    ''' The cache behind ElencoTabelle. ApriSistema sets it to Nothing so it reloads from the newly
    ''' opened database.
    ''' </summary>
    Private _ElencoTabelle As Dictionary(Of String, Double)

#End Region

#Region "SQL"

    ''' <summary>The rows of a query ('?' placeholders take Valori in order), or Nothing on error.</summary>
    Public Function Tabella(SQL As String, ParamArray Valori() As Object) As DataTable
        ' Failures are written to the error log together with the SQL and return Nothing, so
        ' callers must test for Nothing rather than catch.
        Try
            Dim T As New DataTable
            Using Cmd As New OleDbCommand(SQL, CN)
                For Each V As Object In Valori
                    ' OleDb binds parameters by position, so the generated names @p0, @p1 … are
                    ' irrelevant; the order of Valori must match the '?' marks.
                    Cmd.Parameters.AddWithValue("@p" & Cmd.Parameters.Count, V)
                Next
                Using DA As New OleDbDataAdapter(Cmd)
                    DA.Fill(T)
                End Using
            End Using
            ' TableName is set from the first word after FROM. For example, "SELECT * FROM
            ' [so_fields] WHERE …" gives "so_fields". With joins or subqueries only the first FROM
            ' counts, and when nothing matches the name stays empty.
            Dim M As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(SQL, "\bFROM\s+\[?([A-Za-z0-9_]+)\]?", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If M.Success Then T.TableName = M.Groups(1).Value
            Return T
        Catch ex As Exception
            MMain.ScriviErrorLog("Tabella: " & ex.Message & " | " & SQL, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>Runs a command. On error errore gets code "E" &amp; Codice (shown unless Silenzioso = False is asked).</summary>
    Public Function EseguiSQL(SQL As String, ByRef errore As CPocketSell.CErrore, Codice As String, Optional Registra As Boolean = True) As Boolean
        errore.Reset()
        Try
            Using Cmd As New OleDbCommand(SQL, CN)
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Codice gets an "E" prefix, so "150" becomes "E150". Passing Registra = False keeps
            ' the failure out of the error log but still fills errore.
            errore.CodiceErrore = "E" & Codice
            errore.MessaggioErrore = ex.Message
            If Registra Then MMain.ScriviErrorLog(Codice & ": " & ex.Message & " | " & SQL, False)
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Metadata"

    ''' <summary>The tables of so_tables: name → permission to see.</summary>
    Public Function ElencoTabelle() As Dictionary(Of String, Double)
        If IsNothing(_ElencoTabelle) Then _ElencoTabelle = New Dictionary(Of String, Double)
        ' An empty cache counts as not loaded, so a database with no tables is queried again on
        ' every call. Duplicate names keep the first permission value.
        If _ElencoTabelle.Count = 0 Then
            Dim T As DataTable = Tabella("SELECT tablename,displayable FROM so_tables WHERE eli=0 ORDER BY tablename")
            If Not IsNothing(T) Then
                For Each R As DataRow In T.Rows
                    If Not _ElencoTabelle.ContainsKey(R("tablename")) Then _ElencoTabelle.Add(R("tablename"), CDbl(MMain.DB.ControllaNull(T.Columns("displayable"), R("displayable"))))
                Next
            End If
        End If
        Return _ElencoTabelle
    End Function

    ''' <summary>The field types of a table: field → type.</summary>
    Public Function ElencoTipoCampi(NomeTabella As String) As Dictionary(Of String, CDati.TipoCampo)
        ' Queried on every call, with no caching. A failed query returns an empty dictionary
        ' instead of Nothing.
        Dim Elenco As New Dictionary(Of String, CDati.TipoCampo)
        Dim T As DataTable = Tabella("SELECT fieldname,fieldtype FROM so_fields WHERE tablename=? AND eli=0", NomeTabella)
        If IsNothing(T) Then Return Elenco
        For Each R As DataRow In T.Rows
            If Not Elenco.ContainsKey(R("fieldname")) Then Elenco.Add(R("fieldname"), CInt(R("fieldtype")))
        Next
        Return Elenco
    End Function

    ''' <summary>The image, signature and file fields of every table: "table|field" → type.</summary>
    Public Function ElencoCampiFileImmagini() As Dictionary(Of String, CDati.TipoCampo)
        Dim Elenco As New Dictionary(Of String, CDati.TipoCampo)
        ' The enum values are passed as integers to match the numeric fieldtype column. Keys use
        ' the "table|field" form, e.g. "orders|photo".
        Dim T As DataTable = Tabella("SELECT tablename,fieldname,fieldtype FROM so_fields WHERE eli=0 AND fieldtype IN (?,?,?)", CInt(CDati.TipoCampo.Immagine), CInt(CDati.TipoCampo.Firma), CInt(CDati.TipoCampo.File))
        If IsNothing(T) Then Return Elenco
        For Each R As DataRow In T.Rows
            Dim K As String = R("tablename") & "|" & R("fieldname")
            If Not Elenco.ContainsKey(K) Then Elenco.Add(K, CInt(R("fieldtype")))
        Next
        Return Elenco
    End Function

    ''' <summary>The text fields of a table.</summary>
    Public Function ElencoCampiTesto(NomeTabella As String) As List(Of CDati.CCampo)
        ' Fields come back in the order of TDB.ListaCampi. A table CreaCTabellaDB cannot build
        ' yields an empty list.
        Dim Lista As New List(Of CDati.CCampo)
        Dim TDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(Me, NomeTabella)
        If IsNothing(TDB) Then Return Lista
        For Each K As String In TDB.ListaCampi
            Select Case TDB.Campi(K).TipoCampo
                Case CDati.TipoCampo.Testo, CDati.TipoCampo.Nota, CDati.TipoCampo.Email, CDati.TipoCampo.Telefono, CDati.TipoCampo.Link
                    Lista.Add(TDB.Campi(K))
            End Select
        Next
        Return Lista
    End Function

    ''' <summary>The mobile schemas of a table the user may see: {gguid, label, permission}.</summary>
    Public Function ElencoSchemi(NomeTabella As String) As List(Of Object())
        Dim Lista As New List(Of Object())
        Dim T As DataTable = Tabella("SELECT * FROM so_schemes WHERE tablename=? AND eli=0 ORDER BY ind", NomeTabella)
        If IsNothing(T) Then Return Lista
        For Each R As DataRow In T.Rows
            Dim Etichetta As String = ""
            ' Columns missing from so_schemes leave an empty label and a permission of 0 instead
            ' of throwing.
            If T.Columns.Contains("schemename") Then Etichetta = CStr(MMain.DB.ControllaNull(T.Columns("schemename"), R("schemename")))
            Dim Permesso As Double = 0
            If T.Columns.Contains("displayable") Then Permesso = CDbl(MMain.DB.ControllaNull(T.Columns("displayable"), R("displayable")))
            Lista.Add(New Object() {CStr(R("gguid")), MMain.NT.TRD(Etichetta), Permesso})
        Next
        Return Lista
    End Function

#End Region

#Region "Settings"

    ''' <summary>Reads the so_settings row (param JSON) into the properties.</summary>
    Public Sub LeggiSettaggiSO(ByRef errore As CPocketSell.CErrore)
        errore.Reset()
        Try
            ' The newest row by tid is read. No row, or a failed query, leaves every property
            ' unchanged and reports no error.
            Dim T As DataTable = Tabella("SELECT * FROM so_settings ORDER BY tid DESC")
            If IsNothing(T) OrElse T.Rows.Count = 0 Then Exit Sub
            ' An empty or invalid param makes JObject.Parse throw, which ends here with ES01.
            Dim P As JObject = JObject.Parse(CStr(MMain.DB.ControllaNull(T.Columns("param"), T.Rows(0)("param"))))
            ' S returns the token's text, or the default d when the key is missing or JSON null.
            ' Passing the property itself as d keeps its current value for an absent key.
            Dim S = Function(k As String, d As String) As String
                        If P.ContainsKey(k) AndAlso P(k).Type <> JTokenType.Null Then Return P(k).ToString
                        Return d
                    End Function
            ' C accepts only integer tokens as ARGB values. For example, -1 gives opaque white,
            ' while a string or a missing key keeps the default.
            Dim C = Function(k As String, d As Color) As Color
                        If P.ContainsKey(k) AndAlso P(k).Type = JTokenType.Integer Then Return Color.FromArgb(P(k).ToObject(Of Integer))
                        Return d
                    End Function
            Seme = S("SEED", Seme)
            Etichetta = S("ETI", Etichetta)
            ' LIM holds encrypted JSON. LimitiDati is replaced only when it decrypts and
            ' deserializes to an object.
            If P.ContainsKey("LIM") AndAlso P("LIM").ToString <> "" Then
                Dim L As JObject = JsonConvert.DeserializeObject(Of JObject)(MMain.NT.DECRIPTA(P("LIM").ToString, ""))
                If Not IsNothing(L) Then LimitiDati = L
            End If
            ' Boolean settings pass their string form through CONVBO, and the defaults given
            ' mirror the property initialisers.
            If P.ContainsKey("WELCOME") Then VediBenvenuto = MMain.NT.CONVBO(S("WELCOME", "0"))
            If P.ContainsKey("BOXW") Then BoxBenvenuto = P("BOXW").ToObject(Of Object)
            If P.ContainsKey("VIDEO") AndAlso P("VIDEO").Type = JTokenType.Array Then Video = P("VIDEO")
            LinkGuida = S("LHELP", LinkGuida)
            TitoloBenvenuto = S("TWE", TitoloBenvenuto)
            ' Val turns non-numeric text into 0 instead of throwing.
            If P.ContainsKey("TLOGO") Then TipoLogo = CInt(Val(S("TLOGO", "0")))
            DescrizioneBenvenuto = S("DWE", DescrizioneBenvenuto)
            TestoPulsanteBenvenuto = S("TBWE", TestoPulsanteBenvenuto)
            TestoPulsanteBenvenuto2 = S("TBWE2", TestoPulsanteBenvenuto2)
            LinkPulsanteBenvenuto = S("LBWE", LinkPulsanteBenvenuto)
            If P.ContainsKey("ABWE") Then AzionePulsanteBenvenuto = P("ABWE").ToObject(Of Object)
            If P.ContainsKey("ABWE2") Then AzionePulsanteBenvenuto2 = P("ABWE2").ToObject(Of Object)
            ParametroPulsanteBenvenuto = S("PBWE", ParametroPulsanteBenvenuto)
            ParametroPulsanteBenvenuto2 = S("PBWE2", ParametroPulsanteBenvenuto2)
            ColoreSfondoBenvenuto = C("CSWE", ColoreSfondoBenvenuto)
            ColoreTitoloBenvenuto = C("TCWE", ColoreTitoloBenvenuto)
            ColoreDescrizioneBenvenuto = C("DCWE", ColoreDescrizioneBenvenuto)
            ColorePulsanteBenvenuto = C("BCWE", ColorePulsanteBenvenuto)
            ColorePulsanteBenvenuto2 = C("BCWE2", ColorePulsanteBenvenuto2)
            ColoreTestoPulsanteBenvenuto = C("BFCWE", ColoreTestoPulsanteBenvenuto)
            ColoreTestoPulsanteBenvenuto2 = C("BFCWE2", ColoreTestoPulsanteBenvenuto2)
            If P.ContainsKey("IMWE") Then IndiceImmagineBenvenuto = CInt(Val(S("IMWE", "0")))
            ColoreSfondoFasciaDB = C("CSDB", ColoreSfondoFasciaDB)
            ColoreTestoFasciaDB = C("CTDB", ColoreTestoFasciaDB)
            TabellaTraduzioniDataBase = S("TABLETRADFIELD", TabellaTraduzioniDataBase)
            CampoChiaveTraduzioniDataBase = S("KEYTRADFIELD", CampoChiaveTraduzioniDataBase)
            CampoSpecialeTraduzioniDataBase = S("SPECTRADFIELD", CampoSpecialeTraduzioniDataBase)
            welcomewebview_linkweb = S("webview_link", welcomewebview_linkweb)
            welcomewebview_html = S("webview_html", welcomewebview_html)
            welcomewebview_tabellahtml = S("webview_htmltable", welcomewebview_tabellahtml)
            welcomewebview_campohtml = S("webview_htmlfield", welcomewebview_campohtml)
            welcomewebview_gguidrecord = S("webview_recordgguid", welcomewebview_gguidrecord)
            welcomewebview_gguidscript = S("webview_gguidscript", welcomewebview_gguidscript)
            LinkLogo = S("LLOGO", LinkLogo)
            If P.ContainsKey("SAVEFILEDB") Then SalvaFileInDB = MMain.NT.CONVBO(S("SAVEFILEDB", "1"))
            PercorsoSalvataggioFile = S("FILEPATH", PercorsoSalvataggioFile)
            If P.ContainsKey("DOWNFILE") Then ScaricaFileSubito = MMain.NT.CONVBO(S("DOWNFILE", "0"))
            If P.ContainsKey("THUMB") Then CreaThumb = MMain.NT.CONVBO(S("THUMB", "1"))
            If P.ContainsKey("THUMBSIZE") Then DimensioneThumb = CInt(Val(S("THUMBSIZE", "150")))
            If P.ContainsKey("SYNCOPEN") Then SincronizzaSuApertura = MMain.NT.CONVBO(S("SYNCOPEN", "0"))
            If P.ContainsKey("SYNCSAVE") Then SincronizzaSuSalva = MMain.NT.CONVBO(S("SYNCSAVE", "0"))
            If P.ContainsKey("SYNCAUTO") Then SincronizzazioneAutomatica = CInt(Val(S("SYNCAUTO", "0")))
            If P.ContainsKey("SYNCHOURS") Then OreCompensazioneSincronizzazione = CInt(Val(S("SYNCHOURS", "0")))
            If P.ContainsKey("REWORK2") Then RielaboraDatiCloud2 = MMain.NT.CONVBO(S("REWORK2", "0"))
            TokenSync = S("TOKENSYNC", TokenSync)
            ChiaveAI = S("AIKEY", ChiaveAI)
            ModelloAI = S("AIMODEL", ModelloAI)
            UtentiAI = S("AIUSERS", UtentiAI)
            ServiziAI = S("AISERVICES", ServiziAI)
            If P.ContainsKey("CCOLORS") AndAlso P("CCOLORS").Type = JTokenType.Array Then ColoriCustom = P("CCOLORS").ToObject(Of Integer())
        Catch ex As Exception
            ' Properties assigned before the failing key keep their new values; the rest keep
            ' their old ones.
            errore.CodiceErrore = "ES01"
            errore.MessaggioErrore = ex.Message
        End Try
    End Sub

    ''' <summary>Writes the properties into the so_settings row (param JSON), keeping keys it does not own.</summary>
    Public Function SalvaSettaggiSO(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' The existing param is loaded first so that keys this class does not write survive
            ' the save.
            Dim T As DataTable = Tabella("SELECT * FROM so_settings WHERE gguid=?", GGUIDSettaggi)
            ' A failed query throws here so the catch reports ES02.
            If IsNothing(T) Then Throw New Exception("so_settings")
            Dim P As New JObject
            If T.Rows.Count > 0 Then
                Dim Vecchio As String = CStr(MMain.DB.ControllaNull(T.Columns("param"), T.Rows(0)("param")))
                If Vecchio <> "" Then P = JObject.Parse(Vecchio)
            End If
            P("SEED") = Seme
            P("ETI") = Etichetta
            P("LIM") = MMain.NT.CRIPTA(JsonConvert.SerializeObject(LimitiDati), "")
            P("WELCOME") = MMain.NT.CONVBO(VediBenvenuto)
            ' If(…, 0) writes 0 when the property is Nothing, both here and for ABWE and ABWE2.
            P("BOXW") = JToken.FromObject(If(BoxBenvenuto, 0))
            P("VIDEO") = If(IsNothing(Video), New JArray, Video)
            P("LHELP") = LinkGuida
            P("TWE") = TitoloBenvenuto
            P("TLOGO") = TipoLogo
            P("DWE") = DescrizioneBenvenuto
            P("TBWE") = TestoPulsanteBenvenuto
            P("TBWE2") = TestoPulsanteBenvenuto2
            P("LBWE") = LinkPulsanteBenvenuto
            P("ABWE") = JToken.FromObject(If(AzionePulsanteBenvenuto, 0))
            P("ABWE2") = JToken.FromObject(If(AzionePulsanteBenvenuto2, 0))
            P("PBWE") = ParametroPulsanteBenvenuto
            P("PBWE2") = ParametroPulsanteBenvenuto2
            ' Colours are stored as ARGB integers, the form the C helper in LeggiSettaggiSO reads
            ' back. Color.White, for example, is stored as -1.
            P("CSWE") = ColoreSfondoBenvenuto.ToArgb
            P("TCWE") = ColoreTitoloBenvenuto.ToArgb
            P("DCWE") = ColoreDescrizioneBenvenuto.ToArgb
            P("BCWE") = ColorePulsanteBenvenuto.ToArgb
            P("BCWE2") = ColorePulsanteBenvenuto2.ToArgb
            P("BFCWE") = ColoreTestoPulsanteBenvenuto.ToArgb
            P("BFCWE2") = ColoreTestoPulsanteBenvenuto2.ToArgb
            P("IMWE") = IndiceImmagineBenvenuto
            P("CSDB") = ColoreSfondoFasciaDB.ToArgb
            P("CTDB") = ColoreTestoFasciaDB.ToArgb
            P("TABLETRADFIELD") = TabellaTraduzioniDataBase
            P("KEYTRADFIELD") = CampoChiaveTraduzioniDataBase
            P("SPECTRADFIELD") = CampoSpecialeTraduzioniDataBase
            P("webview_link") = welcomewebview_linkweb
            P("webview_html") = welcomewebview_html
            P("webview_htmltable") = welcomewebview_tabellahtml
            P("webview_htmlfield") = welcomewebview_campohtml
            P("webview_recordgguid") = welcomewebview_gguidrecord
            P("webview_gguidscript") = welcomewebview_gguidscript
            P("LLOGO") = LinkLogo
            P("SAVEFILEDB") = MMain.NT.CONVBO(SalvaFileInDB)
            P("FILEPATH") = PercorsoSalvataggioFile
            P("DOWNFILE") = MMain.NT.CONVBO(ScaricaFileSubito)
            P("THUMB") = MMain.NT.CONVBO(CreaThumb)
            P("THUMBSIZE") = DimensioneThumb
            P("SYNCOPEN") = MMain.NT.CONVBO(SincronizzaSuApertura)
            P("SYNCSAVE") = MMain.NT.CONVBO(SincronizzaSuSalva)
            P("SYNCAUTO") = SincronizzazioneAutomatica
            P("SYNCHOURS") = OreCompensazioneSincronizzazione
            P("REWORK2") = MMain.NT.CONVBO(RielaboraDatiCloud2)
            P("TOKENSYNC") = TokenSync
            P("AIKEY") = ChiaveAI
            P("AIMODEL") = ModelloAI
            P("AIUSERS") = UtentiAI
            P("AISERVICES") = ServiziAI
            P("CCOLORS") = JArray.FromObject(If(ColoriCustom, New Integer() {}))
            Dim Tid As Double = MMain.NT.NTID()
            Dim SQL As String
            ' Both statements take their four values in the same order (param, tid, ut, gguid),
            ' which the positional parameters below depend on.
            If T.Rows.Count > 0 Then
                SQL = "UPDATE so_settings SET [param]=?, tid=?, ut=? WHERE gguid=?"
            Else
                SQL = "INSERT INTO so_settings ([param], tid, ut, gguid, ind, eli, arc) VALUES (?,?,?,?,0,0,0)"
            End If
            Using Cmd As New OleDbCommand(SQL, CN)
                Cmd.Parameters.AddWithValue("@p", P.ToString(Formatting.None))
                Cmd.Parameters.AddWithValue("@t", Tid)
                Cmd.Parameters.AddWithValue("@u", NomeUtente)
                Cmd.Parameters.AddWithValue("@g", GGUIDSettaggi)
                Cmd.ExecuteNonQuery()
            End Using
            ' Only cloud systems pass the change to MMain.DB.SalvainSyncBOX, with the table, the
            ' fixed gguid and 0.
            If Cloud Then MMain.DB.SalvainSyncBOX(Me, "so_settings", GGUIDSettaggi, 0)
        Catch ex As Exception
            errore.CodiceErrore = "ES02"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Writes the current user's own settings (ParametriUtente) into so_localusers.</summary>
    Public Function SalvaSettaggi(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Updates only the existing so_localusers row of NomeUtente. The result is True
            ' whenever the command runs, however many rows it touched.
            Using Cmd As New OleDbCommand("UPDATE so_localusers SET [param]=?, tid=? WHERE username=?", CN)
                Cmd.Parameters.AddWithValue("@p", ParametriUtente.ToString(Formatting.None))
                Cmd.Parameters.AddWithValue("@t", MMain.NT.NTID())
                Cmd.Parameters.AddWithValue("@u", NomeUtente)
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            errore.CodiceErrore = "ES03"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The keys of the user's colours in ParametriUtente, in the order of NT.ColoriDefault (1 to 22).</summary>
    Private Shared ReadOnly ChiaviColori As String() = {"CS", "CSF", "CTF", "CCSF", "CTFF", "CSFF", "CTE", "CBC", "CDI", "CTC", "CSC", "CTFR", "CSFR", "CTSR", "CSSR", "CTI", "CSI", "CFI", "CSM", "CVG", "CVH", "CVS"}

    ''' <summary>The user's colours (ParametriUtente CS, CSF ...) applied to NT; a missing one gets its default.</summary>
    Public Function CaricaColori(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim N As CPocketSell = MMain.NT
            For I As Integer = 0 To ChiaviColori.Length - 1
                Dim C As Color = Color.Empty
                ' The default comes from ColoriDefault, and a user value then overrides it. When
                ' neither exists, C stays Empty and that NT colour is left as it was.
                If N.ColoriDefault.ContainsKey(I + 1) Then C = N.ColoriDefault(I + 1)
                ' The stored value must be an integer ARGB. For example, -16777216 gives opaque
                ' black, while any other token type throws, giving ES08 and skipping the remaining
                ' colours.
                If Not IsNothing(ParametriUtente) AndAlso ParametriUtente.ContainsKey(ChiaviColori(I)) Then C = Color.FromArgb(ParametriUtente(ChiaviColori(I)).ToObject(Of Integer))
                If C = Color.Empty Then Continue For
                Select Case I + 1
                    Case 1 : N.ColoreSfondo = C
                    Case 2 : N.ColoreSfondoFinestre = C
                    Case 3 : N.ColoreTestoCampo = C
                    Case 4 : N.ColoreSfondoCampo = C
                    Case 5 : N.ColoreTestoFocusCampo = C
                    Case 6 : N.ColoreFocusCampo = C
                    Case 7 : N.ColoreEtichettaCampo = C
                    Case 8 : N.ColoreBordoControllo = C
                    Case 9 : N.ColoreDisattivatoCampo = C
                    Case 10 : N.ColoreTestoColonna = C
                    Case 11 : N.ColoreSfondoColonna = C
                    Case 12 : N.ColoreFocusTestoRiga = C
                    Case 13 : N.ColoreFocusSfondoRiga = C
                    Case 14 : N.ColoreSelezioneTestoRiga = C
                    Case 15 : N.ColoreSelezioneSfondoRiga = C
                    Case 16 : N.ColoreTestoColonnaIND = C
                    Case 17 : N.ColoreColonnaIND = C
                    Case 18 : N.ColoreFiltro = C
                    Case 19 : N.ColoreSfondoMenu = C
                    Case 20 : N.ColoreVoceGruppo = C
                    Case 21 : N.ColoreVoceHover = C
                    Case 22 : N.ColoreVoceSelezionata = C
                End Select
            Next
        Catch ex As Exception
            errore.CodiceErrore = "ES08"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function


#End Region

#Region "Users"

    ''' <summary>The users of the system (so_localusers) into ListaUtenti.</summary>
    Public Function CaricaListaUtenti(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' A failed query throws before Clear, so the previous ListaUtenti survives a failure.
            Dim T As DataTable = Tabella("SELECT username,[param] FROM so_localusers WHERE eli=0 ORDER BY username")
            If IsNothing(T) Then Throw New Exception("so_localusers")
            ListaUtenti.Clear()
            For Each R As DataRow In T.Rows
                Dim U As String = CStr(MMain.DB.ControllaNull(T.Columns("username"), R("username")))
                Dim N As String = ""
                ' A malformed param only loses that user's display name; the error is swallowed
                ' and the user is still listed.
                Try
                    Dim P As JObject = JsonConvert.DeserializeObject(Of JObject)(CStr(MMain.DB.ControllaNull(T.Columns("param"), R("param"))))
                    If Not IsNothing(P) AndAlso P.ContainsKey("display_name") Then N = P("display_name").ToString
                Catch ex As Exception
                End Try
                ' Without a display_name the user name maps to itself, e.g. "user1" → "user1".
                ' Duplicate names keep the first entry.
                If Not ListaUtenti.ContainsKey(U) Then ListaUtenti.Add(U, IIf(N = "", U, N))
            Next
        Catch ex As Exception
            errore.CodiceErrore = "ES04"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Checks a user name and password against so_localusers.</summary>
    Public Function ControllaUtente(Utente As String, Password As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        ' The login window of a database switch (FMain.ApriDatabase) checks the user before the system opens.
        Try
            ' The connection is opened only when closed. An open failure is swallowed so that the
            ' query below reports it as ES05.
            If IsNothing(CN) Then CN = New OleDbConnection
            If CN.State = ConnectionState.Closed Then
                CN.ConnectionString = Replace(StringaDataBase, "**VOLUME**", MMain.NT.VolumeProgramma)
                CN.Open()
            End If
        Catch ex As Exception
            ' A database that can't be opened fails the check below (ES05).
        End Try
        ' A failed query (Nothing) means the database is unusable and gives ES05. An unknown user
        ' and a wrong password both give the same ES06.
        Dim T As DataTable = Tabella("SELECT * FROM so_localusers WHERE username=? AND eli=0", Utente)
        If IsNothing(T) Then
            errore.CodiceErrore = "ES05"
            errore.MessaggioErrore = MMain.NT.TRI("NODBCORRECT")
            Return False
        End If
        ' The typed password is checked against the stored password_hash by
        ' MMain.NT.ControllaPassWordPHP.
        If T.Rows.Count = 0 OrElse Not MMain.NT.ControllaPassWordPHP(Password, CStr(MMain.DB.ControllaNull(T.Columns("password_hash"), T.Rows(0)("password_hash")))) Then
            errore.CodiceErrore = "ES06"
            errore.MessaggioErrore = MMain.NT.TR("WRONGUSERPASS")
            Return False
        End If
        Return True
    End Function

    ''' <summary>Reads the current user's row (so_localusers) into the user properties.</summary>
    Public Sub RicaricaUtenteCorrente(ByRef errore As CPocketSell.CErrore)
        errore.Reset()
        Try
            ' No matching row exits without an error code and leaves the previous user's
            ' properties in place.
            Dim T As DataTable = Tabella("SELECT * FROM so_localusers WHERE username=? AND eli=0", NomeUtente)
            If IsNothing(T) OrElse T.Rows.Count = 0 Then Exit Sub
            Dim R As DataRow = T.Rows(0)
            ' V returns Nothing for a column the table lacks, so each optional field below is
            ' simply skipped on schemas without it.
            Dim V = Function(c As String) As Object
                        If T.Columns.Contains(c) Then Return MMain.DB.ControllaNull(T.Columns(c), R(c))
                        Return Nothing
                    End Function
            If Not IsNothing(V("id")) Then IDUtente = CInt(V("id"))
            GGUIDUtente = CStr(V("gguid"))
            If Not IsNothing(V("categories")) Then CategoriaUtente = CDbl(V("categories"))
            If Not IsNothing(V("optionsadmin")) Then OpzioniAdmin = CBool(V("optionsadmin"))
            If Not IsNothing(V("optionsbase")) Then OpzioniBase = CBool(V("optionsbase"))
            ' A local database's administrator is its user marked admin (a cloud one's comes from the account).
            If Not Cloud AndAlso Not IsNothing(V("admin")) Then Amministratore = CBool(V("admin"))
            If Not IsNothing(V("password_hash")) Then PassWordUtente = CStr(V("password_hash"))
            ' Cleared first so that none of the previous user's parameters remain. Invalid JSON
            ' throws and ends with ES07.
            ParametriUtente = New JObject
            If Not IsNothing(V("param")) AndAlso CStr(V("param")) <> "" Then
                Dim P As JObject = JsonConvert.DeserializeObject(Of JObject)(CStr(V("param")))
                If Not IsNothing(P) Then ParametriUtente = P
            End If
            ' The user's own data live in param: easy, initials, display_name.
            If ParametriUtente.ContainsKey("easy") Then UtenteEasy = MMain.NT.CONVBO(ParametriUtente("easy").ToString)
            If ParametriUtente.ContainsKey("initials") Then InizialiUtente = ParametriUtente("initials").ToString
            If ParametriUtente.ContainsKey("display_name") Then NomeVisUtente = ParametriUtente("display_name").ToString
        Catch ex As Exception
            errore.CodiceErrore = "ES07"
            errore.MessaggioErrore = ex.Message
        End Try
    End Sub

#End Region

#Region "Opening"

    ''' <summary>
    ''' Opens the system's database and its user: the connection (the **VOLUME** placeholder becomes
    ''' the program's volume), the user check (skipped when UsaUtenteDefault is asked, or when it is
    ''' reopened with the user and password it holds, as the start wizard returns to it), the
    ''' user's row, the settings and colours.
    ''' </summary>
    Public Function ApriSistema(Utente As String, Password As String, ByRef errore As CPocketSell.CErrore, UsaUtenteDefault As Boolean, Silenzioso As Boolean) As Boolean
        errore.Reset()
        Try
            If IsNothing(CN) Then CN = New OleDbConnection
            ' An open connection is always closed and reopened, so one opened earlier by
            ' ControllaUtente is replaced.
            If CN.State <> ConnectionState.Closed Then CN.Close()
            CN.ConnectionString = Replace(StringaDataBase, "**VOLUME**", MMain.NT.VolumeProgramma)
            CN.Open()
            ' The check is skipped when UsaUtenteDefault is True, or when Utente and Password
            ' equal NomeUtente and PassWordUtente. After an earlier opening, PassWordUtente holds
            ' the stored hash.
            If Not UsaUtenteDefault AndAlso Not (Utente = NomeUtente AndAlso Password = PassWordUtente) Then
                If Not ControllaUtente(Utente, Password, errore) Then
                    CN.Close()
                    Return False
                End If
            End If
            ' This runs after the check, so with UsaUtenteDefault an empty user name becomes
            ' UtenteDefault.
            If Utente = "" Then Utente = UtenteDefault
            NomeUtente = Utente
            PassWordUtente = ""
            ' The order matters: CaricaColori reads ParametriUtente, which this call loads.
            ' CaricaTraduzioneDataBase uses translation settings that LeggiSettaggiSO loads.
            RicaricaUtenteCorrente(errore)
            If errore.CodiceErrore <> "E000" Then Return False
            LeggiSettaggiSO(errore)
            If errore.CodiceErrore <> "E000" Then Return False
            ' Forces ElencoTabelle to reload from this database instead of returning a previous
            ' system's list.
            _ElencoTabelle = Nothing
            If Not CaricaColori(errore) Then Return False
            CaricaTraduzioneDataBase()
        Catch ex As Exception
            errore.CodiceErrore = "ES09"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Loads what the open system runs: its tables, constants, compiled scripts (so_scripts, every one:
    ''' the permission tree grants only Lua scripts) and the Lua scripts (so_scriptslua, Windows client
    ''' only) the user may run (scriptenable; all for SuperU), and the sections and tools of the libraries.
    ''' </summary>
    Public Sub ProcedureInizio(SuperU As Boolean, ByRef errore As CPocketSell.CErrore)
        errore.Reset()
        ' If the query fails, ListaTabelle stays empty and InstallaPacchettoDati then ignores
        ' every package.
        ListaTabelle.Clear()
        Dim TT As DataTable = Tabella("SELECT tablename FROM so_tables WHERE eli=0 ORDER BY tablename")
        If Not IsNothing(TT) Then
            For Each R As DataRow In TT.Rows
                ListaTabelle.Add(CStr(R("tablename")))
            Next
        End If
        MMain.DB.Costanti = MMain.DB.ElencoCostanti(Me)

        IndiceScript.Clear()
        ElencoScript.Clear()
        Dim TS As DataTable = Tabella("SELECT * FROM so_scripts WHERE eli=0 ORDER BY ind")
        If Not IsNothing(TS) Then
            For Each R As DataRow In TS.Rows
                Dim Tipo As CPocketSell.TipoScript = CInt(R("scripttype"))
                Dim E As New CPocketSell.CErrore
                ' The body is stored encrypted, as the script editor writes it (FEditorScript).
                Dim S As IScript = MMain.NT.GeneraScript(MMain.NT.DECRIPTA(CStr(MMain.DB.ControllaNull(TS.Columns("scriptbody"), R("scriptbody"))), ""), False, Tipo, E)
                ' A script that fails to compile is left out. It is logged only when its error
                ' object holds a code other than E000.
                If IsNothing(S) Then
                    If E.CodiceErrore <> "E000" Then MMain.ScriviErrorLog("Script " & R("tablename") & "-" & R("scriptname") & ": " & E.MessaggioErrore, False)
                    Continue For
                End If
                ' The key is the table name and the numeric script type, e.g. "orders-3".
                ' IndiceScript keeps the first script per key, but ElencoScript lists all of them.
                Dim Chiave As String = R("tablename") & "-" & CInt(Tipo)
                If Not IndiceScript.ContainsKey(Chiave) Then IndiceScript.Add(Chiave, S)
                ElencoScript.Add(New Object() {CStr(R("tablename")), Tipo, MMain.NT.TRD(CStr(MMain.DB.ControllaNull(TS.Columns("scriptname"), R("scriptname")))), S})
            Next
        End If

        IndiceScriptLUA.Clear()
        ElencoScriptLUA.Clear()
        Dim TL As DataTable = Tabella("SELECT * FROM so_scriptslua WHERE eli=0 ORDER BY ind")
        If Not IsNothing(TL) Then
            For Each R As DataRow In TL.Rows
                ' Bit 1 of scriptclient must be set. For example, 2 skips the script and 3 keeps
                ' it. Without the column, every script passes this test.
                If TL.Columns.Contains("scriptclient") AndAlso (CInt(MMain.DB.ControllaNull(TL.Columns("scriptclient"), R("scriptclient"))) And 1) = 0 Then Continue For
                Dim Abilitati As Double = 0
                If TL.Columns.Contains("scriptenable") Then Abilitati = CDbl(MMain.DB.ControllaNull(TL.Columns("scriptenable"), R("scriptenable")))
                ' Unless SuperU is set, MMain.NT.NPER decides from scriptenable whether the script
                ' is loaded at all.
                If Not SuperU AndAlso Not MMain.NT.NPER(Abilitati, Me) Then Continue For
                Dim Tipo As CPocketSell.TipoScript = CInt(R("scripttype"))
                Dim E As New CPocketSell.CErrore
                Dim S As CLUA.CScriptLUA = MMain.LUA.GeneraScript(CStr(R("gguid")), CStr(MMain.DB.ControllaNull(TL.Columns("scriptbody"), R("scriptbody"))), Tipo, E)
                ' A Lua script that fails to build is skipped silently, with no log entry.
                If IsNothing(S) Then Continue For
                S.Abilitati = Abilitati
                S.NomeTabella = CStr(R("tablename"))
                S.NomeScript = MMain.NT.TRD(CStr(MMain.DB.ControllaNull(TL.Columns("scriptname"), R("scriptname"))))
                Dim Chiave As String = S.NomeTabella & "-" & CInt(Tipo)
                If Not IndiceScriptLUA.ContainsKey(Chiave) Then IndiceScriptLUA.Add(Chiave, New List(Of CLUA.CScriptLUA))
                IndiceScriptLUA(Chiave).Add(S)
                ElencoScriptLUA.Add(S)
            Next
        End If

        ' Called last, after the tables and scripts are ready. It resets errore and never sets a
        ' code, so ProcedureInizio reports no failure through it.
        CaricaSezioniEsterne(errore)
    End Sub

    ''' <summary>
    ''' The sections (ISectionE) and tools (IToolE) that the program and the libraries in its folder
    ''' hold: each is created, given the core handle and initialised; one that fails is left out.
    ''' </summary>
    Public Sub CaricaSezioniEsterne(ByRef errore As CPocketSell.CErrore)
        errore.Reset()
        ListaSezioniEsterne.Clear()
        ListaToolEsterni.Clear()
        ' The program's own assembly is searched first, then every .dll in PercorsoProgramma. A
        ' library that cannot be loaded is skipped silently.
        Dim Assembly As New List(Of Reflection.Assembly) From {GetType(CSistema).Assembly}
        Try
            If MMain.NT.PercorsoProgramma <> "" AndAlso IO.Directory.Exists(MMain.NT.PercorsoProgramma) Then
                For Each F As String In IO.Directory.GetFiles(MMain.NT.PercorsoProgramma, "*.dll")
                    Try
                        Assembly.Add(Reflection.Assembly.LoadFrom(F))
                    Catch ex As Exception
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try
        ' Distinct drops repeated Assembly objects, so the same types are not registered twice.
        For Each A As Reflection.Assembly In Assembly.Distinct
            Dim Tipi As Type()
            Try
                Tipi = A.GetTypes
            Catch ex As Reflection.ReflectionTypeLoadException
                ' When only some types load, those that did are kept and the null entries are
                ' removed.
                Tipi = ex.Types.Where(Function(t) Not IsNothing(t)).ToArray
            Catch ex As Exception
                Continue For
            End Try
            For Each T As Type In Tipi
                ' Only concrete classes with a parameterless constructor can be created by
                ' Activator.CreateInstance below.
                If T.IsAbstract OrElse T.IsInterface OrElse IsNothing(T.GetConstructor(Type.EmptyTypes)) Then Continue For
                Try
                    If GetType(ISectionE).IsAssignableFrom(T) Then
                        Dim S As ISectionE = CType(Activator.CreateInstance(T), ISectionE)
                        ' N4 is assigned before Initialize is called. A section whose Initialize
                        ' returns False is logged and left out.
                        S.N4 = New CZenrerex
                        Dim E As New CZenrerex.CError
                        If Not S.Initialize(E) Then
                            MMain.ScriviErrorLog("Section " & T.FullName & ": " & E.Message, False)
                            Continue For
                        End If
                        ' Sections are keyed by GGUID, or by SectionName when GGUID is empty; the
                        ' first one registered under a key wins.
                        Dim K As String = IIf(S.GGUID <> "", S.GGUID, S.SectionName)
                        If Not ListaSezioniEsterne.ContainsKey(K) Then ListaSezioniEsterne.Add(K, S)
                    ElseIf GetType(IToolE).IsAssignableFrom(T) Then
                        ' Tools are created and keyed by ToolName but, unlike sections, are
                        ' neither given N4 nor initialised.
                        Dim S As IToolE = CType(Activator.CreateInstance(T), IToolE)
                        If Not ListaToolEsterni.ContainsKey(S.ToolName) Then ListaToolEsterni.Add(S.ToolName, S)
                    End If
                Catch ex As Exception
                    ' A type that throws during creation or set-up is logged and skipped; the
                    ' remaining types are still processed.
                    MMain.ScriviErrorLog("Library type " & T.FullName & ": " & ex.Message, False)
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' The database's own translations into NT.TraduzioniDataBase: in TabellaTraduzioniDataBase,
    ''' the key column CampoChiaveTraduzioniDataBase, the text in the column named as the current
    ''' language (else in CampoSpecialeTraduzioniDataBase).
    ''' </summary>
    Public Sub CaricaTraduzioneDataBase()
        Dim Elenco As New Dictionary(Of String, String)
        ' A new empty dictionary is installed first, so every early exit below leaves no
        ' translations rather than those of a previous system.
        MMain.NT.TraduzioniDataBase = Elenco
        If TabellaTraduzioniDataBase = "" Or CampoChiaveTraduzioniDataBase = "" Then Exit Sub
        Dim T As DataTable = Tabella("SELECT * FROM " & TabellaTraduzioniDataBase & " WHERE eli=0")
        If IsNothing(T) OrElse Not T.Columns.Contains(CampoChiaveTraduzioniDataBase) Then Exit Sub
        Dim Colonna As String = ""
        ' The column named after the lower-cased language is preferred. For example, Lingua "EN"
        ' looks for a column "en", and CampoSpecialeTraduzioniDataBase is used only when that
        ' column is missing.
        If T.Columns.Contains(LCase(MMain.NT.Lingua)) Then
            Colonna = LCase(MMain.NT.Lingua)
        ElseIf CampoSpecialeTraduzioniDataBase <> "" AndAlso T.Columns.Contains(CampoSpecialeTraduzioniDataBase) Then
            Colonna = CampoSpecialeTraduzioniDataBase
        End If
        If Colonna = "" Then Exit Sub
        For Each R As DataRow In T.Rows
            Dim K As String = CStr(MMain.DB.ControllaNull(T.Columns(CampoChiaveTraduzioniDataBase), R(CampoChiaveTraduzioniDataBase)))
            ' Empty keys are skipped, and a repeated key keeps its first text.
            If K <> "" AndAlso Not Elenco.ContainsKey(K) Then Elenco.Add(K, CStr(MMain.DB.ControllaNull(T.Columns(Colonna), R(Colonna))))
        Next
    End Sub

#End Region

End Class
