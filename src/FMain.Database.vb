Imports System.IO
Imports System.Drawing
Imports System.Web
Imports Newtonsoft.Json
Imports System.Text
Imports System.Net
Imports DevExpress.XtraEditors
Imports DevExpress.XtraWaitForm
Imports DevExpress.XtraBars.Bar
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraBars.Navigation
Imports Ionic.Zip
Imports System.Data.SqlClient
Imports DevExpress.XtraCharts
Imports DevExpress.XtraReports.UI
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports System.Data.ProviderBase
Imports System.Xml.Serialization
Imports DevExpress.XtraEditors.Repository
Imports System.Collections.Generic
Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Opens the sale form in cloud-upgrade mode. While FV is set, a sale form is already open and
    ''' the call does nothing. An empty Link is fetched from the store through CSincro, and a
    ''' supplied Link skips that request.
    ''' </summary>
    Public Sub UpgradeCloud(Optional ByVal Link As String = "")

        If IsNothing(FV) Then
            ' BloccaNuoviDB stops everyone except a super user (NT.SuperU) and shows a message to
            ' contact the dealer.
            If BloccaNuoviDB And (NT.SuperU = False) Then
                NT.CBOX(NT.TR("CONTACTDEALER"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                Exit Sub
            End If

            If Link = "" Then
                Dim SincroTemp As New CSincro
                Link = SincroTemp.RecuperaLinkStore(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, Errore)
                ' An empty link with an error code means the store request failed. An empty link
                ' with no error code means the store has no link for this account, and the next
                ' check shows the sales instructions instead.
                If (Link = "") And (Errore.CodiceErrore <> "") Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If Link = "" Then
                    NT.CBOX(NT.TR("INSTRUCTIONMAILSELL"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                    Exit Sub
                End If
            End If

            ' The sale form gets this form, the current system and the link. SoloCloud and
            ' VisualizzaUpgradeCloud set to True select its cloud-upgrade view, and ShowDialog
            ' blocks until it closes.
            FV = New FVendita
            FV.FM = Me
            FV.SoloCloud = True
            FV.Sistema = NT.Sistema
            FV.VisualizzaUpgradeCloud = True
            FV.LinkStore = Link
            FV.ShowDialog()
        End If


    End Sub

    Public Sub VaiAECommerce()
        ' Opens the store address with the shell's default handler. EscapeUriString
        ' percent-encodes characters that a URI does not allow.
        System.Diagnostics.Process.Start(System.Uri.EscapeUriString("https://store.example"))
    End Sub

    ''' <summary>
    ''' Asks the server for product template prices for the current seed, currency and program code,
    ''' and waits for the answer. It returns the parsed JSON object, or Nothing when the server
    ''' reports an error. A network or parse failure throws to the caller, since there is no Try
    ''' here.
    ''' </summary>
    Private Function RecuperaPrezzi() As Dictionary(Of String, Object)
        Me(NT.TR("ECOMMERCE"), NT.TR("UPLOADTEMPONLINE")) = False

        ' GetResponse blocks the UI thread until the server answers. LCase lowers the program
        ' code, as in the other server calls.
        Dim request As HttpWebResponse = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=product_template_details&seed=" & NT.Sistema.Seme & "&currency=" & NT.Valuta & "&system=" & LCase(SiglaProgramma)).GetResponse
        Dim sr As New StreamReader(request.GetResponseStream())
        Dim dictionaryresult As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(sr.ReadToEnd())
        sr.Close()
        request.Close()
        sr.Dispose()
        request.Dispose()
        request = Nothing

        ' The two-argument default property is reset with empty strings once the response has been
        ' read. The reset comes before the error check, so it also happens when the server reports
        ' an error.
        Me("", "") = False

        ' The "error" key is read only when present, so a missing key counts as success. The
        ' Object value is compared with True through late binding, and error_message is passed on
        ' as the text to show.
        If dictionaryresult.ContainsKey("error") Then
            If dictionaryresult("error") = True Then
                VisualizzaErrore(dictionaryresult("error_message"))
                Return Nothing
            End If
        End If

        Return dictionaryresult

    End Function

    ''' <summary>
    ''' Opens one sale form at a time, like UpgradeCloud, but loads prices first and sets
    ''' VisualizzaUpgradeCloud to False. SoloCloud is passed through. A failed price lookup returns
    ''' Nothing and cancels without opening anything.
    ''' </summary>
    Public Sub UpgradeVersione(ByVal SoloCloud As Boolean)

        If IsNothing(FV) Then
            Dim Prezzi As Dictionary(Of String, Object) = RecuperaPrezzi()
            If IsNothing(Prezzi) Then Exit Sub
            FV = New FVendita
            FV.FM = Me
            FV.SoloCloud = SoloCloud
            FV.Sistema = NT.Sistema
            FV.VisualizzaUpgradeCloud = False
            FV.ValoriPrezzi = Prezzi
            FV.ShowDialog()
        End If

    End Sub

    ' --------------------------------------------------------------------------------
    '  RITORNO ESITO DELLA API IN ASSINCRONO
    ' --------------------------------------------------------------------------------
    Private Sub w_DownloadDataCompleted(sender As Object, e As DownloadDataCompletedEventArgs) Handles w.DownloadDataCompleted
        Try
            ' Handles the account poll that ScattoOrologio starts through the field w. WebClient
            ' raises this event on the context that started the download, and that is the UI
            ' thread after Invoke. Any failure, including a failed download, is swallowed and the
            ' stored minutes stay as they were.
            Dim dictionaryresult As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Encoding.UTF8.GetString(e.Result))
            ' dictionaryresult("user") is a JSON object indexed by "assistenza_minuti". The value
            ' goes through Double into Single, so 12.5 is stored as 12.5.
            NT.AccountMCP.Item(NT.AccountAttuale).MinutiAssistenza = CSng(CDbl(dictionaryresult("user")("assistenza_minuti")))
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) = False Then
                VisualizzaErrore(Errore.MessaggioErrore)
            End If
            ' The refreshed title puts the new minutes into the NavButton17 caption.
            AggiornaTitoloForm()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AL_BeforeFormShow(sender As Object, e As DevExpress.XtraBars.Alerter.AlertFormEventArgs) Handles AL.BeforeFormShow
        ' Every alert gets a fixed 300 by 100 size and full opacity before it shows; the height is
        ' 100 whatever AutoHeight is.
        e.AlertForm.Size = New Size(300, If(AL.AutoHeight, 100, 100))
        e.AlertForm.OpacityLevel = 1
    End Sub

    ' --------------------------------------------------------------------------------
    '  CLICK SU FINESTRA AGGIORNAMENTO
    ' --------------------------------------------------------------------------------
    Private Sub AL_AlertClick(sender As Object, e As DevExpress.XtraBars.Alerter.AlertClickEventArgs) Handles AL.AlertClick
        ' Tag is the object array passed to AL.Show, and its first element picks the action. An
        ' unknown first element does nothing.
        Select Case CStr(e.AlertForm.Info.Tag(0))
            Case "MESSAGGIO"
                Dim Link As String = e.AlertForm.Info.Tag(2)
                ' Kind 0 (popup) opens the link with the shell's default handler, so a web address
                ' opens in the default browser.
                If e.AlertForm.Info.Tag(1) = 0 Then Process.Start(Link)
                If e.AlertForm.Info.Tag(1) = 1 Then
                    ' Kind 1 (webview) shows the link in a fixed-size tool window with an embedded
                    ' WebBrowser. This local FV shadows the sale-form field FV, so the window
                    ' never blocks a sale form. Show is modeless, so several such windows can be
                    ' open at once.
                    Dim FV As New XtraForm
                    FV.Text = "Info"
                    FV.StartPosition = FormStartPosition.CenterScreen
                    FV.Width = 688
                    FV.Height = 451
                    FV.FormBorderStyle = FormBorderStyle.FixedToolWindow
                    FV.LookAndFeel.SkinName = "Sharp"
                    FV.LookAndFeel.UseDefaultLookAndFeel = False
                    Dim Browser As New WebBrowser
                    ' Script errors from the page are hidden instead of raising dialogs.
                    Browser.ScriptErrorsSuppressed = True
                    Browser.Dock = DockStyle.Fill
                    Browser.Navigate(Link)
                    FV.Controls.Add(Browser)
                    FV.Show()
                End If
            Case "UPGRADE"
                ' UPGRADE alerts open the full sale form, with SoloCloud set to False.
                UpgradeVersione(False)
            Case "AGGIORNAMENTO"
                ' If an update file is present, the running executable is first copied beside
                ' itself and then the update file is started. For example, App.exe becomes
                ' App.exe.<NTID value>.backup in the same folder. A failed copy is ignored, so the
                ' update still starts.
                Dim NomeFileUpdate As String = NT.PresenzaFileUpdate()
                If NomeFileUpdate <> "" Then
                    Try
                        Dim FF As New FileInfo(Application.ExecutablePath)
                        File.Copy(Application.ExecutablePath, FF.DirectoryName & "\" & FF.Name & "." & NT.NTID().ToString & ".backup")
                    Catch ex As Exception

                    End Try
                    Process.Start(NomeFileUpdate)
                End If
                ' Close runs for AGGIORNAMENTO alerts even when no update file is found.
                Close()
        End Select
    End Sub

    ''' <summary>
    ''' Validation callback attached to the login grid's ControllaValori in ApriDatabase. It checks
    ''' the name and password against the grid's system and sets ValoriControllati to True only when
    ''' they match. With no system set, ValoriControllati is left unchanged.
    ''' </summary>
    Private Sub ControllaUserPassword(ByVal Griglia As FSceltaSuVGriglia)

        If IsNothing(Griglia.Sistema) = False Then
            ' Reset to False first, so a failed check never leaves an earlier True in place.
            Griglia.ValoriControllati = False
            Dim NomeUtente As String = Griglia.Valore("NOME")
            Dim PasswordUtente As String = Griglia.Valore("PASSWORD")
            If Griglia.Sistema.ControllaUtente(NomeUtente, PasswordUtente, Errore) = False Then
                VisualizzaErrore(Errore.MessaggioErrore)
                Exit Sub
            End If
            Griglia.ValoriControllati = True

        End If

    End Sub

    ''' <summary>
    ''' Switches the current system to NomeSistema of the given account. It refuses while a sync
    ''' runs or cards are open, and prepares a local database when there is none. A never-synced
    ''' cloud system gets a first sync. After the login, the old system is closed and the new one
    ''' becomes current, with menu, notifications and plug-in rebuilt. Exceptions set code E392A
    ''' without showing it.
    ''' </summary>
    Public Sub ApriDatabase(ByVal NomeSistema As String, ByVal Account As String, Optional ByVal NuovoDatabase As Boolean = False, Optional ByVal CambiaUtente As Boolean = False)

        Errore.Reset()

        Try
            Dim Sistema As CSistema

            ' Reopening the current system does nothing unless CambiaUtente asks for a new login.
            If NT.Sistema.NomeSistema = NomeSistema And Not CambiaUtente Then Exit Sub

            If NT.SINCRONIZZO = True Then
                NT.CBOX(NT.TR("SYNCONWORK"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Critico, "OK")
                Exit Sub
            Else
                ' A MenuAperti with any elements means cards are open, and the user must close
                ' them first.
                If IsNothing(MenuAperti) = False Then
                    If MenuAperti.Elements.Count > 0 Then
                        VisualizzaErrore(NT.TR("CLOSECARDCHANGEDB"))
                        Exit Sub
                    End If
                End If
            End If

            Sistema = Nothing
            ' If several systems share the name, the last one wins. No match ends silently.
            For Each SistemaTMP As CSistema In NT.AccountMCP.Item(Account).Sistemi
                If SistemaTMP.NomeSistema = NomeSistema Then Sistema = SistemaTMP
            Next
            If IsNothing(Sistema) Then Exit Sub

            ' A cloud system with no connection string and a TID of 0 has never been downloaded.
            ' The user may cancel before the first sync.
            If (Sistema.StringaDataBase = "") And (Sistema.Cloud = True) And (Sistema.TID = 0) Then
                If NT.CBOX(NT.TR("DBSYNC"), FMessaggio.TipoPulsanti.OKAnnulla, FMessaggio.TipoIcona.Info, "OK") = FMessaggio.TipoMessaggio.Annulla Then Exit Sub
            End If
            If (Sistema.StringaDataBase = "") Then
                ' A cloud database with no local copy yet gets one from DUMMY.mdb, as a new system does (FStart.CreaSistemaLocale).
                Sistema.PercorsoDataBase = NT.PercorsoDataBase & Sistema.NomeSistema & ".mdb"
                ' The Jet 4.0 provider opens the Access .mdb at the computed path, for example
                ' PercorsoDataBase & "Name.mdb".
                Sistema.StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Sistema.PercorsoDataBase & ";Persist Security Info=False;Jet OLEDB:Database Password=<DB_PASSWORD>"
                Sistema.TipoDB = CDati.TipoDataBase.Access
                ' An existing file is kept; only a missing one is copied from the template.
                If Not File.Exists(Sistema.PercorsoDataBase) Then File.Copy(NT.PercorsoProgramma & "Data\DUMMY.mdb", Sistema.PercorsoDataBase)
                If DB.CreaDataBaseBase(Sistema, NT.Sistema.NomeUtente, NT.Sistema.PassWordUtente, False, Errore, False) = False Then VisualizzaErrore(Errore.MessaggioErrore)
                If Sistema.Cloud = False Then
                    If DB.CreaDataBaseBase(Sistema, NT.Sistema.NomeUtente, NT.Sistema.PassWordUtente, False, Errore, False) = False Then VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If

            ' A TID still 0 means the system was never synced. The connection is opened, with each
            ' **VOLUME** marker replaced by the program volume, and a full sync runs before the
            ' login.
            If ((Sistema.Cloud = True) And (Sistema.TID = 0)) Then

                If IsNothing(Sistema.CN) Then
                    Sistema.CN = New System.Data.OleDb.OleDbConnection
                    Sistema.CN.ConnectionString = Replace(Sistema.StringaDataBase, "**VOLUME**", NT.VolumeProgramma, 1)
                    Sistema.CN.Open()
                End If
                If Sistema.CN.State = ConnectionState.Closed Then Sistema.CN.Open()

                ' The menu pane turns orange with the sync caption. Refresh paints it at once,
                ' because the sync below runs on this thread and the pane could not repaint until
                ' it ends.
                TileNavPane1.BeginUpdate()
                TileNavPane1.Appearance.BackColor = Color.DarkOrange
                NavButton2.Caption = NT.TR("SYNCINPROGRESS")
                TileNavPane1.EndUpdate()
                TileNavPane1.Refresh()

                Me(NT.TR("SYNC"), NT.TR("SYNCINPROGRESS")) = True

                Dim Sincronizzatore As New CSincro
                ' DASINCRONIZZARE is raised before syncing, as in ScattoOrologio. The caption
                ' button and pane are handed to Sincronizza together with -1.
                DB.DASINCRONIZZARE = True
                If Sincronizzatore.Sincronizza(NT.AccountMCP(Account), Sistema, Errore, -1, NavButton2, TileNavPane1) = False Then
                    Me("", "") = False
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If

                ' After the sync, the base structure is created again with both flags True. A
                ' failure is shown but does not stop the open.
                If DB.CreaDataBaseBase(Sistema, "", "", True, Errore, True) = False Then
                    Me("", "") = False
                    VisualizzaErrore(Errore.MessaggioErrore)
                End If
                ' System settings are read and welcome content downloaded before the three saves.
                ' Any failed save stops the switch.
                Sistema.LeggiSettaggiSO(Errore)
                Sincronizzatore.ScaricaWelcome(NT.AccountMCP(Account), Sistema)

                Me("", "") = False

                If Sistema.SalvaSettaggi(Errore) = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If Sistema.SalvaSettaggiSO(Errore) = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If

                VisualizzaNormale()

            End If

            Dim Utente As String = ""
            Dim Password As String = ""
            Dim ApriconUtenteDefault As Boolean = True

            ' Login grid with a user row, filled with the system's default user, and a password
            ' row. For a new database the default user becomes the current user name first. Enter
            ' is enabled, and ControllaUserPassword is attached as the value check.
            Dim GrigliaLogin As New FSceltaSuVGriglia
            GrigliaLogin.Text = NT.TR("ACCESSDATA")
            GrigliaLogin.AggiungiRiga(NT.TR("USERNAME"), "NOME", FSceltaSuVGriglia.TipoRiga.Testo)

            If NuovoDatabase Then Sistema.UtenteDefault = NT.Sistema.NomeUtente
            GrigliaLogin.Sistema = Sistema
            GrigliaLogin.Valore("NOME") = Sistema.UtenteDefault
            GrigliaLogin.UsaInvio = True
            AddHandler GrigliaLogin.ControllaValori, AddressOf ControllaUserPassword
            If IsNothing(Sistema) Then
                VisualizzaErrore(NT.TR("NOFINDDB"))
                Exit Sub
            End If

            GrigliaLogin.AggiungiRiga(NT.TR("PASSWORD"), "PASSWORD", FSceltaSuVGriglia.TipoRiga.Password)
            GrigliaLogin.Height = 200
            GrigliaLogin.TopMost = True ' USATO PER FORZARE IL FOCUS 
            GrigliaLogin.ShowDialog()

            ' Closing the grid with X cancels the switch, and the current system stays open.
            If GrigliaLogin.ChiusoConX Then Exit Sub

            Utente = GrigliaLogin.Valore("NOME")
            Password = GrigliaLogin.Valore("PASSWORD")

            ' SuperPassword and WhiteLabelPassword open the system with the default user and mark
            ' a super-user session. WhiteLabelPassword sets SuperW to True, which
            ' AggiornaTitoloForm shows as [SU]. SuperPassword leaves SuperW False, which shows as
            ' [SU.VENDOR].
            If (Password = SuperPassword) Or (Password = WhiteLabelPassword) Then

                If DB.CreaDataBaseBase(Sistema, Utente, Password, ApriconUtenteDefault, Errore, False) = False Then VisualizzaErrore(Errore.MessaggioErrore)
                If Sistema.ApriSistema(Utente, Password, Errore, ApriconUtenteDefault, False) = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                NT.SuperU = True
                NT.SuperW = False
                If Password = SuperPassword Then
                    NT.SuperW = False
                Else
                    NT.SuperW = True
                End If

            Else

                ' An ordinary login passes True to CreaDataBaseBase but False to ApriSistema, and
                ' clears both super flags.
                If DB.CreaDataBaseBase(Sistema, Utente, Password, ApriconUtenteDefault, Errore, False) = False Then VisualizzaErrore(Errore.MessaggioErrore)
                If Sistema.ApriSistema(Utente, Password, Errore, False, False) = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                NT.SuperU = False
                NT.SuperW = False

            End If

            ' Each tab whose first control is a dashboard saves it under the outgoing user's name,
            ' because NT.Sistema is still the old system here.
            For Each ElenoTab As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
                If TypeOf (ElenoTab.Controls(0)) Is CDashBoard Then
                    Dim Dash As CDashBoard = ElenoTab.Controls(0)
                    Dash.SalvaDashBoard(NT.Sistema.NomeUtente, True)
                End If
            Next


            If IsNothing(PaginaOpzioni) = False Then
                ' The options page's report tabs are cleared, so reports of the old system are not
                ' kept.
                If PaginaOpzioni.CElencoStampe1.ContenitoreTAB.TabPages.Count > 0 Then PaginaOpzioni.CElencoStampe1.ContenitoreTAB.TabPages.Clear()
            End If

            ' The old system's settings are saved and its connection closed only when it is a
            ' different object and still open. Reopening the same system with CambiaUtente keeps
            ' its connection.
            If NT.Sistema IsNot Sistema AndAlso NT.Sistema.CN.State <> ConnectionState.Closed Then
                NT.Sistema.SalvaSettaggi(Errore)
                NT.Sistema.SalvaSettaggiSO(Errore)
                NT.Sistema.CN.Close()
            End If

            NT.Sistema = Sistema
            ' The edition flags are cleared before ControllaChiavi runs on the new system.
            ' AggiornaTitoloForm later picks the title tag from these flags.
            NT.Sistema.VersioneStandard = False
            NT.Sistema.VersionePRO = False
            NT.ControllaChiavi(NT.Sistema)
            ' From here on, the title and the server polls use the new account.
            NT.AccountAttuale = Account
            NT.Sistema.ProcedureInizio(NT.SuperU, Errore)
            DB.CaricaTabelleBase(NT.Sistema, Errore)

            AggiornaTitoloForm()
            If GeneraMenu(True, Errore) = False Then VisualizzaErrore(Errore.MessaggioErrore)

            ' ---------------------------------
            '  SEGNALAZIONI NON LETTE
            ' ---------------------------------
            If IsNothing(ContenitoreNotifiche) = False Then ContenitoreNotifiche.Aggiorna(Errore)
            ' ---------------------------------

            Dim ModuloPlugIn As String = "**" & NomeProgramma & "-" & 26
            ' For example, a NomeProgramma of "Shop" gives the key "**Shop-26". When the system's
            ' script index holds it, that plug-in runs last with the form, NT, DB and Errore, and
            ' a False result shows its error.
            If NT.Sistema.IndiceScript.ContainsKey(ModuloPlugIn) Then
                Dim Plugin As IScript = NT.Sistema.IndiceScript.Item(ModuloPlugIn)
                Dim Ris As Object = Plugin.Execute(FM, NT, DB, Errore)
                If Ris = False Then VisualizzaErrore(Errore.MessaggioErrore)
            End If


        Catch ex As Exception
            ' The error is only recorded in Errore, not shown here.
            Errore.CodiceErrore = "E392A"
            Errore.MessaggioErrore = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Turns the current cloud system into a local one through CSincro. It then clears the keys and
    ''' edition flags, saves the system settings, refreshes and saves the account, and rebuilds the
    ''' menu. It returns False at the first failing step with errore filled, and exceptions give
    ''' E456C.
    ''' </summary>
    Public Function TrasformaInLocale(ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()

        Try
            Dim TempSincro As New CSincro

            If TempSincro.TrasformaSistemaInLocale(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, errore) = False Then Return False

            NT.Sistema.PortaChiavi.Clear()
            NT.Sistema.VersionePRO = False
            NT.Sistema.VersioneStandard = False
            If NT.Sistema.SalvaSettaggiSO(errore) = False Then Return False

            If TempSincro.AggiornaAccountVeloce(NT.AccountMCP.Item(NT.AccountAttuale), errore) = False Then Return False
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then Return False

            If GeneraMenu(True, errore) = False Then Return False

        Catch ex As Exception
            errore.CodiceErrore = "E456C"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Converti True turns the given Sistema into a cloud one. Converti False creates a new cloud
    ''' system from Seme and Etichetta, adds it to the account and offers to open it. An
    ''' unregistered account must first register through FStart; otherwise the function returns
    ''' False with errore left reset.
    ''' </summary>
    Public Function GeneraCloudZero(ByVal Sistema As CSistema, ByVal Converti As Boolean, ByVal Seme As String, ByVal Etichetta As String, ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()

        Try

            If NT.AccountMCP(NT.AccountAttuale).UtenteRegistrato = False Then
                Dim FV As New FStart
                FV.Storia = FStart.TipoStoria.ConvertiAccountLocale
                FV.ShowDialog()
                If FV.NuovoUtenteCloud = False Then Return False
            End If

            Dim Sincro As New CSincro

            If Converti Then

                ' TRASFORMA IL SISTEMA DA LOCALE A CLOUDZERO

                Me(NT.TR("SYNC"), NT.TR("SYNCPROGRESS")) = True

                ' Each failure in this branch resets the default property, shows the error and
                ' returns False.
                If Sincro.TrasformaInCloudZero(NT.AccountMCP(NT.AccountAttuale), Sistema, errore) = False Then
                    Me("", "") = False
                    VisualizzaErrore(errore.MessaggioErrore)
                    Return False
                End If

                If Sistema.SalvaSettaggiSO(errore) = False Then
                    Cursor = Cursors.Default
                    Me("", "") = False
                    VisualizzaErrore(errore.MessaggioErrore)
                    Return False
                End If

                Dim OldNomeSistema As String = Sistema.NomeSistema
                ' The connection string and path are captured before AggiornaAccount, so the
                ' connection can be rebuilt from them and reopened afterwards.
                Dim OLDConnessin As String = Sistema.CN.ConnectionString
                Dim OldPercorso As String = Sistema.PercorsoDataBase

                If Sincro.AggiornaAccount(NT.AccountMCP(NT.AccountAttuale), Nothing, errore) = False Then
                    Cursor = Cursors.Default
                    Me("", "") = False
                    VisualizzaErrore(errore.MessaggioErrore)
                    Return False
                End If

                'Ripristino i settaggi originali
                Sistema.CN = New OleDb.OleDbConnection
                Sistema.CN.ConnectionString = OLDConnessin
                Sistema.PercorsoDataBase = OldPercorso
                Sistema.CN.Open()

                If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then
                    Cursor = Cursors.Default
                    Me("", "") = False
                    VisualizzaErrore(errore.MessaggioErrore)
                    Return False
                End If

                AggiornaTitoloForm()
                If GeneraMenu(True, errore) = False Then
                    Cursor = Cursors.Default
                    Me("", "") = False
                    VisualizzaErrore(errore.MessaggioErrore)
                    Return False
                End If

                Me("", "") = False

                ' *U* in the translated text is replaced with the account name.
                NT.CBOX(Replace(NT.TR("CONFIRMCONVERTCLOUD"), "*U*", NT.AccountMCP(NT.AccountAttuale).NomeAccount), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")

            Else

                Me(NT.TR("SYNC"), NT.TR("SYNCPROGRESS")) = True

                Dim Sis As CSistema = Sincro.CreaNuovoCloudZero(NT.AccountMCP(NT.AccountAttuale), Seme, Etichetta, errore)
                ' Nothing from CreaNuovoCloudZero means failure; errore keeps the reason, but it
                ' is not shown here.
                If IsNothing(Sis) Then
                    Me("", "") = False
                    Cursor = Cursors.Default
                    Return False
                End If

                ' The new system is added and saved before the question, so it stays listed even
                ' if the user declines to open it.
                NT.AccountMCP(NT.AccountAttuale).Sistemi.Add(Sis)
                If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then
                    Cursor = Cursors.Default
                    Me("", "") = False
                    Return False
                End If

                Me("", "") = False

                ' Answering No still returns True, because the creation itself succeeded.
                If NT.CBOX(NT.TR("OPENDATABASE"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then
                    Cursor = Cursors.Default
                    Return True
                End If

                For Each ElenoTab As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
                    If TypeOf (ElenoTab.Controls(0)) Is CDashBoard Then
                        Dim Dash As CDashBoard = ElenoTab.Controls(0)
                        Dash.SalvaDashBoard(NT.Sistema.NomeUtente, True)
                    End If
                Next

                Cursor = Cursors.Default

                ' The current system is saved and closed and the table list cleared before
                ' ApriDatabase. ApriDatabase runs with NuovoDatabase True, so the login shows the
                ' current user name.
                NT.Sistema.SalvaSettaggiSO(errore)
                NT.Sistema.SalvaSettaggi(errore)

                NT.Sistema.CN.Close()
                DB.ElencoTabelleDB.Clear()
                ApriDatabase(Sis.NomeSistema, NT.AccountAttuale, True)
                ' ApriDatabase makes Sis the current system once it opens; else the current one goes on.
                If NT.Sistema IsNot Sis Then NT.Sistema.CN.Open()

            End If

        Catch ex As Exception
            ' Exceptions record code E456A and return False.
            errore.CodiceErrore = "E456A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function


End Class
