' Keeps the main form in step with cloud synchronization. SincronizzaMAIN runs the exchange
' through CSincro, reloads user state and base tables, then rebuilds the menu, refreshes every
' table the sync touched and reopens the page that was selected before. AggiornaAnagrafiche and
' the two EliminaDaAnagrafiche overloads push one saved or removed record into every open tab page
' (CDashBoard, CVista, CWebView, CAnagrafica), matching grid rows by their "gguid" column.
' PostAggiornamentoAnagrafica is run after a record page's grid changes, to refresh its map,
' gallery, agenda, tab selection, buttons, filter row and totals. Only AggiornaAnagrafiche checks
' InvokeRequired and marshals itself onto the form's thread; the other methods touch controls
' directly.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports FastColoredTextBoxNS
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Web.WebView2.WinForms
Imports Zenrerex.My.Resources
Imports Ionic.Zip

Partial Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True without doing anything when the system is not cloud-based or NT.SINCRONIZZO is
    ''' already set. Returns False with errore filled when a card is open, when CSincro fails, or
    ''' when menu regeneration fails; exceptions become code "E102". Invisibile hides the progress
    ''' banner and the storage-limit flow, and ChiusuraProgramma stops the method after the data
    ''' reload, skipping the UI rebuild and the "-37" hooks.
    ''' </summary>
    Public Function SincronizzaMAIN(ByRef errore As CPocketSell.CErrore, Optional ByVal NavEtichetta As Navigation.NavButton = Nothing, Optional BarraEtichetta As DevExpress.XtraBars.Navigation.TileNavPane = Nothing, Optional ByVal Invisibile As Boolean = False, Optional ByVal ChiusuraProgramma As Boolean = False) As Boolean

        If MMain.NT.Sistema.Cloud = False Then
            Return True
        End If
        If MMain.NT.SINCRONIZZO = True Then
            Return True
        End If

        ' errore is reset only after the two guard checks, so those early True returns leave
        ' errore as the caller passed it.
        errore.Reset()
        MMain.DB.DASINCRONIZZARE = True
        Try

            Me.TileNavPane1.Appearance.BackColor = Color.DarkOrange

            ' The sync refuses to run while MenuAperti holds anything, and returns the translated
            ' CLOSECARDFORSYNC text so the caller can ask the user to close open cards first.
            If IsNothing(MenuAperti) = False Then
                errore.MessaggioErrore = MMain.NT.TR("CLOSECARDFORSYNC")
                Return False
            End If

            'MODIFICA 26/08/2022
            If Invisibile = False Then
                ' The banner shown here is cleared later with MessaggioSotto("", "") = False on
                ' the normal exit paths.
                Me.MessaggioSotto(MMain.NT.TR("SYNC"), MMain.NT.TR("SYNCPROGRESS")) = True
            End If

            ' Pre-sync hooks: first the compiled script, then each LUA script registered under
            ' "**" & NomeProgramma & "-36". A failing hook only shows its error and does not stop
            ' the sync.
            If MMain.NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-36") Then
                If MMain.NT.Sistema.IndiceScript("**" & NomeProgramma & "-36").Execute(MMain.FM, MMain.NT, MMain.DB, errore) = False Then
                    Me.VisualizzaErrore(errore.MessaggioErrore)
                End If
            End If

            If MMain.NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-36") Then
                For Each script As CLUA.CScriptLUA In MMain.NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-36")
                    If MMain.LUA.Esegui(script, errore, True) = False Then
                        Me.VisualizzaErrore(errore.MessaggioErrore)
                    End If
                Next
            End If

            ' Option permissions are captured before the sync so that, afterwards, the open
            ' options page can be compared against them and rebuilt if they changed.
            Dim OpzioniAdmin As Boolean = MMain.NT.Sistema.OpzioniAdmin
            Dim OpzioniBase As Boolean = MMain.NT.Sistema.OpzioniBase

            Dim Sincro As New CSincro
            'MODIFICA 26/08/2022
            If Sincro.Sincronizza(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), MMain.NT.Sistema, errore, -1, NavEtichetta, BarraEtichetta, Invisibile) = False Then
                Me.MessaggioSotto("", "") = False
                ' Only codes 414, 413 and 420, and only for visible syncs, lead to the store-link
                ' flow. Any other failure returns False with CSincro's error left in errore.
                If (errore.CodiceErrore = "414" Or errore.CodiceErrore = "413" Or errore.CodiceErrore = "420") And Invisibile = False Then

                    ' The code is copied because RecuperaLinkStore below is passed the same errore
                    ' and may overwrite it before SpazioCloudFinito needs the original value.
                    Dim CodiceErrore As String = errore.CodiceErrore
                    Me.VisualizzaErrore(errore.MessaggioErrore)

                    ' Only administrators who have not set NonVisualizzareAlertSpazioCloud reach
                    ' the store link. An empty link with an error set returns at once; an empty
                    ' link with no error shows the translated CONTACTDEALER box instead.
                    If MMain.NT.Sistema.Amministratore = True AndAlso NonVisualizzareAlertSpazioCloud = False Then

                        LinkStore = Sincro.RecuperaLinkStore(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), MMain.NT.Sistema, errore)
                        If LinkStore = "" And errore.CodiceErrore <> "" Then
                            Return False
                        ElseIf LinkStore = "" Then
                            MMain.NT.CBOX(MMain.NT.TR("CONTACTDEALER"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")
                            Return False
                        End If

                        ' SpazioCloudFinito is called only while FV is Nothing; when FV is already
                        ' set, the method goes straight on to return False.
                        If IsNothing(FV) Then

                            Me.SpazioCloudFinito(LinkStore, CodiceErrore)

                        End If

                    End If
                End If
                Return False
            End If

            ' When CSincro reports AntiPacchettoCreato, its AntiPacchetto is saved through
            ' SalvaPacchettoRewind under the translated SYNC label.
            If Sincro.AntiPacchettoCreato = True Then
                MMain.NT.SalvaPacchettoRewind(MMain.NT.Sistema, Sincro.AntiPacchetto, MMain.NT.TR("SYNC"), errore)
            End If

            ' After a successful sync the current user and start-up procedures are reloaded, then
            ' the cached table list is cleared and the base tables are loaded again. Errors from
            ' these calls land in errore but do not stop the method.
            MMain.NT.Sistema.RicaricaUtenteCorrente(errore)
            MMain.NT.Sistema.ProcedureInizio(MMain.NT.SuperU, errore)

            '***************************************************
            MMain.DB.ElencoTabelleDB.Clear()

            MMain.DB.CaricaTabelleBase(MMain.NT.Sistema, errore)
            '***************************************************

            If ChiusuraProgramma = False Then

                'MODIFICA 26/08/2022
                Dim GGUIDModuloRicaricare As String = ""
                ' These record what kind of page was selected before the sync so the same page can
                ' be reopened at the end. At most one branch below sets a value;
                ' GGUIDModuloRicaricare carries the module id of an ordinary IPagina page.
                Dim ApriOpz As Boolean = False
                Dim ApriRep As Boolean = False
                Dim ApriMyN As Boolean = False

                ' Only the selected tab is inspected, and only when the tab area is visible and
                ' the page hosts a control. Its first control decides the page kind.
                If TableLayoutPanel1.Visible = True AndAlso ContenitoreTAB.SelectedTabPage.Controls.Count > 0 Then

                    Dim XtraTabPage1 As XtraTabPage = ContenitoreTAB.SelectedTabPage

                    If TypeOf XtraTabPage1.Controls(0) Is COpzioni Then
                        ' The options page is reopened only if the user still has admin or base
                        ' options after the sync.
                        If MMain.NT.Sistema.OpzioniAdmin = True Or MMain.NT.Sistema.OpzioniBase = True Then
                            ApriOpz = True
                        End If
                        '************************************************************************
                        'RIAPRO ALLA CARTELLA APERTA, SE CI SONO CAMBIAMENTI SULLE FUNZIONALITA
                        If MMain.NT.Sistema.OpzioniAdmin <> OpzioniAdmin Or MMain.NT.Sistema.OpzioniBase <> OpzioniBase Then
                            ' When either permission changed, the old page built for the old
                            ' rights is removed from the tabs, disposed and its field cleared, so
                            ' it is not kept showing outdated options.
                            ContenitoreTAB.TabPages.Remove(XtraTabPage1)
                            PaginaOpzioni.Dispose()
                            PaginaOpzioni = Nothing
                        End If
                        '************************************************************************
                    ElseIf TypeOf (XtraTabPage1.Controls(0)) Is CElencoReport Then
                        ApriRep = True
                    ElseIf TypeOf (XtraTabPage1.Controls(0)) Is CMyNios Then
                        ApriMyN = True
                    ElseIf TypeOf (XtraTabPage1.Controls(0)) Is IPagina Then
                        GGUIDModuloRicaricare = CType(XtraTabPage1.Controls(0), IPagina).VoceMenu.Modulo.GGUIDModulo
                    End If

                End If

                ' Flags derived from the sync result: Rigen triggers GeneraMenu, Rigeni marks a
                ' change to the "info" section, and Rigenv requests an options reload after an
                ' "so_" section changed. ListaTabelleDaAggiornare collects each distinct section
                ' name once.
                Dim Rigen As Boolean = False
                Dim Rigeni As Boolean = False
                Dim Rigenv As Boolean = False
                Dim ListaTabelleDaAggiornare As New List(Of String)

                ' The first item of each entry is the section name. Example: updates ["info"] and
                ' ["so_forms"] give Rigeni, Rigen and Rigenv all True and the list {"info",
                ' "so_forms"}; an "info" update also regenerates the info panel of an open options
                ' page at once.
                For Each Sezione As List(Of String) In Sincro.ListaAggiornamentiDati
                    If Sezione(0) = "info" Then
                        If IsNothing(PaginaOpzioni) = False Then
                            PaginaOpzioni.GeneraInfo()
                        End If
                        Rigeni = True
                    End If
                    If Sezione(0) = "so_forms" Or Sezione(0) = "so_dashboard" Or Sezione(0) = "so_trees" Or Sezione(0) = "so_tables" Or Sezione(0) = "so_archives" Then
                        Rigen = True
                    End If
                    If Mid(Sezione(0), 1, 3) = "so_" Then
                        Rigenv = True
                    End If
                    If ListaTabelleDaAggiornare.Contains(Sezione(0)) = False Then
                        ListaTabelleDaAggiornare.Add(Sezione(0))
                    End If
                Next

                ' New records use a narrower menu test than updates (only so_forms and
                ' so_dashboard), and here "info" sets Rigenv rather than Rigeni.
                For Each Sezione As List(Of String) In Sincro.ListaNuoviDati
                    If Sezione(0) = "so_forms" Or Sezione(0) = "so_dashboard" Then
                        Rigen = True
                    End If
                    If Mid(Sezione(0), 1, 3) = "so_" Or Sezione(0) = "info" Then
                        Rigenv = True
                    End If
                    If ListaTabelleDaAggiornare.Contains(Sezione(0)) = False Then
                        ListaTabelleDaAggiornare.Add(Sezione(0))
                    End If
                Next

                ' Deletions use the same menu test as new records. An "info" deletion sets neither
                ' Rigeni nor Rigenv; it is only added to the table list.
                For Each Sezione As List(Of String) In Sincro.ListaEliminatiDati
                    If Sezione(0) = "so_forms" Or Sezione(0) = "so_dashboard" Then
                        Rigen = True
                    End If
                    If Mid(Sezione(0), 1, 3) = "so_" Then
                        Rigenv = True
                    End If
                    If ListaTabelleDaAggiornare.Contains(Sezione(0)) = False Then
                        ListaTabelleDaAggiornare.Add(Sezione(0))
                    End If
                Next


                ' SistemaLogoProgramma runs only when "info" changed and the menu is not being
                ' regenerated.
                If Rigen = False And Rigeni = True Then
                    SistemaLogoProgramma()
                End If

                If Rigen = True Then
                    ' If GeneraMenu(True, ...) fails, the banner is cleared and the method returns
                    ' False, so the table refresh, page reopening and "-37" hooks do not run.
                    If GeneraMenu(True, errore) = False Then
                        Me.MessaggioSotto("", "") = False
                        Return False
                    End If
                End If

                Me.MessaggioSotto("", "") = False

                '******************************************
                For Each NomeTabella As String In ListaTabelleDaAggiornare
                    ' Each table named by the sync is refreshed through ForzaAggiornaAnagrafica,
                    ' in the order it was first seen. A failure for one table does not stop the
                    ' loop.
                    ForzaAggiornaAnagrafica(NomeTabella, errore)
                Next
                '******************************************

                'MODIFICA 26/08/2022
                If ApriOpz = True Then
                    ' The page kind captured before the sync is reopened. Options are reloaded
                    ' only when an "so_" section changed, while reports are always reloaded.
                    ApriOpzioni()
                    If Rigenv AndAlso Not IsNothing(PaginaOpzioni) Then
                        If PaginaOpzioni.CaricaOpzioni(errore) = False Then
                            Me.VisualizzaErrore(errore.MessaggioErrore)
                        End If
                    End If
                ElseIf ApriRep = True Then
                    ApriReport()
                    If Not IsNothing(PaginaReport) AndAlso PaginaReport.CaricaReport(errore) = False Then
                        Me.VisualizzaErrore(errore.MessaggioErrore)
                    End If
                ElseIf ApriMyN = True Then
                    ApriMyNios()
                Else
                    ' For an ordinary module page, the menu entry with the saved GGUIDModulo is
                    ' selected and clicked again through PremoVoceMenu. If no entry in VociMenu
                    ' has that id, no page is reopened.
                    For Each CVM As CVoceMenu In VociMenu
                        If CVM.Modulo.GGUIDModulo = GGUIDModuloRicaricare Then
                            AccordionControl1.SelectedElement = CVM.Voce
                            Me.PremoVoceMenu(CVM.Voce, Nothing)
                            Exit For
                        End If
                    Next
                End If

                ' Post-sync hooks under the "-37" suffix run in the same order as the "-36" ones,
                ' after the UI has been rebuilt.
                If MMain.NT.Sistema.IndiceScript.ContainsKey("**" & NomeProgramma & "-37") Then
                    If MMain.NT.Sistema.IndiceScript("**" & NomeProgramma & "-37").Execute(MMain.FM, MMain.NT, MMain.DB, errore) = False Then
                        Me.VisualizzaErrore(errore.MessaggioErrore)
                    End If
                End If

                If MMain.NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-37") Then
                    For Each script As CLUA.CScriptLUA In MMain.NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-37")
                        If MMain.LUA.Esegui(script, errore, True) = False Then
                            Me.VisualizzaErrore(errore.MessaggioErrore)
                        End If
                    Next
                End If


            End If

            Me.MessaggioSotto("", "") = False

        Catch ex As Exception
            ' Any exception in the steps above is reported as "E102" with the exception text.
            errore.CodiceErrore = "E102"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Pushes one saved row of NomeTabella into every open tab. Called from another thread, it runs
    ''' itself on the form's thread through a synchronous Invoke, and the outer call then returns
    ''' True. Exceptions become "E103".
    ''' </summary>
    Public Function AggiornaAnagrafiche(ByVal NomeTabella As String, ByVal Riga As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
        If Me.InvokeRequired Then
            Dim CallBack As New CallBackAggiornaAnagrafiche(AddressOf AggiornaAnagrafiche)
            Me.Invoke(CallBack, New Object() {NomeTabella, Riga, errore})
        Else

            ' Holds the last grid touched so the Catch can call EndDataUpdate on it and not leave
            ' that grid inside an update batch.
            Dim VistaGriglia As GridView = Nothing
            errore.Reset()

            Try
                For Each XtraTabPage1 As XtraTabPage In Me.ContenitoreTAB.TabPages

                    If XtraTabPage1.Controls.Count > 0 AndAlso TypeOf XtraTabPage1.Controls(0) Is IPagina Then

                        Dim PaginaAttiva As IPagina = CType(XtraTabPage1.Controls(0), IPagina)

                        ' Dashboards receive every table name, whatever module they belong to.
                        ' Welcome pages are skipped. Other pages react only when their module's
                        ' table equals NomeTabella.
                        If TypeOf PaginaAttiva Is CDashBoard Then
                            CType(PaginaAttiva, CDashBoard).AggiornaDati(NomeTabella)
                        Else

                            'RICARICO PAGINA APERTA
                            If TypeOf PaginaAttiva Is CBenvenuto Then
                                Continue For
                            End If

                            If PaginaAttiva.VoceMenu.Modulo.NomeTabella = NomeTabella Then

                                ' A CVista also refreshes only if its own ElencoTabelle includes
                                ' the table.
                                If TypeOf PaginaAttiva Is CVista Then
                                    Dim PaginaVisualizzazione As CVista = PaginaAttiva
                                    If PaginaVisualizzazione.ElencoTabelle.Contains(NomeTabella) Then
                                        PaginaVisualizzazione.Aggiorna(NomeTabella)
                                    End If
                                End If

                                If TypeOf PaginaAttiva Is CWebView Then
                                    CType(PaginaAttiva, CWebView).Aggiorna(NomeTabella)
                                End If

                                If TypeOf PaginaAttiva Is CAnagrafica Then

                                    Dim PaginaAnagrafica As CAnagrafica = PaginaAttiva

                                    ' The grid's DataSource is used as a DataTable. Rows are found
                                    ' by putting Riga's gguid into a Select filter expression, so
                                    ' every copy of that record in the grid is matched.
                                    Dim TabellaDati As DataTable = PaginaAnagrafica.Tabella.Griglia.DataSource
                                    VistaGriglia = PaginaAnagrafica.Tabella.VistaGriglia

                                    Dim RigheAnagrafica = TabellaDati.Select("gguid='" & Riga("gguid") & "'")
                                    If RigheAnagrafica.Count > 0 Then
                                        ' When the record's "eli" and "arc" still match the page's
                                        ' Cestino and NumeroArchivio, the matching rows are
                                        ' overwritten in place. Otherwise the record has moved into
                                        ' or out of the trash or archive view, so its rows are removed.
                                        If Riga.Item("eli") = PaginaAnagrafica.Cestino And Riga.Item("arc") = PaginaAnagrafica.NumeroArchivio Then
                                            For Each Rigaa As DataRow In RigheAnagrafica
                                                ' When Riga is itself one of the matched rows, it is
                                                ' skipped. Every other match takes all of Riga's
                                                ' values, and then NN is reset to False and CC to 0.
                                                If Rigaa.Equals(Riga) = False Then
                                                    Rigaa.ItemArray = Riga.ItemArray
                                                    Rigaa.Item("NN") = False
                                                    Rigaa.Item("CC") = 0
                                                End If
                                            Next
                                        Else

                                            'MODIFICA 26/08/2022
                                            PaginaAnagrafica.Tabella.VistaGriglia.BeginDataUpdate()

                                            For Each Rigaa As DataRow In RigheAnagrafica
                                                PaginaAnagrafica.Tabella.TabellaDati.Rows.Remove(Rigaa)
                                            Next

                                            PaginaAnagrafica.Tabella.VistaGriglia.EndDataUpdate()
                                        End If
                                    End If

                                    ' A record with no row in the grid is added only when its arc
                                    ' and eli equal this page's NumeroArchivio and Cestino.
                                    ' Example: a page with NumeroArchivio 0 and Cestino 0 gains a
                                    ' row only if Riga has arc 0 and eli 0.
                                    If RigheAnagrafica.Count = 0 AndAlso (Riga.Item("arc") = PaginaAnagrafica.NumeroArchivio And Riga.Item("eli") = PaginaAnagrafica.Cestino) Then

                                        'MODIFICA 26/08/2022
                                        PaginaAnagrafica.Tabella.VistaGriglia.BeginDataUpdate()

                                        ' The new row is created from the grid's own table.
                                        ' ItemArray copies values by column position, so Riga's
                                        ' table must have the same column layout.
                                        Dim NuovaRiga As DataRow = TabellaDati.NewRow
                                        NuovaRiga.ItemArray = Riga.ItemArray
                                        NuovaRiga.Item("NN") = False
                                        NuovaRiga.Item("CC") = 0
                                        TabellaDati.Rows.Add(NuovaRiga)


                                        PaginaAnagrafica.Tabella.VistaGriglia.EndDataUpdate()

                                    End If

                                    ' This runs for every CAnagrafica page bound to the table,
                                    ' even when none of its rows changed.
                                    PostAggiornamentoAnagrafica(PaginaAnagrafica)

                                End If

                            End If
                        End If
                    End If
                Next

                ' Once all tabs are done, the same table and row are handed to
                ' MVersione.AggiornaSezioniSpecifiche.
                MVersione.AggiornaSezioniSpecifiche(NomeTabella, Riga, errore)

            Catch ex As Exception
                errore.CodiceErrore = "E103"
                errore.MessaggioErrore = ex.Message

                If IsNothing(VistaGriglia) = False Then
                    VistaGriglia.EndDataUpdate()
                End If

                Return False
            End Try

            Return True
        End If

        Return True
    End Function

    ''' <summary>
    ''' Refreshes the parts of a record page that depend on its module type, then sets the selected
    ''' tab, buttons, auto-filter row and totals according to whether the grid holds any rows.
    ''' </summary>
    Public Sub PostAggiornamentoAnagrafica(ByVal Anagrafica As CAnagrafica)
        'MODIFICA 30/01/2022
        If Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Mappa Then
            Anagrafica.AggiornaMappa()
        End If

        If Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Galleria Then
            Anagrafica.ImpostaGalleria()
        End If

        If Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Agenda Then
            Anagrafica.AggiornaAgenda()
        End If

        ' The loop stops at the first row, so ci_sono_record only tells whether TabellaDati.Rows
        ' is empty.
        Dim ci_sono_record As Boolean = False
        For Each riga As DataRow In Anagrafica.Tabella.TabellaDati.Rows
            ci_sono_record = True
            Exit For
        Next
        ' For an empty Anagrafica or Documento page, the main view (Cestino and NumeroArchivio
        ' both 0) switches to XtraTabPage5, and in every view the buttons are disabled. Other
        ' module types keep their buttons unchanged when empty.
        If ci_sono_record = False Then
            If Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Anagrafica Or Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Documento Then
                If Anagrafica.Cestino = 0 And Anagrafica.NumeroArchivio = 0 Then
                    Anagrafica.XtraTabControl1.SelectedTabPage = Anagrafica.XtraTabPage5
                End If
                Anagrafica.AbilitaPulsanti = False
            End If
        Else
            ' When rows exist and XtraTabPage5 is showing, the page moves to its module's main
            ' tab: XtraTabPage1 for Anagrafica or Documento, XtraTabPage2 for Agenda, XtraTabPage3
            ' for Mappa. Buttons are enabled whenever rows exist.
            If Anagrafica.XtraTabControl1.SelectedTabPage.Equals(Anagrafica.XtraTabPage5) Then
                If Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Anagrafica Or Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Documento Then
                    Anagrafica.XtraTabControl1.SelectedTabPage = Anagrafica.XtraTabPage1
                ElseIf Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Agenda Then
                    Anagrafica.XtraTabControl1.SelectedTabPage = Anagrafica.XtraTabPage2
                ElseIf Anagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Mappa Then
                    Anagrafica.XtraTabControl1.SelectedTabPage = Anagrafica.XtraTabPage3
                End If
            End If
            Anagrafica.AbilitaPulsanti = True
        End If

        ' The auto-filter row is shown only when the grid's DataSource has rows. This count uses
        ' Griglia.DataSource, while the check above uses Tabella.TabellaDati.
        If CType(Anagrafica.Tabella.Griglia.DataSource, DataTable).Rows.Count > 0 Then
            Anagrafica.Tabella.VistaGriglia.OptionsView.ShowAutoFilterRow = True
        Else
            Anagrafica.Tabella.VistaGriglia.OptionsView.ShowAutoFilterRow = False
        End If

        ' Totals are recomputed last, after the row set and view are settled.
        Anagrafica.CalcolaTotali()
    End Sub

    ''' <summary>
    ''' Removes the record carrying Riga's gguid from every open CAnagrafica page, without checking
    ''' the page's module table, and refreshes CVista and CWebView pages. Unlike
    ''' AggiornaAnagrafiche, it does not call PostAggiornamentoAnagrafica. Exceptions become "E104".
    ''' </summary>
    Public Function EliminaDaAnagrafiche(ByVal NomeTabella As String, ByVal Riga As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try

            ' The values of a row in the Deleted state can no longer be read, so such rows, and
            ' detached ones, return True without any work.
            If Riga.RowState = DataRowState.Deleted Or Riga.RowState = DataRowState.Detached Then
                Return True
            End If

            Dim Guid As String = Riga.Item("gguid")

            For Each XtraTabPage1 As XtraTabPage In Me.ContenitoreTAB.TabPages
                If XtraTabPage1.Controls.Count > 0 Then

                    If TypeOf XtraTabPage1.Controls(0) Is IPagina Then
                        Dim PaginaAttiva As IPagina = XtraTabPage1.Controls(0)

                        ' A CVista refreshes only when it lists the table, but every CWebView is
                        ' refreshed for each deletion.
                        If TypeOf PaginaAttiva Is CVista Then
                            Dim Vista As CVista = PaginaAttiva
                            If Vista.ElencoTabelle.Contains(NomeTabella) Then
                                Vista.Aggiorna(NomeTabella)
                            End If
                        End If

                        If TypeOf PaginaAttiva Is CWebView Then
                            CType(PaginaAttiva, CWebView).Aggiorna(NomeTabella)
                        End If

                        If TypeOf PaginaAttiva Is CAnagrafica Then
                            Dim PaginaAnagrafica As CAnagrafica = PaginaAttiva

                            Dim RigheAnagrafica = CType(PaginaAnagrafica.Tabella.Griglia.DataSource, DataTable).Select("gguid='" & Guid & "'")

                            If RigheAnagrafica.Count > 0 Then

                                'MODIFICA 26/08/2022
                                PaginaAnagrafica.Tabella.VistaGriglia.BeginDataUpdate()

                                ' Each removal has its own Try, so a row that cannot be removed
                                ' does not stop the others or skip EndDataUpdate.
                                For Each Rigaa As DataRow In RigheAnagrafica
                                    Try
                                        PaginaAnagrafica.Tabella.TabellaDati.Rows.Remove(Rigaa)
                                    Catch ex As Exception
                                    End Try
                                Next

                                PaginaAnagrafica.Tabella.VistaGriglia.EndDataUpdate()

                            End If

                            ' Here only map pages redraw their view; agenda and gallery views are
                            ' not refreshed by this overload.
                            If PaginaAnagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Mappa Then
                                PaginaAnagrafica.AggiornaMappa()
                            End If

                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E104"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Same flow as the DataRow overload, but it takes the table name and gguid from an IDettaglio
    ''' and does not check any row state. Exceptions become "E105".
    ''' </summary>
    Public Function EliminaDaAnagrafiche(ByVal Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try

            For Each XtraTabPage1 As XtraTabPage In Me.ContenitoreTAB.TabPages
                If XtraTabPage1.Controls.Count > 0 Then

                    If TypeOf XtraTabPage1.Controls(0) Is IPagina Then
                        Dim PaginaAttiva As IPagina = XtraTabPage1.Controls(0)

                        If TypeOf PaginaAttiva Is CVista Then
                            Dim Vista As CVista = PaginaAttiva
                            If Vista.ElencoTabelle.Contains(Dettaglio.NomeTabella) Then
                                Vista.Aggiorna(Dettaglio.NomeTabella)
                            End If
                        End If

                        If TypeOf PaginaAttiva Is CWebView Then
                            CType(PaginaAttiva, CWebView).Aggiorna(Dettaglio.NomeTabella)
                        End If

                        If TypeOf PaginaAttiva Is CAnagrafica Then
                            Dim PaginaAnagrafica As CAnagrafica = PaginaAttiva

                            ' Matching uses Dettaglio.GGUID in the same gguid filter expression as
                            ' above, across every open CAnagrafica page.
                            Dim RigheAnagrafica = CType(PaginaAnagrafica.Tabella.Griglia.DataSource, DataTable).Select("gguid='" & Dettaglio.GGUID & "'")

                            If RigheAnagrafica.Count > 0 Then

                                'MODIFICA 26/08/2022
                                PaginaAnagrafica.Tabella.VistaGriglia.BeginDataUpdate()

                                For Each Rigaa As DataRow In RigheAnagrafica
                                    Try
                                        PaginaAnagrafica.Tabella.TabellaDati.Rows.Remove(Rigaa)
                                    Catch ex As Exception
                                    End Try
                                Next

                                PaginaAnagrafica.Tabella.VistaGriglia.EndDataUpdate()

                            End If

                            If PaginaAnagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Mappa Then
                                PaginaAnagrafica.AggiornaMappa()
                            End If

                            ' Unlike the other overload, this one also refreshes agenda pages
                            ' after a removal.
                            If PaginaAnagrafica.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Agenda Then
                                PaginaAnagrafica.AggiornaAgenda()
                            End If

                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E105"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

End Class
