Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Net.Http
Imports DevExpress
Imports DevExpress.Utils
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTab
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Ionic.Zip
Imports NCalc
Imports System.IO
Imports Zenrerex.CPocketSell
Imports TXTextControl
Imports System.Threading
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraVerticalGrid
Imports System.Runtime.Remoting.Contexts
Imports System.Drawing
Imports DevExpress.XtraPivotGrid
Imports Zenrerex.CZenrerex
Imports FastColoredTextBoxNS
Imports System.Data.Common
Imports DevExpress.XtraLayout
Imports System.Runtime.InteropServices
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGauges.Core.Model
Imports BCrypt.Net
Imports MoonSharp.Interpreter
Imports MoonSharp.Interpreter.CoreLib

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ' Runs once the close is certain: FormClosing may still cancel it (a save prompt, a failed save).
    Private Sub FMain_Closing(sender As Object, e As System.EventArgs) Handles Me.FormClosed


        GiraIcona = False

        'FERMO IL TIMER SYNC
        If Not IsNothing(TRDSYNC) Then
            ' Only a live thread is interrupted. Interrupt raises ThreadInterruptedException in
            ' TRDSYNC only when that thread is blocked, or next blocks, in a wait, sleep or join,
            ' so it may keep running for a moment while this handler continues.
            If TRDSYNC.IsAlive Then
                TRDSYNC.Interrupt()
                ' The reference is cleared only on this branch, so a sync thread that had already
                ' finished keeps its reference in TRDSYNC.
                TRDSYNC = Nothing
            End If
        End If



#Region "EVENTO SU CHIUSURA PROGRAMMA"

        'VERIFICO SE ESISTE il vecchio SCRIPT************************************************
        If MMain.NT.Sistema.IndiceScript.ContainsKey("**" & MMain.NomeProgramma & "-" & 28) Then
            'ESEGUE IL VECCHIO SCRIPT
            If MMain.NT.Sistema.IndiceScript("**" & MMain.NomeProgramma & "-" & 28).Execute(MMain.FM, MMain.NT, MMain.DB, MMain.Errore) = False Then
                ' The legacy close script is looked up with "**", the program name and the suffix
                ' 28, and reports failure through its Boolean result. The message shown is read
                ' from the shared MMain.Errore, which Execute receives as its last argument.
                VisualizzaErrore(MMain.Errore.MessaggioErrore)
            End If
        End If

        'VERIFICO SE ESISTE LO SCRIPT LUA*******************************************************************
        If MMain.NT.Sistema.IndiceScriptLUA.ContainsKey("**" & MMain.NomeProgramma & "-" & 28) Then
            ' The LUA index maps the same key to a list of scripts, which run in list order. A
            ' failing script shows its error without breaking the loop, so the later scripts still
            ' run.
            For Each Script As CLUA.CScriptLUA In MMain.NT.Sistema.IndiceScriptLUA("**" & MMain.NomeProgramma & "-" & 28)
                'ESEGUE IL SCRIPT LUA
                If Not MMain.LUA.Esegui(Script, MMain.Errore, True) Then
                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                End If
            Next
        End If


