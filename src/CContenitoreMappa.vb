' Shows the non-deleted records of the rapportini table both as callouts on a DevExpress map and
' as rows in a read-only grid, filtered by a day range picked on two month calendars. Choosing the
' mode in ComboBoxEdit1 runs CreaGrigliaRapportini, which rebuilds the grid columns and the
' status-to-colour map, and then AggiornaDati reloads the records. ComboBoxEdit4 either stretches
' the calendars over all records through RangeDati or is switched to "Personalizzato" when the
' user picks dates. Two flags keep the calendar and combo handlers from firing each other while
' one sets the other. Double-clicking a callout opens that record's detail through the gguid
' stored on it.
Imports System.ComponentModel
Imports System.Linq
Imports NCalc
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraMap
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports MoonSharp.Interpreter
Imports DevExpress.XtraCharts
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports

Public Class CContenitoreMappa
    ''' <summary>
    ''' Vector layer bound to ElementiMappa in the constructor, so clearing or adding items in
    ''' ElementiMappa is what changes the map.
    ''' </summary>
    Private lvettori As New VectorItemsLayer
    Public ElementiMappa As New MapItemStorage
    ''' <summary>
    ''' Status list loaded by CreaGrigliaRapportini; each entry holds the status value under "v" and
    ''' its colour under "c".
    ''' </summary>
    Private elencostati As New List(Of Dictionary(Of String, Object))
    ''' <summary>
    ''' Status value to colour, filled only by CreaGrigliaRapportini; until then callouts keep their
    ''' default fill.
    ''' </summary>
    Private colorestati As New Dictionary(Of String, Color)
    ''' <summary>
    ''' Raised while RangeDati writes the calendars, so their DateChanged handler does not take it
    ''' as a user choice and switch to "Personalizzato".
    ''' </summary>
    Private bloccocalendario As Boolean = False
    ''' <summary>
    ''' Raised while the calendar handler writes "Personalizzato", so ComboBoxEdit4's handler does
    ''' not run RangeDati and reload a second time.
    ''' </summary>
    Private bloccoselcalendario As Boolean = False

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Tab headers are hidden because pages are chosen in code; AggiornaDatiRapportini selects
        ' XtraTabPage1.
        XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False

        lvettori.Data = ElementiMappa
        MapControl1.Layers.Add(lvettori)
        ComboBoxEdit1.Properties.Items.Add("Rapportini")
        ComboBoxEdit4.Properties.Items.Add("Tutti")
        ComboBoxEdit4.Properties.Items.Add("Personalizzato")
        ComboBoxEdit1.EditValue = "Rapportini"
        ComboBoxEdit4.EditValue = "Tutti"

    End Sub

    Public Sub AggiornaDatiTecnici()

    End Sub

    Public Sub AggiornaDatiRapportini()
        Try
            ' The map is cleared first, so it stays empty when the method leaves early with no
            ' system or no table.
            ElementiMappa.Items.Clear()
            If IsNothing(NT.Sistema) Then Exit Sub

            Dim inizio As Date = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
            Dim fine As Date = New Date(Now.Year, Now.Month, Now.Day, 23, 59, 59)

            ' The calendars may be picked in either order: the earlier day becomes the start at
            ' 00:00:00 and the later one the end at 23:59:59, so MonthCalendar1 on day 10 and
            ' MonthCalendar2 on day 3 give day 3 00:00:00 to day 10 23:59:59.
            If MonthCalendar1.SelectionStart > MonthCalendar2.SelectionStart Then

                inizio = New Date(MonthCalendar2.SelectionStart.Year, MonthCalendar2.SelectionStart.Month, MonthCalendar2.SelectionStart.Day, 0, 0, 0)
                fine = New Date(MonthCalendar1.SelectionStart.Year, MonthCalendar1.SelectionStart.Month, MonthCalendar1.SelectionStart.Day, 23, 59, 59)
            Else
                inizio = New Date(MonthCalendar1.SelectionStart.Year, MonthCalendar1.SelectionStart.Month, MonthCalendar1.SelectionStart.Day, 0, 0, 0)
                fine = New Date(MonthCalendar2.SelectionStart.Year, MonthCalendar2.SelectionStart.Month, MonthCalendar2.SelectionStart.Day, 23, 59, 59)
            End If


            ' Only records whose whole span lies in the range are loaded; one starting inside but
            ' ending after it is left out.
            Dim query As String = "SELECT * FROM rapportini WHERE eli=0 AND inizio>=? AND fine<=? ORDER BY inizio"
            Dim tabella As DataTable = NT.Sistema.Tabella(query, inizio, fine)
            ' A database without reports (no rapportini table) shows none.
            If IsNothing(tabella) Then Exit Sub
            Dim tabellarapportini As DataTable = Me.TabellaRapportini()

            ' Each row is copied into a fresh table from TabellaRapportini, so the grid gets only
            ' the columns it shows.
            For Each rapp As DataRow In tabella.Rows
                If rapp.RowState <> DataRowState.Deleted Then
                    Dim rigat As DataRow = tabellarapportini.NewRow
                    rigat.Item("gguid") = rapp.Item("gguid")
                    rigat.Item("cliente") = rapp.Item("cliente")
                    rigat.Item("tecnico") = rapp.Item("tecnico")
                    rigat.Item("lat_sede") = rapp.Item("lat_sede")
                    rigat.Item("lng_sede") = rapp.Item("lng_sede")
                    rigat.Item("stato") = rapp.Item("stato")
                    ' Start and end are split into a date-only value and a value cut to the
                    ' minute; a start of 14:37:52 gives datainizio at midnight of that day and
                    ' orainizio at 14:37:00.
                    If Not IsDBNull(rapp.Item("inizio")) Then
                        Dim dtit As Date = rapp.Item("inizio")
                        rigat.Item("datainizio") = New Date(dtit.Year, dtit.Month, dtit.Day)
                        rigat.Item("orainizio") = New Date(dtit.Year, dtit.Month, dtit.Day, dtit.Hour, dtit.Minute, 0)
                    End If
                    If Not IsDBNull(rapp.Item("fine")) Then
                        Dim dtif As Date = rapp.Item("fine")
                        rigat.Item("datafine") = New Date(dtif.Year, dtif.Month, dtif.Day)
                        rigat.Item("orafine") = New Date(dtif.Year, dtif.Month, dtif.Day, dtif.Hour, dtif.Minute, 0)
                    End If
                    ' A callout needs both coordinates present and non-zero; the record still
                    ' reaches the grid below even when it gets no callout.
                    If Not IsDBNull(rapp.Item("lat_sede")) AndAlso Not IsDBNull(rapp.Item("lng_sede")) AndAlso rapp.Item("lat_sede") <> 0 AndAlso rapp.Item("lng_sede") <> 0 Then
                        Dim callout As New MapCallout
                        callout.Location = New GeoPoint(rigat.Item("lat_sede"), rigat.Item("lng_sede"))
                        ' Statuses missing from colorestati leave the callout with its default
                        ' fill.
                        If colorestati.ContainsKey(rapp.Item("stato")) Then
                            callout.Fill = colorestati(rapp.Item("stato"))
                        End If
                        ' This attribute is what the double-click handler reads to find the
                        ' record.
                        Dim aj As New DevExpress.XtraMap.MapItemAttribute
                        aj.Name = "gguid"
                        aj.Value = rapp.Item("gguid")
                        callout.Attributes.Add(aj)
                        ' inizio is never null here, because the query only returns rows with
                        ' inizio at or after the range start.
                        callout.Text = CDate(rapp.Item("inizio")).ToShortDateString & vbCrLf
                        ElementiMappa.Items.Add(callout)
                    End If

                    tabellarapportini.Rows.Add(rigat)
                End If
            Next

            ' Binding this filled table replaces the empty one bound by CreaGrigliaRapportini.
            GridControl1.DataSource = tabellarapportini
            XtraTabControl1.SelectedTabPage = XtraTabPage1
        Catch ex As Exception
            ' An error shows only its message; callouts added before it stay on the map.
            FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    Private Sub ComboBoxEdit1_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEdit1.SelectedValueChanged

        ' Columns and status colours are rebuilt before the reload so the new callouts use the
        ' fresh colours.
        If ComboBoxEdit1.EditValue = "Rapportini" Then
            CreaGrigliaRapportini()

        End If
        If ComboBoxEdit1.EditValue = "Tecnici" Then


        End If
        AggiornaDati()
        ' Zooming after the reload frames the callouts just added.
        MapControl1.ZoomToFit(ElementiMappa.Items)
    End Sub

    ''' <summary>
    ''' Only "Tutti" changes anything; any other value leaves the calendars as they are.
    ''' </summary>
    Public Sub RangeDati(Tipo As String)
        If Tipo = "Tutti" Then
            bloccocalendario = True
            'Si prende la data minima e massima di tutti i rapportini (non cancellati)
            Dim tabella As DataTable = NT.Sistema.Tabella("SELECT inizio, fine from rapportini where eli=0 and inizio is not null order by inizio")
            ' With no records both calendars move to now, so the range becomes today.
            If tabella.Rows.Count = 0 Then
                MonthCalendar1.SelectionStart = Now
                MonthCalendar2.SelectionStart = Now
                MonthCalendar1.SelectionEnd = Now
                MonthCalendar2.SelectionEnd = Now
            Else
                ' The query is ordered by inizio, so the first row is the earliest report; the range
                ' ends on the latest end (the latest start where no report has one), as the loading
                ' query filters on fine.
                MonthCalendar1.SelectionStart = tabella.Rows.Item(0).Item("inizio")
                Dim ultimafine As Object = tabella.Compute("MAX(fine)", "")
                ' With an earliest start on day 3 and a latest fine on day 12, the calendars
                ' become day 3 and day 12.
                MonthCalendar2.SelectionStart = If(IsDBNull(ultimafine), tabella.Rows.Item(tabella.Rows.Count - 1).Item("inizio"), ultimafine)
                ' End equals start, so each calendar holds a single-day selection.
                MonthCalendar1.SelectionEnd = MonthCalendar1.SelectionStart
                MonthCalendar2.SelectionEnd = MonthCalendar2.SelectionStart
            End If
            bloccocalendario = False
        End If

    End Sub

    Private Sub ComboBoxEdit4_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxEdit4.SelectedValueChanged
        ' Skipped when the calendar handler set the value, since it reloads on its own.
        If Not bloccoselcalendario Then
            If Not IsNothing(NT.Sistema) Then
                RangeDati(ComboBoxEdit4.EditValue)
                AggiornaDati()
                MapControl1.ZoomToFit(ElementiMappa.Items)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serves both calendars: a user change marks the range "Personalizzato" without calling
    ''' RangeDati, then reloads.
    ''' </summary>
    Private Sub MonthCalendar1_DateChanged(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateChanged, MonthCalendar2.DateChanged
        If Not bloccocalendario Then
            bloccoselcalendario = True
            ComboBoxEdit4.EditValue = "Personalizzato"
            bloccoselcalendario = False
            AggiornaDati()
            MapControl1.ZoomToFit(ElementiMappa.Items)
        End If

    End Sub

    ''' <summary>
    ''' Sends the reload to the loader of the mode chosen in ComboBoxEdit1.
    ''' </summary>
    Public Sub AggiornaDati()
        If ComboBoxEdit1.EditValue = "Rapportini" Then

            AggiornaDatiRapportini()
        End If
        If ComboBoxEdit1.EditValue = "Tecnici" Then


            AggiornaDatiTecnici()
        End If

    End Sub

    ''' <summary>
    ''' Builds a new, empty table each call; its column names must match the FieldName values set in
    ''' CreaGrigliaRapportini and the keys written by AggiornaDatiRapportini.
    ''' </summary>
    Public Function TabellaRapportini() As DataTable
        Dim ntabella As New DataTable
        Dim ncolonna As DataColumn
        ncolonna = New DataColumn
        ncolonna.ColumnName = "gguid"
        ncolonna.DataType = System.Type.GetType("System.String")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "tecnico"
        ncolonna.DataType = System.Type.GetType("System.String")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "cliente"
        ncolonna.DataType = System.Type.GetType("System.String")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "lat_sede"
        ncolonna.DataType = System.Type.GetType("System.Double")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "lng_sede"
        ncolonna.DataType = System.Type.GetType("System.Double")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "stato"
        ncolonna.DataType = System.Type.GetType("System.String")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "datainizio"
        ncolonna.DataType = System.Type.GetType("System.DateTime")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "datafine"
        ncolonna.DataType = System.Type.GetType("System.DateTime")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "orainizio"
        ncolonna.DataType = System.Type.GetType("System.DateTime")
        ntabella.Columns.Add(ncolonna)
        ncolonna = New DataColumn
        ncolonna.ColumnName = "orafine"
        ncolonna.DataType = System.Type.GetType("System.DateTime")
        ntabella.Columns.Add(ncolonna)
        Return ntabella
    End Function

    ''' <summary>
    ''' Must run before AggiornaDatiRapportini for callouts to be coloured; it clears columns and
    ''' editors first, so repeated calls rebuild rather than add to them.
    ''' </summary>
    Public Sub CreaGrigliaRapportini()
        If IsNothing(NT.Sistema) Then Exit Sub
        GridView1.Columns.Clear()
        GridView1.GridControl.RepositoryItems.Clear()
        'Imposta i nomi dei campi sulla Griglia
        '---cliente
        AggiungiColonnaTesto("Cliente", "cliente")

        AggiungiColonnaTesto("Tecnico", "tecnico")


        elencostati = DB.RecuperaElenco("4af86475-3799-405c-9886-4f4f0e1567a4", NT.Sistema, Errore)
        colorestati.Clear()
        For Each stato In elencostati
            ' When a status value appears twice, the first colour is kept.
            If Not colorestati.ContainsKey(stato.Item("v").ToString) Then
                colorestati.Add(stato.Item("v").ToString, NT.COLORE(stato.Item("c")))
            End If
        Next
        AggiungiColonnaStato("Stato", "stato", 150)
        AggiungiColonnaData("Data inizio", "datainizio", 150)
        AggiungiColonnaOra("Ora inizio", "orainizio", 150)
        AggiungiColonnaData("Data fine", "datafine", 150)
        AggiungiColonnaOra("Ora fine", "orafine", 150)

        ' An empty table is bound so the grid shows its columns before any data arrives.
        GridControl1.DataSource = TabellaRapportini()

    End Sub

    ''' <summary>
    ''' Each status is shown with a colour swatch taken from the shared FM.ElencoImmagini list.
    ''' </summary>
    Private Sub AggiungiColonnaStato(Etichetta As String, NomeCampo As String, Optional Larghezza As Single = -1)

        Dim colonna As DevExpress.XtraGrid.Columns.GridColumn = AggiungiColonna(Etichetta, NomeCampo, Larghezza)
        Dim reedit As New RepositoryItemImageComboBox
        GridView1.GridControl.RepositoryItems.Add(reedit)
        colonna.ColumnEdit = reedit

        reedit.LargeImages = FM.ElencoImmagini
        reedit.SmallImages = FM.ElencoImmagini
        reedit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        For Each stato As Dictionary(Of String, Object) In elencostati

            'Aggiungo l'immagine
            'Se non è ancora stata aggiunta
            Dim nomeimage As String = "mappa|stato|" & stato.Item("v").ToString
            'cerca la foto nella lista
            Dim nimage As Integer = -1
            Dim conta As Integer = 0

            ' If no key matches, conta ends equal to the number of images, which is the index the
            ' new swatch gets when appended; with 5 images and no match it is stored at index 5.
            For Each immagine In FM.ElencoImmagini.Images.Keys
                If immagine = nomeimage Then nimage = conta
                conta += 1
            Next
            Dim citemfoto As New DevExpress.XtraEditors.Controls.ImageComboBoxItem
            citemfoto.Description = stato.Item("v").ToString
            Dim coloredisegno As Color = NT.COLORE(stato.Item("c"))
            If nimage = -1 Then

                ' Filling from (1,1) leaves the top row and left column of the 16x16 bitmap
                ' unpainted.
                Dim nfoto As New Bitmap(16, 16)
                Dim gfo As Graphics = Graphics.FromImage(nfoto)
                Using penna As New SolidBrush(coloredisegno)

                    gfo.FillRectangle(penna, 1, 1, 16, 16)
                End Using

                FM.ElencoImmagini.AddImage(nfoto, nomeimage)
                citemfoto.ImageIndex = conta
            Else
                citemfoto.ImageIndex = nimage

            End If
            citemfoto.Value = stato.Item("v").ToString

            reedit.Items.Add(citemfoto)
        Next

        GridView1.Columns.Add(colonna)
    End Sub

    Private Sub AggiungiColonnaData(Etichetta As String, NomeCampo As String, Optional Larghezza As Single = -1)
        Dim colonna As DevExpress.XtraGrid.Columns.GridColumn = AggiungiColonna(Etichetta, NomeCampo, Larghezza)
        Dim reedit As New RepositoryItemDateEdit
        GridView1.GridControl.RepositoryItems.Add(reedit)

        colonna.ColumnEdit = reedit
        GridView1.Columns.Add(colonna)
    End Sub

    Private Sub AggiungiColonnaOra(Etichetta As String, NomeCampo As String, Optional Larghezza As Single = -1)
        Dim colonna As DevExpress.XtraGrid.Columns.GridColumn = AggiungiColonna(Etichetta, NomeCampo, Larghezza)
        Dim reedit As New RepositoryItemTimeEdit
        GridView1.GridControl.RepositoryItems.Add(reedit)
        colonna.ColumnEdit = reedit
        GridView1.Columns.Add(colonna)
    End Sub

    ''' <summary>
    ''' Columns are read-only, get a fixed width only when one is given, and take VisibleIndex from
    ''' the current count, so they show in the order added.
    ''' </summary>
    Private Function AggiungiColonna(Etichetta As String, Nomecampo As String, Optional Larghezza As Single = -1) As DevExpress.XtraGrid.Columns.GridColumn
        Dim colonna As New DevExpress.XtraGrid.Columns.GridColumn
        colonna.Caption = Etichetta
        colonna.FieldName = Nomecampo
        colonna.OptionsColumn.AllowEdit = False
        If Larghezza <> -1 Then
            colonna.OptionsColumn.FixedWidth = True
            colonna.Width = Larghezza
        End If

        colonna.AppearanceHeader.Options.UseTextOptions = True
        colonna.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        colonna.VisibleIndex = GridView1.Columns.Count
        Return colonna
    End Function

    Private Sub AggiungiColonnaTesto(Etichetta As String, NomeCampo As String, Optional Larghezza As Single = -1)
        Dim colonna As DevExpress.XtraGrid.Columns.GridColumn = AggiungiColonna(Etichetta, NomeCampo, Larghezza)
        GridView1.Columns.Add(colonna)
    End Sub

    Private Sub GridView1_RowCellStyle(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Only the filter row gets the filter colour; other cells keep their appearance.
        If GridView1.IsFilterRow(e.RowHandle) Then
            e.Appearance.BackColor = NT.ColoreFiltro
        End If

    End Sub

    Private Sub mapControl1_MapItemDoubleClick(sender As Object, e As DevExpress.XtraMap.MapItemClickEventArgs) Handles MapControl1.MapItemDoubleClick
        ' Every callout added in AggiornaDatiRapportini carries this gguid attribute.
        Dim gguid As String = CType(e.Item.Attributes.Item("gguid").Value, String)
        Dim DT As IDettaglio

        ' The table name and gguid pick the record for FM.AggiungiDettaglioMobile; the detail it
        ' returns is passed to the second overload.
        DT = FM.AggiungiDettaglioMobile("rapportini", gguid, Errore)
        FM.AggiungiDettaglioMobile(DT, Errore, False)
    End Sub

End Class
