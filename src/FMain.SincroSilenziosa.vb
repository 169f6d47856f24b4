' Manages the main form's list of open detail windows, its colour-coded status bar and the silent
' cloud sync. Details are loaded, given an accordion entry whose Tag points back to them, and
' hosted in their own window; clicking the entry brings that window or tab forward. Warnings,
' errors and confirmations recolour the status pane and restart Timer1. A sync runs on the TRDSYNC
' thread and sets GiraIcona before starting tricona, so the sync button animates until GiraIcona
' goes False. It then runs entry scripts, the server sync, quota handling, page refreshes and exit
' scripts, in that order.
Imports DevExpress.XtraEditors
Imports MoonSharp.Interpreter
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPivotGrid
Imports DevExpress.Printing.Native

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Gives an already-built detail an accordion entry and hosts it, fill-docked, in a new
    ''' FDettaglioA. The window is shown modeless, or modal when FinestraDialog is True; in the
    ''' modal case the function returns only after the window closes. errore is reset first, so True
    ''' leaves it cleared, and any exception gives False with code E263.
    ''' </summary>
    Public Function AggiungiDettaglioMobile(Dettaglio As CDettaglioMobile, ByRef errore As CPocketSell.CErrore, Optional FinestraDialog As Boolean = False) As Boolean
        errore.Reset()
        Try
            CreaMenuAperti()
            Dim v1 As AccordionControlElement
            v1 = MenuAperti.Elements.Add()

            Dim btnClose = New AccordionContextButton()
            btnClose.Glyph = My.Resources.Resources.close24
            btnClose.Tag = 99
            v1.ContextButtons.Add(btnClose)
            v1.Style = ElementStyle.Item
            ' The element's Tag holds the detail itself; PremoVoceMenuAperti casts v.Tag back to
            ' find the tab page or window to bring forward.
            v1.Tag = Dettaglio
            AccordionControl1.SelectedElement = v1

            Dettaglio.VoceMenu = v1
            ' IconaBianca is filled by the loading overload below, so a detail built elsewhere
            ' needs it set before this point.
            Dettaglio.VoceMenu.Image = Dettaglio.IconaBianca
            AddHandler v1.Click, AddressOf PremoVoceMenuAperti
            VoceMenuAttuale = v1

            Dim formDettaglio As FDettaglioA
            formDettaglio = New FDettaglioA(Dettaglio.NomeTabella)
            formDettaglio.Controls.Add(Dettaglio)
            Dettaglio.Aggancio = DockStyle.Fill
            Dettaglio.FORMD = formDettaglio
            Dettaglio.Etichetta = Dettaglio.Etichetta
            If FinestraDialog = False Then
                formDettaglio.Show()
            Else
                formDettaglio.ShowDialog()
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E263"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Loads a detail by table and GGUID without giving it a menu entry or a window; the first
    ''' overload does that. A load failure returns Nothing with errore as CaricaDettaglioMobile left
    ''' it. An exception returns Nothing with code E264 and the table prefixed to the text, e.g.
    ''' "(ORDINI) message".
    ''' </summary>
    Public Function AggiungiDettaglioMobile(NomeTabella As String, GGUID As String, ByRef errore As CPocketSell.CErrore) As IDettaglio
        errore.Reset()
        Try
            Dim Dettaglio As CDettaglioMobile
            Dettaglio = CaricaDettaglioMobile(NomeTabella, GGUID, errore)
            If IsNothing(Dettaglio) Then
                Return Nothing
            End If

            Dettaglio.IconaBianca = TrovaIconaBianca(NomeTabella)
            If IsNothing(Dettaglio) Then
                Return Nothing
            End If
            Return Dettaglio

        Catch ex As Exception
            errore.CodiceErrore = "E264"
            errore.MessaggioErrore = "(" & NomeTabella & ") " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Brings forward whatever hosts the clicked detail. Both steps can apply: a tab page is
    ''' selected, and a floating window is restored from minimized and then focused.
    ''' </summary>
    Public Sub PremoVoceMenuAperti(ByVal sender As Object, ByVal e As EventArgs)
        Dim Dettaglio As IDettaglio
        Dim v As AccordionControlElement
        v = sender
        Dettaglio = v.Tag
        If IsNothing(Dettaglio.PaginaTAB) = False Then
            Me.ContenitoreTAB.SelectedTabPage = Dettaglio.PaginaTAB
        End If
        If IsNothing(Dettaglio.FORMD) = False Then
            If Dettaglio.FORMD.WindowState = FormWindowState.Minimized Then
                Dettaglio.FORMD.WindowState = FormWindowState.Normal
            End If
            Dettaglio.FORMD.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Shows a warning in orange; an empty message changes nothing.
    ''' </summary>
    Public Sub VisualizzaWarning(Messaggio As String)
        If Messaggio = "" Then
            Return
        End If

        ' Stopping and restarting Timer1 gives each new message a full interval rather than what
        ' was left of the previous one.
        If Me.Timer1.Enabled = True Then Me.Timer1.Stop()

        NavButton2.Caption = Messaggio

        ' BeginUpdate/EndUpdate apply the colour as one change, and Refresh repaints at once
        ' instead of waiting for the next paint.
        TileNavPane1.BeginUpdate()
        TileNavPane1.Appearance.BackColor = Color.DarkOrange
        TileNavPane1.EndUpdate()

        Me.TileNavPane1.Refresh()

        Me.Timer1.Start()
    End Sub

    ''' <summary>
    ''' Visualizza l'errore sulla finestra principale
    ''' </summary>
    Public Sub VisualizzaErrore(Messaggio As String)
        ' Callers such as the sync thread reach this off the UI thread, so the call is re-entered
        ' through a synchronous Invoke. A failure there, e.g. when the form's handle no longer
        ' exists, is swallowed.
        If InvokeRequired Then
            Try
                Dim d As New CallBackVisualizzaErrore(AddressOf VisualizzaErrore)
                Me.Invoke(d, New Object() {Messaggio})
            Catch ex As Exception
            End Try
            Exit Sub
        End If

        If IsNothing(Messaggio) = True OrElse Messaggio = "" Then Exit Sub
        Me.Cursor = Cursors.Default

        ' Every non-empty error is echoed to the Lua console when one is open, scrolled to the
        ' last line.
        If Not IsNothing(LUA.TestoConsole) Then
            LUA.TestoConsole.Text += Messaggio.ToString & vbCrLf
            LUA.TestoConsole.SelectionStart = LUA.TestoConsole.Text.Length
            LUA.TestoConsole.ScrollToCaret()
        End If

        ' Messages containing both "cross-thread" and "memoedit1" (case-insensitive) stop here,
        ' after the console echo, so they are neither logged nor shown.
        If InStr(Messaggio.ToLower, "cross-thread") > 0 And InStr(Messaggio.ToLower, "memoedit1") > 0 Then
            Exit Sub
        End If


        If Messaggio = "" Then
            Return
        End If

        If Me.Timer1.Enabled = True Then Me.Timer1.Stop()

        ScriviErrorLog(Messaggio, False)
        ' The current detail gets its own copy of the error; a failure there is ignored so the
        ' status bar still updates.
        If IsNothing(DettaglioAttuale) = False Then
            Try
                DettaglioAttuale.VisualizzaErrore(Messaggio)
            Catch ex As Exception

            End Try

        End If

        NavButton2.Caption = Messaggio

        TileNavPane1.BeginUpdate()
        TileNavPane1.Appearance.BackColor = Color.IndianRed
        TileNavPane1.EndUpdate()

        Me.TileNavPane1.Refresh()

        Me.Timer1.Start()
    End Sub

    ''' <summary>
    ''' Visualizza la conferma sulla finestra principale
    ''' </summary>
    Public Sub VisualizzaConferma(Messaggio As String)
        ' Shows a confirmation in green. Unlike VisualizzaErrore it does not marshal itself, so it
        ' must be called on the UI thread.
        If Messaggio = "" Then
            Return
        End If

        If Me.Timer1.Enabled = True Then Me.Timer1.Stop()
        Me.Cursor = Cursors.Default

        If IsNothing(DettaglioAttuale) = False Then
            Try
                DettaglioAttuale.VisualizzaConferma(Messaggio)
            Catch ex As Exception

            End Try
        End If

        NavButton2.Caption = Messaggio

        TileNavPane1.BeginUpdate()
        TileNavPane1.Appearance.BackColor = Color.ForestGreen
        TileNavPane1.EndUpdate()

        Me.TileNavPane1.Refresh()

        Me.Timer1.Start()
    End Sub

    ''' <summary>
    ''' Restores the translated READY caption and the default slate colour, ARGB 255,70,73,88. It
    ''' leaves Timer1 alone.
    ''' </summary>
    Public Sub VisualizzaNormale()
        NavButton2.Caption = NT.TR("READY")
        TileNavPane1.Appearance.BackColor = Color.FromArgb(255, 70, 73, 88)
        Return
    End Sub

    ''' <summary>
    ''' Without cloud, a click only offers the upgrade, and only while FV is Nothing. With cloud it
    ''' builds and shows the sync popup under the clicked button.
    ''' </summary>
    Private Sub NavButton3_ElementClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton3.ElementClick
        If NT.Sistema.Cloud = False Then
            If IsNothing(FV) Then UpgradeCloud("")
            Return
        End If

        ' Cursor.Position is in screen coordinates, so it is converted to the pane's client space
        ' for hit-testing; a click that misses every button shows nothing.
        Dim p1 = TileNavPane2.PointToClient(Cursor.Position)
        Dim hi As DevExpress.XtraBars.Navigation.TileNavPaneHitInfo = TileNavPane2.ViewInfo.CalcHitInfo(p1)

        If hi.InButton Then
            Dim buttonBounds As Rectangle = hi.ButtonInfo.Bounds

            ResettaPopMenu()

            Dim VP As BarItem
            ' Every item goes to PremoBottonePOP, and the only per-item value passed in is the
            ' string array, such as {"SINCRONIZZA"}.
            VP = AggiungiVocePopMenu(NT.TR("TABLESYNC"), {"SINCRONIZZA"}, My.Resources.Resources.refresh32, True)
            AddHandler VP.ItemClick, AddressOf PremoBottonePOP

            ' Plan management and space usage are offered to administrators only.
            If NT.Sistema.Amministratore Then
                VP = AggiungiVocePopMenu(NT.TR("MANAGEYOURPLAN"), {"AUMENTACLOUD"}, My.Resources.Resources.cloud_up32, True)
                AddHandler VP.ItemClick, AddressOf PremoBottonePOP

                VP = AggiungiVocePopMenu(NT.TR("SPACEUTILES"), {"SPAZIOCLOUD"}, My.Resources.Resources.cloud_zoom32, True)
                VP.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
                AddHandler VP.ItemClick, AddressOf PremoBottonePOP
            End If

            ' The 3-day and 7-day forced syncs are grouped under a FORCE submenu rather than added
            ' at top level.
            Dim SottoMenu As New List(Of BarItem)

            VP = AggiungiVocePopMenu(NT.TR("3DAY"), {"FORZASINC3G"}, Nothing, False)
            AddHandler VP.ItemClick, AddressOf PremoBottonePOP
            SottoMenu.Add(VP)

            VP = AggiungiVocePopMenu(NT.TR("7DAY"), {"FORZASINC7G"}, Nothing, False)
            AddHandler VP.ItemClick, AddressOf PremoBottonePOP
            SottoMenu.Add(VP)

            VP = AggiungiMenuPopMenu(NT.TR("FORCE"), My.Resources.Resources.cloud32, SottoMenu, True)

            PM.AddItems(FM.BottoniMenuPop.ToArray)
            ' The anchor's Y is the button height, not its bottom, so it sits just under buttons
            ' whose top is 0. E.g. bounds X=120, Y=0, Height=48 give client point (120,48), which
            ' is then converted to screen.
            Dim p As Point = TileNavPane2.PointToScreen(New Point(buttonBounds.X, buttonBounds.Height))

            PM.ShowPopup(p)
        End If

    End Sub

    ''' <summary>
    ''' Driven by tricona, a System.Timers.Timer whose ticks arrive off the UI thread. Once
    ''' GiraIcona is False the next tick stops the timer there and has the icon reset on the UI
    ''' thread without waiting for it, so ticks never queue up behind a busy UI thread.
    ''' </summary>
    Private Sub AnimazioneIconaSinc()
        If InvokeRequired Then
            Dim d As New CallBackIconaSinc(AddressOf AnimazioneIconaSinc)
            If GiraIcona = True Then
                Me.Invoke(d)
            Else
                tricona.Stop()
                Me.BeginInvoke(d)
            End If
            Exit Sub
        Else

        End If

        ' On the UI thread, a stopped animation puts frame r1 back and sets ContaIcona to 1, so
        ' the next sync starts from the first frame.
        If GiraIcona = False And IsNothing(tricona) = False Then
            tricona.Stop()
            NavButton3.Glyph = My.Resources.Resources.r1
            ContaIcona = 1
            Return
        ElseIf GiraIcona = False And IsNothing(tricona) = True Then
            Try
                tricona.Stop()
                NavButton3.Glyph = My.Resources.Resources.r1
                ContaIcona = 1
            Catch ex As Exception
            End Try

            Return
        End If

        ' Counter values 1 to 12 map to frames r1 to r12.
        Select Case ContaIcona
            Case 1
                NavButton3.Glyph = My.Resources.Resources.r1
            Case 2
                NavButton3.Glyph = My.Resources.Resources.r2
            Case 3
                NavButton3.Glyph = My.Resources.Resources.r3
            Case 4
                NavButton3.Glyph = My.Resources.Resources.r4
            Case 5
                NavButton3.Glyph = My.Resources.Resources.r5
            Case 6
                NavButton3.Glyph = My.Resources.Resources.r6
            Case 7
                NavButton3.Glyph = My.Resources.Resources.r7
            Case 8
                NavButton3.Glyph = My.Resources.Resources.r8
            Case 9
                NavButton3.Glyph = My.Resources.Resources.r9
            Case 10
                NavButton3.Glyph = My.Resources.Resources.r10
            Case 11
                NavButton3.Glyph = My.Resources.Resources.r11
            Case 12
                NavButton3.Glyph = My.Resources.Resources.r12
        End Select
        ' The counter can reach 13, which no Case matches, before wrapping. Trace: at 12 it shows
        ' r12 and becomes 13; the next tick shows nothing new and goes 14, then 1. A full cycle is
        ' 13 ticks, with r12 held for two.
        ContaIcona += 1
        If ContaIcona > 13 Then
            ContaIcona = 1
        End If

    End Sub

    ''' <summary>
    ''' Esegue la sincronizzazione nascosta in cloud
    ''' </summary>
    Public Sub EseguiSincroSilensioso()
        ' Runs on the TRDSYNC thread when started by SincronizzaSilenzioso.
        Dim LUA As CLUA
        Dim Sinc As CSincro

        Try
            If NT.Sistema.Cloud = False Then Return
            If NT.SINCRONIZZO = True Then Return
            ' Every exit after this point sets GiraIcona False, which makes the next tricona tick
            ' stop the timer.
            GiraIcona = True
            tricona.Start()
            LUA = New CLUA
            ' Entry scripts are looked up by "**" & NomeProgramma & "-" & event name. The compiled
            ' script runs first, then each Lua script in the list; each failure is shown, but the
            ' sync still goes on.
            If NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-" & EventoScriptEntrataSincroCloud) Then
                Dim s As IScript

                s = NT.Sistema.IndiceScript("**" & NomeProgramma & "-" & EventoScriptEntrataSincroCloud)

                If s.Execute(FM, NT, DB, Errore) = False Then
                    Me.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If

            If NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-" & EventoScriptEntrataSincroCloud) Then
                For Each Sc As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-" & EventoScriptEntrataSincroCloud)
                    If LUA.Esegui(Sc, Errore, True) = False Then
                        Me.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Next
            End If

            '-----------------------------------------------------------------------------------------------
            'Effettuo sincro con server
            '-----------------------------------------------------------------------------------------------
            Sinc = New CSincro

            ' On failure the icon stops. Codes 414, 413 and 420 lead to the space handling, but
            ' only for an administrator while FV is Nothing. Other failures are not shown, and
            ' processing continues with whatever Sinc collected.
            If Sinc.Sincronizza(NT.AccountMCP(NT.AccountAttuale), NT.Sistema,
                                Errore) = False Then
                GiraIcona = False
                If Errore.CodiceErrore = "414" Or Errore.CodiceErrore = "413" Or Errore.CodiceErrore = "420" Then
                    If NT.Sistema.Amministratore = True And IsNothing(FV) = True Then

                        If NonVisualizzareAlertSpazioCloud = True Then
                            VisualizzaErrore(Errore.MessaggioErrore)
                        Else
                            ' RecuperaLinkStore reuses Errore, so the original code is kept in COD
                            ' for SpazioCloudFinito.
                            Dim COD = Errore.CodiceErrore
                            LinkStore = Sinc.RecuperaLinkStore(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, Errore)
                            ' An empty link with an error shows it and abandons the sync, clearing
                            ' TRDSYNC. An empty link without an error asks the user to contact the
                            ' dealer. Otherwise the space dialog opens if FV is still Nothing.
                            If LinkStore = "" And Errore.CodiceErrore <> "" Then
                                MMain.FM.VisualizzaErrore(Errore.MessaggioErrore)
                                LUA.Dispose()
                                TRDSYNC = Nothing
                                Exit Sub
                            ElseIf LinkStore = "" Then
                                NT.CBOX(NT.TR("CONTACTDEALER"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                            Else
                                If IsNothing(FV) Then
                                    SpazioCloudFinito(LinkStore, COD)
                                End If

                            End If
                        End If
                    End If
                End If
            End If

            ' A rewind package is saved only when the sync produced one, labelled with the
            ' translated SYNC text.
            If Sinc.AntiPacchettoCreato Then
                NT.SalvaPacchettoRewind(NT.Sistema, Sinc.AntiPacchetto, NT.TR("SYNC"), Errore)
            End If

            ' Collects distinct table names from column 0 of new and updated rows. E.g. rows for
            ' ORDINI, ORDINI and CLIENTI give the list ORDINI, CLIENTI.
            Dim elencoNuoviDati As New List(Of String)
            For Each Riga In Sinc.ListaNuoviDati
                If elencoNuoviDati.Contains(Riga(0)) = False Then
                    elencoNuoviDati.Add(Riga(0))
                End If
            Next
            For Each Riga In Sinc.ListaAggiornamentiDati
                If elencoNuoviDati.Contains(Riga(0)) = False Then
                    elencoNuoviDati.Add(Riga(0))
                End If
            Next

            DB.ElencoTabelleDB.Clear()

            For Each NomeTabella In elencoNuoviDati

                ' Each tab whose first control is an IPagina is checked. Dashboards and web views
                ' receive every changed table name, and the welcome page is skipped. Other pages
                ' reload only when their menu module's table matches, and of those only a
                ' CAnagrafica calls CaricaDati with its menu SQL.
                For Each pag As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
                    If pag.Controls.Count > 0 AndAlso TypeOf pag.Controls(0) Is IPagina Then
                        Dim Pag1 As IPagina
                        Pag1 = pag.Controls(0)

                        If TypeOf (Pag1) Is CDashBoard Then
                            DirectCast(Pag1, CDashBoard).AggiornaDati(NomeTabella)
                        ElseIf TypeOf (Pag1) Is CWebView Then
                            DirectCast(Pag1, CWebView).Aggiorna(NomeTabella)
                        ElseIf TypeOf (Pag1) Is CBenvenuto Then
                        Else
                            If Pag1.VoceMenu.Modulo.NomeTabella = NomeTabella Then
                                If TypeOf (Pag1) Is CAnagrafica Then
                                    Pag1.CaricaDati(DirectCast(Pag1, CAnagrafica).VoceMenu.StringaSQL, Errore)
                                End If
                            End If
                        End If

                    End If
                Next

            Next

            ' The icon stops and the title refreshes before the exit scripts run, so slow scripts
            ' do not keep the animation going.
            GiraIcona = False
            AggiornaTitoloForm()

            If NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-" & EventoScriptUscitaSincroCloud) Then
                Dim s As IScript

                s = NT.Sistema.IndiceScript("**" & NomeProgramma & "-" & EventoScriptUscitaSincroCloud)

                If s.Execute(FM, NT, DB, Errore) = False Then
                    Me.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If

            If NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-" & EventoScriptUscitaSincroCloud) Then
                For Each Sc As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-" & EventoScriptUscitaSincroCloud)
                    If LUA.Esegui(Sc, Errore, True) = False Then
                        Me.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Next
            End If

            If IsNothing(LUA) = False Then
                LUA.Dispose()
                LUA = Nothing
            End If

        Catch ex As Exception
            ' Any exception ends the sync without being reported. It stops the icon, resets
            ' NT.SINCRONIZZO, disposes Lua and clears TRDSYNC.
            GiraIcona = False
            NT.SINCRONIZZO = False
            If IsNothing(LUA) = False Then LUA.Dispose()
            TRDSYNC = Nothing
            Exit Sub
        End Try

        GiraIcona = False

        ' Clearing TRDSYNC lets the next SincronizzaSilenzioso call create a new thread.
        If Not IsNothing(TRDSYNC) AndAlso TRDSYNC.IsAlive = True Then
            TRDSYNC.Interrupt()
            TRDSYNC = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Procedura invocata dopo una modifica dati. Esegue una sincronizzazione silenziosa
    ''' </summary>
    Public Sub SincronizzaSilenzioso()

        ' Runs only with both sync-on-save and cloud enabled and no sync in progress.
        If NT.Sistema.SincronizzaSuSalva = False Or NT.Sistema.Cloud = False Then
            Return
        End If
        If NT.SINCRONIZZO = True Then Return
        If NT.Sistema.Cloud = False Then Return

        ContaSinc = 0

        ' A non-Nothing TRDSYNC means an earlier sync still holds the slot, so repeated saves
        ' during a sync start no second thread.
        If IsNothing(TRDSYNC) = True Then
            TRDSYNC = New System.Threading.Thread(AddressOf EseguiSincroSilensioso)
            ' As a background thread it does not keep the process alive when the application
            ' exits.
            TRDSYNC.IsBackground = True
            TRDSYNC.Start()
        End If
    End Sub

End Class