#End Region

        'SINCRONIZZAZIONE QUANDO CHIUDO IL PROGRAMMA
        If MMain.NT.Sistema.SincronizzaSuApertura Then

            ' The SincronizzaSuApertura flag also controls this sync at close. It runs here on the
            ' form's thread, after the background sync thread has been interrupted above, and it
            ' is given NavButton2, TileNavPane1 and two False flags.
            If Not SincronizzaMAIN(MMain.Errore, NavButton2, TileNavPane1, False, False) Then
                VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Else
                ' The confirmation and title refresh still work because FormClosed is raised
                ' before the form is disposed.
                VisualizzaConferma(MMain.NT.TR("SYNCCOMPLETE"))
                AggiornaTitoloForm()
            End If

        End If

        'salvataggio parametri macro move
        If Not MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) Then
            ' A failed save is only reported. FormClosed cannot cancel, so the program exits
            ' anyway.
            VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If


        ' InformaChiusura is the final step, after the scripts, the sync and the settings save
        ' have all run.
        MMain.NT.InformaChiusura()

    End Sub


    ''' <summary>
    ''' OPENMENU
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NavButton6_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton6.ElementClick
        'ESEGUE SCRIPT DI BARRA*******************************************************************************
        'RILEVO LIARGHEZZA DEL BOTTONE CLICCATO********************************
        Dim pt As Point = TileNavPane2.PointToClient(Cursor.Position)
        Dim hittest As TileNavPaneHitInfo

        ' The clicked button is found from the current cursor position rather than from e. The
        ' position is converted to pane coordinates and hit-tested against TileNavPane2's layout,
        ' and a click that lands outside any button opens nothing.
        hittest = TileNavPane2.ViewInfo.CalcHitInfo(pt)
        If hittest.InButton = True Then

            ' These bounds are kept so that the popup can be placed under the clicked button at
            ' the end.
            Dim r As Rectangle = hittest.ButtonInfo.Bounds
            ' Called through MMain.FM here, whereas NavButton10 calls ResettaPopMenu directly. It
            ' runs before any item is added and before BottoniMenuPop is read below.
            MMain.FM.ResettaPopMenu()

            'SCRIPT CHE GLI ASSEGNO IO COME AZIONE SPECIALE NELLA SEZIONE SCRIPT
            Dim listazioneprogramma As New List(Of Object())
            For Each ElScript As Object() In MMain.NT.Sistema.ElencoScript
                ' Each ElScript is an Object array. Index 0 holds the owner key, compared with
                ' "**" plus the program name; index 1 holds the script type; index 2 holds the
                ' caption used for the menu item. And does not short-circuit, so both tests are
                ' evaluated.
                If ElScript(0) = "**" + MMain.NomeProgramma And ElScript(1) = CPocketSell.TipoScript.AzioneProgramma Then
                    listazioneprogramma.Add(ElScript)
                End If
            Next

            'SCRIPT LUA CHE GLI ASSEGNO IO
            Dim listaluazioneprogramma As New List(Of CLUA.CScriptLUA)
            For Each ElScriptLUA As CLUA.CScriptLUA In MMain.NT.Sistema.ElencoScriptLUA
                ' LUA scripts are matched more loosely: a script qualifies when its NomeTabella
                ' starts with "**" and its type is AzioneProgramma, with no program-name check.
                ' Mid is 1-based, so for "**ABC" Mid(x, 1, 2) gives "**".
                If Mid(ElScriptLUA.NomeTabella, 1, 2) = "**" And ElScriptLUA.TipoScript = CPocketSell.TipoScript.AzioneProgramma Then
                    listaluazioneprogramma.Add(ElScriptLUA)
                End If
            Next


            'scorro elenco Tool Esterni
            Dim ListaTool As New List(Of IToolE)
            ' The keys are copied into a new list and each tool is then read back by key. Only
            ' tools of type Program are kept.
            For Each TL As String In New List(Of String)(MMain.NT.Sistema.ListaToolEsterni.Keys)
                If MMain.NT.Sistema.ListaToolEsterni(TL).Type = IToolE.ToolType.Program Then
                    ListaTool.Add(MMain.NT.Sistema.ListaToolEsterni(TL))
                End If
            Next


            'se ce lo carica sul men
            If listazioneprogramma.Count > 0 Or listaluazioneprogramma.Count > 0 Or ListaTool.Count > 0 Then

                Dim ListaBottoniAzioniProgramma As New List(Of BarItem)
                Dim bt As BarItem

                For Each ElScript As Object() In listazioneprogramma
                    ' The array passed with each item pairs an action code with its source object,
                    ' here the script row. Every item gets the same PremoBottonePOP handler, so
                    ' this array is what distinguishes one item from another.
                    bt = AggiungiVocePopMenu(ElScript(2), New Object() {"SCRIPTAZIONEPROGRAMMA", ElScript}, My.Resources.script32, True)
                    AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                    ListaBottoniAzioniProgramma.Add(bt)
                Next

                For Each ElScript As CLUA.CScriptLUA In listaluazioneprogramma
                    ' LUA scripts use NomeScript as the caption and get their own action code and
                    ' icon.
                    bt = AggiungiVocePopMenu(ElScript.NomeScript, New Object() {"SCRIPTAZIONEPROGRAMMALUA", ElScript}, My.Resources.wizard32, True)
                    AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                    ListaBottoniAzioniProgramma.Add(bt)
                Next

                For Each TL As IToolE In ListaTool
                    ' Program-type external tools are added last, captioned with ToolName, and
                    ' their tag carries the tool object.
                    bt = AggiungiVocePopMenu(TL.ToolName, New Object() {"TOOLPROGRAMMA", TL}, My.Resources.technical_wrench32, True)
                    AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                    ListaBottoniAzioniProgramma.Add(bt)
                Next

            End If

            'FINE SCRIPT AZIONI********************************************************************************

            If BottoniMenuPop.Count > 0 Then

                ' The popup is shown only when BottoniMenuPop holds items. With no matching
                ' scripts or tools, the click does nothing.
                PM.AddItems(BottoniMenuPop.ToArray)

                'DETERMINO ORGINE MENU
                Dim p As Point = TileNavPane2.PointToScreen(New Point(r.X, r.Height))

                ' The origin is the button's left edge at a Y equal to its height, converted to
                ' screen coordinates. For example, a button at X=120 with Height=40 opens the menu
                ' at pane point (120, 40), which is its bottom edge when the button's top is at 0.
                PM.ShowPopup(p)

            End If
        End If


    End Sub

    ''' <summary>
    ''' Handles the nav buttons wired to it. The clicked button's Tag holds an Object array: element
    ''' 0 selects the action and element 1 is a key for that action.
    ''' </summary>
    Private Sub BottoneBarra(sender As Object, e As NavElementEventArgs)

        ' The sender must be a NavButton and its Tag an Object array, otherwise CType throws
        ' InvalidCastException.
        Dim Dati As Object() = CType(CType(sender, NavButton).Tag, Object())

        Select Case Dati(0)

            Case "NUOVODLL"

                Dim errore As New CZenrerex.CError
                ' NUOVODLL: Dati(1) selects an external section. Its Add gets a fresh error
                ' object, so the message shown comes from that object and not from MMain.Errore.
                If Not MMain.NT.Sistema.ListaSezioniEsterne(Dati(1)).Add(errore) Then
                    VisualizzaErrore(errore.Message)
                    Exit Sub
                End If

            Case "NUOVO"

                Dim m As CDati.CModulo
                For Each m In Moduli
                    ' NUOVO: the module matched is the first one that has a table, is not deleted
                    ' and has a GGUIDModulo equal to Dati(1). Exit Sub stops after that first
                    ' match, and if no module matches, nothing happens.
                    If Not IsNothing(m.TabellaDB) And Not m.Eliminato And m.GGUIDModulo = Dati(1) Then

                        AggiungiDettaglio(sender, "", m, Nothing, Nothing, MMain.Errore)

                        Exit Sub
                    End If
                Next


        End Select

    End Sub

    Private Sub NavButton10_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton10.ElementClick
        'RILEVO LIARGHEZZA DEL BOTTONE CLICCATO********************************
        Dim pt As Point = TileNavPane2.PointToClient(Cursor.Position)
        Dim hittest As TileNavPaneHitInfo

        hittest = TileNavPane2.ViewInfo.CalcHitInfo(pt)
        If hittest.InButton = True Then

            Dim r As Rectangle = hittest.ButtonInfo.Bounds
            ResettaPopMenu()

            'CONTROLLO SE SONO UN COMPORAMENTO FASULLO PER CHIEDERMI DI PAGARE****************************************
            Dim DisattivoUser As Boolean = False

            ' DisattivoUser is True only when payments are blocked and the user is not SuperU. It
            ' suppresses just the first plan item below.
            If MMain.BloccaPagamenti = True And MMain.NT.SuperU = False Then
                DisattivoUser = True
            End If

            'BLOCCO DEI COSI CHE INFASTIDISCONO**************************************
            If MMain.NT.Sistema.Cloud = False And (MMain.NT.Sistema.VersioneStandard = False Or MMain.NT.Sistema.VersionePRO = False) And DisattivoUser = False Then

                ' Because of the Or, this item appears unless both VersioneStandard and
                ' VersionePRO are True. For example, Standard True with PRO False still shows it.
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TR("MANAGEYOURPLAN"), New Object() {"PASSSAABASIC"}, My.Resources.database_up32, True)
                ' Bold Calibri 10 sets this item apart from the rest. It is applied only to the
                ' Normal appearance state.
                bt.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP

            End If

            '**************************************************************************************************
            If MMain.NT.Sistema.Amministratore = True And MMain.NT.Sistema.Cloud = True And MMain.BloccaNuoviDB = False Then

                ' Same caption as the item above but a different action code. The Cloud flag makes
                ' the two items mutually exclusive, and this one also requires an administrator
                ' and new databases not being blocked.
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TR("MANAGEYOURPLAN"), New Object() {"PASSAALCLOUD"}, My.Resources.cloud_up32, True)
                bt.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP

            End If

            'GESTIONE AIUTO **************************************************************************************
            If MMain.LinkManuale <> "" Then
                'SE È STATO DICHIARATO UN FILE DI DOCUMENTAZIONE
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TRI("HELP"), New Object() {"GUIDAPRINCIPALE"}, My.Resources.faq32, True)
                ' The caption comes from TRI rather than TR, unlike every other item in this menu.
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP
            End If

            'AIUTO SUL DB *****************************************************************************************
            If MMain.NT.Sistema.LinkGuida <> "" Then
                'SE È STATO DICHIARATO UN FILE DI MANUALE DATABASE
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TR("HELPDB"), New Object() {"GUIDADB"}, My.Resources.faq32, True)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP
            End If

            'IMPORTA-ESPORTA STRUTTURA **************************************************************************
            If MMain.NT.Sistema.OpzioniAdmin = True Or MMain.NT.SuperU = True Or MMain.NT.Sistema.Amministratore = True Then
                ' Package install and structure-and-data export are added together when any one of
                ' admin options, SuperU or administrator is set.
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TR("INSTALLPACK"), New Object() {"INSTALLAPACCHETTO"}, My.Resources.cube_add32, True)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                bt = AggiungiVocePopMenu(MMain.NT.TR("EXPORTDB"), New Object() {"ESPORTASTRUTTURAEDATI"}, My.Resources.storage_432, True)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP
            End If

            'VOCE AI*****************************************************************************************

            If MMain.DistributoreDOne = True And MMain.NT.SuperU = True Then


                ' The AI guide item needs both DistributoreDOne and SuperU.
                Dim bt2 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("GUIDEAI"), New Object() {"GUIDAAI"}, My.Resources.chatbot32, True)
                AddHandler bt2.ItemClick, AddressOf PremoBottonePOP

            End If

            'poporo supporto DEL PROGRAMMA*****************************************************************************************
            If MMain.LinkSupporto <> "" Then

                ' A support link adds two items, request and purchase, and bt2 is reused for the
                ' second one.
                Dim bt2 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("ASKFORASSISTANCE"), New Object() {"RICHIEDIASSISTENZA"}, My.Resources.help32b, True)
                AddHandler bt2.ItemClick, AddressOf PremoBottonePOP

                bt2 = AggiungiVocePopMenu(MMain.NT.TR("BUYASSISTANCE"), New Object() {"ACQUISTAASSISTENZA"}, My.Resources.call_center_agent32, True)
                AddHandler bt2.ItemClick, AddressOf PremoBottonePOP

            End If

            'Poporo ASSISTENZA REMOTA DEL PROGRAMMA**************************************************************************************
            If MMain.LinkSupportoOnLine <> "" Then

                Dim bt2 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("REMOTEASSISTANCE"), New Object() {"ASSISTENZAREMOTA"}, My.Resources.stick_man32, True)
                AddHandler bt2.ItemClick, AddressOf PremoBottonePOP

            End If

            '**************************************************************************************
            Dim bt3 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("CHANGEUSER"), New Object() {"CAMBIOUTENTE"}, My.Resources.anonymous_1_32, True)
            ' The change-user item is added on every click, regardless of flags or links.
            AddHandler bt3.ItemClick, AddressOf PremoBottonePOP

            '**************************************************************************************************
            If MMain.LinkCanaleYOUTUBE <> "" Then
                Dim bt4 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("VIDEOTUTORIALN4"), New Object() {"YOUTUBE"}, My.Resources.youtube32, True)
                AddHandler bt4.ItemClick, AddressOf PremoBottonePOP
            End If

            'VISUALIZZO ELENCO VIDEO HELP**********************************************************************************
            Dim listavideo As New List(Of Newtonsoft.Json.Linq.JObject)
            Dim listavideoLocali As New List(Of Newtonsoft.Json.Linq.JObject)
            ' These per-entry values are reset at the top of each pass, so nothing carries over
            ' from the previous entry.
            Dim linguavideo As String = ""
            Dim linkkodvideo As Integer = 0
            Dim saltavideo As Boolean = False

            ' Video holds JObject entries. Each one passes a language filter and a bit filter,
            ' then goes to online videos when link is 0 or absent, or to local guides for any
            ' other link value.
            If Not IsNothing(MMain.NT.Sistema.Video) Then

                For Each el As Newtonsoft.Json.Linq.JObject In MMain.NT.Sistema.Video

                    linguavideo = ""
                    linkkodvideo = 0

                    ' TryGetValue is used only as an existence test, and the value is then read
                    ' again through the indexer.
                    If el.TryGetValue("link", Nothing) Then
                        linkkodvideo = el("link")
                    End If

                    If el.TryGetValue("language", Nothing) Then
                        linguavideo = el("language").ToString
                    End If


                    'FILTRO SE NELLA LINGUA CORRENTE*******************************************************
                    saltavideo = True

                    ' saltavideo starts True, and True here means the entry is kept. An entry with
                    ' no language is always kept. Otherwise it is kept only if the current
                    ' language appears in it and "!" plus that language does not; with Lingua
                    ' "it", "it,en" is kept, while "en" and "!it" are dropped. InStr matches
                    ' substrings.
                    If linguavideo <> "" Then

                        If InStr(linguavideo, MMain.NT.Lingua) = 0 Then
                            saltavideo = False
                        Else

                            If InStr(linguavideo, "!" & MMain.NT.Lingua) > 0 Then
                                saltavideo = False
                            End If

                        End If
                    End If

                    'FILTRO DOVE VISUALIZZARE**********************************************
                    If saltavideo = True Then
                        ' Both system and device are converted to numbers and tested on bit 0. For
                        ' example, system 3 with device 1 passes, while system 2 fails.
                        If (CDbl(el("system")) And 1) <> 0 Then
                            If (CDbl(el("device")) And 1) <> 0 Then

                                ' An absent link stays at the reset value 0, so it is treated as
                                ' an online video.
                                If linkkodvideo = 0 Then
                                    listavideo.Add(el)
                                Else
                                    listavideoLocali.Add(el)
                                End If

                            End If
                        End If
                    End If


                Next

            End If

            If listavideo.Count > 0 Then

                Dim listavideotuorial As New List(Of BarItem)
                For Each el As Newtonsoft.Json.Linq.JObject In listavideo

                    ' The GUIDA action carries a URL built from the entry's key and the lowercased
                    ' SiglaProgramma. Submenu entries pass False as the last argument, whereas
                    ' top-level entries pass True.
                    Dim bt As BarItem = AggiungiVocePopMenu(el("description"), New Object() {"GUIDA", "https://videos.example/video-player/?code=" & el("key").ToString & "&system=" & LCase(MMain.SiglaProgramma)}, My.Resources.videot32, False)
                    AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                    listavideotuorial.Add(bt)

                Next

                ' The collected items are grouped under a single submenu caption, which is added
                ' only when at least one video passed the filters.
                AggiungiMenuPopMenu(MMain.NT.TR("VIDEOONLINE"), My.Resources.videot32, listavideotuorial, True)

            End If


            If listavideoLocali.Count > 0 Then

                Dim listavideoDone As New List(Of BarItem)
                For Each el As Newtonsoft.Json.Linq.JObject In listavideoLocali

                    ' Local guides use the same GUIDA action but a different base address and
                    ' icon.
                    Dim bt As BarItem = AggiungiVocePopMenu(el("description"), New Object() {"GUIDA", "https://guides.example/r/" & el("key").ToString & "&system=" & LCase(MMain.SiglaProgramma)}, My.Resources.book32, False)
                    AddHandler bt.ItemClick, AddressOf PremoBottonePOP
                    listavideoDone.Add(bt)

                Next

                AggiungiMenuPopMenu(MMain.NT.TR("GUIDES"), My.Resources.book_help32, listavideoDone, True)

            End If



            'RINNOVA ABBONAMENTO **************************************************************************************
            If MMain.NT.Sistema.Cloud = False And MMain.NT.Sistema.Amministratore = True And MMain.NT.Sistema.VersionePRO = False And MMain.NT.Sistema.VersioneStandard = False Then

                ' Non-cloud administrators get this item only when neither Standard nor PRO is
                ' set. That is stricter than the first plan item, which needs only one of the two
                ' to be missing.
                Dim bt As BarItem = AggiungiVocePopMenu(MMain.NT.TR("SPACEUTILES"), New Object() {"SPAZIOGRATIS"}, My.Resources.database_zoom32, True)
                bt.ItemAppearance.Normal.Font = New Font("Calibri", 10, FontStyle.Bold)
                AddHandler bt.ItemClick, AddressOf PremoBottonePOP

            End If

            'INFO PROGRAMMA *************************************************************************************************
            Dim bt5 As BarItem = AggiungiVocePopMenu(MMain.NT.TR("INFOPROG"), New Object() {"INFOPROGRAMMA"}, My.Resources.razzo32, True)
            ' The program-info item is unconditional and is the last item added.
            AddHandler bt5.ItemClick, AddressOf PremoBottonePOP

            ' Unlike NavButton6, there is no count check here, since the change-user and info
            ' items are added on every click.
            PM.AddItems(BottoniMenuPop.ToArray)

            'DETERMINO ORGINE MENU
            Dim p As Point = TileNavPane2.PointToScreen(New Point(r.X, r.Height))
            PM.ShowPopup(p)

        End If
    End Sub

    ''' <summary>
    ''' Runs before FMain_Closing and is the only place where the exit can be cancelled, by setting
    ''' e.Cancel. The body sits in a Try with an empty Catch, so an exception skips every remaining
    ''' step and the close goes ahead.
    ''' </summary>
    Private Sub FMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try

            If Not SalvaPagineSpeciali(MMain.Errore) Then
                ' Special pages are saved first, and a failure cancels the exit. With code E000
                ' the exit is cancelled without showing a message.
                If MMain.Errore.CodiceErrore <> "E000" Then
                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                End If
                e.Cancel = True
                Exit Sub
            End If

            ' Each tab's content is read as Controls(0). Dashboards are saved under the current
            ' user name with True, and web views have their inner CBoxWebView1 disposed.
            For Each P As XtraTabPage In ContenitoreTAB.TabPages
                'SALVO SE DASHBOARD************************************************************************************
                If TypeOf P.Controls(0) Is CDashBoard Then
                    CType(P.Controls(0), CDashBoard).SalvaDashBoard(MMain.NT.Sistema.NomeUtente, True)
                End If
                If TypeOf P.Controls(0) Is CWebView Then
                    CType(P.Controls(0), CWebView).CBoxWebView1.Dispose()
                End If
            Next

            'CONTROLLO EVENTUALE CHIUSURE FINESTRE********************************************************
            Dim mostramessaggio As Boolean = False

            If Not IsNothing(MenuAperti) Then
                For Each el As Navigation.AccordionControlElement In MenuAperti.Elements
                    ' This first pass only checks whether any open detail, read by casting Tag to
                    ' IDettaglio, has pending changes (MODATT). The first match ends the scan.
                    If CType(el.Tag, IDettaglio).MODATT = True Then
                        mostramessaggio = True
                        Exit For
                    End If
                Next
            End If

            If mostramessaggio Then

                'CHIEDO CON EVENTUALE MESSAGGIO DI SALVARE
                Dim Risposta As FMessaggio.TipoMessaggio
                ' Annulla cancels the exit. Si saves and closes every modified detail. Any other
                ' answer continues closing without saving.
                Risposta = MMain.NT.CBOX(MMain.NT.TR(CMes.M_EXITSALVADATI), FMessaggio.TipoPulsanti.SINOAnnulla, FMessaggio.TipoIcona.Domanda, "OK")

                If Risposta = FMessaggio.TipoMessaggio.Annulla Then
                    e.Cancel = True
                    Exit Sub
                End If

                If Risposta = FMessaggio.TipoMessaggio.Si Then

                    'ESEGUO IL SALVATAGGIO E CHIUSURA DI TUTTI I DETTAGLI APERTI
                    Dim Ripeti As Boolean = True
                    ' After each successful close, the For Each is abandoned and the scan restarts
                    ' from the first element, so enumeration never continues after a close that
                    ' alters MenuAperti.Elements. With modified details A, B and C, three passes
                    ' close one each and a fourth pass finds none and ends.
                    While Ripeti

                        Ripeti = False
                        If Not IsNothing(MenuAperti) Then
                            For Each el As Navigation.AccordionControlElement In MenuAperti.Elements
                                'TENTO DI CHIUDERLO************************************************************************
                                Dim Det As IDettaglio = el.Tag
                                If Det.MODATT = True Then
                                    'SALVO
                                    If Not Det.Salva(MMain.Errore) Then
                                        ' A failed save or close cancels the whole exit, but
                                        ' details handled earlier in the loop stay saved and
                                        ' closed.
                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        e.Cancel = True
                                        Exit Sub
                                    End If

                                    'TENTO DI CHIUDERE IL FORM
                                    If Det.ChiudiDettaglio(MMain.Errore) Then
                                        Ripeti = True
                                        Exit For
                                    Else
                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        e.Cancel = True
                                        Exit Sub
                                    End If

                                End If

                            Next
                        End If
                    End While

                End If

            End If

            'IMPOSTO IL TIMER PER NON DARE GLI INPUT
            If Not IsNothing(Orologio) Then
                Orologio.Change(-1, -1)
            End If

            'salvo settaggi chiusura
            If Not MMain.NT.Sistema.SalvaSettaggiSO(MMain.Errore) Then
                ' A failed settings save is reported but, unlike the save failures above, does not
                ' cancel the exit.
                VisualizzaErrore(MMain.Errore.MessaggioErrore)
            End If

            'CHIUDO SCHEDA STAMPA
            If Not IsNothing(PaginaOpzioni) Then

                'SVUOTO I DOCUMENTI APERTI IN PAGINA OPZIONI
                If PaginaOpzioni.CElencoStampe1.ContenitoreTAB.TabPages.Count > 0 Then
                    ' Only the print tabs hosted inside the options page are removed here.
                    PaginaOpzioni.CElencoStampe1.ContenitoreTAB.TabPages.Clear()
                End If

            End If

            'SE AVEVO RICHIESTO DI ESEGUIRE IL BACKUP PRIMA DI USCIRE*******************************************
            If MMain.NT.Sistema.CartellaBackup <> "" And MMain.NT.Sistema.TipoBackup = 1 And MMain.NT.Sistema.TipoDB = CDati.TipoDataBase.Access Then

                Try

                    ' The backup runs only when a folder is set, TipoBackup is 1 and the database
                    ' is Access. The 500 ms sleep blocks the UI thread after the warning is
                    ' raised.
                    VisualizzaWarning(MMain.NT.TR("EXECUTEBACKUP"))
                    System.Threading.Thread.Sleep(500)

                    Timer1.Stop()

                    'cancella file precedente
                    If File.Exists(MMain.NT.Sistema.CartellaBackup & "\bk_" & MMain.NT.Sistema.NomeSistema & ".zip") Then
                        ' Any earlier archive named bk_ plus NomeSistema is deleted first, so one
                        ' archive per system name is kept in the folder.
                        File.Delete(MMain.NT.Sistema.CartellaBackup & "\bk_" & MMain.NT.Sistema.NomeSistema & ".zip")
                    End If

                    'salvataggio in zip
                    Using zip As New Ionic.Zip.ZipFile

                        ' The second argument is the folder inside the archive, and "" puts the
                        ' database file at its root.
                        zip.AddFile(MMain.NT.Sistema.PercorsoDataBase, "")
                        zip.Save(MMain.NT.Sistema.CartellaBackup & "\bk_" & MMain.NT.Sistema.NomeSistema & ".zip")

                    End Using

                    VisualizzaConferma(MMain.NT.TR("CONFIRMBACKUP"))
                    Timer1.Stop()
                    System.Threading.Thread.Sleep(1000)

                Catch ex As Exception

                    ' Backup errors are shown but never cancel the exit. By this point any earlier
                    ' archive has already been deleted.
                    VisualizzaErrore(ex.Message)

                End Try

            End If

            'MANDO EVENTUALI ERRORI OCCORSI AL GRUPPO CLOUD*************************************************************
            If MMain.NT.ElencoMessaggiErrori.Count > 0 Then
                ' InviaErrori runs only when error messages were collected during the session.
                InviaErrori()
            End If


            'salvataggio DATI COSE VARIE
            MMain.NT.Sistema.SalvaSettaggi(MMain.Errore)

            ' The result of SalvaSettaggi above is not checked. The connection is closed, disposed
            ' and set to Nothing only when it is Open, so in any other state it keeps its
            ' reference.
            If MMain.NT.Sistema.CN.State = ConnectionState.Open Then
                MMain.NT.Sistema.CN.Close()
                MMain.NT.Sistema.CN.Dispose()
                MMain.NT.Sistema.CN = Nothing
            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Sub RinnovaAbbonamentoCloud()

        Try
            ' Starts the cloud upgrade with an empty argument. Any exception is shown to the user
            ' instead of reaching the caller.
            UpgradeCloud("")
        Catch ex As Exception
            VisualizzaErrore(ex.Message)
        End Try

    End Sub


End Class
