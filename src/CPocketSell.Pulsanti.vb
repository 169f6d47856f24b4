' Builds the popup menus and runs the actions behind the buttons of a detail view. The menus cover
' closing with an optional save prompt, external tools, VB and Lua scripts, comments, value
' modifiers and guide entries. Every menu follows the same sequence on the shared popup of
' MMain.FM: reset it, add items whose tag is an array starting with the detail and a command
' string, hook each item to PremoBottonePOPDettaglio (which carries out the command on click),
' then load BottoniMenuPop into PM and show it. Items created with a last argument of False are
' gathered in a local list and attached as one submenu through AggiungiMenuPopMenu.
' PulsanteAzioniPulsante instead runs configured JSON actions at once, in array order.
Imports System.IO
Imports DevExpress.Utils.Svg.CommonSvgImages
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.ComponentModel
Imports DevExpress.DataAccess
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports System.Windows.Forms.VisualStyles
Imports TXTextControl
Imports DevExpress.XtraMap
Imports DevExpress.XtraRichEdit.Commands
Imports MoonSharp.Interpreter
Imports DevExpress.XtraReports.UI
Imports MoonSharp.Interpreter.Debugging
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils.Menu

Imports DevExpress.Office.History
Imports DevExpress.Charts.Model
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraScheduler
Imports System.Net.Http
Imports Zenrerex.My
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CPocketSell



    '
    ' Comandi specifici dei dettagli che possono essere attivati da più punti ( es. Stampa con menu )
    '


    Public Sub PulsanteChiudiDettaglio(Dettaglio As IDettaglio, Bottone As Control)


        ' A save prompt is offered only when the detail is editable, saving is enabled and there
        ' are pending changes in the main record or in the additional tables. In every other case
        ' the detail is closed straight away.
        If Dettaglio.MODATTUTA() And Dettaglio.Editabile And Dettaglio.AbilitaSalva AndAlso (Dettaglio.MODATT Or Dettaglio.MODATTTabelleAggiuntive()) Then

            MMain.FM.ResettaPopMenu()


            MMain.FM.AggiungiTestoPopMenu(TR("SAVE?"), Resources.diskette32, True)
            ' The YES and NO items carry the commands SALVAECHIUDI and CHIUDI in the second tag
            ' slot, next to the detail in the first.
            AddHandler MMain.FM.AggiungiVocePopMenu(TR("YES"), New Object() {Dettaglio, "SALVAECHIUDI"}, Resources.checkmark32, True).ItemClick, AddressOf PremoBottonePOPDettaglio
            AddHandler MMain.FM.AggiungiVocePopMenu(TR("NO"), New Object() {Dettaglio, "CHIUDI"}, Resources.close32, True).ItemClick, AddressOf PremoBottonePOPDettaglio

            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)

            ' Anchors the popup 5 pixels below the lower-left corner of the button, converted to
            ' screen coordinates.
            Dim P As Point = Bottone.PointToScreen(New Point(0, Bottone.Height + 5))
            MMain.FM.PM.ShowPopup(P)

        Else

            ' On failure ChiudiDettaglio fills MMain.Errore, whose message is then shown on the
            ' main form.
            If Dettaglio.ChiudiDettaglio(MMain.Errore) = False Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            End If

        End If

    End Sub


    '
    ' TOOLS tabelle
    '

    Public Sub PulsanteToolsTabella(Tabella As CTabella)


        MMain.FM.ResettaPopMenu()
        '
        ' Compilo un elenco per poi vedere se ho qualche cosa da visualizzare
        '

        Dim ElencoTools As New List(Of Object())

        ' Iterates over a copy of the key list and keeps only the row tools bound to this table's
        ' name.
        For Each T In New List(Of String)(MMain.NT.Sistema.ListaToolEsterni.Keys)

            If MMain.NT.Sistema.ListaToolEsterni(T).Type = IToolE.ToolType.TableRow And MMain.NT.Sistema.ListaToolEsterni(T).TableName = Tabella.NomeTabella Then
                ' Each entry pairs the display name with the tool object, so the click handler
                ' receives both through the item tag.
                ElencoTools.Add(New Object() {MMain.NT.Sistema.ListaToolEsterni(T).ToolName, MMain.NT.Sistema.ListaToolEsterni(T)})
            End If
        Next

        ' With no matching tools no submenu is added, and since the menu was just reset, nothing
        ' is shown below.
        If ElencoTools.Count > 0 Then

            Dim VoceMenu As DevExpress.XtraBars.BarItem
            Dim LVM As New List(Of DevExpress.XtraBars.BarItem)

            '
            ' Tools ( solo se ho qualche cosa da far vedere )
            '

            For Each Tool In ElencoTools

                ' Tag layout is detail, TOOLTABELLA, the name/tool pair and the table.
                VoceMenu = MMain.FM.AggiungiVocePopMenu(CStr(Tool(0)), New Object() {Tabella.Dettaglio, "TOOLTABELLA", Tool, Tabella}, Resources.technical_wrench24, False)
                AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio

                LVM.Add(VoceMenu)

            Next

            MMain.FM.AggiungiMenuPopMenu(TR("TOOLS"), Resources.technical_wrench24, LVM, True)

        End If

        If MMain.FM.BottoniMenuPop.Count > 0 Then

            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
            ' Tool and script menus open at the current mouse position rather than under a button.
            MMain.FM.PM.ShowPopup(Control.MousePosition)

        End If


    End Sub

    '
    ' SCRIPT TABELLE (Vb e Lua)
    '

    Public Sub PulsanteScriptTabella(Tabella As CTabella)


        MMain.FM.ResettaPopMenu()
        '
        ' Compilo un elenco per poi vedere se ho qualche cosa da visualizzare
        '

        Dim ElencoScript As New List(Of Object())

        ' VB script entries are object arrays: slot 0 is the table name, slot 1 the script type
        ' and slot 2 the label used for the menu item.
        For Each Script In MMain.NT.Sistema.ElencoScript
            If Script(0) = Tabella.NomeTabella And Script(1) = TipoScript.AzioneRigaTabella Then
                ElencoScript.Add(Script)
            End If
        Next

        Dim ElencoScriptLua As New List(Of CLUA.CScriptLUA)

        ' Lua scripts are matched on the same two criteria, but through typed properties.
        For Each Script In MMain.NT.Sistema.ElencoScriptLUA
            If Script.NomeTabella = Tabella.NomeTabella And Script.TipoScript = TipoScript.AzioneRigaTabella Then
                ElencoScriptLua.Add(Script)
            End If
        Next

        If ElencoScript.Count > 0 Or ElencoScriptLua.Count > 0 Then

            Dim VoceMenu As DevExpress.XtraBars.BarItem
            Dim LVM As New List(Of DevExpress.XtraBars.BarItem)

            For Each Script In ElencoScript
                VoceMenu = MMain.FM.AggiungiVocePopMenu(Script(2), New Object() {Tabella.Dettaglio, "SCRIPTTABELLA", Script, Tabella}, Resources.script32, False)
                AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
                LVM.Add(VoceMenu)
            Next

            For Each Script In ElencoScriptLua
                ' VB and Lua entries share one FUNCTIONS submenu, VB first. The distinct commands
                ' SCRIPTTABELLA and SCRIPTTABELLALUA let the handler tell the two engines apart.
                VoceMenu = MMain.FM.AggiungiVocePopMenu(Script.NomeScript, New Object() {Tabella.Dettaglio, "SCRIPTTABELLALUA", Script, Tabella}, Resources.script32, False)
                AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
                LVM.Add(VoceMenu)
            Next

            MMain.FM.AggiungiMenuPopMenu(TR("FUNCTIONS"), Resources.wizard32, LVM, True)

        End If


        If MMain.FM.BottoniMenuPop.Count > 0 Then

            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
            MMain.FM.PM.ShowPopup(Control.MousePosition)

        End If


    End Sub

    '
    ' COMMENTI sui passaggi di tabella
    '

    Public Sub PulsanteCommentiTabella(Tabella As CTabella)

        ' Zero comments gives an error message, one opens the comment dialog directly, and two or
        ' more are listed in a popup for the user to pick.
        If Tabella.Commenti.Count = 0 Then

            MMain.FM.VisualizzaErrore(TR("NOCOMMENTAVAIBLE"))

        Else

            If Tabella.Commenti.Count = 1 Then
                '
                ' Apro l'unico commento in forma estesa
                '

                Dim FSC As New FSceltaCommenti With {.Tabella = Tabella, .Commento = Tabella.Commenti(0)}

                ' The dialog is modal, so Dispose runs only after the user closes it.
                FSC.ShowDialog()
                FSC.Dispose()

            Else
                '
                ' Mostro a popup l'elenco dei commenti
                '
                MMain.FM.ResettaPopMenu()

                For Each Commento As JObject In Tabella.Commenti

                    Dim VoceMenu As DevExpress.XtraBars.BarItem

                    ' Each comment is a JObject whose DESC value labels the item; the whole object
                    ' travels in the tag under the COMMENTI command.
                    VoceMenu = MMain.FM.AggiungiVocePopMenu(Commento.Item("DESC").ToString, {Tabella.Dettaglio, "COMMENTI", Commento, Tabella}, Resources.chat32, True)
                    AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio

                Next

                If MMain.FM.BottoniMenuPop.Count > 0 Then
                    MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
                    MMain.FM.PM.ShowPopup(Control.MousePosition)
                End If

            End If
        End If

    End Sub

    '
    ' MODIFICATORI 
    '

    Public Sub PulsanteModificatoriTabella(Tabella As CTabella)

        MMain.FM.ResettaPopMenu()

        ' a ogni modificatore ho associate le sotto voci

        For Each Modificatore As JObject In Tabella.ModificatoriValori

            Dim VoceMenu As DevExpress.XtraBars.BarItem
            Dim LVM As New List(Of DevExpress.XtraBars.BarItem)

            ' Each modifier gets its own submenu, titled with its DESC, holding four commands:
            ' percentage increase, percentage decrease, reset value and reset modifiers. All four
            ' carry the same modifier object, so the handler knows which one to act on.
            VoceMenu = MMain.FM.AggiungiVocePopMenu(TR("INCREASESPERCENTAGE"), {Tabella.Dettaglio, "MOD_AUMENTAPER", Modificatore, Tabella}, Resources.discount32b, False)
            AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            LVM.Add(VoceMenu)

            VoceMenu = MMain.FM.AggiungiVocePopMenu(TR("DECREASESPERCENTAGE"), {Tabella.Dettaglio, "MOD_DIMINUISCIPER", Modificatore, Tabella}, Resources.discount32, False)
            AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            LVM.Add(VoceMenu)

            VoceMenu = MMain.FM.AggiungiVocePopMenu(TR("RESETVALUE"), {Tabella.Dettaglio, "MOD_AZZERA", Modificatore, Tabella}, Resources.zero32, False)
            AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            LVM.Add(VoceMenu)

            VoceMenu = MMain.FM.AggiungiVocePopMenu(TR("RESETMODIFIERS"), {Tabella.Dettaglio, "MOD_RESET", Modificatore, Tabella}, Resources.power_button32, False)
            AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            LVM.Add(VoceMenu)

            MMain.FM.AggiungiMenuPopMenu(Modificatore.Item("DESC").ToString, Resources.the_sum_of32, LVM, True)

        Next


        ' With no modifiers the menu stays empty and no popup appears.
        If MMain.FM.BottoniMenuPop.Count > 0 Then
            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
            MMain.FM.PM.ShowPopup(Control.MousePosition)
        End If

    End Sub

    ''' <summary>
    ''' Runs a button's configured actions in order; each is a JObject with an integer type and a
    ''' string param, and unknown types are ignored. Exit Sub in several branches abandons all
    ''' remaining actions, while Continue For and the local Try in type 3 only move on to the next
    ''' action.
    ''' </summary>
    Public Sub PulsanteAzioniPulsante(Dettaglio As IDettaglio, Azioni As JArray)

        Try

            For Each Azione As JObject In Azioni

                Select Case CInt(Azione.Item("type"))

                    Case 8 ' Selezione pad
                        Dim Pad As String = Azione.Item("param").ToString
                        ' An empty pad label stops the whole action sequence.
                        If Pad = "" Then Exit Sub
                        ' Only the first menu entry whose module label matches is selected.
                        For Each V As FMain.CVoceMenu In MMain.FM.VociMenu
                            If V.Modulo.EtichettaModulo = Pad Then
                                MMain.FM.SelezioneVoceMenu(V)
                                Exit For
                            End If
                        Next
                    Case 1 ' link esterno
                        Dim Collegamento As String = Azione.Item("param").ToString
                        If Not IsNothing(Dettaglio) Then
                            ' With a detail present, InserisciValoriCampi is run on the link text
                            ' first. If that fails, the error is shown and this link is skipped.
                            If Not MMain.CE.InserisciValoriCampi(Dettaglio, Nothing, Nothing, Collegamento, CEspressioni.TipoFunzione.Nessuna, MMain.Errore, False, False) Then
                                Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Continue For
                            End If
                        End If
                        ' The link is escaped as a URI and handed to Process.Start.
                        Process.Start(Uri.EscapeUriString(Collegamento))
                    Case 2 ' Script
                        Dim ID As String = Azione.Item("param").ToString
                        For Each Script In MMain.NT.Sistema.ElencoScriptLUA
                            ' Scripts are matched by GGUID, and the loop does not stop at a match,
                            ' so every script with that ID runs.
                            If Script.GGUID = ID Then
                                If Not IsNothing(Dettaglio) Then
                                    ' The detail is placed in the script's dataview global before
                                    ' running, so the script works on the current detail.
                                    CType(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
                                    ' A failed script shows its error and stops the remaining
                                    ' actions.
                                    If MMain.LUA.Esegui(Script, MMain.Errore, False) = False Then
                                        Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        Exit Sub
                                    End If
                                Else
                                    If MMain.LUA.Esegui(Script, MMain.Errore, False) = False Then
                                        MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Case 3 ' Variazione diretta valore
                        Try
                            Dim P As String = Azione.Item("param").ToString
                            ' The param has the form field=value: for 'QTA=5' the field name is
                            ' NPAR of 'QTA', trimmed, and the value is '5'. Without '=' all
                            ' remaining actions are dropped, and text after a second '=' is not
                            ' used.
                            If InStr(P, "=") = 0 Then Exit Sub
                            Dim XP() = Split(P, "=")
                            Dim Campo As String = Trim(MMain.NT.NPAR(XP(0)))
                            If Dettaglio.ElencoCampi.ContainsKey(Campo) Then
                                MMain.CE.InserisciValoriCampi(Dettaglio, Nothing, Nothing, XP(1), CEspressioni.TipoFunzione.Nessuna, MMain.Errore, False, False)
                                ' The value is written to the field and confirmed, then either
                                ' pushed to its control or, for a field without a control,
                                ' notified through CambioValoreCampo.
                                Dettaglio.ElencoCampi(Campo)(False) = XP(1)
                                MMain.NT.CampoConfermato(Dettaglio, Dettaglio.ElencoCampi(Campo), False)
                                If Not IsNothing(Dettaglio.ElencoCampi(Campo).Controllo) Then
                                    Dettaglio.ElencoCampi(Campo).Controllo(False) = XP(1)
                                Else
                                    Dettaglio.CambioValoreCampo(Dettaglio.ElencoCampi(Campo))
                                End If
                            End If
                        Catch ex As Exception
                            ' Errors here are reported on the detail, and the loop carries on with
                            ' the next action.
                            Dettaglio.VisualizzaErrore(ex.Message)
                        End Try
                    Case 4 ' Calcolo espressione
                        Dim P As String = Azione.Item("param").ToString
                        If InStr(P, "=") = 0 Then Exit Sub
                        Dim XP() = Split(P, "=")
                        Dim Campo As String = Trim(MMain.NT.NPAR(XP(0)))
                        Dim Espressione As String = XP(1)
                        If Dettaglio.ElencoCampi.ContainsKey(Campo) Then
                            ' Errors from resolving or substituting the expression are shown, but
                            ' they do not stop the assignment that follows.
                            If Not MMain.CE.RisolviEspressione(Dettaglio, Nothing, Nothing, Espressione, MMain.Errore) Then
                                Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            End If
                            If Not MMain.CE.InserisciValoriCampi(Dettaglio, Nothing, Nothing, Espressione, CEspressioni.TipoFunzione.Nessuna, MMain.Errore, False, True) Then
                                Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            End If
                            Dim Risultato As Object = Nothing

                            ' Only text containing +, -, *, / or ^ is evaluated by NCalc, so
                            ' '3*2.5' yields 7.5. Plain text such as 'ABC' is stored as it is.
                            If Espressione.Contains("+") = True Or Espressione.Contains("-") = True Or Espressione.Contains("*") = True Or Espressione.Contains("/") = True Or Espressione.Contains("^") = True Then
                                Dim NCE As New NCalc.Expression(Espressione)
                                ' NoCache makes NCalc parse each expression afresh instead of
                                ' reusing a cached parse.
                                NCE.Options = NCalc.EvaluateOptions.NoCache
                                Risultato = NCE.Evaluate
                            Else
                                Risultato = Espressione
                            End If

                            If Dettaglio.ElencoCampi.ContainsKey(Campo) Then

                                Dettaglio.ElencoCampi(Campo)(False) = Risultato
                                If Not IsNothing(Dettaglio.ElencoCampi(Campo).Controllo) Then
                                    ' For fields with a control, numeric results are normalised: a
                                    ' comma decimal separator becomes a dot and Val converts it,
                                    ' so '7,5' becomes the Double 7.5.
                                    If IsNumeric(Risultato) Then
                                        Risultato = Val(Replace(CStr(Risultato), ",", "."))
                                    End If
                                    Dettaglio.ElencoCampi(Campo)(False) = Risultato
                                    Dettaglio.ElencoCampi(Campo).Controllo(True) = Risultato
                                End If

                                ' The change notification runs whether or not the field has a
                                ' control.
                                Dettaglio.CambioValoreCampo(Dettaglio.ElencoCampi(Campo))

                            End If
                        End If

                    Case 5 ' Apri tabella
                        ' Without a detail, the table named in param opens as a new mobile detail
                        ' in the main form. With one, it opens in a modal window hosting a
                        ' CDettaglioMobile that fills the window and carries the table's
                        ' new-record label; the window is disposed after closing.
                        If IsNothing(Dettaglio) Then
                            Dim AM As IDettaglio = MMain.FM.AggiungiDettaglioMobile(Azione.Item("param").ToString, "", MMain.Errore)
                            If IsNothing(AM) Then Exit Sub
                            MMain.FM.AggiungiDettaglioMobile(CType(AM, CDettaglioMobile), MMain.Errore, False)
                        Else
                            Dim TabellaDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, Azione.Item("param").ToString)
                            Dim [DO] As New CDettaglioMobile
                            Dim FO As New FDettaglioA(TabellaDB.NomeTabella)
                            FO.Controls.Add([DO])
                            [DO].Aggancio = DockStyle.Fill
                            [DO].FORMD = FO
                            [DO].TabellaDB = TabellaDB
                            [DO].Etichetta = TabellaDB.EtichettaNuovo
                            FO.ShowDialog()
                            FO.Dispose()
                        End If
                    Case 0
                End Select

            Next

        Catch ex As Exception
            ' Any exception escaping the branches is shown on the main form and ends the sequence.
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Overload for button fields: runs the array stored under 'actions' in the field parameters,
    ''' and does nothing if the key is absent.
    ''' </summary>
    Public Sub PulsanteAzioniPulsante(Dettaglio As IDettaglio, Campo As CDati.CCampoControllo)


        Try

            If Campo.Parametri.ContainsKey("actions") Then
                PulsanteAzioniPulsante(Dettaglio, Campo.Parametri("actions"))
            End If

        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try


    End Sub


    '
    ' Tasto GUIDA 
    '

    Public Sub PulsanteGuidaDettaglio(Dettaglio As IDettaglio, Bottone As Control, ListaGuida As List(Of JObject))


        '
        ' Compilo il menu con le voci che possono andare
        '

        MMain.FM.ResettaPopMenu()

        For Each Voce In ListaGuida

            ' Only File and Collegamento guide entries become items. Both use the GUIDA command
            ' with the entry key and differ only in icon; entries of other types are left out.
            If CInt(Voce.Item("type")) = CGuide.GuideType.File Then
                Dim VoceMenu As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(CStr(Voce.Item("description")), {Dettaglio, "GUIDA", CStr(Voce.Item("key"))}, Resources.book32, True)
                AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            End If

            If CInt(Voce.Item("type")) = CGuide.GuideType.Collegamento Then
                Dim VoceMenu As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(CStr(Voce.Item("description")), {Dettaglio, "GUIDA", CStr(Voce.Item("key"))}, Resources.videot32, True)
                AddHandler VoceMenu.ItemClick, AddressOf PremoBottonePOPDettaglio
            End If
        Next

        ' If no entry qualifies, no popup is shown.
        If MMain.FM.BottoniMenuPop.Count > 0 Then

            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)

            ' Faccio vedere il menu
            Dim P As Point = Bottone.PointToScreen(New Point(0, Bottone.Height + 5))
            MMain.FM.PM.ShowPopup(P)

        End If

    End Sub


End Class
