' Handles the main form's navigation area: the logo on NavButton8, switching between menu pages,
' and opening record details in their own tabs. SalvaPagineSpeciali runs before a menu switch, and
' before opening a single permitted schema, so that pending edits on the selected page are saved,
' discarded or the switch is cancelled. SelezioneVoceMenu reuses a tab already showing the chosen
' module or creates one whose control depends on the module type. AggiungiDettaglio first looks
' for an open tab or floating form with the same table and GGUID, then opens either a schema
' detail or a classic mobile detail. These methods share ContenitoreTAB, AccordionControl1,
' MenuAperti, VoceMenuAttuale and the form-level Errore.
Imports System.IO
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab
Imports Newtonsoft.Json

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The glyph is set in layers: first from TipoLogo, then replaced by the logo_app file when one
    ''' can be found. Any exception is swallowed, so the button keeps whatever glyph was assigned
    ''' before the failure, and the Enabled step at the end may not run.
    ''' </summary>
    Public Sub SistemaLogoProgramma()
        Try
            If MMain.NT.Sistema.TipoLogo = 1 Then
                ' Only TipoLogo 1 looks for a stored file. A Nothing result, like any other
                ' TipoLogo, falls back to the bundled resource image.
                Dim NewArray As Byte() = MMain.DB.RecuperaFile(MMain.NT.Sistema, "*logo*", "logo1")
                If Not IsNothing(NewArray) Then
                    NavButton8.Glyph = ImmagineLogo(NewArray)
                Else
                    NavButton8.Glyph = My.Resources.logonios4
                End If
            Else
                NavButton8.Glyph = My.Resources.logonios4
            End If

            ' The column is checked before the SELECT, so a database without logo_app skips this
            ' block instead of throwing into the swallowing Catch.
            If MMain.DB.EsisteCampo("info", "logo_app", MMain.NT.Sistema) Then
                Dim App As DataTable = MMain.NT.Sistema.Tabella("SELECT logo_app From info")
                If App.Rows.Count > 0 Then
                    ' Backslashes are doubled before deserializing so that single backslashes in
                    ' the stored text become valid JSON escapes; for example a\b becomes a\\b and
                    ' parses back to a\b. An empty value leaves JSON as Nothing and keeps the
                    ' earlier glyph.
                    Dim JSON As Dictionary(Of String, Object) = Nothing : If App.Rows(0)("logo_app") <> "" Then JSON = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(App.Rows(0)("logo_app"), "\", "\\"))
                    If Not IsNothing(JSON) Then
                        ' The file is looked up only by the gguidfile value from the JSON, with an
                        ' empty name pattern.
                        Dim NewArray As Byte() = MMain.DB.RecuperaFile(MMain.NT.Sistema, "", JSON("gguidfile"))
                        If Not IsNothing(NewArray) Then
                            NavButton8.Glyph = ImmagineLogo(NewArray)
                        Else
                            'il logo è disponibile solo nel cloud
                            Dim Sincro As New CSincro
                            Me.Cursor = Cursors.WaitCursor
                            ' The cloud copy is fetched with the account currently in use. It is
                            ' then stored locally through InserisciFile, so the local lookup above
                            ' can find it on later calls.
                            Dim Contenuto() As Byte = Sincro.ScaricaFile(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), MMain.NT.Sistema, "info", JSON("gguidfile"), False, Errore)
                            If Not IsNothing(Contenuto) Then
                                ' InserisciFile takes an Image, so the downloaded bytes are
                                ' decoded first.
                                Dim img As Image = Image.FromStream(New IO.MemoryStream(Contenuto))
                                If Not MMain.DB.InserisciFile(MMain.NT.Sistema, "info", JSON("gguidfile").ToString, JSON("nomefile").ToString, img, CDati.CTEMPFile.TipoFile.Immagine, MMain.NT.NTID, Errore) Then VisualizzaErrore(Errore.MessaggioErrore)
                            End If
                            Me.Cursor = Cursors.Default
                            ' The glyph is taken from the stored copy, not from the downloaded
                            ' bytes. If the insert failed, NewArray stays Nothing and the glyph
                            ' set earlier remains.
                            NewArray = MMain.DB.RecuperaFile(MMain.NT.Sistema, "", JSON("gguidfile"))
                            If Not IsNothing(NewArray) Then
                                NavButton8.Glyph = ImmagineLogo(NewArray)
                            End If
                        End If
                    End If
                End If
            End If

            ' The logo button is clickable only when LinkLogo holds a value.
            If MMain.NT.Sistema.LinkLogo <> "" Then
                NavButton8.Enabled = True
            Else
                NavButton8.Enabled = False
            End If


        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' The bytes are opened as an image only to read the aspect ratio. The original bytes go to
    ''' ScalaImmagine with 28 and 28 × width / height, so a 200×100 logo gives 28 and 56. VB "/"
    ''' divides as floating point, so no integer truncation happens before the conversion.
    ''' </summary>
    Function ImmagineLogo(array As Byte()) As Image

        Using ms As New MemoryStream(array), img As Image = Image.FromStream(ms)
            Return MMain.NT.ScalaImmagine(array, 28, 28 * img.Width / img.Height)
        End Using

    End Function

    ''' <summary>
    ''' Only the first control of the selected tab is inspected. Returns True when there is nothing
    ''' pending, the user answers No (edits are dropped), or saving succeeds. Returns False on
    ''' Cancel after DeselezionaVoce, on a failed save, or on an exception (E258).
    ''' </summary>
    Public Function SalvaPagineSpeciali(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            If IsNothing(ContenitoreTAB.SelectedTabPage) Then Return True
            If ContenitoreTAB.SelectedTabPage.Controls.Count = 0 Then Return True
            If TypeOf (ContenitoreTAB.SelectedTabPage.Controls(0)) Is CEDettaglioMobile Then
                Dim PaginaEDIT As CEDettaglioMobile = ContenitoreTAB.SelectedTabPage.Controls(0)
                ' MODATT marks pending edits. With No, the block is left without saving and the
                ' method goes on to return True.
                If PaginaEDIT.MODATT Then
                    Dim r As FMessaggio.TipoMessaggio = MMain.NT.CBOX(MMain.NT.TR("SAVESCHEMA"), FMessaggio.TipoPulsanti.SINOAnnulla, FMessaggio.TipoIcona.Domanda)
                    If r = FMessaggio.TipoMessaggio.Annulla Then DeselezionaVoce() : Return False
                    If r = FMessaggio.TipoMessaggio.Si Then
                        If Not PaginaEDIT.Salva(errore) Then Return False
                    End If
                End If
            End If
            If TypeOf (ContenitoreTAB.SelectedTabPage.Controls(0)) Is CEDettaglio Then
                Dim PaginaEDIT As CEDettaglio = ContenitoreTAB.SelectedTabPage.Controls(0)
                If PaginaEDIT.MODATT Then
                    Dim r As FMessaggio.TipoMessaggio = MMain.NT.CBOX(MMain.NT.TR("SAVESCHEMA"), FMessaggio.TipoPulsanti.SINOAnnulla, FMessaggio.TipoIcona.Domanda)
                    If r = FMessaggio.TipoMessaggio.Annulla Then DeselezionaVoce() : Return False
                    If r = FMessaggio.TipoMessaggio.Si Then
                        If Not PaginaEDIT.Salva(errore) Then Return False
                    End If
                End If
            End If
            ' The options page is kept in the form field PaginaOpzioni. The page counts as
            ' modified if its Info part or any one panel has pending edits; the loop stops at the
            ' first modified panel.
            If TypeOf (ContenitoreTAB.SelectedTabPage.Controls(0)) Is Zenrerex.COpzioni Then
                PaginaOpzioni = ContenitoreTAB.SelectedTabPage.Controls(0)
                Dim modificato As Boolean = False
                If PaginaOpzioni.Info.MODATT Then modificato = True
                For Each Opzione As IOpzioni In PaginaOpzioni.PannelliOpzioni
                    If Opzione.MODATT Then modificato = True : Exit For
                Next
                If modificato Then
                    Dim r As FMessaggio.TipoMessaggio = MMain.NT.CBOX(MMain.NT.TR("SAVEOPTIONMOD"), FMessaggio.TipoPulsanti.SINOAnnulla, FMessaggio.TipoIcona.Domanda)
                    If r = FMessaggio.TipoMessaggio.Annulla Then DeselezionaVoce() : Return False
                    If r = FMessaggio.TipoMessaggio.Si Then
                        ' Info is saved before the panels. If it fails, False is returned with
                        ' errore filled so the caller can show the message.
                        If PaginaOpzioni.Info.MODATT Then
                            If Not PaginaOpzioni.Info.Salva(errore) Then Return False
                        End If
                        For Each Opzione As IOpzioni In PaginaOpzioni.PannelliOpzioni
                            If Opzione.MODATT Then
                                ' A panel failure is shown here and errore is then reset, so the
                                ' caller receives False with a cleared error instead of showing
                                ' the message a second time.
                                If Not Opzione.Salva(errore) Then VisualizzaErrore(errore.MessaggioErrore) : errore.Reset() : Return False
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E258"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The clicked accordion element's Tag must hold the CVoceMenu it stands for.
    ''' </summary>
    Public Sub PremoVoceMenu(sender As Object, e As EventArgs)
        Dim VoceMenu As AccordionControlElement = sender
        SelezioneVoceMenu(VoceMenu.Tag)
    End Sub

    ''' <summary>
    ''' Pending edits are handled first. If that step is cancelled or fails, nothing else changes.
    ''' Otherwise the matching entry in VociMenu becomes current, and its module is shown on an
    ''' existing tab or a new one.
    ''' </summary>
    Public Sub SelezioneVoceMenu(Voce As CVoceMenu)
        Errore.Reset()
        ' This flag records whether BeginUpdate ran, so the Catch calls EndUpdate only then and
        ' keeps the two calls balanced.
        Dim InAggiornamento As Boolean = False
        Try
            Cursor = Cursors.WaitCursor
            If Not SalvaPagineSpeciali(Errore) Then
                ' A False result with the code still E000 comes from a cancellation or an error
                ' already shown, so no message appears.
                If Not Errore.CodiceErrore = "E000" Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                End If
                Cursor = Cursors.Default
                Exit Sub
            End If
            AccordionControl1.BeginUpdate()
            InAggiornamento = True
            For Each v As CVoceMenu In VociMenu
                If v.Equals(Voce) Then
                    ' The accordion selection is moved only for entries with a nonzero
                    ' NumeroArchivio or Cestino. VoceMenuAttuale is updated in every case.
                    If v.NumeroArchivio <> 0 Or v.Cestino <> 0 Then
                        Me.AccordionControl1.SelectedElement = v.Voce
                    End If
                    VoceMenuAttuale = v.Voce

                    Dim PaginaTrovata As Boolean = False
                    ' Tabs hosting an IPagina are matched by module, so a different menu entry for
                    ' the same module reuses that tab and takes over its VoceMenu. Other tabs are
                    ' matched by the table name stored in their Tag.
                    For Each Pagina In ContenitoreTAB.TabPages
                        If Pagina.Controls.Count > 0 Then
                            If TypeOf (Pagina.Controls(0)) Is IPagina Then
                                Dim PaginaAperta As IPagina = Pagina.Controls(0)
                                If Not PaginaAperta.VoceMenu.Modulo.Equals(v.Modulo) Then Continue For
                                ' Aggiorna receives the table name of the module before VoceMenu
                                ' is replaced; the modules were just found equal.
                                If TypeOf (PaginaAperta) Is CWebView Then CType(PaginaAperta, CWebView).Aggiorna(PaginaAperta.VoceMenu.Modulo.NomeTabella)
                                PaginaAperta.VoceMenu = v
                                Me.ContenitoreTAB.SelectedTabPage = Pagina
                                PaginaTrovata = True
                                Exit For
                            Else
                                If Not IsNothing(Pagina.Tag) AndAlso Pagina.Tag = v.Modulo.NomeTabella Then
                                    Me.ContenitoreTAB.SelectedTabPage = Pagina
                                    PaginaTrovata = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    'nessuna pagina relativa è presente, ne creo una
                    If Not PaginaTrovata Then
                        Dim Pagina As XtraTabPage = ContenitoreTAB.TabPages.Add
                        If v.Modulo.TipoModulo = CDati.TipoModulo.DLL Then
                            ' External sections are matched without regard to case against the
                            ' table name minus its first two characters; for example ABsezione is
                            ' compared as SEZIONE with the uppercased SectionName.
                            Dim clista = New List(Of String)(MMain.NT.Sistema.ListaSezioniEsterne.Keys)
                            For Each key As String In clista
                                If UCase(MMain.NT.Sistema.ListaSezioniEsterne(key).SectionName) = UCase(Mid(v.Modulo.NomeTabella, 3)) Then
                                    Dim ctrl As Control = MMain.NT.Sistema.ListaSezioniEsterne(key).Panel
                                    Dim tmperror As New CZenrerex.CError
                                    ' An Initialize failure is reported, but the panel is still
                                    ' placed on the page.
                                    If Not MMain.NT.Sistema.ListaSezioniEsterne(key).Initialize(tmperror) Then VisualizzaErrore(tmperror.Message)
                                    ctrl.Margin = New System.Windows.Forms.Padding(0)
                                    ctrl.Tag = MMain.NT.Sistema.ListaSezioniEsterne(key)
                                    Pagina.Controls.Add(ctrl)
                                    ' The Tag lets a later selection find this page through the
                                    ' Tag comparison when its control is not an IPagina.
                                    Pagina.Tag = v.Modulo.NomeTabella
                                    ctrl.Dock = DockStyle.Fill
                                    Exit For
                                End If
                            Next
                        Else
                            ' DashBoard, Benvenuto, Vista and WebView each get their own control
                            ' type. Every other module type gets a CAnagrafica, which is editable
                            ' only for Tabella modules.
                            If v.Modulo.TipoModulo = CDati.TipoModulo.DashBoard Then
                                Dim Controllo As New CDashBoard
                                Controllo.VoceMenu = v
                                Controllo.TipoModulo = v.Modulo.TipoModulo
                                Controllo.Dock = DockStyle.Fill
                                Pagina.Controls.Add(Controllo)
                                Controllo.PaginaTAB = Pagina
                            Else
                                If v.Modulo.TipoModulo = CDati.TipoModulo.Benvenuto Then
                                    Dim Controllo As New CBenvenuto
                                    Controllo.VoceMenu = v
                                    Controllo.TipoModulo = v.Modulo.TipoModulo
                                    Controllo.Dock = DockStyle.Fill
                                    Pagina.Controls.Add(Controllo)
                                    Controllo.PaginaTAB = Pagina
                                    ' A reference to the welcome control is kept in the form field
                                    ' PaginaBenvenuto.
                                    PaginaBenvenuto = Controllo
                                Else
                                    If v.Modulo.TipoModulo = CDati.TipoModulo.Vista Then
                                        Dim Controllo As New CVista
                                        Controllo.VoceMenu = v
                                        Controllo.TipoModulo = v.Modulo.TipoModulo
                                        Controllo.Dock = DockStyle.Fill
                                        Pagina.Controls.Add(Controllo)
                                        Controllo.PaginaTAB = Pagina
                                    Else
                                        If v.Modulo.TipoModulo = CDati.TipoModulo.WebView Then
                                            Dim Controllo As New CWebView
                                            Controllo.VoceMenu = v
                                            Controllo.TipoModulo = v.Modulo.TipoModulo
                                            Controllo.Dock = DockStyle.Fill
                                            Pagina.Controls.Add(Controllo)
                                            Controllo.PaginaTAB = Pagina
                                        Else
                                            Dim Controllo As New CAnagrafica
                                            Controllo.VoceMenu = v
                                            Controllo.TipoModulo = v.Modulo.TipoModulo
                                            Controllo.Dock = DockStyle.Fill
                                            Pagina.Controls.Add(Controllo)
                                            If v.Modulo.TipoModulo = CDati.TipoModulo.Tabella Then
                                                Controllo.Editabile = True
                                            Else
                                                Controllo.Editabile = False
                                            End If
                                            Controllo.PaginaTAB = Pagina
                                        End If
                                    End If
                                End If
                            End If


                        End If
                        ContenitoreTAB.SelectedTabPage = Pagina
                    End If
                End If
            Next
            AccordionControl1.EndUpdate()
            Cursor = Cursors.Default
        Catch ex As Exception
            Errore.CodiceErrore = "E101B"
            Errore.MessaggioErrore = ex.Message
            If InAggiornamento Then AccordionControl1.EndUpdate()
            Cursor = Cursors.Default
            VisualizzaErrore(Errore.MessaggioErrore)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the green "open cards" group once; later calls do nothing while MenuAperti is set.
    ''' Detail tabs opened through AggiungiDettaglioSchema add their items under this group.
    ''' </summary>
    Sub CreaMenuAperti()
        If IsNothing(MenuAperti) Then
            AccordionControl1.BeginUpdate()
            MenuAperti = New AccordionControlElement
            MenuAperti.Appearance.Normal.BackColor = Color.ForestGreen
            MenuAperti.Appearance.Hovered.BackColor = Color.ForestGreen
            MenuAperti.Appearance.Pressed.BackColor = Color.ForestGreen
            MenuAperti.Appearance.Normal.Font = New Font("Calibri", 11)
            MenuAperti.Appearance.Hovered.Font = New Font("Calibri", 11)
            MenuAperti.Appearance.Pressed.Font = New Font("Calibri", 11)
            MenuAperti.Text = MMain.NT.TR("OPENCARDS")
            MenuAperti.Expanded = True
            AccordionControl1.Elements.Add(MenuAperti)
            MenuAperti.Expanded = True
            AccordionControl1.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' With a GGUID, an already open detail for the same table and record is brought forward and
    ''' returned, from a tab or from a floating form in FormAttivi. An empty GGUID skips this
    ''' lookup, so each call opens a new detail.
    ''' </summary>
    Function AggiungiDettaglio(Sender As Object, GGUID As String, Modulo As CDati.CModulo, TabPartenza As XtraTabPage, Oggetto As Object, ByRef errore As CPocketSell.CErrore) As IDettaglio
        errore.Reset()
        Try
            'controllo se è già aperta
            If GGUID <> "" Then
                For Each p As XtraTabPage In ContenitoreTAB.TabPages
                    If p.Controls.Count > 0 AndAlso TypeOf (p.Controls(0)) Is IDettaglio Then
                        Dim OB As IDettaglio = p.Controls(0)
                        If OB.TabellaDB.NomeTabella = Modulo.NomeTabella And OB.GGUID = GGUID Then
                            ContenitoreTAB.SelectedTabPage = p
                            Return OB
                        End If
                    End If
                Next

                ' Each floating form is expected to host a CDettaglioMobile as its first control.
                ' Any other control makes the cast throw, which the Catch reports as E101.
                For Each Dettaglio As FDettaglioA In FormAttivi
                    Dim f As CDettaglioMobile = Dettaglio.Controls(0)
                    If f.TabellaDB.NomeTabella = Modulo.NomeTabella And f.GGUID = GGUID Then
                        Dettaglio.Activate()
                        Return f
                    End If
                Next
            End If

            'controllo se deve aprire uno schema
            Dim ElencoSchemi As List(Of Object()) = MMain.NT.Sistema.ElencoSchemi(Modulo.NomeTabella)
            'se non ha schemi apro il dettaglio classico

            Dim VaiDettaglioClassico As Boolean = False

            ' Each schema row is used with index 0 as the schema GGUID, index 1 as the caption and
            ' index 2 as the permission passed to NPER. With no permitted schema the classic
            ' detail is opened.
            If ElencoSchemi.Count = 0 Then
                VaiDettaglioClassico = True
            Else
                'controllo se io ho la possibilità di accedere a qualche schema
                Dim ElencoSchemimiei As New List(Of Object())
                For Each x In ElencoSchemi
                    If MMain.NT.NPER(x(2)) Then ElencoSchemimiei.Add(x)
                Next
                If ElencoSchemimiei.Count = 0 Then
                    VaiDettaglioClassico = True
                ElseIf ElencoSchemimiei.Count = 1 Then
                    ' Only this single-schema path saves or cancels pending edits on the selected
                    ' page before opening.
                    If Not SalvaPagineSpeciali(errore) Then
                        Return Nothing
                    End If
                    Dim dett As CDettaglio = AggiungiDettaglioSchema(Modulo.NomeTabella, GGUID, ElencoSchemimiei(0)(0), errore)
                    If Not IsNothing(dett) Then
                        If Not AggiungiDettaglioSchema(dett, TabPartenza, errore) Then Return Nothing
                    Else
                        Return Nothing
                    End If
                Else
                    ' With several permitted schemas, a popup lists them and nothing is opened
                    ' yet. Each item carries the "APRISCHEMA" tag array with the schema, module,
                    ' source tab, GGUID and Oggetto, and PremoBottonePOP reads it when an item is
                    ' clicked.
                    ResettaPopMenu()
                    AggiungiTestoPopMenu("Apri con", My.Resources.Resources.folder232, True)
                    For Each Schema As Object() In ElencoSchemimiei
                        AddHandler AggiungiVocePopMenu(Schema(1), {"APRISCHEMA", Schema, Modulo, TabPartenza, GGUID, Oggetto}, My.Resources.Resources.cms32, True).ItemClick, AddressOf PremoBottonePOP
                    Next
                    PM.AddItems(BottoniMenuPop.ToArray)
                    PM.ShowPopup(MousePosition)
                    Return Nothing
                End If
            End If
            ' A non-Nothing result comes only from the open-detail lookups and from this classic
            ' path. The schema and popup paths end in Nothing.
            If VaiDettaglioClassico Then
                Dim Dettaglio As CDettaglioMobile = AggiungiDettaglioMobile(Modulo.NomeTabella, GGUID, errore)
                If Not IsNothing(Dettaglio) Then
                    If Not AggiungiDettaglioMobile(Dettaglio, errore, False) Then Return Nothing
                Else
                    Return Nothing
                End If
                Return Dettaglio
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E101"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Only configures a new CDettaglio with the table descriptor, schema and record ids; it does
    ''' not place it in the form. Failures are reported as E259.
    ''' </summary>
    Function CaricaDettaglioSchema(NomeTabella As String, GGUID As String, GGUIDSchema As String, ByRef errore As CPocketSell.CErrore) As CDettaglio
        errore.Reset()
        Try
            Dim dettaglio As New CDettaglio() With {.TabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, NomeTabella), .GGUIDSchema = GGUIDSchema, .GGUID = GGUID}
            Return dettaglio
        Catch ex As Exception
            errore.CodiceErrore = "E259"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a tab hosting the detail and records the tab it came from. It also adds an item under
    ''' the open-cards group with a close context button. Item and detail point at each other: the
    ''' item's Tag holds the detail and the detail's VoceMenu holds the item.
    ''' </summary>
    Function AggiungiDettaglioSchema(Dettaglio As CDettaglio, TabPartenza As XtraTabPage, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try

            ' MenuAperti must exist before items are added to its Elements.
            CreaMenuAperti()
            Dim Pagina As XtraTabPage = ContenitoreTAB.TabPages.Add
            Dettaglio.PaginaTAB = Pagina
            Dettaglio.TABPrecedente = TabPartenza
            Dettaglio.Dock = DockStyle.Fill
            Pagina.Controls.Add(Dettaglio)
            'devo aggiungere anche il bottone del menu         
            Dim VoceMenuAperta As AccordionControlElement = MenuAperti.Elements.Add
            Dim VoceChiudi As New AccordionContextButton
            VoceChiudi.Glyph = My.Resources.Resources.close24
            VoceChiudi.Tag = 99
            VoceMenuAperta.ContextButtons.Add(VoceChiudi)
            VoceMenuAperta.Style = ElementStyle.Item
            VoceMenuAperta.Tag = Dettaglio
            AccordionControl1.SelectedElement = VoceMenuAperta
            Dettaglio.VoceMenu = VoceMenuAperta

            Dettaglio.VoceMenu.Image = Dettaglio.IconaBianca
            ' Assigning the property to itself runs its setter again, now that VoceMenu is set.
            Dettaglio.Etichetta = Dettaglio.Etichetta
            AddHandler VoceMenuAperta.Click, AddressOf PremoVoceMenuAperti
            VoceMenuAttuale = VoceMenuAperta

            ContenitoreTAB.SelectedTabPage = Pagina
            Return True
        Catch ex As Exception
            errore.CodiceErrore = "E260"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the white icon of the first module with this table name that is not a DashBoard, or
    ''' Nothing when none matches.
    ''' </summary>
    Function TrovaIconaBianca(NomeTabella As String) As Image
        For Each Modulo As CDati.CModulo In Moduli
            If Modulo.NomeTabella = NomeTabella And Not Modulo.TipoModulo = CDati.TipoModulo.DashBoard Then
                Return Modulo.IconaBianca
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' This overload takes strings and returns IDettaglio, while the one above takes a CDettaglio
    ''' and places it. AggiungiDettaglio calls this one first, then passes the result to the other.
    ''' </summary>
    Function AggiungiDettaglioSchema(NomeTabella As String, GGUID As String, GGUIDSchema As String, ByRef errore As CPocketSell.CErrore) As IDettaglio
        errore.Reset()
        Try
            Dim Dettaglio = CaricaDettaglioSchema(NomeTabella, GGUID, GGUIDSchema, errore)
            If IsNothing(Dettaglio) Then Return Nothing
            Dettaglio.IconaBianca = TrovaIconaBianca(NomeTabella)
            Return Dettaglio
        Catch ex As Exception
            errore.CodiceErrore = "E261"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds the CDettaglioMobile for a record. For tables with derived records it may switch to
    ''' the parent table and record before building. Returns Nothing if the descriptor cannot be
    ''' created, or on an exception (E262).
    ''' </summary>
    Function CaricaDettaglioMobile(NomeTabella As String, GGUID As String, ByRef errore As CPocketSell.CErrore) As CDettaglioMobile
        errore.Reset()
        Try
            Dim TabellaDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, NomeTabella)
            If IsNothing(TabellaDB) Then Return Nothing

            'Calcolati e derivati
            If TabellaDB.RecordDerivativi And GGUID <> "" Then
                ' Single quotes in GGUID are doubled so the value stays inside the SQL string
                ' literal.
                Dim dt As DataTable = MMain.NT.Sistema.Tabella("SELECT tap,gguidp FROM " & NomeTabella & " WHERE gguid='" & Replace(GGUID, "'", "''") & "'")
                If dt.Rows.Count > 0 Then
                    ' The detail is redirected only when both tap and gguidp are filled. For
                    ' example, a row with tap P and gguidp g1 opens table P, record g1, instead of
                    ' the derived row.
                    If dt.Rows(0)("gguidp") <> "" And dt.Rows(0)("tap") <> "" Then
                        NomeTabella = dt.Rows(0)("tap")
                        GGUID = dt.Rows(0)("gguidp")
                        TabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, NomeTabella)
                    End If
                End If
            End If

            Dim dettaglio As New CDettaglioMobile() With {
                .TabellaDB = TabellaDB,
                .GGUID = GGUID
            }

            Return dettaglio
        Catch ex As Exception
            errore.CodiceErrore = "E262"
            ' The table name in the message is the redirected one if the switch above has already
            ' happened.
            errore.MessaggioErrore = "(" & NomeTabella & ") " & ex.Message
            Return Nothing
        End Try

    End Function
End Class
