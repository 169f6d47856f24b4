' Builds the main form's pop-up menus and opens its special pages (options, store, reports,
' personal account area) and its side panels (AI guide and notifications). Each menu entry comes
' from AggiungiVocePopMenu, which tags the button with a verb array and queues it in
' BottoniMenuPop; callers hook every entry to one shared click handler and then push the queued
' list into PM before showing it. The special pages follow one pattern: a field holds the page,
' the first call builds and loads it inside a new tab, and later calls only reselect that tab. The
' two side panels share Panel2 of SplitContainer1, and opening one removes the other.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraTab

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The button is created in BM and its Tag holds the verb array, for example {"AGGIUNGID",
    ''' module GUID}, so that one ItemClick handler can tell entries apart. With AggiungiAMenu False
    ''' the button is only returned and not queued in BottoniMenuPop.
    ''' </summary>
    Public Function AggiungiVocePopMenu(Descrizione As String, Verbo() As Object, Immagine As Image, Optional AggiungiAMenu As Boolean = True) As BarItem
        Dim NuovoElemento As BarItem

        NuovoElemento = BM.Items.CreateButton(Descrizione)
        NuovoElemento.Tag = Verbo
        ' A missing image is replaced by the vuoto32 resource so every entry still gets a glyph.
        If Not IsNothing(Immagine) Then
            NuovoElemento.Glyph = Immagine
        Else
            NuovoElemento.Glyph = My.Resources.Resources.vuoto32
        End If
        NuovoElemento.ItemAppearance.SetFont(FontEtichetta)

        If AggiungiAMenu Then
            Me.BottoniMenuPop.Add(NuovoElemento)
        End If

        Return NuovoElemento
    End Function

    Public Sub ApriOpzioni()
        ' Outside debug mode a user who is not a super user cannot open options while MenuAperti
        ' is set. A super user or debug mode skips this check.
        If Not DebugMode AndAlso (Not IsNothing(Me.MenuAperti) And Not NT.SuperU) Then
            VisualizzaErrore(NT.TR("CLOSECARDFOROPTIONS"))
            Exit Sub
        End If
        ' A cloud system whose database lacks the so_forms table is stopped here, before any page
        ' object is created.
        If Not DB.EsisteTabella("so_forms", NT.Sistema) AndAlso NT.Sistema.Cloud Then
            VisualizzaErrore(NT.TR("SYNCMUSTFORCONTINUE"))
            Exit Sub
        End If

        Me.DeselezionaVoce()

        ' The options page is built only once. Later calls just reselect the tab already stored in
        ' PaginaOpzioni.PaginaTAB.
        If Not IsNothing(PaginaOpzioni) Then
            Me.ContenitoreTAB.SelectedTabPage = PaginaOpzioni.PaginaTAB
        Else
            Dim Pagina As XtraTabPage
            Me.Cursor = Cursors.WaitCursor
            PaginaOpzioni = New COpzioni

            ' If loading fails, the cursor is restored and PaginaOpzioni is reset to Nothing, so
            ' the next call tries a full load again instead of reusing a half-built page.
            If Not PaginaOpzioni.CaricaOpzioni(Errore) Then
                Me.Cursor = Cursors.Default
                VisualizzaErrore(Errore.MessaggioErrore)
                PaginaOpzioni = Nothing
                Exit Sub
            End If

            ' Options are applied only after a successful load and before the control is placed in
            ' its tab.
            PaginaOpzioni.ImpostaOpzioni()

            ' The tab page is linked back into PaginaOpzioni.PaginaTAB so that later calls can
            ' reselect it.
            Pagina = Me.ContenitoreTAB.TabPages.Add
            PaginaOpzioni.PaginaTAB = Pagina
            PaginaOpzioni.Dock = DockStyle.Fill

            Pagina.Controls.Add(PaginaOpzioni)

            Me.ContenitoreTAB.SelectedTabPage = Pagina
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' As the default indexed property it is used as FM(title, description) = True to show or
    ''' update the wait form, or = False to close it.
    ''' </summary>
    Default WriteOnly Property VisualizzaAttesa(Titolo As String, Descrizione As String)
        Set(value)
            Try
                If value = True Then
                    ' The wait form is opened only if none is visible, so repeated True
                    ' assignments just update the caption and description of the one already
                    ' shown.
                    If Not SplashScreenManager1.IsSplashFormVisible Then
                        SplashScreenManager1.ShowWaitForm()
                    End If
                    SplashScreenManager1.SetWaitFormCaption(Titolo)
                    SplashScreenManager1.SetWaitFormDescription(Descrizione)
                Else
                    ' Closing is done only when the form is visible, so a False assignment with
                    ' nothing shown does nothing.
                    If SplashScreenManager1.IsSplashFormVisible = True Then
                        SplashScreenManager1.CloseWaitForm()
                    End If
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Appends one {"label": key, "value": value} entry, which Json.NET later writes as one object
    ''' in the "info" array of the request body.
    ''' </summary>
    Private Sub AggiungiValore(Lista As List(Of Dictionary(Of String, Object)), Chiave As String, Valore As Object)
        Dim Elemento As Dictionary(Of String, Object)

        Elemento = New Dictionary(Of String, Object)
        Elemento.Add("label", Chiave)
        Elemento.Add("value", Valore)
        Lista.Add(Elemento)
    End Sub

    ''' <summary>
    ''' Sends a support request as a JSON POST, then opens the URL the server returns or shows the
    ''' server's error. Any exception, including a missing "error" or "url" key in the reply, ends
    ''' in the Catch and is shown as an error message.
    ''' </summary>
    Private Sub InviaRichiesta()
        Dim Pagina As System.Net.ServicePointManager
        Dim Param As String
        Dim Connessione As System.Net.HttpWebRequest
        Dim PostData As Dictionary(Of String, Object)
        Dim ArrayValori As List(Of Dictionary(Of String, Object))
        Dim RisultatoCeckDB As Dictionary(Of String, Object)
        Dim ByteArray() As Byte
        Dim DataStream As System.IO.Stream
        Dim Resp As System.Net.HttpWebResponse
        Dim reader As System.IO.StreamReader

        Try
            ' Expect100Continue is a shared property of ServicePointManager, so setting it through
            ' this variable affects later requests, and the body is sent without waiting for a
            ' 100-Continue reply.
            Pagina.Expect100Continue = False
            Param = ""
            ' The token query parameter is added only when the current account has a non-empty
            ' token. Otherwise Param stays empty and the URL ends at dmodel=desktop.
            If NT.AccountMCP(NT.AccountAttuale).TokenAccount <> "" Then
                Param = "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount
            End If
            Connessione = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?system=" & LCase(SiglaProgramma) & "&action=support_request&lang=" & NT.Lingua & "&register=1&dos=Windows&dmodel=desktop" & Param)
            Connessione.ContentType = "application/json"
            Connessione.Method = "POST"

            PostData = New Dictionary(Of String, Object)
            PostData.Add("email", NT.Sistema.NomeUtente)
            PostData.Add("nominativo", "")
            PostData.Add("messaggio", "")
            ' The "db" field carries the system name only for cloud systems and is empty for local
            ' ones.
            If Not NT.Sistema.Cloud Then
                PostData.Add("db", "")
            Else
                PostData.Add("db", NT.Sistema.NomeSistema)
            End If

            ArrayValori = New List(Of Dictionary(Of String, Object))
            AggiungiValore(ArrayValori, "App", SiglaProgramma)
            AggiungiValore(ArrayValori, "Versione", Application.ProductVersion)
            AggiungiValore(ArrayValori, "Sistema operativo", My.Computer.Info.OSFullName & " " & My.Computer.Info.OSVersion)
            AggiungiValore(ArrayValori, "Locale", NT.Lingua)
            ' The DB label reads like "Label(cloud name)" or "Label(locale name)", depending on
            ' the system type.
            If NT.Sistema.Cloud Then
                AggiungiValore(ArrayValori, "DB", NT.Sistema.Etichetta & "(cloud " & NT.Sistema.NomeSistema & ")")
            Else
                AggiungiValore(ArrayValori, "DB", NT.Sistema.Etichetta & "(locale " & NT.Sistema.NomeSistema & ")")
            End If
            AggiungiValore(ArrayValori, "DB seed", NT.Sistema.Seme)
            AggiungiValore(ArrayValori, "Account utente", NT.Sistema.NomeUtente)
            ' The owner account line is added only when an owner mail is set.
            If NT.Sistema.MailPropietario <> "" Then
                AggiungiValore(ArrayValori, "Account proprietario", NT.Sistema.MailPropietario)
            End If
            PostData.Add("info", ArrayValori)

            ' The body is UTF-8 bytes of the JSON text, and ContentLength must be set to that byte
            ' count before the request stream is opened.
            ByteArray = System.Text.Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(PostData))
            Connessione.ContentLength = ByteArray.Length
            DataStream = Connessione.GetRequestStream()
            DataStream.Write(ByteArray, 0, ByteArray.Length)
            DataStream.Close()
            Resp = Connessione.GetResponse()
            reader = New System.IO.StreamReader(Resp.GetResponseStream(), System.Text.Encoding.UTF8)
            RisultatoCeckDB = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(reader.ReadToEnd)
            reader.Close()
            Resp.Close()
            reader.Dispose()
            Resp.Dispose()
            Resp = Nothing
            DataStream.Dispose()
            DataStream = Nothing
            ' The reply must contain a boolean-convertible "error" key. When it is true,
            ' "error_message" is shown; otherwise "url" is opened with the shell.
            If CBool(RisultatoCeckDB("error")) Then
                VisualizzaErrore(CStr(RisultatoCeckDB("error_message")))
            Else
                Process.Start(RisultatoCeckDB("url"))
                ' This confirmation is shown only when there is no error.
                VisualizzaConferma(NT.TR("REQUESTSEND"))
            End If

        Catch Errore As Exception
            VisualizzaErrore(Errore.Message)
        Finally
            If Not IsNothing(reader) Then reader.Dispose()
            If Not IsNothing(Resp) Then Resp.Close()
        End Try
    End Sub

    Public Sub ApriGuidaAI()
        ' Acts as a toggle: if Panel2 is open and already holds the AI guide, the panel is
        ' collapsed and nothing else happens.
        If Not Me.SplitContainer1.Panel2Collapsed AndAlso Me.SplitContainer1.Panel2.Controls.Contains(Me.ContenitoreGuidaAI) Then
            Me.SplitContainer1.Panel2Collapsed = True
        Else
            ' Panel2 holds one side panel at a time, so the notifications control is detached
            ' before the guide is added.
            If Not IsNothing(Me.ContenitoreNotifiche) Then
                Me.SplitContainer1.Panel2.Controls.Remove(Me.ContenitoreNotifiche)
            End If
            ' The guide form is rebuilt when it was never created or has been disposed. It is made
            ' a non-top-level, borderless form filling its parent, so it can be hosted as a child
            ' control.
            If IsNothing(Me.ContenitoreGuidaAI) OrElse Me.ContenitoreGuidaAI.IsDisposed Then
                Me.ContenitoreGuidaAI = New FGuidaAI
                Me.ContenitoreGuidaAI.TopLevel = False
                Me.ContenitoreGuidaAI.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.ContenitoreGuidaAI.Dock = DockStyle.Fill
            End If

            If Not Me.SplitContainer1.Panel2.Controls.Contains(Me.ContenitoreGuidaAI) Then
                Me.SplitContainer1.Panel2.Controls.Add(Me.ContenitoreGuidaAI)
            End If
            If Me.SplitContainer1.Panel2Collapsed Then
                Me.SplitContainer1.Panel2Collapsed = False
                ' Leaves Panel2 250 pixels wide. For example, with a container width of 1200 and a
                ' splitter width of 4, the distance is 946, and 1200 − 946 − 4 = 250.
                Me.SplitContainer1.SplitterDistance = Me.SplitContainer1.Width - 250 - Me.SplitContainer1.SplitterWidth
            End If
            Me.ContenitoreGuidaAI.Show()
            Me.ContenitoreGuidaAI.BringToFront()
        End If
    End Sub


    Public Sub ApriNotifiche()
        ' Same toggle as the AI guide: a second click while notifications are shown collapses the
        ' panel.
        If Not Me.SplitContainer1.Panel2Collapsed AndAlso Me.SplitContainer1.Panel2.Controls.Contains(Me.ContenitoreNotifiche) Then
            Me.SplitContainer1.Panel2Collapsed = True
        Else
            If Not IsNothing(Me.ContenitoreGuidaAI) Then
                Me.SplitContainer1.Panel2.Controls.Remove(Me.ContenitoreGuidaAI)
            End If
            ' A new notifications control starts in the Prossime view.
            If IsNothing(Me.ContenitoreNotifiche) OrElse Me.ContenitoreNotifiche.IsDisposed Then
                Me.ContenitoreNotifiche = New CNotifiche
                Me.ContenitoreNotifiche.Margin = New Padding(0)
                Me.ContenitoreNotifiche.Dock = DockStyle.Fill
                Me.ContenitoreNotifiche.Visualizzazione = CNotifiche.TipoVisualizzazione.Prossime

            End If

            If Not Me.SplitContainer1.Panel2.Controls.Contains(Me.ContenitoreNotifiche) Then
                Me.SplitContainer1.Panel2.Controls.Add(Me.ContenitoreNotifiche)
            End If

            ' A control left in the Nessuna view is switched back to Prossime before refreshing,
            ' so reopening always shows upcoming items.
            If Me.ContenitoreNotifiche.Visualizzazione = CNotifiche.TipoVisualizzazione.Nessuna Then
                ContenitoreNotifiche.Visualizzazione = CNotifiche.TipoVisualizzazione.Prossime
            End If
            ' A refresh failure is reported, but the panel is still opened and shown.
            If Not Me.ContenitoreNotifiche.Aggiorna(Errore) Then
                VisualizzaErrore(Errore.MessaggioErrore)
            End If

            If Me.SplitContainer1.Panel2Collapsed Then
                Me.SplitContainer1.Panel2Collapsed = False
                Me.SplitContainer1.SplitterDistance = Me.SplitContainer1.Width - 250 - Me.SplitContainer1.SplitterWidth
            End If
            Me.ContenitoreNotifiche.BringToFront()
        End If
    End Sub

    Private Sub NavButton7_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton7.ElementClick
        Dim Punto As Point
        Dim InfoTile As TileNavPaneHitInfo
        Dim Posizione As Rectangle
        Dim ListaModuliInseriti As List(Of String)
        Dim NomeTabella As String
        Dim Destinazione As Point

        ' A hit test on the cursor position finds the clicked tile button, whose bounds are used
        ' later to place the pop-up. A click that does not land on a button builds no menu.
        Punto = Me.TileNavPane2.PointToClient(Cursor.Position)
        InfoTile = Me.TileNavPane2.ViewInfo.CalcHitInfo(Punto)
        If InfoTile.InButton Then
            Posizione = InfoTile.ButtonInfo.Bounds
            Me.ResettaPopMenu()
            ListaModuliInseriti = New List(Of String)
            For Each Modulo In Me.Moduli
                ' Ordinary modules get one "new" entry per table. The table must not hold derived
                ' records, must have a name, must not be deleted, must not be a dashboard or
                ' Nessuno module, and NT.NPER must accept its Editabile value.
                If Modulo.TipoModulo <> CDati.TipoModulo.DLL Then
                    If Not Modulo.TabellaDB.RecordDerivativi And Modulo.TabellaDB.NomeTabella <> "" And Not Modulo.Eliminato _
                        And Modulo.TipoModulo <> CDati.TipoModulo.DashBoard And Modulo.TipoModulo <> CDati.TipoModulo.Nessuno _
                        AndAlso (Not ListaModuliInseriti.Contains(Modulo.TabellaDB.NomeTabella) And NT.NPER(Modulo.TabellaDB.Editabile)) Then
                        AddHandler Me.AggiungiVocePopMenu(Modulo.TabellaDB.EtichettaNuovo, {"AGGIUNGID", Modulo.GGUIDModulo}, Modulo.IconaNera).ItemClick, AddressOf Me.PremoBottonePOP
                        ListaModuliInseriti.Add(Modulo.TabellaDB.NomeTabella)
                    End If
                Else
                    ' DLL modules use their "chiave" parameter to find an external section. Only
                    ' sections with UseAdd can get an entry, tagged {"AGGIUNGIDLL", key}.
                    Dim AggiungiVoce As Boolean = False
                    Dim chiave As String = CStr(Modulo.Parametri("chiave"))

                    If NT.Sistema.ListaSezioniEsterne(chiave).UseAdd Then
                        ' A section tied to a table needs that table to be created and pass the
                        ' NT.NPER permission check. A section without a table name is always
                        ' added.
                        If NT.Sistema.ListaSezioniEsterne(chiave).TableName <> "" Then
                            Dim TabellaDB = DB.CreaCTabellaDB(NT.Sistema, NT.Sistema.ListaSezioniEsterne(chiave).TableName)
                            If Not IsNothing(TabellaDB) AndAlso NT.NPER(TabellaDB.Editabile) Then AggiungiVoce = True
                        Else
                            AggiungiVoce = True
                        End If

                        If AggiungiVoce Then
                            AddHandler Me.AggiungiVocePopMenu(NT.Sistema.ListaSezioniEsterne(chiave).LabelAdd, {"AGGIUNGIDLL", chiave}, Modulo.IconaNera).ItemClick, AddressOf Me.PremoBottonePOP
                        End If
                    End If
                End If
            Next
            Me.PM.AddItems(Me.BottoniMenuPop.ToArray)
            ' The pop-up is anchored at the button's left edge, at a Y equal to the button's
            ' height, converted from the pane's client coordinates to screen coordinates.
            Destinazione = Me.TileNavPane2.PointToScreen(New Point(Posizione.X, Posizione.Height))
            Me.PM.ShowPopup(Destinazione)
        End If
    End Sub

    Private Sub FMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub AccordionControl1_ContextButtonClick(sender As Object, e As ContextItemClickEventArgs) Handles AccordionControl1.ContextButtonClick
        Dim A = CType(sender, AccordionControl)
        Dim clickedAt As AccordionControlHitInfo

        ' Tag 2 marks the database context button and Tag 99 marks the close button of an open
        ' detail. Any other tag does nothing.
        If e.Item.Tag = 2 Then
            MMain.FM.ResettaPopMenu()
            Dim bloccato As Boolean = False
            ' When new databases are blocked, only a super user still gets the create entries, and
            ' even then only if OpzioniAdmin is set.
            If MMain.BloccaNuoviDB And Not MMain.NT.SuperU Then bloccato = True
            If NT.Sistema.OpzioniAdmin AndAlso Not bloccato Then
                AddHandler Me.AggiungiVocePopMenu(NT.TR("CREATELOCALDB"), {"NUOVODATABASE"}, My.Resources.Resources.database_add32).ItemClick, AddressOf PremoBottonePOP
                AddHandler Me.AggiungiVocePopMenu(NT.TR("CREATECLOUDDB"), {"NUOVODATABASECLOUD"}, My.Resources.Resources.cloud_add32).ItemClick, AddressOf PremoBottonePOP
            End If

            ' The database list is offered only when the account has more than one system. The
            ' current system and deleted ones are skipped, and the icon shows whether each is
            ' cloud or local.
            If NT.AccountMCP(NT.AccountAttuale).Sistemi.Count > 1 Then
                Me.AggiungiTestoPopMenu(NT.TR("DATABASES"), My.Resources.Resources.database32)
                For Each sistema In NT.AccountMCP(NT.AccountAttuale).Sistemi
                    If Not sistema.Eliminato And sistema.NomeSistema <> NT.Sistema.NomeSistema Then
                        If Not sistema.Cloud Then
                            AddHandler Me.AggiungiVocePopMenu(sistema.Etichetta, {"APRIDATABASE", sistema.NomeSistema}, My.Resources.Resources.database32).ItemClick, AddressOf PremoBottonePOP
                        Else
                            AddHandler Me.AggiungiVocePopMenu(sistema.Etichetta, {"APRIDATABASE", sistema.NomeSistema}, My.Resources.Resources.cloud32).ItemClick, AddressOf PremoBottonePOP
                        End If
                    End If
                Next

            End If
            ' The pop-up is shown only when at least one entry was queued, so a user with no
            ' rights and a single database sees nothing.
            If Me.BottoniMenuPop.Count > 0 Then
                Me.PM.AddItems(Me.BottoniMenuPop.ToArray)
                Me.PM.ShowPopup(Control.MousePosition)
            End If

        ElseIf e.Item.Tag = 99 Then
            ' The hit test on the button's screen location finds which accordion element it
            ' belongs to, and that element's Tag is taken as the detail to close.
            clickedAt = Me.AccordionControl1.CalcHitInfo(Me.AccordionControl1.PointToClient(e.ScreenBounds.Location))
            If clickedAt.IsInElement Then
                Dim Dettaglio As IDettaglio

                Dettaglio = CType(clickedAt.ItemInfo.Element.Tag, IDettaglio)
                ' VB's And binds tighter than Or, so this reads as MODATT Or
                ' (MODATTTabelleAggiuntive And Editabile). The save question is asked only in
                ' those cases, and otherwise the detail is closed directly.
                If Dettaglio.MODATT = True Or Dettaglio.MODATTTabelleAggiuntive And Dettaglio.Editabile Then
                    Me.ResettaPopMenu()
                    Me.AggiungiTestoPopMenu(NT.TR("SAVE?"), My.Resources.Resources.diskette32)
                    ' Both answers carry the detail together with the verb SALVAECHIUDI or CHIUDI,
                    ' and are handled by NT.PremoBottonePOPDettaglio instead of the form's own
                    ' handler.
                    AddHandler Me.AggiungiVocePopMenu(NT.TR("YES"), {Dettaglio, "SALVAECHIUDI"}, My.Resources.Resources.checkmark32).ItemClick, AddressOf NT.PremoBottonePOPDettaglio
                    AddHandler Me.AggiungiVocePopMenu(NT.TR("NO"), {Dettaglio, "CHIUDI"}, My.Resources.Resources.close32).ItemClick, AddressOf NT.PremoBottonePOPDettaglio
                    Me.PM.AddItems(Me.BottoniMenuPop.ToArray)
                    Me.PM.ShowPopup(Control.MousePosition)
                Else
                    If Not Dettaglio.ChiudiDettaglio(Errore) Then
                        VisualizzaErrore(Errore.MessaggioErrore)
                    End If

                End If
            End If
        End If
    End Sub

    Public Sub ApriPaginaStore()
        Dim Pagina As XtraTabPage

        ' Special pages are saved before switching. An error with code E000 stops silently, and
        ' any other code is shown.
        If Not SalvaPagineSpeciali(Errore) Then
            If Errore.CodiceErrore <> "E000" Then VisualizzaErrore(Errore.MessaggioErrore)
            Exit Sub
        End If

        Me.DeselezionaVoce()

        If Not IsNothing(PaginaStore) Then
            Me.ContenitoreTAB.SelectedTabPage = PaginaStore.PaginaTAB
        Else
            Me.Cursor = Cursors.WaitCursor
            PaginaStore = New CPaginaStore

            ' As with options, a failed store load resets PaginaStore to Nothing so the next call
            ' rebuilds it.
            If Not PaginaStore.CaricaStore(Errore) Then
                Me.Cursor = Cursors.Default
                VisualizzaErrore(Errore.MessaggioErrore)
                PaginaStore = Nothing
                Exit Sub
            End If


            Pagina = Me.ContenitoreTAB.TabPages.Add
            PaginaStore.PaginaTAB = Pagina
            PaginaStore.Dock = DockStyle.Fill

            Pagina.Controls.Add(PaginaStore)

            Me.ContenitoreTAB.SelectedTabPage = Pagina
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Public Sub ApriMyNios()
        If Not SalvaPagineSpeciali(Errore) Then
            If Errore.CodiceErrore <> "E000" Then VisualizzaErrore(Errore.MessaggioErrore)
            Exit Sub
        End If

        Dim Pagina As XtraTabPage
        Dim Aggiorna As Boolean = False
        ' An unregistered account first goes through FStart in the ConvertiAccountLocale mode.
        ' Only when it reports a new cloud user does the method go on, and it then flags a
        ' refresh.
        If Not NT.AccountMCP(NT.AccountAttuale).UtenteRegistrato Then
            Dim F As New FStart
            F.Storia = FStart.TipoStoria.ConvertiAccountLocale
            F.ShowDialog()
            If F.NuovoUtenteCloud Then
                Aggiorna = True
            Else
                F.Dispose()
                Exit Sub
            End If
            F.Dispose()
        End If

        Me.DeselezionaVoce()

        If Not IsNothing(PaginaMyNios) Then
            Me.ContenitoreTAB.SelectedTabPage = PaginaMyNios.PaginaTAB
        Else
            PaginaMyNios = New CMyNios
            ' A newly built page whose table has no rows is refreshed at once. The Aggiorna flag
            ' adds another refresh after the tab is attached.
            If PaginaMyNios.CTabella1.TabellaDati.Rows.Count = 0 Then PaginaMyNios.Aggiorna()

            Pagina = Me.ContenitoreTAB.TabPages.Add
            PaginaMyNios.PaginaTAB = Pagina
            PaginaMyNios.Dock = DockStyle.Fill

            Pagina.Controls.Add(PaginaMyNios)

            Me.ContenitoreTAB.SelectedTabPage = Pagina
            If Aggiorna Then PaginaMyNios.Aggiorna()
        End If
    End Sub

    Private Sub NavButton14_ElementClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton14.ElementClick
        Me.ApriMyNios()
    End Sub

    Private Sub NavButton12_ElementClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton12.ElementClick
        ' Options open with either the admin or the base options permission.
        If Not NT.Sistema.OpzioniAdmin And Not NT.Sistema.OpzioniBase Then
            VisualizzaErrore(NT.TR("NOPERMISTTOOPTIONS"))
        Else
            Me.ApriOpzioni()
        End If
    End Sub

    Private Sub NavButton15_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton15.ElementClick
        ' The store needs the admin options permission.
        If Not NT.Sistema.OpzioniAdmin Then
            VisualizzaErrore(NT.TR("NOPERMADDONS"))
        Else
            Me.ApriPaginaStore()
        End If
    End Sub

    Private Sub NavButton4_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton4.ElementClick
        Me.ApriNotifiche()
    End Sub

    Public Sub ApriReport()
        If Not SalvaPagineSpeciali(Errore) Then
            If Errore.CodiceErrore <> "E000" Then VisualizzaErrore(Errore.MessaggioErrore)
            Exit Sub
        End If

        Dim Pagina As XtraTabPage

        Me.DeselezionaVoce()

        If Not IsNothing(PaginaReport) Then
            Me.ContenitoreTAB.SelectedTabPage = PaginaReport.PaginaTAB
        Else
            Me.Cursor = Cursors.WaitCursor
            PaginaReport = New CElencoReport

            ' A failed report load resets PaginaReport to Nothing, so a later call retries instead
            ' of selecting a missing tab.
            If PaginaReport.CaricaReport(Errore) = False Then
                Me.Cursor = Cursors.Default
                VisualizzaErrore(Errore.MessaggioErrore)
                PaginaReport = Nothing
                Exit Sub
            End If

            Pagina = Me.ContenitoreTAB.TabPages.Add
            PaginaReport.PaginaTAB = Pagina
            PaginaReport.Dock = DockStyle.Fill

            Pagina.Controls.Add(PaginaReport)

            Me.ContenitoreTAB.SelectedTabPage = Pagina
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub NavButton13_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavButton13.ElementClick
        Me.ApriReport()
    End Sub

    ''' <summary>
    ''' NavButton6 is shown when at least one program-action script exists. That can be a classic or
    ''' Lua script whose name starts with "**", for example "**Export", while "*Export" would not
    ''' count, or an external tool of type Program.
    ''' </summary>
    Public Sub VisualizzaPulsanteScript()
        Dim Trovato As Boolean = False

        For Each par In NT.Sistema.ElencoScript
            If Mid(CStr(par(0)), 1, 2) = "**" And par(1) = CPocketSell.TipoScript.AzioneProgramma Then
                Trovato = True
                Exit For
            End If
        Next

        If Not Trovato Then
            For Each s In NT.Sistema.ElencoScriptLUA
                If Mid(s.NomeTabella, 1, 2) = "**" And s.TipoScript = CPocketSell.TipoScript.AzioneProgramma Then
                    Trovato = True
                    Exit For
                End If
            Next
        End If

        If Not Trovato Then
            ' Keys are copied into a list before looping. This loop does not stop at the first
            ' match, but the result is the same, since Trovato is only ever set to True.
            Dim LS = New List(Of String)(NT.Sistema.ListaToolEsterni.Keys)
            For Each Chiave In LS
                If NT.Sistema.ListaToolEsterni(Chiave).Type = IToolE.ToolType.Program Then
                    Trovato = True
                End If
            Next
        End If

        Me.NavButton6.Visible = Trovato
    End Sub

End Class
