' Runs the main form's startup and builds the promo banner and menu styling pieces that it uses.
' The Load handler goes through a fixed sequence: an optional cloud synchronization, base tables,
' menu icons, user categories, the title and a clock timer, menu generation, startup scripts for
' event codes 27 and then 26, a free-tier warning, an update notice, an optional sync on open, and
' finally the banner. Each stage writes its text to EtichettaPartenza so the user sees progress.
' Failures in base tables or categories, or a declined sync, stop the load early, while menu and
' script failures are reported and loading continues. The banner's WebView2 sends "upgrade"
' requests to UpgradeCloud on the UI thread.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Navigation
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Partial Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception thrown by a stage skips every remaining stage and goes to the Catch block
        ' below.
        Try
            ScriviErrorLog("** INIZIO CARICO FMAIN " & Now.ToString, False)
            ' Refresh repaints the label immediately, because the UI thread stays busy until Load
            ' returns and would not otherwise paint it.
            EtichettaPartenza.Refresh()
            'Inizializzo la Maschera principale
            Cursor = Cursors.WaitCursor
            NT.InformaAvvio()
            ' A cloud system without the so_forms table asks the user whether to synchronize; any
            ' answer other than Si ends the load here, before the main panel is shown.
            If DB.EsisteTabella("so_forms", NT.Sistema) = False AndAlso NT.Sistema.Cloud Then
                If NT.CBOX(NT.TR("RICSONO"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.Si Then
                    ' A synchronization already running is not started twice; a failed sync is
                    ' shown, but loading continues.
                    If Not NT.SINCRONIZZO Then
                        If Not SincronizzaMAIN(Errore, Nothing, Nothing, False, False) Then
                            VisualizzaErroreIniziale(Errore.MessaggioErrore)
                        End If
                    End If
                Else
                    Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
            'RIEMPIO TUTTE LE TABELLE BASE PER MColleg (aziende, utenti ecc)
            ScriviErrorLog("** INIZIO TB BASE", False)
            EtichettaPartenza.Text = NT.TR("START1")
            EtichettaPartenza.Refresh()
            ' Every later stage depends on these tables, including DB.TipiIconeMenu for the icons,
            ' so a failure here stops the load.
            If Not DB.CaricaTabelleBase(NT.Sistema, Errore) Then
                VisualizzaErroreIniziale(Errore.MessaggioErrore)
                Cursor = Cursors.Default : Exit Sub
            End If
            ScriviErrorLog("** FINE TB BASE", False)

            'ORA CHE CI SONO AGGIUNGO TANTE IMMAGINI QUANTI SONO I TIPI ICONE MENU
            Dim ChiaviTipiIcone As List(Of String) = New List(Of String)(DB.TipiIconeMenu.Keys)
            For Each Chiave As String In ChiaviTipiIcone
                ' Each key is passed through Val and then CStr, so a key "07" is registered as
                ' image key "7"; element 2 of the entry is the image.
                ElencoIcone.AddImage(DB.TipiIconeMenu(Chiave)(2), CStr(Val(Chiave)))
            Next
            Timer1.Stop()
            ' Timer1 is left stopped here with a 5000 ms interval, and nothing in this file
            ' restarts it.
            Timer1.Interval = 5000

            ' AndAlso means categories are loaded only when the list is empty, so categories that
            ' are already present are never loaded again.
            If NT.Sistema.CategorieUtenti.Count = 0 AndAlso Not DB.CaricaCategorieUtenti(NT.Sistema, Errore) Then
                VisualizzaErroreIniziale(Errore.MessaggioErrore)
                Cursor = Cursors.Default
                Exit Sub
            End If
            ' The clock timer fires first after 10 seconds and then every 60 seconds, and
            ' System.Threading.Timer runs ScattoOrologio on a thread-pool thread, not the UI
            ' thread.
            AggiornaTitoloForm()
            '''''''qui metto l'orologio
            Orologio = New System.Threading.Timer(AddressOf ScattoOrologio, Nothing, 10000, 60000)

            ScriviErrorLog("** INIZIO MENU", False)
            EtichettaPartenza.Text = NT.TR("START2")
            EtichettaPartenza.Refresh()
            ' A menu failure is reported through both error displays, but loading carries on
            ' without a complete menu.
            If Not GeneraMenu(True, Errore) Then
                Cursor = Cursors.Default
                VisualizzaErroreIniziale(Errore.MessaggioErrore)
                VisualizzaErrore(Errore.MessaggioErrore)
            End If
            ScriviErrorLog("** FINE MENU", False)

            'ESEGUO GLI SCRIPT DELL'EVENTO ONLOAD
            ScriviErrorLog("** INIZIO SCRIPT MAIN", False)
            ' Script keys are "**", the program name, "-" and the event number, so a program named
            ' X would look up "**X-27"; the compiled script runs first, then each Lua script in
            ' list order, and a failing script does not prevent the next one from running.
            If NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-" & 27) Then
                If NT.Sistema.IndiceScript("**" & NomeProgramma & "-" & 27).Execute(FM, NT, DB, Errore) = False Then
                    Cursor = Cursors.Default
                    VisualizzaErroreIniziale(Errore.MessaggioErrore)
                End If
            End If
            '''' script LUA
            If NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-" & 27) Then
                For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-" & 27)
                    If LUA.Esegui(Script, Errore, True) = False Then
                        Cursor = Cursors.Default
                        VisualizzaErroreIniziale(Errore.MessaggioErrore)
                    End If
                Next
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''
            If NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-" & 26) Then
                If NT.Sistema.IndiceScript("**" & NomeProgramma & "-" & 26).Execute(FM, NT, DB, Errore) = False Then
                    Cursor = Cursors.Default
                    VisualizzaErroreIniziale(Errore.MessaggioErrore)
                End If
            End If
            '''' script LUA
            If NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-" & 26) Then
                For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-" & 26)
                    If LUA.Esegui(Script, Errore, True) = False Then
                        Cursor = Cursors.Default
                        VisualizzaErroreIniziale(Errore.MessaggioErrore)
                    End If
                Next
            End If
            ScriviErrorLog("** FINE SCRIPT MAIN", False)
            ' The free-tier check runs only for a local install that is neither PRO nor Standard,
            ' when the user is not a super user and BloccaPagamenti is off.
            If Not NT.Sistema.Cloud AndAlso (Not NT.Sistema.VersionePRO And Not NT.Sistema.VersioneStandard And Not NT.SuperU And Not BloccaPagamenti) Then
                'legati agi eventuali limiti del free
                ScriviErrorLog("** INIZIO LIMITI MAIN", False)
                EtichettaPartenza.Text = NT.TR("START3")
                EtichettaPartenza.Refresh()
                Dim TabLimiti As DataTable = DB.EstraiLimitiGratis(NT.Sistema, Errore)
                If Not IsNothing(TabLimiti) Then
                    For Each rw As DataRow In TabLimiti.Rows
                        ' Exit For shows at most one alert, for the first row whose CC is 1 or 4;
                        ' button 0 is hidden only while this alert is shown.
                        If rw("CC") = 1 Or rw("CC") = 4 Then
                            AL.Buttons.Item(0).Visible = False
                            AL.Show(FM, NT.TR("FREEVERSION"), NT.TR("WARNINGFREEVERSION"), "", My.Resources.Resources.diskette_warning64, "UPGRADE")
                            AL.Buttons.Item(0).Visible = True
                            Exit For
                        End If
                    Next
                End If
                ScriviErrorLog("** FINE LIMITI MAIN", False)
            End If

            EtichettaPartenza.Text = NT.TR("START4")
            EtichettaPartenza.Refresh()
            Cursor = Cursors.Default
            TableLayoutPanel1.Visible = True
            TableLayoutPanel1.Refresh()
            EtichettaPartenza.Visible = False

            ' The update notice appears only when an update is pending, this is not the first
            ' start, and ScaricaAggiornamenti is 1; its delay is raised to 100000 for this one
            ' alert and then restored to 7000, and the flag is cleared so the notice is not shown
            ' again.
            If PresenzaAggiornamentiEXE And Not PrimaPartenza And NT.ScaricaAggiornamenti = 1 Then
                AL.Buttons.Item(0).Visible = False
                AL.AutoFormDelay = 100000
                AL.Show(FM, NT.TR("UPDATEPROGRAM"), NT.TR("INFOUPDATE"), "", My.Resources.logotondo64, "AGGIORNAMENTO")
                PresenzaAggiornamentiEXE = False
                AL.Buttons.Item(0).Visible = True
                AL.AutoFormDelay = 7000
            End If

            If Not DistributoreDOne Then
                NavButton17.Visible = False
                NavButton19.Visible = False
            End If
            ScriviErrorLog("** FINE MAIN", False)

            Refresh()

            ' Unlike the earlier sync, this call passes NavButton2 and TileNavPane1, and on
            ' success it refreshes the title so it reflects the synchronized data.
            If NT.Sistema.SincronizzaSuApertura Then
                ScriviErrorLog("** INIZIO SINCRONIZZAZIONE SU APERTURA", False)
                If Not SincronizzaMAIN(Errore, NavButton2, TileNavPane1, False, False) Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                Else
                    VisualizzaConferma(NT.TR("SYNCCOMPLETE"))
                    AggiornaTitoloForm()
                    ScriviErrorLog("** FINE SINCRONIZZAZIONE SU APERTURA", False)
                End If
            End If

            CreaBannerPromo()

        Catch ex As Exception
            ' The panel is revealed and the label hidden even after a failure, so the form stays
            ' usable, and the message is both shown and logged.
            TableLayoutPanel1.Visible = True
            TableLayoutPanel1.Refresh()
            EtichettaPartenza.Visible = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, NomeProgramma)
            ScriviErrorLog(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 is always collapsed, row 0 holds the banner at 70 px only when NT.LinkPromo is set,
    ''' and WebPromo is created and placed in column 1 of row 0 once; later calls only change its
    ''' Source. The empty Catch means a banner problem never interrupts startup.
    ''' </summary>
    Private Sub CreaBannerPromo()
        'schermata promozionale in basso a desita della form principale
        Try
            ' Via il banner se non previsto
            TableLayoutPanel1.RowStyles(2).Height = 0
            If NT.LinkPromo = "" Then
                TableLayoutPanel1.RowStyles(0).Height = 0
                Exit Sub
            End If
            'aggiorno il banner alla sttinalita
            TableLayoutPanel1.RowStyles(0).Height = 70
            If IsNothing(WebPromo) Then
                CreaWebPromo()
                TableLayoutPanel1.Controls.Add(WebPromo, 1, 0)
            End If

            ' An invalid link makes New Uri throw, which the empty Catch absorbs, leaving the row
            ' visible.
            WebPromo.Source = New Uri(NT.LinkPromo)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Core_WebMessageReceived(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        ' The message is lowercased before matching, so "UPGRADE" and "upgrade" both select the
        ' first case.
        Dim message = e.TryGetWebMessageAsString().ToLowerInvariant()

        Select Case message
            Case "upgrade"
                ' BeginInvoke queues UpgradeCloud on the form's thread and returns at once, so
                ' this WebView2 event handler completes before the upgrade starts.
                BeginInvoke(Sub()
                                UpgradeCloud("")
                            End Sub)
            Case "prova"
                MessageBox.Show("Comando prova")
        End Select
    End Sub

    Private Sub WebPromo_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        Dim Link = e.Uri

    End Sub

    Private Sub WebPromo_ContextMenuRequested(sender As Object, e As CoreWebView2ContextMenuRequestedEventArgs)
        ' Marking the request handled suppresses the browser's default right-click menu inside the
        ' banner.
        e.Handled = True
    End Sub


    Private Sub Core_FrameNavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        Dim Link = e.Uri

    End Sub

    Private Sub Core_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        Dim Link = e.Uri
        ' Only new-window requests whose URI contains "?page=db_upgrade" are intercepted and
        ' turned into a cloud upgrade; any other URI keeps WebView2's default behaviour.
        If Link.Contains("?page=db_upgrade") Then
            e.Handled = True
            BeginInvoke(Sub()
                            UpgradeCloud("")
                        End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Gives a menu entry item style, the same Calibri 11 font in all three states, and a
    ''' background color for each state taken from NT.
    ''' </summary>
    Private Sub StileVoceMenu(ByRef Elemento As AccordionControlElement)
        Elemento.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
        Elemento.Appearance.Normal.Font = New Font("Calibri", 11)
        Elemento.Appearance.Hovered.Font = New Font("Calibri", 11)
        Elemento.Appearance.Pressed.Font = New Font("Calibri", 11)
        Elemento.Appearance.Normal.BackColor = NT.ColoreSfondoMenu
        Elemento.Appearance.Hovered.BackColor = NT.ColoreVoceHover
        Elemento.Appearance.Pressed.BackColor = NT.ColoreVoceSelezionata
    End Sub

    ''' <summary>
    ''' Groups are appended to AccordionControl1 in call order, start expanded at 36 px, and use one
    ''' text color and one background for all states, so they show no hover or pressed change.
    ''' </summary>
    Private Function GeneraGruppoMenu(NomeGruppo As String) As AccordionControlElement
        Dim NuovoGruppo As AccordionControlElement = AccordionControl1.AddGroup
        NuovoGruppo.Text = NomeGruppo
        NuovoGruppo.Expanded = True
        NuovoGruppo.Height = 36
        NuovoGruppo.Appearance.Normal.Font = New Font("Calibri", 11)
        NuovoGruppo.Appearance.Hovered.Font = New Font("Calibri", 11)
        NuovoGruppo.Appearance.Pressed.Font = New Font("Calibri", 11)
        NuovoGruppo.Appearance.Normal.ForeColor = NT.ColoreVoceGruppo
        NuovoGruppo.Appearance.Hovered.ForeColor = NT.ColoreVoceGruppo
        NuovoGruppo.Appearance.Pressed.ForeColor = NT.ColoreVoceGruppo
        NuovoGruppo.Appearance.Normal.BackColor = NT.ColoreSfondoMenu
        NuovoGruppo.Appearance.Hovered.BackColor = NT.ColoreSfondoMenu
        NuovoGruppo.Appearance.Pressed.BackColor = NT.ColoreSfondoMenu
        Return NuovoGruppo
    End Function

    ''' <summary>
    ''' Builds a tooltip with a single title line holding Testo and attaches it to the navigation
    ''' button.
    ''' </summary>
    Private Sub CreaSuperTip(ByVal BottoneNav As NavButton, ByVal Testo As String)
        'creo super tip da volttare ai pulsanti in app bar negli stili nuovi
        Dim ToolTip As New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem As New DevExpress.Utils.ToolTipTitleItem
        ToolTipItem.Text = Testo
        ToolTip.Items.Add(ToolTipItem)
        BottoneNav.SuperTip = ToolTip
    End Sub

    Private Sub BottoneCloud_Click(sender As Object, e As EventArgs)
        'questo puldante puo essere su versione su clud PelteRio (crea aggiornamento versione su DB)
        'oppure su versione Pocketsell (crwea aggiornameento versione su file estensione DBU)
        If NT.Sistema.Cloud Then
            UpgradeCloud("")
            Exit Sub
        End If
        UpgradeVersione(False)
    End Sub

End Class
