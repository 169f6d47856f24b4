Partial Friend Class CDashBoard
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(value As FMain.CVoceMenu)
            If IsNothing(value) Then Exit Property
            Dim Primo As Boolean = IsNothing(_VoceMenu)
            _VoceMenu = value
            If Primo Then AggiornaDati("")
        End Set
    End Property

    Friend Property TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    Friend Property Editabile As Boolean = False

    ''' <summary>A dashboard has no list of its own: its panels refresh through AggiornaDati.</summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        Return True
    End Function

    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                AggiornaDati("")
        End Select
    End Sub

    ''' <summary>
    ''' The user's layout of this dashboard: the latest so_dashboard row of the user for this module
    ''' (gguidp = module gguid), else the entry of the user, or of "*", under USERS in the module's
    ''' param (the shapes CSincro.7/8 read and write). Nothing when neither exists.
    ''' </summary>
    Friend Property Layout As Newtonsoft.Json.Linq.JObject = Nothing
    ''' <summary>The layout text as last read from or written to so_dashboard.</summary>
    Private _LayoutSalvato As String = ""
    ''' <summary>The gguid of the user's so_dashboard row ("" when the user has none yet).</summary>
    Private _GGUIDRiga As String = ""

    ''' <summary>
    ''' Refreshes the panels that read NomeTabella ("" refreshes them all). The layout is what the
    ''' dashboard shows, so it is read again for "" and when so_dashboard or so_forms changed.
    ''' </summary>
    Friend Sub AggiornaDati(NomeTabella As String)
        If IsNothing(_VoceMenu) OrElse IsNothing(MMain.NT.Sistema) Then Exit Sub
        Select Case LCase(NomeTabella)
            Case "", "so_dashboard", "so_forms"
                CaricaLayout(MMain.NT.Sistema.NomeUtente)
        End Select
    End Sub

    Private Sub CaricaLayout(NomeUtente As String)
        Layout = Nothing
        _LayoutSalvato = ""
        _GGUIDRiga = ""
        Dim T As DataTable = MMain.NT.Sistema.Tabella("SELECT gguid,param FROM so_dashboard WHERE [username]=? AND gguidp=? AND eli=0 ORDER BY tid DESC", NomeUtente, _VoceMenu.Modulo.GGUIDModulo)
        If Not IsNothing(T) AndAlso T.Rows.Count > 0 Then
            _GGUIDRiga = CStr(T.Rows(0)("gguid"))
            _LayoutSalvato = CStr(MMain.DB.ControllaNull(T.Columns("param"), T.Rows(0)("param")))
            If _LayoutSalvato <> "" Then Layout = Newtonsoft.Json.Linq.JObject.Parse(_LayoutSalvato)
            Exit Sub
        End If
        If Not IsNothing(_VoceMenu.Modulo.Parametri) AndAlso _VoceMenu.Modulo.Parametri.ContainsKey("USERS") Then
            Dim Utenti As Newtonsoft.Json.Linq.JObject = TryCast(_VoceMenu.Modulo.Parametri("USERS"), Newtonsoft.Json.Linq.JObject)
            If IsNothing(Utenti) Then Exit Sub
            Dim L As Newtonsoft.Json.Linq.JToken = Utenti(NomeUtente)
            If IsNothing(L) Then L = Utenti("*")
            If TypeOf L Is Newtonsoft.Json.Linq.JObject Then Layout = L.DeepClone
        End If
    End Sub

    ''' <summary>
    ''' Stores the layout of the dashboard for the user in so_dashboard (one row per user and
    ''' module) when it differs from what is stored. Silenzioso hides a failure.
    ''' </summary>
    Friend Sub SalvaDashBoard(NomeUtente As String, Silenzioso As Boolean)
        If IsNothing(Layout) OrElse IsNothing(_VoceMenu) OrElse IsNothing(MMain.NT.Sistema) Then Exit Sub
        Dim Testo As String = Newtonsoft.Json.JsonConvert.SerializeObject(Layout)
        If Testo = _LayoutSalvato Then Exit Sub
        Dim Sistema As CSistema = MMain.NT.Sistema
        Try
            Dim TID As Double = MMain.NT.NTID
            If _GGUIDRiga = "" Then
                Dim G As String = MMain.DB.GGUIDCORTO
                Using Cmd As New OleDb.OleDbCommand("INSERT INTO so_dashboard (gguid,tid,eli,arc,ut,[username],gguidp,param) VALUES (?,?,0,0,?,?,?,?)", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@gguid", G)
                    Cmd.Parameters.AddWithValue("@tid", TID)
                    Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@username", NomeUtente)
                    Cmd.Parameters.AddWithValue("@gguidp", _VoceMenu.Modulo.GGUIDModulo)
                    Cmd.Parameters.AddWithValue("@param", Testo)
                    Cmd.ExecuteNonQuery()
                End Using
                _GGUIDRiga = G
            Else
                Using Cmd As New OleDb.OleDbCommand("UPDATE so_dashboard SET tid=?,ut=?,param=? WHERE gguid=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@tid", TID)
                    Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@param", Testo)
                    Cmd.Parameters.AddWithValue("@gguid", _GGUIDRiga)
                    Cmd.ExecuteNonQuery()
                End Using
            End If
            _LayoutSalvato = Testo
            If Sistema.Cloud Then MMain.DB.SalvainSyncBOX(Sistema, "so_dashboard", _GGUIDRiga, 0)
        Catch ex As Exception
            If Not Silenzioso Then MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
End Class
