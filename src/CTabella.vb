Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The grid of a table: a GridControl with its GridView bound to TabellaDati, a button bar
''' (add, delete, up, down, the owner's own buttons, table/guide/video settings buttons) and the
''' state a card needs from it (fields, expressions, triggers, reminders, comments, modifiers).
''' </summary>
Partial Friend Class CTabella
    Inherits UserControl
    Implements IControlloCampo

    ''' <summary>The buttons of the bar, and the reminder menu of the row (Promemoria).</summary>
    Public Enum TipoBottone
        Aggiungi = 0
        Elimina = 1
        Su = 2
        Giu = 3
        Promemoria = 4
    End Enum

    ''' <summary>A button of the bar was pressed: the owner's own verb, or AGGIUNGI/ELIMINA when the owner handles those.</summary>
    Public Event EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String)
    Public Event PremutoGuida(sender As Object)
    Public Event CambioFocusRiga(Tabella As CTabella, Riga As DataRow)
    Public Event CambioValoriTabella(Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As DataRow, CalcolaEspressioni As Boolean)
    Public Event StileRiga(Tabella As CTabella, e As RowCellStyleEventArgs)

    ''' <summary>The table the rows belong to ("" for a grid of the program's own lists).</summary>
    Public Property NomeTabella As String = ""
    ''' <summary>The colour list (so_lists gguid) that colours the rows, if any.</summary>
    Public Property GGUIDListaColori As String = ""
    Private _Dettaglio As IDettaglio = Nothing
    ''' <summary>
    ''' The card the grid belongs to, if any. A grid on a card shows the tools, scripts, comments
    ''' and modifiers buttons and opens the card's row menu on a right click.
    ''' </summary>
    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
        Get
            Return _Dettaglio
        End Get
        Set(value As IDettaglio)
            _Dettaglio = value
            For Each b As SimpleButton In BottoniDettaglio
                b.Visible = Not IsNothing(value)
            Next
        End Set
    End Property
    ''' <summary>The fields shown as columns, by field name.</summary>
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
    ''' <summary>Rows deleted since the data was loaded (copies, so their values can still be read).</summary>
    Public RigheEliminate As New List(Of DataRow)
    ''' <summary>True when rows were added, changed or deleted since the data was loaded.</summary>
    Public Property MODATT As Boolean = False
    ''' <summary>The tokens of the row expressions ("[field]" a column of the row, "{field}" a card field); a change of a card field named here recalculates the grid.</summary>
    Public Property ChiaviEspressioni As New Dictionary(Of String, Object)
    ''' <summary>Trigger keys of the grid.</summary>
    Public Property ChiaviTrigger As New Dictionary(Of String, Object)
    ''' <summary>The read triggers of the table ({key, cond}).</summary>
    Public Property TriggerLettura As New List(Of JObject)
    ''' <summary>The sub-table (lookup) boxes of the grid's columns, by field name.</summary>
    Public Property SottoTabelleLocali As New Dictionary(Of String, CBOXSottoTabella)
    ''' <summary>Reminder templates of the table ({DES, CDATA, CTITLE, CDESC}).</summary>
    Public Property TemplatePromemoria As New JArray
    ''' <summary>Comments of the table ({DESC, ...}).</summary>
    Public Property Commenti As New List(Of JObject)
    ''' <summary>Value modifiers of the table ({DESC, CPMOD, ...}).</summary>
    Public Property ModificatoriValori As New List(Of JObject)
    ''' <summary>True lets the grid columns be fixed (not moved or resized) by the user.</summary>
    Public Property ColonneBloccate As Boolean = False
    ''' <summary>True draws no focused/selected row colours.</summary>
    Public Property DisattivaSelezione As Boolean = False
    ''' <summary>True colours the focused and selected rows with the program's colours.</summary>
    Public Property EvidenziaSelezione As Boolean = False
    ''' <summary>True lets the user start editing a value that then raises the value-changing checks.</summary>
    Public Property AbilitaValueChanging As Boolean = False

    Private ReadOnly Visibili As New Dictionary(Of TipoBottone, Boolean) From {
        {TipoBottone.Aggiungi, True}, {TipoBottone.Elimina, True}, {TipoBottone.Su, True}, {TipoBottone.Giu, True}, {TipoBottone.Promemoria, False}}
    Private ReadOnly Modificabili As New Dictionary(Of TipoBottone, Boolean) From {
        {TipoBottone.Aggiungi, False}, {TipoBottone.Elimina, False}, {TipoBottone.Su, False}, {TipoBottone.Giu, False}, {TipoBottone.Promemoria, False}}
    Private ReadOnly Bottoni As New Dictionary(Of TipoBottone, SimpleButton)
    Private ReadOnly BottoniDettaglio As New List(Of SimpleButton)
    Private BottoneTabella As SimpleButton
    Private BottoneGuida As SimpleButton
    Private BottoneVideo As SimpleButton

    Public Sub New()
        InitializeComponent()
        Bottoni.Add(TipoBottone.Aggiungi, CreaBottone(MMain.NT.TR("ADD"), "AGGIUNGI", My.Resources.Resources.add32))
        Bottoni.Add(TipoBottone.Elimina, CreaBottone(MMain.NT.TR("DELETE"), "ELIMINA", My.Resources.Resources.trash_can32))
        Bottoni.Add(TipoBottone.Su, CreaBottone(MMain.NT.TR("UP"), "SU", Nothing))
        Bottoni.Add(TipoBottone.Giu, CreaBottone(MMain.NT.TR("DOWN"), "GIU", Nothing))
        BottoneTabella = CreaBottone(MMain.NT.TR("TABLE"), "TABELLA", My.Resources.Resources.table32)
        BottoneGuida = CreaBottone(MMain.NT.TR("GUIDE"), "GUIDA", Nothing)
        BottoneVideo = CreaBottone(MMain.NT.TR("VIDEO"), "VIDEO", Nothing)
        ' The buttons of a grid on a card: tools, scripts, comments and value modifiers of the table.
        BottoniDettaglio.Add(CreaBottone(MMain.NT.TR("TOOLS"), "TOOLS", My.Resources.Resources.technical_wrench24))
        BottoniDettaglio.Add(CreaBottone(MMain.NT.TR("SCRIPTS"), "SCRIPT", My.Resources.Resources.script32))
        BottoniDettaglio.Add(CreaBottone(MMain.NT.TR("COMMENTS"), "COMMENTI", My.Resources.Resources.chat32))
        BottoniDettaglio.Add(CreaBottone(MMain.NT.TR("MODIFIERS"), "MODIFICATORI", My.Resources.Resources.the_sum_of32))
        For Each b As SimpleButton In BottoniDettaglio
            b.Visible = False
        Next
        BottoneGuida.Visible = False
        BottoneVideo.Visible = False
        VisualizzaBottoniSettaggi = False
    End Sub

    Private Function CreaBottone(Testo As String, Verbo As String, Immagine As Image) As SimpleButton
        Dim b As New SimpleButton With {.Text = Testo, .Tag = Verbo, .Height = 28, .Margin = New Padding(2)}
        b.Width = TextRenderer.MeasureText(Testo, b.Font).Width + If(IsNothing(Immagine), 20, 44)
        If Not IsNothing(Immagine) Then b.Image = New Bitmap(Immagine, 16, 16)
        AddHandler b.Click, AddressOf BottonePremuto
        PannelloBottoni.Controls.Add(b)
        Return b
    End Function

    ''' <summary>
    ''' Adds an own button to the bar; pressing it raises EventoBottonePremuto with Verbo.
    ''' </summary>
    Public Sub AggiungiBottone(Testo As String, Verbo As String, Immagine As Image)
        CreaBottone(Testo, Verbo, Immagine)
    End Sub

    Private Sub BottonePremuto(sender As Object, e As EventArgs)
        Dim Verbo As String = CStr(CType(sender, Control).Tag)
        Select Case Verbo
            Case "AGGIUNGI"
                If Modificabili(TipoBottone.Aggiungi) Then
                    RaiseEvent EventoBottonePremuto(Me, New DevExpress.XtraBars.Docking2010.ButtonEventArgs(sender), Verbo)
                ElseIf Not IsNothing(_TabellaDati) Then
                    Dim Riga As DataRow = AggiungiRiga(False)
                    RaiseEvent CambioValoriTabella(Me, Nothing, Riga, True)
                End If
            Case "ELIMINA"
                If Modificabili(TipoBottone.Elimina) Then
                    RaiseEvent EventoBottonePremuto(Me, New DevExpress.XtraBars.Docking2010.ButtonEventArgs(sender), Verbo)
                Else
                    EliminaRighe()
                End If
            Case "SU"
                SpostaRiga(-1)
            Case "GIU"
                SpostaRiga(1)
            Case "TABELLA"
                VistaGriglia.ColumnsCustomization()
            Case "GUIDA"
                RaiseEvent PremutoGuida(Me)
            Case "TOOLS"
                MMain.NT.PulsanteToolsTabella(Me)
            Case "SCRIPT"
                MMain.NT.PulsanteScriptTabella(Me)
            Case "COMMENTI"
                MMain.NT.PulsanteCommentiTabella(Me)
            Case "MODIFICATORI"
                MMain.NT.PulsanteModificatoriTabella(Me)
            Case Else
                RaiseEvent EventoBottonePremuto(Me, New DevExpress.XtraBars.Docking2010.ButtonEventArgs(sender), Verbo)
        End Select
    End Sub

    ''' <summary>
    ''' Moves the focused row one place up (-1) or down (+1) in TabellaDati, keeping each row's
    ''' "ind" in its place, so the rows' order is their new order.
    ''' </summary>
    Private Sub SpostaRiga(Direzione As Integer)
        If IsNothing(_TabellaDati) Then Exit Sub
        VistaGriglia.CloseEditor()
        Dim Riga As DataRow = VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        Dim i As Integer = _TabellaDati.Rows.IndexOf(Riga)
        Dim j As Integer = i + Direzione
        If i < 0 Or j < 0 Or j >= _TabellaDati.Rows.Count Then Exit Sub
        Dim Altra As DataRow = _TabellaDati.Rows(j)
        VistaGriglia.BeginDataUpdate()
        Dim Valori() As Object = Riga.ItemArray
        Riga.ItemArray = Altra.ItemArray
        Altra.ItemArray = Valori
        If _TabellaDati.Columns.Contains("ind") Then
            Dim Ind As Object = Riga("ind")
            Riga("ind") = Altra("ind")
            Altra("ind") = Ind
        End If
        If _TabellaDati.Columns.Contains("NN") Then
            Riga("NN") = True
            Altra("NN") = True
        End If
        VistaGriglia.EndDataUpdate()
        VistaGriglia.FocusedRowHandle = VistaGriglia.FocusedRowHandle + Direzione
        MODATT = True
    End Sub

    ''' <summary>Shows or hides a button of the bar (Promemoria: offers the reminder menu on a row).</summary>
    Public Property VisualizzaBottone(Bottone As TipoBottone) As Boolean
        Get
            Return Visibili(Bottone)
        End Get
        Set(value As Boolean)
            Visibili(Bottone) = value
            If Bottoni.ContainsKey(Bottone) Then Bottoni(Bottone).Visible = value
        End Set
    End Property

    ''' <summary>True makes the button raise EventoBottonePremuto (AGGIUNGI/ELIMINA) instead of its own action.</summary>
    Public Property Modificabile(Bottone As TipoBottone) As Boolean
        Get
            Return Modificabili(Bottone)
        End Get
        Set(value As Boolean)
            Modificabili(Bottone) = value
        End Set
    End Property

    ''' <summary>Shows or hides the whole button bar.</summary>
    Public Property VisualizzaBottoni As Boolean
        Get
            Return TableLayoutPanel1.RowStyles(2).Height > 0
        End Get
        Set(value As Boolean)
            TableLayoutPanel1.RowStyles(2).Height = If(value, 34, 0)
            PannelloBottoni.Visible = value
        End Set
    End Property

    Private _VisualizzaBottoniSettaggi As Boolean = False
    ''' <summary>Shows or hides the settings buttons (table, guide, video) of the bar.</summary>
    Public Property VisualizzaBottoniSettaggi As Boolean
        Get
            Return _VisualizzaBottoniSettaggi
        End Get
        Set(value As Boolean)
            _VisualizzaBottoniSettaggi = value
            BottoneTabella.Visible = value And _VisualizzaBottoneTabella
            BottoneGuida.Visible = value And _VisualizzaBottoneGuida
            BottoneVideo.Visible = value And _VisualizzaBottoneVideo
        End Set
    End Property

    Private _VisualizzaBottoneTabella As Boolean = True
    Public Property VisualizzaBottoneTabella As Boolean
        Get
            Return _VisualizzaBottoneTabella
        End Get
        Set(value As Boolean)
            _VisualizzaBottoneTabella = value
            BottoneTabella.Visible = value And _VisualizzaBottoniSettaggi
        End Set
    End Property

    Private _VisualizzaBottoneGuida As Boolean = False
    Public Property VisualizzaBottoneGuida As Boolean
        Get
            Return _VisualizzaBottoneGuida
        End Get
        Set(value As Boolean)
            _VisualizzaBottoneGuida = value
            BottoneGuida.Visible = value And _VisualizzaBottoniSettaggi
        End Set
    End Property

    Private _VisualizzaBottoneVideo As Boolean = False
    Public Property VisualizzaBottoneVideo As Boolean
        Get
            Return _VisualizzaBottoneVideo
        End Get
        Set(value As Boolean)
            _VisualizzaBottoneVideo = value
            BottoneVideo.Visible = value And _VisualizzaBottoniSettaggi
        End Set
    End Property

    ''' <summary>The background of the control around the grid.</summary>
    Public Property Sfondo As Color
        Get
            Return Me.BackColor
        End Get
        Set(value As Color)
            Me.BackColor = value
            TableLayoutPanel1.BackColor = value
            PannelloBottoni.BackColor = value
        End Set
    End Property

    ''' <summary>True lets the user select several rows.</summary>
    Public Property SelezioneMultipla As Boolean
        Get
            Return VistaGriglia.OptionsSelection.MultiSelect
        End Get
        Set(value As Boolean)
            VistaGriglia.OptionsSelection.MultiSelect = value
        End Set
    End Property

    Private _TabellaDB As CDati.CTabellaDB = Nothing
    ''' <summary>The table definition of the rows; assigning it again reloads what depends on it.</summary>
    Public Property TabellaDB As CDati.CTabellaDB
        Get
            Return _TabellaDB
        End Get
        Set(value As CDati.CTabellaDB)
            _TabellaDB = value
            If Not IsNothing(value) Then NomeTabella = value.NomeTabella
            VistaGriglia.RefreshData()
        End Set
    End Property

    Private _TabellaDati As DataTable = Nothing
    ''' <summary>
    ''' The rows shown. Assigning a table gives it the base columns (gguid, ind, NN, CC ...) it
    ''' lacks, binds it to the grid and starts a new edit: no deleted rows, not modified.
    ''' </summary>
    Public Property TabellaDati As DataTable
        Get
            Return _TabellaDati
        End Get
        Set(value As DataTable)
            _TabellaDati = value
            If Not IsNothing(value) Then MMain.DB.CreaColonneBase(value)
            Griglia.DataSource = value
            RigheEliminate.Clear()
            MODATT = False
        End Set
    End Property

    ''' <summary>
    ''' Opens under the cell's editor the picker of a sub-table or tree field (CBOXSottoTabella,
    ''' CBoxAlbero) for the focused row, which the picker writes the choice into.
    ''' </summary>
    Public Sub ApriSceltaCampo(Campo As CDati.CCampo, Editor As Control)
        Dim Riga As DataRow = VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        Dim Contenitore As New ToolStripDropDown
        Dim CampoControllo As New CDati.CCampoControllo With {.NomeCampo = Campo.NomeCampo, .NomeTabella = Campo.NomeTabella, .TipoCampo = Campo.TipoCampo, .Parametri = Campo.Parametri}
        Dim Box As Control
        If Campo.TipoCampo = CDati.TipoCampo.Albero Then
            Dim Albero As New CBoxAlbero With {.Campo = CampoControllo, .TabellaPadre = Me, .RigaAttuale = Riga, .Contenitore = Contenitore}
            If Not Albero.CaricaAlbero(If(Campo.Parametri.ContainsKey("TREE"), CStr(Campo.Parametri("TREE")), ""), MMain.Errore) Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                Exit Sub
            End If
            Box = Albero
        Else
            Dim SottoTabella As New CBOXSottoTabella With {.Campo = CampoControllo, .TabellaPadre = Me, .RigaAttuale = Riga, .Contenitore = Contenitore}
            If Not SottoTabella.CaricaRighe(MMain.Errore) Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                Exit Sub
            End If
            Box = SottoTabella
        End If
        Dim Ospite As New ToolStripControlHost(Box) With {.AutoSize = False, .Size = Box.Size}
        Contenitore.Items.Add(Ospite)
        Contenitore.Show(Editor.PointToScreen(New Point(0, Editor.Height)))
        Ospite.Size = Box.Size
    End Sub

    ''' <summary>A value a picker wrote into the focused row reaches a cell the grid shows as an edit does (CellValueChanged), so a list page stores it.</summary>
    Public Sub ValoreScelto(Riga As DataRow, NomeCampo As String)
        Dim Colonna As DevExpress.XtraGrid.Columns.GridColumn = VistaGriglia.Columns.FirstOrDefault(Function(C) C.FieldName = NomeCampo)
        If Not IsNothing(Colonna) AndAlso VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle) Is Riga Then VistaGriglia.SetRowCellValue(VistaGriglia.FocusedRowHandle, Colonna, Riga(NomeCampo))
    End Sub

    ''' <summary>
    ''' Adds a new row at the end with a new gguid (on a card; elsewhere none), the next "ind", NN True, and returns it.
    ''' DaCodice False (the Add button) also focuses it.
    ''' </summary>
    Public Function AggiungiRiga(DaCodice As Boolean) As DataRow
        Dim Riga As DataRow = _TabellaDati.NewRow
        ' A new row takes its columns' defaults, as a card's new record does; outside a card (the option panels) no gguid yet: the panel's save inserts it.
        For Each C As DataColumn In _TabellaDati.Columns
            Riga(C) = MMain.DB.ValoreDefaultRiga(C)
        Next
        If Not IsNothing(_Dettaglio) AndAlso _TabellaDati.Columns.Contains("gguid") Then Riga("gguid") = Guid.NewGuid.ToString
        If _TabellaDati.Columns.Contains("ind") Then
            Dim Massimo As Integer = 0
            For Each r As DataRow In _TabellaDati.Rows
                If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r("ind")) AndAlso CInt(r("ind")) > Massimo Then Massimo = CInt(r("ind"))
            Next
            Riga("ind") = Massimo + 1
        End If
        If _TabellaDati.Columns.Contains("NN") Then Riga("NN") = True
        If _TabellaDati.Columns.Contains("CC") Then Riga("CC") = 0
        _TabellaDati.Rows.Add(Riga)
        MODATT = True
        If Not DaCodice Then
            VistaGriglia.FocusedRowHandle = VistaGriglia.RowCount - 1
        End If
        Return Riga
    End Function

    ''' <summary>
    ''' Deletes the selected rows (or the focused one): their copies go to RigheEliminate, the card
    ''' is told, and the rows leave TabellaDati.
    ''' </summary>
    Public Sub EliminaRighe()
        If IsNothing(_TabellaDati) Then Exit Sub
        VistaGriglia.CloseEditor()
        Dim Righe As New List(Of DataRow)
        For Each h As Integer In VistaGriglia.GetSelectedRows
            Dim r As DataRow = VistaGriglia.GetDataRow(h)
            If Not IsNothing(r) AndAlso Not Righe.Contains(r) Then Righe.Add(r)
        Next
        If Righe.Count = 0 Then
            Dim r As DataRow = VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle)
            If Not IsNothing(r) Then Righe.Add(r)
        End If
        If Righe.Count = 0 Then Exit Sub
        If Not IsNothing(Dettaglio) Then MMain.NT.PreEliminazioneRigheTabella(Dettaglio, Me, Righe)
        VistaGriglia.BeginDataUpdate()
        For Each r As DataRow In Righe
            If r.RowState = DataRowState.Deleted Or r.RowState = DataRowState.Detached Then Continue For
            Dim Copia As DataRow = _TabellaDati.NewRow
            Copia.ItemArray = r.ItemArray
            RigheEliminate.Add(Copia)
            _TabellaDati.Rows.Remove(r)
            If Not IsNothing(Dettaglio) Then MMain.NT.ControlloRigaEliminataTabella(Dettaglio, Me, Copia)
        Next
        VistaGriglia.EndDataUpdate()
        MODATT = True
        RaiseEvent CambioValoriTabella(Me, Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' Recalculates the expression columns (fields with an "exp" parameter) of every row; a value
    ''' that changes marks its row (NN) and the grid modified. A grid whose fields have no
    ''' expressions has nothing to do.
    ''' </summary>
    Public Function ForzaRicalcoloEspressioni(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        If IsNothing(_TabellaDati) Then Return True
        Dim Campi As New List(Of CDati.CCampoControllo)
        For Each Campo As CDati.CCampoControllo In ElencoCampi.Values
            If MMain.CE.TestoEspressione(Campo) <> "" AndAlso _TabellaDati.Columns.Contains(Campo.NomeCampo) Then Campi.Add(Campo)
        Next
        If Campi.Count = 0 Then Return True
        Try
            VistaGriglia.BeginDataUpdate()
            Try
                For Each Riga As DataRow In _TabellaDati.Rows
                    If Riga.RowState = DataRowState.Deleted Then Continue For
                    For Each Campo As CDati.CCampoControllo In Campi
                        Dim Risultato As Object = Nothing
                        If Not MMain.CE.CalcolaEspressione(Dettaglio, Me, Riga, Campo, Risultato, errore) Then Return False
                        Dim Colonna As DataColumn = _TabellaDati.Columns(Campo.NomeCampo)
                        If Not IsDBNull(Risultato) Then Risultato = Convert.ChangeType(Risultato, Colonna.DataType, Globalization.CultureInfo.InvariantCulture)
                        If Not Riga(Colonna).Equals(Risultato) Then
                            Riga(Colonna) = Risultato
                            If _TabellaDati.Columns.Contains("NN") Then Riga("NN") = True
                            MODATT = True
                        End If
                    Next
                Next
            Finally
                VistaGriglia.EndDataUpdate()
            End Try
            VistaGriglia.UpdateSummary()
        Catch ex As Exception
            errore.CodiceErrore = "EEX05"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Runs the read triggers of the table ({key, cond}) on the card.</summary>
    Public Function ForzaRicalcoloTrigger(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        If IsNothing(Dettaglio) Then Return True
        Dim Campi As New List(Of String)
        For Each Trigger As JObject In TriggerLettura
            If Not MMain.CE.CalcolaTriggerDettaglio(Trigger, Dettaglio, Campi, errore) Then Return False
        Next
        Return True
    End Function

    Private Sub VistaGriglia_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles VistaGriglia.CellValueChanged
        Dim Riga As DataRow = VistaGriglia.GetDataRow(e.RowHandle)
        If IsNothing(Riga) Then Exit Sub
        If Riga.Table.Columns.Contains("NN") Then Riga("NN") = True
        MODATT = True
        Dim Campo As CDati.CCampoControllo = Nothing
        If Not IsNothing(e.Column) AndAlso ElencoCampi.ContainsKey(e.Column.FieldName) Then
            Campo = ElencoCampi(e.Column.FieldName)
        ElseIf TypeOf e.Column?.Tag Is CDati.CCampo Then
            ' A column built in code (AggiungiColonnaGriglia) hands on its own field, with the value written to the cell.
            Dim CampoColonna As CDati.CCampo = e.Column.Tag
            Campo = New CDati.CCampoControllo With {.NomeCampo = CampoColonna.NomeCampo, .NomeTabella = CampoColonna.NomeTabella, .TipoCampo = CampoColonna.TipoCampo, .ValoreCampoOLD = Riga(e.Column.FieldName)}
        End If
        RaiseEvent CambioValoriTabella(Me, Campo, Riga, True)
    End Sub

    Private Sub VistaGriglia_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles VistaGriglia.FocusedRowChanged
        RaiseEvent CambioFocusRiga(Me, VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle))
    End Sub

    Private Sub VistaGriglia_MouseDown(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseDown
        If e.Button <> MouseButtons.Right Or IsNothing(_Dettaglio) Then Exit Sub
        Dim Info = VistaGriglia.CalcHitInfo(e.Location)
        If Not Info.InRowCell OrElse VistaGriglia.IsFilterRow(Info.RowHandle) Then Exit Sub
        Dim Riga As DataRow = VistaGriglia.GetDataRow(Info.RowHandle)
        If Not IsNothing(Riga) Then MMain.NT.ClickDestroRigaDettaglioTabella(Me, Riga, False, e)
    End Sub

    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle
        If EvidenziaSelezione And Not DisattivaSelezione Then
            If e.RowHandle = VistaGriglia.FocusedRowHandle Then
                e.Appearance.BackColor = MMain.NT.ColoreFocusSfondoRiga
                e.Appearance.ForeColor = MMain.NT.ColoreFocusTestoRiga
            ElseIf VistaGriglia.IsRowSelected(e.RowHandle) Then
                e.Appearance.BackColor = MMain.NT.ColoreSelezioneSfondoRiga
                e.Appearance.ForeColor = MMain.NT.ColoreSelezioneTestoRiga
            End If
        End If
        RaiseEvent StileRiga(Me, e)
    End Sub

#Region "Field control"

    Public Property PaginaTab As XtraTabPage Implements IControlloCampo.PaginaTab
    Public Property ContenitoreScroll As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
    Public Property Cella As CCella Implements IControlloCampo.Cella
    Public Property AltezzaControllo As Integer = -1 Implements IControlloCampo.AltezzaControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
    Public Property Chiave As String = "" Implements IControlloCampo.Chiave
    Public Property Bloccato As Boolean = False Implements IControlloCampo.Bloccato
    Public Property Obbligatorio As Boolean = False Implements IControlloCampo.Obbligatorio
    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato
    Public Event CambioValore(Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        Griglia.Focus()
    End Sub

    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return Griglia.Visible
        End Get
        Set(value As Boolean)
            Griglia.Visible = value
            PannelloBottoni.Visible = value
        End Set
    End Property

    Private _Editabile As Boolean = True
    ''' <summary>False makes the rows read-only and hides the add and delete buttons.</summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return _Editabile
        End Get
        Set(value As Boolean)
            _Editabile = value
            VistaGriglia.OptionsBehavior.Editable = value
            Bottoni(TipoBottone.Aggiungi).Enabled = value
            Bottoni(TipoBottone.Elimina).Enabled = value
        End Set
    End Property

    Public Property HeightC As Integer Implements IControlloCampo.HeightC
        Get
            Return Me.Height
        End Get
        Set(value As Integer)
            Me.Height = value
        End Set
    End Property
    Public Property WidthC As Integer Implements IControlloCampo.WidthC
        Get
            Return Me.Width
        End Get
        Set(value As Integer)
            Me.Width = value
        End Set
    End Property
    Public Property TopC As Integer Implements IControlloCampo.TopC
        Get
            Return Me.Top
        End Get
        Set(value As Integer)
            Me.Top = value
        End Set
    End Property
    Public Property LeftC As Integer Implements IControlloCampo.LeftC
        Get
            Return Me.Left
        End Get
        Set(value As Integer)
            Me.Left = value
        End Set
    End Property
    Public Property AnchorC As AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return Me.Anchor
        End Get
        Set(value As AnchorStyles)
            Me.Anchor = value
        End Set
    End Property
    Public Property Margini As Padding Implements IControlloCampo.Margini
        Get
            Return Me.Margin
        End Get
        Set(value As Padding)
            Me.Margin = value
        End Set
    End Property
    Public Property DockC As DockStyle Implements IControlloCampo.DockC
        Get
            Return Me.Dock
        End Get
        Set(value As DockStyle)
            Me.Dock = value
        End Set
    End Property
    Public Property VisibleC As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Public Property ColoreCampo As Color Implements IControlloCampo.ColoreCampo
        Get
            Return VistaGriglia.Appearance.Row.ForeColor
        End Get
        Set(value As Color)
            VistaGriglia.Appearance.Row.ForeColor = value
        End Set
    End Property
    Public Property ColoreSfondoCampo As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return VistaGriglia.Appearance.Row.BackColor
        End Get
        Set(value As Color)
            VistaGriglia.Appearance.Row.BackColor = value
        End Set
    End Property
    Public Property ColoreEtichetta As Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(value As Color)
            LabelControl1.ForeColor = value
        End Set
    End Property
    Private _ColoreBordo As Color = Color.Empty
    Public Property ColoreBordo As Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(value As Color)
            _ColoreBordo = value
            Invalidate()
        End Set
    End Property
    Private Sub CTabella_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If _ColoreBordo <> Color.Empty Then
            ControlPaint.DrawBorder(e.Graphics, DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
        End If
    End Sub
    Public Property FontEtichetta As Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(value As Font)
            If Not IsNothing(value) Then LabelControl1.Font = value
        End Set
    End Property
    Public Property FontCampo As Font Implements IControlloCampo.FontCampo
        Get
            Return VistaGriglia.Appearance.Row.Font
        End Get
        Set(value As Font)
            If Not IsNothing(value) Then VistaGriglia.Appearance.Row.Font = value
        End Set
    End Property

    Private _Etichetta As String = ""
    ''' <summary>The caption above the grid; an empty caption takes no room.</summary>
    Public Property Etichetta As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(value As String)
            _Etichetta = value
            LabelControl1.Text = value
            TableLayoutPanel1.RowStyles(0).Height = If(Trim(value) = "", 0, 20)
        End Set
    End Property

    Private _ValoreCampo As Object = Nothing
    ''' <summary>The value of the field the grid stands for (the grid's rows are its data).</summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            _ValoreCampo = value
            If Not BloccoMODATT Then RaiseEvent CambioValore(Campo)
        End Set
    End Property

#End Region

End Class
