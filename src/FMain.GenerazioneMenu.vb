' Rebuilds the form's navigation from the so_forms table: it closes open tab pages, refills the
' accordion menu and the quick-add button bar, and opens a starting page. GeneraMenu first removes
' tabs and cached pages. It then reads the form rows in ind order and filters them into
' CDati.CModulo objects in the Moduli list. Each surviving module becomes accordion elements
' backed by CVoceMenu entries in VociMenu, and table modules also get archive and bin entries with
' their own SQL. Each clickable element carries its CVoceMenu in Tag and is wired to
' PremoVoceMenu, while failures come back through the ByRef CErrore and a False result.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraTab
Imports System.Windows.Forms
Imports System.Drawing
Imports Newtonsoft.Json
Imports DevExpress.Utils
Imports System.Data.SqlClient

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True when the menu was built or an empty-state page was shown, and False with errore
    ''' filled when a module's table can't be loaded or any exception is raised; ChiudiTutto True
    ''' also closes the options tab and its cached page instead of keeping them.
    ''' </summary>
    Public Function GeneraMenu(ChiudiTutto As Boolean, ByRef errore As CPocketSell.CErrore) As Boolean
        ' Reset comes first so that a True result never carries an error left from an earlier
        ' call.
        errore.Reset()
        Try
            ' The accordion and tabs belong to the UI thread, so a call from another thread is
            ' sent again through Invoke with the same arguments, and Invoke blocks until that run
            ' finishes.
            If AccordionControl1.InvokeRequired Then
                Dim d As New CallBackGeneraMenu(AddressOf GeneraMenu)
                Me.Invoke(d, New Object() {ChiudiTutto, errore})
            Else

                CercoMessaggio = True
                NavButton4.Visible = NT.Sistema.VersionePRO Or NT.SuperU
                NavButton16.Visible = NT.SuperU

                VisualizzaPulsanteScript()
                SistemaLogoProgramma()

                ' Bar buttons, accordion elements and their hosted controls are emptied here
                ' because every element below is recreated from the database; BeginUpdate holds
                ' repainting until the EndUpdate on each completed path.
                TileNavPane4.Buttons.Clear()

                AccordionControl1.BeginUpdate()
                AccordionControl1.Elements.Clear()
                AccordionControl1.Controls.Clear()
                Dim AggiornaFiniti As Boolean = True
                Dim TabAperta As XtraTabPage = Nothing

                ' Removing a page from TabPages inside its own For Each would break the
                ' enumerator, so each pass removes at most one page, exits the For and starts
                ' again until a pass removes nothing. Example with ChiudiTutto False and tabs
                ' Options, A, B: pass one drops A, pass two drops B, and pass three finds only
                ' Options and ends with TabAperta pointing at it.
                While AggiornaFiniti
                    AggiornaFiniti = False
                    For Each tb As XtraTabPage In ContenitoreTAB.TabPages
                        If ChiudiTutto = False Then
                            ' On a partial close, pages whose first control is a COpzioni survive
                            ' and the last one seen becomes TabAperta; every other page has that
                            ' control disposed before the page is removed.
                            If (TypeOf tb.Controls(0) Is COpzioni) Then
                                TabAperta = tb
                            Else
                                tb.Controls(0).Dispose()
                                tb.Controls.Clear()
                                ContenitoreTAB.TabPages.Remove(tb)
                                AggiornaFiniti = True
                                Exit For
                            End If
                        Else
                            ' When everything closes, a page may hold no control, so the Count
                            ' check comes before disposing.
                            If tb.Controls.Count > 0 Then
                                tb.Controls(0).Dispose()
                                tb.Controls.Clear()
                            End If
                            ContenitoreTAB.TabPages.Remove(tb)
                            AggiornaFiniti = True
                            Exit For
                        End If
                    Next
                End While


                ' PaginaOpzioni is released only on a full close, matching the loop above, which
                ' otherwise keeps the options tab.
                If ChiudiTutto Then
                    If Not IsNothing(PaginaOpzioni) Then
                        PaginaOpzioni.Dispose()
                        PaginaOpzioni = Nothing
                    End If
                End If

                ' The report, MyNios and store pages are disposed and set to Nothing on every
                ' rebuild, so any later IsNothing test sees them as gone.
                If Not IsNothing(PaginaReport) Then
                    PaginaReport.Dispose()
                    PaginaReport = Nothing
                End If
                If Not IsNothing(PaginaMyNios) Then
                    PaginaMyNios.Dispose()
                    PaginaMyNios = Nothing
                End If
                If Not IsNothing(PaginaStore) Then
                    PaginaStore.Dispose()
                    PaginaStore = Nothing
                End If

                ' The database header is added first, so it stays the top element. The same font,
                ' back color and fore color are set for the normal, hovered and pressed states so
                ' the header doesn't change its look under the mouse.
                EtichettaDB = AccordionControl1.Elements.Add()
                EtichettaDB.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                EtichettaDB.Appearance.Normal.Font = New Font("Calibri", 11, FontStyle.Bold)
                EtichettaDB.Appearance.Hovered.Font = New Font("Calibri", 11, FontStyle.Bold)
                EtichettaDB.Appearance.Pressed.Font = New Font("Calibri", 11, FontStyle.Bold)
                EtichettaDB.Appearance.Normal.BackColor = NT.Sistema.ColoreSfondoFasciaDB
                EtichettaDB.Appearance.Hovered.BackColor = NT.Sistema.ColoreSfondoFasciaDB
                EtichettaDB.Appearance.Pressed.BackColor = NT.Sistema.ColoreSfondoFasciaDB
                EtichettaDB.ImageLayoutMode = DevExpress.XtraBars.Navigation.ImageLayoutMode.Default
                EtichettaDB.Appearance.Normal.ForeColor = NT.Sistema.ColoreTestoFasciaDB
                EtichettaDB.Appearance.Hovered.ForeColor = NT.Sistema.ColoreTestoFasciaDB
                EtichettaDB.Appearance.Pressed.ForeColor = NT.Sistema.ColoreTestoFasciaDB
                EtichettaDB.Text = NT.Sistema.Etichetta


                ' The context button is created Hidden, so it stays invisible until something
                ' changes its Visibility.
                Dim ct As New DevExpress.XtraBars.Navigation.AccordionContextButton
                ct.Glyph = My.Resources.Resources.databasew24
                ct.Tag = 2
                ct.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden
                EtichettaDB.ContextButtons.Add(ct)


                ' The plan button needs an administrator and BloccaNuoviDB False. After that, a
                ' local install qualifies only when neither VersioneStandard nor VersionePRO is
                ' set, and a cloud install only when TaglioCloud is the string "0". Example: an
                ' administrator with Cloud True and TaglioCloud "0" gets the button; the same user
                ' with TaglioCloud "1" doesn't.
                Dim AggiungiPulsanteCloud As Boolean = False
                If NT.Sistema.Amministratore And BloccaNuoviDB = False Then
                    If NT.Sistema.Cloud = False Then
                        If NT.Sistema.VersioneStandard = False And NT.Sistema.VersionePRO = False Then
                            AggiungiPulsanteCloud = True
                        End If
                    Else
                        If NT.Sistema.TaglioCloud = "0" Then
                            AggiungiPulsanteCloud = True
                        End If
                    End If
                End If
                If AggiungiPulsanteCloud Then
                    Dim afCt As New DevExpress.XtraBars.Navigation.AccordionContentContainer
                    Dim btcloud As New SimpleButton
                    btcloud.Text = NT.TR("MANAGEYOURPLAN")
                    AddHandler btcloud.Click, AddressOf BottoneCloud_Click
                    btcloud.LookAndFeel.SetUltraFlatStyle()
                    btcloud.LookAndFeel.UseDefaultLookAndFeel = False
                    btcloud.Appearance.Font = New Font("Calibri", 11, FontStyle.Bold)
                    btcloud.Appearance.BackColor = Color.SteelBlue
                    btcloud.Appearance.ForeColor = Color.White
                    btcloud.Cursor = Cursors.Hand
                    btcloud.Appearance.Options.UseBackColor = True
                    btcloud.Appearance.Options.UseForeColor = True
                    btcloud.Image = My.Resources.Resources.upgrade_to_cloud_24
                    btcloud.ImageLocation = DevExpress.XtraEditors.ImageLocation.TopCenter

                    afCt.Height = 60
                    afCt.Controls.Add(btcloud)
                    afCt.Padding = New Padding(7)
                    btcloud.Dock = DockStyle.Fill

                    ' Hosting the button in the header's content container and expanding the
                    ' header makes the button visible under the database label.
                    EtichettaDB.ContentContainer = afCt
                    EtichettaDB.Expanded = True
                    EtichettaDB.ContentContainer.Height = 50
                End If

                ' Only rows with eli=0 are read, and the ind order here fixes both the menu order
                ' and which so_forms entry becomes PrimoMenu.
                Dim dt As DataTable = NT.Sistema.Tabella("Select * FROM so_forms WHERE eli=0 ORDER by ind")

                ' Both lists are emptied so that a repeated call doesn't append duplicates of the
                ' modules and menu entries from the last build.
                Moduli.Clear()
                VociMenu.Clear()
                Dim PrimoMenu As CVoceMenu = Nothing
                Dim TrovatoAlmenoUno As Boolean = False
                ' Gruppi maps each group name to its accordion element and holds Nothing until the
                ' first visible module of that group builds it, so groups appear where their first
                ' module falls in ind order.
                Dim Gruppi As New Dictionary(Of String, DevExpress.XtraBars.Navigation.AccordionControlElement)
                ' The welcome module goes into Moduli before any so_forms row, so when present it
                ' is the first module processed and becomes PrimoMenu.
                If NT.Sistema.VediBenvenuto Then
                    If IsBenvenutoCompilato() Then
                        Dim Fm As New CDati.CModulo
                        Fm.GGUIDModulo = "00000"
                        Fm.TipoModulo = CDati.TipoModulo.Benvenuto
                        Moduli.Add(Fm)
                        TrovatoAlmenoUno = True
                    End If
                End If
                Dim ListaNoDouble As New List(Of String)
                Dim SuperPremium As Boolean = False
                For Each rw As DataRow In dt.Rows
                    ' Rows marked Deleted in the DataTable are skipped, since reading their fields
                    ' would throw.
                    If rw.RowState <> DataRowState.Deleted Then
                        ' Rows with formtype 0 are skipped entirely; every other row starts as
                        ' eligible, and the checks below can clear SuperPremium.
                        If Not rw("formtype") = 0 Then
                            Dim d1 As Dictionary(Of String, Object) = NT.ConvertiInDizionario(rw("param"))
                            SuperPremium = True
                            If Not rw("formtype") = 1 And Not rw("formtype") = -1 Then
                                If ListaNoDouble.Contains(rw("tablename") & "-" & rw("formtype")) Then
                                    SuperPremium = False
                                End If
                            End If
                            Dim SezioneEsterna As String = ""
                            ' A formtype -1 row is kept only if some external section has a
                            ' SectionName equal, ignoring case, to tablename from its third
                            ' character on; the matching key is saved in SezioneEsterna. Example:
                            ' tablename "xyOrders" compares "ORDERS" with each SectionName, and
                            ' with no match the row is dropped.
                            If rw("formtype") = -1 Then
                                SuperPremium = False
                                Dim lst As New List(Of String)(NT.Sistema.ListaSezioniEsterne.Keys)
                                For Each chiave As String In lst
                                    If UCase(NT.Sistema.ListaSezioniEsterne(chiave).SectionName) = UCase(Mid(rw("tablename"), 3)) Then
                                        SezioneEsterna = chiave
                                        SuperPremium = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' A non-empty language value must contain NT.Lingua and must not
                            ' contain it preceded by "!". Example with NT.Lingua "en": "it,en"
                            ' keeps the row, "it,de" drops it, and "!en" drops it because InStr
                            ' finds both "en" and "!en".
                            If Not IsNothing(d1) Then
                                If d1.ContainsKey("language") Then
                                    If Not d1("language") = "" Then
                                        If InStr(d1("language"), NT.Lingua) = 0 Then
                                            SuperPremium = False
                                        Else
                                            If InStr(d1("language"), "!" & NT.Lingua) > 0 Then
                                                SuperPremium = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Bit 0 of clienttype must be set: clienttype 3 gives 3 And 1 = 1 and
                            ' passes, while clienttype 2 gives 0 and fails.
                            If NT.NPER(rw("displayable")) And (rw("clienttype") And 1) And SuperPremium Then
                                If Not rw("formgroup") = "" Then
                                    ' The key uses the same NT.TRD value later stored in m.Gruppo,
                                    ' so the Gruppi lookup in the second loop always finds the
                                    ' key.
                                    If Gruppi.ContainsKey(NT.TRD(rw("formgroup"))) = False Then
                                        Gruppi.Add(NT.TRD(rw("formgroup")), Nothing)
                                    End If
                                End If
                                Dim m As New CDati.CModulo
                                m.GGUIDModulo = rw("gguid")
                                m.NomeTabella = rw("tablename")
                                m.Visualizzabile = rw("displayable")
                                m.EtichettaModulo = NT.TRD(rw("formlabel"))
                                m.Gruppo = NT.TRD(rw("formgroup"))
                                ' A module with no group and formicon 0 gets no white icon, which
                                ' also makes its bar button keep a text caption; the black icon is
                                ' looked up in every case.
                                If m.Gruppo = "" And rw("formicon") = 0 Then
                                    m.IconaBianca = Nothing
                                Else
                                    m.IconaBianca = DB.TipiIconeMenu(rw("formicon").ToString)(1)
                                End If
                                m.IconaNera = DB.TipiIconeMenu(rw("formicon").ToString)(2)
                                m.Parametri = NT.ConvertiInDizionario(rw("param"))
                                ' Parametri is never left Nothing, because the code below calls
                                ' ContainsKey and Add on it; the empty dictionary goes through a
                                ' JSON round trip before use.
                                If IsNothing(m.Parametri) Then
                                    m.Parametri = New Dictionary(Of String, Object)
                                    Dim Risu As String = JsonConvert.SerializeObject(m.Parametri)
                                    m.Parametri = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Risu)
                                End If

                                m.TipoClient = rw("clienttype")
                                m.TipoModulo = rw("formtype")
                                m.Indice = rw("ind")
                                ' Welcome, DLL and dashboard modules have no data table. For the
                                ' other types, a named table is loaded, and a load failure ends
                                ' the whole build with False and the table name in the message.
                                If Not m.TipoModulo = CDati.TipoModulo.Benvenuto And Not m.TipoModulo = CDati.TipoModulo.DLL And Not m.TipoModulo = CDati.TipoModulo.DashBoard Then
                                    If Not m.NomeTabella = "" Then
                                        m.TabellaDB = DB.CreaCTabellaDB(NT.Sistema, m.NomeTabella)
                                        If IsNothing(m.TabellaDB) Then
                                            errore.MessaggioErrore = NT.TR("PROBLEMREADDATATABLE") & " " & m.NomeTabella
                                            Return False
                                        End If
                                        ' A table that isn't displayable keeps the module in
                                        ' Moduli but flags it Eliminato, so it gets no bar button
                                        ' and no menu element.
                                        If Not (NT.NPER(m.TabellaDB.Visualizzabile)) Then
                                            m.Eliminato = True
                                        End If
                                    End If
                                End If

                                ' A quick-add button is made only for table-backed modules with
                                ' barbutton 1 that weren't flagged Eliminato. With a white icon,
                                ' the button shows only the icon, aligned right, and the label
                                ' moves into a tooltip; without one, the label is the caption.
                                If rw("barbutton") = 1 And Not m.TipoModulo = CDati.TipoModulo.DashBoard And Not m.TipoModulo = CDati.TipoModulo.DLL And Not m.TipoModulo = CDati.TipoModulo.Benvenuto And m.Eliminato = False Then
                                    Dim PulsanteBarra As New DevExpress.XtraBars.Navigation.NavButton
                                    PulsanteBarra.Caption = rw("formlabel")
                                    If Not IsNothing(m.IconaBianca) Then
                                        PulsanteBarra.Glyph = m.IconaBianca
                                        PulsanteBarra.Caption = ""
                                        PulsanteBarra.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
                                        Dim sp As New SuperToolTip()
                                        Dim Ttitle As New ToolTipTitleItem()
                                        Ttitle.Text = rw("formlabel")
                                        sp.Items.Add(Ttitle)
                                        PulsanteBarra.SuperTip = sp
                                    End If
                                    ' The Tag carries the keyword "NUOVO" and the module gguid for
                                    ' the shared BottoneBarra handler. The button is enabled only
                                    ' when NT.NPER of the table's Editabile value is true.
                                    PulsanteBarra.Tag = New Object() {"NUOVO", m.GGUIDModulo}
                                    PulsanteBarra.Enabled = NT.NPER(m.TabellaDB.Editabile)
                                    AddHandler PulsanteBarra.ElementClick, AddressOf BottoneBarra
                                    TileNavPane4.Buttons.Add(PulsanteBarra)
                                End If



                                If m.TipoModulo = CDati.TipoModulo.DLL Then
                                    ' The external section key is stored under "chiave". Add
                                    ' throws if the stored param already has that key, and the
                                    ' outer Catch then fails the whole build.
                                    m.Parametri.Add("chiave", SezioneEsterna)
                                    If Not SezioneEsterna = "" Then
                                        If NT.Sistema.ListaSezioniEsterne.Item(SezioneEsterna).UseAdd Then 'Verifico la possibilità di inserimento nuova riga
                                            If rw("barbutton") = 1 Then '> creazione pulsante barra
                                                Dim SuccessoAdd As Boolean = False

                                                ' When the section names a table, the add button
                                                ' needs that table to load and to pass NT.NPER on
                                                ' Editabile; a section with an empty TableName gets
                                                ' the button without a table check.
                                                If Not NT.Sistema.ListaSezioniEsterne(SezioneEsterna).TableName = "" Then
                                                    Dim TabDBSez As CDati.CTabellaDB = DB.CreaCTabellaDB(NT.Sistema, NT.Sistema.ListaSezioniEsterne(SezioneEsterna).TableName)
                                                    If Not IsNothing(TabDBSez) Then
                                                        If NT.NPER(TabDBSez.Editabile) Then
                                                            SuccessoAdd = True
                                                        End If
                                                    End If
                                                Else
                                                    SuccessoAdd = True
                                                End If

                                                If SuccessoAdd Then
                                                    Dim PulsanteBarra As New DevExpress.XtraBars.Navigation.NavButton
                                                    PulsanteBarra.Caption = NT.Sistema.ListaSezioniEsterne(SezioneEsterna).LabelAdd
                                                    If Not IsNothing(m.IconaBianca) Then
                                                        PulsanteBarra.Glyph = m.IconaBianca
                                                        PulsanteBarra.Caption = ""
                                                        PulsanteBarra.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
                                                        Dim sp As New SuperToolTip()
                                                        Dim Ttitle As New ToolTipTitleItem()
                                                        Ttitle.Text = NT.Sistema.ListaSezioniEsterne(SezioneEsterna).LabelAdd
                                                        sp.Items.Add(Ttitle)
                                                        PulsanteBarra.SuperTip = sp
                                                    End If
                                                    ' The Tag uses "NUOVODLL" with the section key in
                                                    ' place of a module gguid, and this button is always
                                                    ' enabled.
                                                    PulsanteBarra.Tag = New Object() {"NUOVODLL", SezioneEsterna}
                                                    PulsanteBarra.Enabled = True
                                                    AddHandler PulsanteBarra.ElementClick, AddressOf BottoneBarra
                                                    TileNavPane4.Buttons.Add(PulsanteBarra)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Every module that passed the row filters is added, including
                                ' ones flagged Eliminato, which the loops below skip.
                                Moduli.Add(m)

                            End If
                        End If
                    End If
                Next

                ' Row 2 of TableLayoutPanel4 holds the button bar; it is 40 high when there is at
                ' least one button and collapsed to 0 otherwise.
                If TileNavPane4.Buttons.Count > 0 Then
                    TableLayoutPanel4.RowStyles(2).Height = 40
                Else
                    TableLayoutPanel4.RowStyles(2).Height = 0
                End If

                ' Flags non-welcome modules whose Visualizzabile fails NT.NPER and stops at the
                ' first module left unflagged, since one is enough to build a menu.
                For Each Fm As CDati.CModulo In Moduli
                    If Not Fm.TipoModulo = CDati.TipoModulo.Benvenuto Then
                        If Not NT.NPER(Fm.Visualizzabile) Then
                            Fm.Eliminato = True
                        End If
                    End If
                    If Fm.Eliminato = False Then
                        TrovatoAlmenoUno = True
                        Exit For
                    End If
                Next


                ' With no usable module, a page named "vuoto" is added and AggiornaFiniti is
                ' reused as a flag: it turns False only for an administrator when so_tables has at
                ' least one row with eli=0.
                If TrovatoAlmenoUno = False Then
                    AggiornaFiniti = True
                    Dim tutto As XtraTabPage = ContenitoreTAB.TabPages.Add("vuoto")

                    If NT.Sistema.Amministratore Then
                        If NT.Sistema.Tabella("SELECT gguid From so_tables WHERE eli=0").Rows.Count > 0 Then AggiornaFiniti = False
                    End If

                    ' Non-administrators, and administrators with no tables, get the red NOFORMSET
                    ' label filling the page; each of these early returns ends the update and
                    ' returns True.
                    If AggiornaFiniti Then
                        Dim Lb As New Label
                        Lb.Font = New Font("Calibri", 18)
                        Lb.Text = NT.TR("NOFORMSET")
                        Lb.ForeColor = Color.White
                        Lb.BackColor = Color.IndianRed
                        Lb.TextAlign = ContentAlignment.MiddleCenter
                        tutto.Controls.Add(Lb)
                        Lb.Dock = DockStyle.Fill
                        AccordionControl1.EndUpdate()
                        Return True
                    Else
                        ' For an administrator with tables, DistributoreDOne chooses between a
                        ' CDBVuoto control and the same NOFORMSET label.
                        If DistributoreDOne Then
                            Dim DbVuoto As New CDBVuoto
                            tutto.Controls.Add(DbVuoto)
                            DbVuoto.Dock = DockStyle.Fill
                            AccordionControl1.EndUpdate()
                            Return True
                        Else

                            Dim Lb As New Label
                            Lb.Font = New Font("Calibri", 18)
                            Lb.Text = NT.TR("NOFORMSET")
                            Lb.ForeColor = Color.White
                            Lb.BackColor = Color.IndianRed
                            Lb.TextAlign = ContentAlignment.MiddleCenter
                            tutto.Controls.Add(Lb)
                            Lb.Dock = DockStyle.Fill
                            AccordionControl1.EndUpdate()
                            Return True
                        End If

                    End If
                End If

                Dim ArchDB As DataTable = NT.Sistema.Tabella("Select * FROM so_archives WHERE eli=0  ORDER BY archivename")
                ' The search clause is built once and appended to the SQL of non-administrator
                ' entries on tables where Scaricabile_SEL passes.
                Dim StringaCercaUTA As String = DB.CreaStringaRicercaUta(NT.Sistema, errore)
                For Each Fm As CDati.CModulo In Moduli
                    If Not Fm.Eliminato Then
                        ' Modules flagged Eliminato get no element. Grouped modules are added
                        ' under their group element, which GeneraGruppoMenu creates the first time
                        ' one of its modules appears; ungrouped modules go at top level with
                        ' height 36.
                        Dim ElementM As DevExpress.XtraBars.Navigation.AccordionControlElement = Nothing
                        If Fm.TipoModulo = CDati.TipoModulo.DLL Then
                            If Not (Fm.Gruppo = "") Then
                                If IsNothing(Gruppi(Fm.Gruppo)) Then
                                    Gruppi(Fm.Gruppo) = GeneraGruppoMenu(Fm.Gruppo)
                                End If
                                ElementM = Gruppi(Fm.Gruppo).Elements.Add()
                            Else
                                ElementM = AccordionControl1.Elements.Add()
                                ElementM.Height = 36

                            End If
                            ElementM.Image = Fm.IconaBianca
                            ElementM.Text = Fm.EtichettaModulo

                            StileVoceMenu(ElementM)


                            ' The CVoceMenu is stored in the element's Tag and listed in VociMenu,
                            ' and clicks go to PremoVoceMenu; no StringaSQL is set for DLL
                            ' entries.
                            Dim Menu As New CVoceMenu
                            ElementM.Tag = Menu
                            Menu.Voce = ElementM
                            Menu.Voce.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                            Menu.Modulo = Fm
                            Menu.Cestino = 0

                            Menu.NumeroArchivio = 0
                            Menu.Etichetta = Fm.EtichettaModulo
                            Menu.SottoEtichetta = Menu.Voce.Text
                            AddHandler Menu.Voce.Click, AddressOf PremoVoceMenu
                            VociMenu.Add(Menu)
                            If IsNothing(PrimoMenu) Then PrimoMenu = Menu

                        ElseIf Fm.TipoModulo = CDati.TipoModulo.CatalogoPDF Then
                            If Not (Fm.Gruppo = "") Then
                                If IsNothing(Gruppi(Fm.Gruppo)) Then
                                    Gruppi(Fm.Gruppo) = GeneraGruppoMenu(Fm.Gruppo)
                                End If
                                ElementM = Gruppi(Fm.Gruppo).Elements.Add()
                            Else
                                ElementM = AccordionControl1.Elements.Add()
                                ElementM.Height = 36

                            End If
                            ElementM.Image = Fm.IconaBianca
                            ElementM.Text = Fm.EtichettaModulo
                            ElementM.Enabled = False
                            StileVoceMenu(ElementM)

                        ElseIf Fm.TipoModulo = CDati.TipoModulo.DashBoard Then
                            If Not (Fm.Gruppo = "") Then
                                If IsNothing(Gruppi(Fm.Gruppo)) Then
                                    Gruppi(Fm.Gruppo) = GeneraGruppoMenu(Fm.Gruppo)
                                End If
                                ElementM = Gruppi(Fm.Gruppo).Elements.Add()
                            Else
                                ElementM = AccordionControl1.Elements.Add()
                                ElementM.Height = 36

                            End If
                            ElementM.Image = Fm.IconaBianca
                            ElementM.Text = Fm.EtichettaModulo


                            StileVoceMenu(ElementM)
                            Dim Menu As New CVoceMenu
                            ElementM.Tag = Menu
                            Menu.Voce = ElementM
                            Menu.Voce.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                            Menu.Modulo = Fm
                            Menu.Cestino = 0
                            Menu.NumeroArchivio = 0
                            Menu.Etichetta = Fm.EtichettaModulo
                            Menu.SottoEtichetta = Menu.Voce.Text
                            AddHandler Menu.Voce.Click, AddressOf PremoVoceMenu
                            VociMenu.Add(Menu)
                            If IsNothing(PrimoMenu) Then PrimoMenu = Menu

                        ElseIf Fm.TipoModulo = CDati.TipoModulo.Benvenuto Then
                            ElementM = AccordionControl1.Elements.Add()
                            ElementM.Height = 36
                            ElementM.Text = NT.TR("HOME")
                            ElementM.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item

                            ElementM.Appearance.Normal.Font = New Font("Calibri", 11, FontStyle.Bold)
                            ElementM.Appearance.Hovered.Font = New Font("Calibri", 11, FontStyle.Bold)
                            ElementM.Appearance.Pressed.Font = New Font("Calibri", 11, FontStyle.Bold)
                            ElementM.Appearance.Normal.ForeColor = Color.Black
                            ElementM.Appearance.Normal.BackColor = ColoreSfondoBenvenuto
                            ElementM.Appearance.Hovered.BackColor = NT.ColoreVoceHover
                            ElementM.Appearance.Pressed.ForeColor = Color.Black
                            ElementM.Appearance.Pressed.BackColor = ColoreSfondoBenvenuto


                            Dim Menu As New CVoceMenu
                            ElementM.Tag = Menu
                            Menu.Voce = ElementM
                            Menu.Voce.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                            Menu.Modulo = Fm
                            Menu.Cestino = 0
                            Menu.NumeroArchivio = 0
                            Menu.Etichetta = NT.TR("WELCOME")
                            Menu.SottoEtichetta = Menu.Voce.Text
                            AddHandler Menu.Voce.Click, AddressOf PremoVoceMenu
                            VociMenu.Add(Menu)
                            If IsNothing(PrimoMenu) Then PrimoMenu = Menu
                        Else
                            If Not Fm.Gruppo = "" Then
                                If IsNothing(Gruppi(Fm.Gruppo)) Then
                                    Gruppi(Fm.Gruppo) = GeneraGruppoMenu(Fm.Gruppo)
                                End If
                                ElementM = Gruppi(Fm.Gruppo).Elements.Add()
                            Else
                                ElementM = AccordionControl1.Elements.Add()
                                ElementM.Height = 36
                            End If
                            ElementM.Image = Fm.IconaBianca
                            ElementM.Text = Fm.EtichettaModulo

                            StileVoceMenu(ElementM)


                            ' VB evaluates And before Or, so the test is (VersioneStandard And not
                            ' Tabella) Or SuperU, and Cloud then forces True. Example: a standard
                            ' version, a Tabella module, no SuperU and no cloud give False, so no
                            ' archive entries.
                            Dim MostraVociArchivi As Boolean = False
                            If NT.Sistema.VersioneStandard And Not Fm.TipoModulo = CDati.TipoModulo.Tabella Or NT.SuperU Then
                                MostraVociArchivi = True
                            End If
                            If NT.Sistema.Cloud Then
                                MostraVociArchivi = True
                            End If

                            Dim Menu As New CVoceMenu
                            Menu.Voce = ElementM
                            Menu.Voce.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item
                            ElementM.Tag = Menu

                            Menu.Modulo = Fm
                            Menu.Cestino = 0

                            Menu.NumeroArchivio = 0
                            Menu.Etichetta = Fm.EtichettaModulo
                            Menu.SottoEtichetta = Menu.Voce.Text
                            ' The main SQL picks the archive range by role and version.
                            ' Administrators on a non-standard version get ARC<9000, or ARC=0 when
                            ' SuperU, and ARC=0 on the standard version. Non-administrators need
                            ' Scaricabile_SI for the same ranges, or Scaricabile_SEL, which adds
                            ' the search clause; without either, the query is limited to gguid
                            ' '-1'.
                            If NT.Sistema.Amministratore Then
                                If NT.Sistema.VersioneStandard = False Then
                                    If NT.SuperU Then
                                        Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC=0"
                                    Else
                                        Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC<9000"
                                    End If
                                Else
                                    Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC=0"
                                End If
                            Else
                                If NT.NPER(Fm.TabellaDB.Scaricabile_SI) Then
                                    If NT.Sistema.VersioneStandard = False Then
                                        Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC<9000"
                                    Else
                                        Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC=0"
                                    End If
                                ElseIf NT.NPER(Fm.TabellaDB.Scaricabile_SEL) Then
                                    If NT.Sistema.VersioneStandard = False Then
                                        Menu.StringaSQL = "Select * FROM " & Fm.NomeTabella & " WHERE ELI=0 And ARC<9000 " & StringaCercaUTA
                                    Else
                                        Menu.StringaSQL = "Select * FROM " & Fm.NomeTabella & " WHERE ELI=0 And ARC=0 " & StringaCercaUTA
                                    End If
                                Else
                                    Menu.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE gguid = '-1'"
                                End If
                            End If
                            ' The module's FSQLV filter is wrapped in parentheses and ANDed on,
                            ' but for the main entry only when the module type isn't Tabella.
                            ' ORDER BY IND is added last so the filter stays inside WHERE: for
                            ' table t, ARC=0 and FSQLV "qty>0" the text becomes "SELECT * FROM t
                            ' WHERE ELI=0 AND ARC=0 AND (qty>0) ORDER BY IND".
                            If Fm.Parametri.ContainsKey("FSQLV") And Not Fm.TipoModulo = CDati.TipoModulo.Tabella Then
                                If Not Fm.Parametri("FSQLV") = "" Then
                                    Menu.StringaSQL &= " AND (" & Fm.Parametri("FSQLV") & ")"
                                End If
                            End If
                            Menu.StringaSQL &= " ORDER BY IND"
                            AddHandler Menu.Voce.Click, AddressOf PremoVoceMenu
                            VociMenu.Add(Menu)
                            If IsNothing(PrimoMenu) Then PrimoMenu = Menu
                            ' Archive entries share the module's accordion element rather than
                            ' getting their own. Each is linked back through Padre and listed both
                            ' in VociMenu and in Menu.Archivi under the archive name, where the
                            ' first archive with a given name wins.
                            If MostraVociArchivi Then
                                Menu.VisualizzaArchivi = True
                                Dim Righe() As DataRow = ArchDB.Select("tablename='" & Menu.Modulo.NomeTabella & "'")
                                For i As Integer = 0 To Righe.Length - 1
                                    Dim R As DataRow = Righe(i)
                                    ' Only archives with arcindex below 9000 get an entry.
                                    If R("arcindex") < 9000 Then
                                        Dim MenuArchivio As New CVoceMenu
                                        MenuArchivio.Voce = ElementM
                                        MenuArchivio.Modulo = Fm
                                        MenuArchivio.Cestino = 0
                                        MenuArchivio.NumeroArchivio = R("arcindex")
                                        MenuArchivio.Etichetta = R("archivename")
                                        MenuArchivio.SottoEtichetta = Menu.Voce.Text
                                        ' Administrators and SuperU read the archive by its ARC
                                        ' number, with no version distinction; other users follow
                                        ' the same Scaricabile_SI and Scaricabile_SEL rules as the
                                        ' main entry. Here FSQLV is appended for every module
                                        ' type.
                                        If NT.Sistema.Amministratore = True Or NT.SuperU = True Then
                                            MenuArchivio.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC=" & R("arcindex")
                                        Else
                                            If NT.NPER(Fm.TabellaDB.Scaricabile_SI) Then
                                                MenuArchivio.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI=0 AND ARC=" & R("arcindex")
                                            ElseIf NT.NPER(Fm.TabellaDB.Scaricabile_SEL) Then
                                                MenuArchivio.StringaSQL = "Select * FROM " & Fm.NomeTabella & " WHERE ELI=0 And ARC=" & R("arcindex") & StringaCercaUTA
                                            Else
                                                MenuArchivio.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE gguid = '-1'"
                                            End If
                                        End If
                                        If Fm.Parametri.ContainsKey("FSQLV") Then
                                            If Not Fm.Parametri("FSQLV") = "" Then
                                                MenuArchivio.StringaSQL &= " AND (" & Fm.Parametri("FSQLV") & ")"
                                            End If
                                        End If
                                        MenuArchivio.StringaSQL &= " ORDER BY IND"
                                        MenuArchivio.Padre = Menu
                                        VociMenu.Add(MenuArchivio)
                                        If Not Menu.Archivi.ContainsKey(MenuArchivio.Etichetta) Then
                                            Menu.Archivi.Add(MenuArchivio.Etichetta, MenuArchivio)
                                        End If
                                    End If
                                Next
                                ' A bin entry is always added after the archives, with Cestino 1
                                ' and NumeroArchivio 0. It reads rows with ELI<>0, unlike the
                                ' ELI=0 rows of the other entries, under the same access rules.
                                Dim MenuArchivioCestino As New CVoceMenu
                                MenuArchivioCestino.Voce = ElementM
                                MenuArchivioCestino.Modulo = Fm
                                MenuArchivioCestino.Cestino = 1
                                MenuArchivioCestino.NumeroArchivio = 0
                                MenuArchivioCestino.Etichetta = NT.TR("GARBAGE")
                                MenuArchivioCestino.SottoEtichetta = Menu.Voce.Text
                                If NT.Sistema.Amministratore Or NT.SuperU = True Then
                                    MenuArchivioCestino.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI<>0"
                                Else
                                    If NT.NPER(Fm.TabellaDB.Scaricabile_SI) Then
                                        MenuArchivioCestino.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI<>0"
                                    ElseIf NT.NPER(Fm.TabellaDB.Scaricabile_SEL) Then
                                        MenuArchivioCestino.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE ELI<>0 " & StringaCercaUTA
                                    Else
                                        MenuArchivioCestino.StringaSQL = "SELECT * FROM " & Fm.NomeTabella & " WHERE gguid = '-1'"
                                    End If
                                End If
                                If Fm.Parametri.ContainsKey("FSQLV") Then
                                    If Not Fm.Parametri("FSQLV") = "" Then
                                        MenuArchivioCestino.StringaSQL &= " AND (" & Fm.Parametri("FSQLV") & ")"
                                    End If
                                End If
                                MenuArchivioCestino.StringaSQL &= " ORDER BY IND"
                                MenuArchivioCestino.Padre = Menu
                                VociMenu.Add(MenuArchivioCestino)
                                If Not Menu.Archivi.ContainsKey(MenuArchivioCestino.Etichetta) Then
                                    Menu.Archivi.Add(MenuArchivioCestino.Etichetta, MenuArchivioCestino)
                                End If
                            End If
                        End If
                    End If
                Next
                ' The cards still open keep their group, which Elements.Clear took out of the menu.
                If Not IsNothing(MenuAperti) Then AccordionControl1.Elements.Add(MenuAperti)
                ' EndUpdate repaints the rebuilt accordion once, after all module, archive and
                ' group elements are in place.
                AccordionControl1.EndUpdate()


                ' A kept options tab takes priority. Otherwise the first built entry is selected
                ' and PremoVoceMenu is called directly with a Nothing argument, opening it as if
                ' clicked.
                If Not IsNothing(TabAperta) Then
                    ContenitoreTAB.SelectedTabPage = TabAperta

                Else
                    If Not IsNothing(PrimoMenu) Then
                        AccordionControl1.SelectedElement = PrimoMenu.Voce
                        PremoVoceMenu(PrimoMenu.Voce, Nothing)
                    End If

                End If
            End If
            NavButton19.Visible = False
        Catch ex As Exception
            ' Any exception, from the queries or the UI calls, is reported with code "E100" and
            ' the exception message.
            errore.CodiceErrore = "E100"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
