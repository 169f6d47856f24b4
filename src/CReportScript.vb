' Hosts a scripted report made of a vertical filter grid and a result grid, whose behaviour comes
' from up to three Lua scripts run through MoonSharp. Assigning Settaggi unpacks the filter,
' processing and per-row scripts, along with named actions, from an encoded BODY entry. Aggiorna
' then builds a script object for each non-empty source, exposes the two grids to each one as the
' globals filtertable and reporttable, and runs only the filter script. Process runs the
' processing script, the grid's RowCellStyle event runs the row script, and the popup menu from
' PremutoBottoneAzioni runs action scripts, exports or prints. Settaggi must therefore be assigned
' before Aggiorna, and Aggiorna must run before Process.
Imports MoonSharp.Interpreter

Friend Class CReportScript
    Inherits UserControl
    Implements IReport

    ''' <summary>
    ''' PremutoBottoneAzioni anchors the popup under this list's SimpleButton1, so it must be
    ''' assigned before that menu is shown.
    ''' </summary>
    Dim _ElencoReport As CElencoReport = Nothing

    Public EditorReport As FReportScript = Nothing
    ''' <summary>
    ''' Prefix used to look up the "-header" and "-footer" entries in NT.Sistema.ParametriLUA when
    ''' printing.
    ''' </summary>
    Public GGUIDReport As String = ""

    Public Property ReportBase As CReportBase = Nothing


    Dim _Settaggi As Newtonsoft.Json.Linq.JObject = Nothing

    ''' <summary>
    ''' Raw script sources filled by Settaggi; an empty string means that stage has no script.
    ''' </summary>
    Dim _ScriptFiltri As String = ""
    Dim _ScriptElabora As String = ""
    Dim _ScriptRiga As String = ""

    ''' <summary>
    ''' Script objects rebuilt by Aggiorna; while one is Nothing, the stage that uses it is skipped.
    ''' </summary>
    Dim ScriptFiltro As CLUA.CScriptLUA = Nothing
    Dim ScriptElabora As CLUA.CScriptLUA = Nothing
    Dim ScriptRiga As CLUA.CScriptLUA = Nothing

    ''' <summary>
    ''' The same two wrapper instances are handed to every script, so values one script writes into
    ''' the grids are seen by the others.
    ''' </summary>
    Dim GrigliaFiltro As CLUA.FilterTable = Nothing
    Dim GrigliaReport As CLUA.ReportTable = Nothing

    Dim nomereport As String = ""

    ''' <summary>
    ''' Each entry holds NAME, the menu caption, and REP, the action's script text.
    ''' </summary>
    Dim ListaAzioni As New List(Of Dictionary(Of String, String))

    Public Property ElencoReport As CElencoReport
        Get
            Return _ElencoReport
        End Get
        Set(ByVal value As CElencoReport)
            ' Assigning Nothing is ignored, so the previous list stays in place.
            If Not IsNothing(value) Then
                _ElencoReport = value
            End If
        End Set
    End Property

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' The wrappers are bound to the designer controls once, here, so every script later built
        ' works on the same grids.
        GrigliaFiltro = New CLUA.FilterTable
        GrigliaFiltro.Controllo = VGridControl1

        GrigliaReport = New CLUA.ReportTable
        GrigliaReport.VistaGriglia = VistaGriglia

        'Settaggi grafici
        Me.BackColor = NT.ColoreSfondo
        Me.SplitContainer1.BackColor = NT.ColoreSfondo


    End Sub

    Property Settaggi As Newtonsoft.Json.Linq.JObject
        Get
            Return _Settaggi
        End Get
        Set(ByVal value As Newtonsoft.Json.Linq.JObject)
            ' Assigning Nothing keeps the previous scripts and actions.
            If Not IsNothing(value) Then
                _Settaggi = value
                ' The actions are cleared before reloading so that assigning settings again does
                ' not stack duplicate menu entries.
                ListaAzioni.Clear()
                If _Settaggi.TryGetValue("BODY", Nothing) Then
                    ' BODY goes through NT.DECRIPTA and is parsed as JSON; REP1, REP2, REP3 and
                    ' NAME must all be present, or Item throws KeyNotFoundException.
                    Dim Risposta As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(NT.DECRIPTA(_Settaggi.Item("BODY").ToString, ""))
                    _ScriptFiltri = Risposta.Item("REP1")
                    _ScriptElabora = Risposta.Item("REP2")
                    _ScriptRiga = Risposta.Item("REP3")
                    nomereport = Risposta.Item("NAME")

                    If Risposta.ContainsKey("ACTIONS") Then
                        ' ACTIONS is optional; each element must be a JSON object that carries
                        ' NAME and REP.
                        For Each elemt As Newtonsoft.Json.Linq.JObject In Risposta.Item("ACTIONS")
                            Dim azione As New Dictionary(Of String, String)
                            azione.Add("NAME", elemt.Item("NAME").ToString)
                            azione.Add("REP", elemt.Item("REP").ToString)
                            ListaAzioni.Add(azione)
                        Next
                    End If

                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Previous script objects are dropped first, so a stage whose source is now empty stays
    ''' Nothing and is skipped by Process and RowCellStyle.
    ''' </summary>
    Public Sub Aggiorna() Implements IReport.Aggiorna
        ScriptFiltro = Nothing
        ScriptElabora = Nothing
        ScriptRiga = Nothing
        If _ScriptFiltri <> "" Then
            ScriptFiltro = LUA.InizializzaScript("X")
            ScriptFiltro.CorpoScript = _ScriptFiltri
            Dim giflt = UserData.Create(GrigliaFiltro)
            ScriptFiltro.Script.Globals("filtertable") = giflt

            Dim gRpt = UserData.Create(GrigliaReport)
            ScriptFiltro.Script.Globals("reporttable") = gRpt
            ' On failure the message goes to the editor form when the report is hosted there,
            ' otherwise to the main form.
            If Not LUA.Esegui(ScriptFiltro, Errore, True) Then
                If Not IsNothing(EditorReport) Then
                    EditorReport.VisualizzaErrore(Errore.MessaggioErrore)
                Else
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If
        End If


        ' The processing script is only prepared here; it runs later in Process.
        If _ScriptElabora <> "" Then
            ScriptElabora = LUA.InizializzaScript("XX")
            ScriptElabora.CorpoScript = _ScriptElabora
            Dim giflt = UserData.Create(GrigliaFiltro)
            ScriptElabora.Script.Globals("filtertable") = giflt

            Dim gRpt = UserData.Create(GrigliaReport)
            ScriptElabora.Script.Globals("reporttable") = gRpt
        End If

        If _ScriptRiga <> "" Then
            ScriptRiga = LUA.InizializzaScript("XX")
            ScriptRiga.CorpoScript = _ScriptRiga
            Dim giflt = UserData.Create(GrigliaFiltro)
            ScriptRiga.Script.Globals("filtertable") = giflt

            Dim gRpt = UserData.Create(GrigliaReport)
            ScriptRiga.Script.Globals("reporttable") = gRpt

            ' A single ViewRow object is reused for every cell; RowCellStyle overwrites its fields
            ' before each run.
            Dim vRow = UserData.Create(New CLUA.ViewRow)
            ScriptRiga.Script.Globals("viewrow") = vRow
        End If


    End Sub

    Public Sub ControllaValori(F As FSceltaSuVGriglia) Implements IReport.ControllaValori

    End Sub

    ''' <summary>
    ''' Pending edits in both grids are committed so the action script reads values that were typed
    ''' but not yet confirmed. A fresh script is built on every click from the action text after
    ''' LUA.PreparaScript.
    ''' </summary>
    Public Sub AzioneScript(TestoScript As String) Implements IReport.AzioneScript
        VistaGriglia.CloseEditor()
        VistaGriglia.PostEditor()

        Dim ScriptPulsante As CLUA.CScriptLUA = LUA.InizializzaScript("XX")
        ScriptPulsante.CorpoScript = LUA.PreparaScript(TestoScript)
        Dim gflt = UserData.Create(GrigliaFiltro)
        ScriptPulsante.Script.Globals("filtertable") = gflt
        Dim gRpt = UserData.Create(GrigliaReport)
        ScriptPulsante.Script.Globals("reporttable") = gRpt

        VGridControl1.CloseEditor()
        VGridControl1.PostEditor()

        If Not IsNothing(ScriptPulsante) Then
            If Not LUA.Esegui(ScriptPulsante, Errore, True) Then
                If Not IsNothing(EditorReport) Then
                    EditorReport.VisualizzaErrore(Errore.MessaggioErrore)
                Else
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tag is an object array whose first element selects the command; for AZIONESCRIPT, the second
    ''' element is the script text set by PremutoBottoneAzioni.
    ''' </summary>
    Public Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Try
            Select Case e.Item.Tag(0)
                Case "AZIONESCRIPT"
                    AzioneScript(e.Item.Tag(1))

                Case "ESPORTA"
                    ' The exported file is named after the report name read from BODY.
                    If Not NT.EsportaGriglia(Griglia, Errore, nomereport) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Else
                        FM.VisualizzaConferma(NT.TR("EXPORTDATACOMPLETE"))
                    End If

                Case "STAMPAGRIGLIA"
                    VistaGriglia.OptionsPrint.UsePrintStyles = True
                    Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(New DevExpress.XtraPrinting.PrintingSystem())

                    ' Margins are in hundredths of an inch, so 38 gives about 0.38 inch on each
                    ' side of a landscape page.
                    link.Margins = New System.Drawing.Printing.Margins(38, 38, 38, 38)
                    link.Landscape = True

                    link.Component = Griglia

                    link.Margins.Right = 38
                    link.Margins.Left = 38
                    link.Margins.Top = 38
                    link.Margins.Bottom = 38
                    ' The header key is built from GGUIDReport, so "abc" looks up "abc-header";
                    ' when that key is absent, the report name is used as the header.
                    If NT.Sistema.ParametriLUA.ContainsKey(GGUIDReport & "-header") Then
                        link.RtfReportHeader = CStr(NT.Sistema.ParametriLUA.Item(GGUIDReport & "-header"))
                    Else
                        link.RtfReportHeader = nomereport & vbCrLf
                    End If

                    If NT.Sistema.ParametriLUA.ContainsKey(GGUIDReport & "-footer") Then
                        link.RtfReportFooter = CStr(NT.Sistema.ParametriLUA.Item(GGUIDReport & "-footer"))
                    Else
                        ' The default footer is the current date and time between line breaks.
                        link.RtfReportFooter = vbCrLf & Now() & vbCrLf
                    End If

                    link.CreateDocument(True)
                    link.ShowPreview(Griglia.LookAndFeel)

            End Select


        Catch ex As Exception
            ' Any failure in these commands is shown as a message instead of propagating to the
            ' menu.
            FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The popup is rebuilt on every press: it is reset, then gets one item per loaded action,
    ''' followed by the fixed export and print items.
    ''' </summary>
    Sub PremutoBottoneAzioni()

        FM.ResettaPopMenu()

        For Each Itm As Dictionary(Of String, String) In ListaAzioni
            AddHandler FM.AggiungiVocePopMenu(Itm.Item("NAME"), New Object() {"AZIONESCRIPT", Itm.Item("REP")}, My.Resources.Resources.script32, True).ItemClick, AddressOf PremoBottonePOP
        Next

        AddHandler FM.AggiungiVocePopMenu(NT.TR("EXPORT"), New Object() {"ESPORTA"}, My.Resources.Resources.export32, True).ItemClick, AddressOf PremoBottonePOP
        AddHandler FM.AggiungiVocePopMenu(NT.TR("PRINTER"), New Object() {"STAMPAGRIGLIA"}, My.Resources.Resources.printer32, True).ItemClick, AddressOf PremoBottonePOP


        ' The popup opens 5 pixels below the bottom edge of the list's button, converted to screen
        ' coordinates.
        If FM.BottoniMenuPop.Count > 0 Then
            FM.PM.AddItems(FM.BottoniMenuPop.ToArray)
            Dim Pos As Point = _ElencoReport.SimpleButton1.PointToScreen(New Point(0, _ElencoReport.SimpleButton1.Height + 5))
            FM.PM.ShowPopup(Pos)
        End If

    End Sub

    Public Sub Process() Implements IReport.Process
        'Premuto il bottone di processa, manda in esecuzione lo script che è dentro ScriptElabora
        VGridControl1.CloseEditor()
        ' Does nothing when Aggiorna has not run or the report has no processing script.
        VGridControl1.PostEditor()

        If Not IsNothing(ScriptElabora) Then
            If Not LUA.Esegui(ScriptElabora, Errore, True) Then
                If Not IsNothing(EditorReport) Then
                    EditorReport.VisualizzaErrore(Errore.MessaggioErrore)
                Else
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            End If
        End If
    End Sub

    Function Impostazioni(ByVal StringaImpostazioni As String, ByRef errore As CPocketSell.CErrore) As String Implements IReport.Impostazioni
        Return ""
    End Function


    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle
        Try


            ' The filter row only gets the filter colour; the row script never runs for it.
            If VistaGriglia.IsFilterRow(e.RowHandle) Then
                e.Appearance.BackColor = NT.ColoreFiltro
            Else
                If Not IsNothing(ScriptRiga) Then
                    ' The shared viewrow is loaded with the cell's style arguments and its data
                    ' row, so the script can read the data and change e.Appearance. This runs once
                    ' for each cell being styled, not once per row.
                    CType(ScriptRiga.Script.Globals("viewrow"), CLUA.ViewRow).RigaStile = e
                    CType(ScriptRiga.Script.Globals("viewrow"), CLUA.ViewRow).RigaDati = VistaGriglia.GetDataRow(e.RowHandle)
                    ' Errors in the row script always go to the main form, even when the report is
                    ' hosted in the editor.
                    If Not LUA.Esegui(ScriptRiga, Errore, True) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A left double-click on a data cell opens a detail view for that row when the bound table has
    ''' both tap and gguid columns and both values are non-empty.
    ''' </summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs) Handles VistaGriglia.DoubleClick
        Dim args As DevExpress.Utils.DXMouseEventArgs = DirectCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
        info = view.CalcHitInfo(args.Location)
        If info.InRowCell AndAlso args.Button = Windows.Forms.MouseButtons.Left Then
            If VistaGriglia.IsFilterRow(info.RowHandle) Then

            Else
                Dim Dr As DataRow = view.GetDataRow(info.RowHandle)
                If Not IsNothing(Dr) Then
                    ' The grid's DataSource must be a DataTable, or CType throws.
                    Dim Tbl As DataTable = CType(Griglia.DataSource, DataTable)

                    If Tbl.Columns.Contains("tap") And Tbl.Columns.Contains("gguid") Then
                        If NT.CheckStringDBNull(Dr.Item("tap")) <> "" And NT.CheckStringDBNull(Dr.Item("gguid")) <> "" Then
                            ' This takes two steps: the first call builds the detail from tap and
                            ' gguid, and the second overload adds it; a failure at either step
                            ' shows Errore's message.
                            Dim Det As IDettaglio = FM.AggiungiDettaglioMobile(Dr.Item("tap"), Dr.Item("gguid"), Errore)
                            If Not IsNothing(Det) Then
                                If Not FM.AggiungiDettaglioMobile(Det, Errore, False) Then
                                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                                End If
                            Else
                                FM.VisualizzaErrore(Errore.MessaggioErrore)
                            End If
                        End If
                    End If
                End If

            End If
        End If
    End Sub
End Class
