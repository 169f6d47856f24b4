Partial Friend Class CAnagrafica
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing
    ''' <summary>The callouts of the map view, on a vector layer above the tile layer.</summary>
    Private ElementiMappa As New DevExpress.XtraMap.MapItemStorage

    Public Sub New()
        InitializeComponent()
        MapControl1.Layers.Add(New DevExpress.XtraMap.VectorItemsLayer With {.Data = ElementiMappa})
        XtraTabPage1.Text = MMain.NT.TR("LIST")
        XtraTabPage2.Text = MMain.NT.TR("AGENDA")
        XtraTabPage3.Text = MMain.NT.TR("MAP")
        XtraTabPage4.Text = MMain.NT.TR("GALLERY")
        LabelVuoto.Text = MMain.NT.TR("NORECORD")
    End Sub

    ''' <summary>
    ''' The menu entry shown. Several entries (list, archives, trash) share one page per module:
    ''' the first entry builds the grid's columns from the table's fields; setting another entry takes
    ''' its archive and trash numbers and reloads the rows with its SQL.
    ''' </summary>
    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(value As FMain.CVoceMenu)
            If IsNothing(value) Then Exit Property
            Dim Primo As Boolean = IsNothing(_VoceMenu)
            _VoceMenu = value
            Cestino = value.Cestino
            NumeroArchivio = value.NumeroArchivio
            ' A module whose entry shows archives offers its list, archives and recycle bin above the page.
            PannelloArchivi.Visible = If(value.Padre, value).VisualizzaArchivi
            BottoneArchivi.Text = MMain.NT.TR("ARCHIVE1") & If(IsNothing(value.Padre), "", ": " & value.Etichetta)
            If Primo Then
                ' The columns come from the table's fields; only Tabella modules edit in the grid.
                CTabella1.TabellaDB = value.Modulo.TabellaDB
                If Not MMain.DB.GeneraGrigliaDati(MMain.NT.Sistema, value.Modulo.NomeTabella, CTabella1.VistaGriglia, value.Modulo.TipoModulo = CDati.TipoModulo.Tabella, MMain.Errore, CTabella1) Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Exit Property
                End If
                ' An agenda, map or gallery module opens on its own view.
                Select Case value.Modulo.TipoModulo
                    Case CDati.TipoModulo.Agenda
                        XtraTabControl1.SelectedTabPage = XtraTabPage2
                    Case CDati.TipoModulo.Mappa
                        XtraTabControl1.SelectedTabPage = XtraTabPage3
                    Case CDati.TipoModulo.Galleria
                        XtraTabControl1.SelectedTabPage = XtraTabPage4
                End Select
            End If
            If Not CaricaDati(value.StringaSQL, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Set
    End Property

    Friend Property TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    ''' <summary>Only Tabella modules are editable in the grid.</summary>
    Friend Property Editabile As Boolean = False
    ''' <summary>The trash flag (eli) of the rows shown: 0 for the list, 1 for the trash.</summary>
    Friend Property Cestino As Integer = 0
    ''' <summary>The archive number (arc) of the rows shown: 0 for the list.</summary>
    Friend Property NumeroArchivio As Integer = 0

    ''' <summary>Whether the grid's buttons work; off while the list is empty.</summary>
    Friend Property AbilitaPulsanti As Boolean
        Get
            Return CTabella1.VisualizzaBottoni
        End Get
        Set(value As Boolean)
            CTabella1.VisualizzaBottoni = value
        End Set
    End Property

    Friend ReadOnly Property Tabella As CTabella
        Get
            Return CTabella1
        End Get
    End Property

    ''' <summary>Loads the rows of StringaSQL into the grid, then refreshes the module's views.</summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        errore.Reset()
        Try
            CTabella1.VistaGriglia.BeginDataUpdate()
            CTabella1.TabellaDati = MMain.NT.Sistema.Tabella(StringaSQL)
            CTabella1.VistaGriglia.EndDataUpdate()
            MMain.FM.PostAggiornamentoAnagrafica(Me)
        Catch ex As Exception
            CTabella1.VistaGriglia.EndDataUpdate()
            errore.CodiceErrore = "E101A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                If Not CaricaDati(_VoceMenu.StringaSQL, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Case "VOCEMENU"
                MMain.FM.SelezioneVoceMenu(e.Item.Tag(1))
        End Select
    End Sub

    ''' <summary>The module's entries (its list, each archive and the recycle bin, FMain.GeneraMenu): the one chosen is shown.</summary>
    Private Sub BottoneArchivi_Click(sender As Object, e As EventArgs) Handles BottoneArchivi.Click
        MMain.FM.ResettaPopMenu()
        Dim Principale As FMain.CVoceMenu = If(_VoceMenu.Padre, _VoceMenu)
        For Each Voce As FMain.CVoceMenu In {Principale}.Concat(Principale.Archivi.Values)
            AddHandler MMain.FM.AggiungiVocePopMenu(Voce.Etichetta, {"VOCEMENU", Voce}, If(Voce.Cestino = 0, My.Resources.Resources.folder232, My.Resources.Resources.trash_can32), True).ItemClick, AddressOf PremoBottonePOP
        Next
        MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
        MMain.FM.PM.ShowPopup(BottoneArchivi.PointToScreen(New Point(0, BottoneArchivi.Height)))
    End Sub

    ''' <summary>Sums every numeric column of the rows shown and lists the totals under the grid.</summary>
    Friend Sub CalcolaTotali()
        Dim Totali As New List(Of String)
        Dim Dati As DataTable = CTabella1.TabellaDati
        If Not IsNothing(Dati) Then
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In CTabella1.VistaGriglia.Columns
                If Not col.Visible OrElse Not Dati.Columns.Contains(col.FieldName) Then Continue For
                Dim t As Type = Dati.Columns(col.FieldName).DataType
                If t Is GetType(Double) Or t Is GetType(Decimal) Or t Is GetType(Single) Then
                    Dim Somma As Object = Dati.Compute("SUM([" & col.FieldName & "])", "")
                    If Not IsDBNull(Somma) Then Totali.Add(col.Caption & ": " & Format(Somma, "#,##0.00"))
                End If
            Next
        End If
        LabelTotali.Text = String.Join("   ", Totali)
        LabelTotali.Visible = Totali.Count > 0
    End Sub

    ''' <summary>The table of the module shown, with its fields.</summary>
    Private Function TabellaModulo() As CDati.CTabellaDB
        If Not IsNothing(CTabella1.TabellaDB) Then Return CTabella1.TabellaDB
        If Not IsNothing(_VoceMenu) Then Return _VoceMenu.Modulo.TabellaDB
        Return Nothing
    End Function

    ''' <summary>The rows the list holds (deleted ones left out).</summary>
    Private Function RigheDati() As List(Of DataRow)
        Dim Righe As New List(Of DataRow)
        If IsNothing(CTabella1.TabellaDati) Then Return Righe
        For Each Riga As DataRow In CTabella1.TabellaDati.Rows
            If Riga.RowState <> DataRowState.Deleted And Riga.RowState <> DataRowState.Detached Then Righe.Add(Riga)
        Next
        Return Righe
    End Function

    ''' <summary>The first field of one of the types (in the table's field order) whose column, with the prefix, the list holds.</summary>
    Private Function PrimoCampo(TDB As CDati.CTabellaDB, Tipi As CDati.TipoCampo(), Prefisso As String) As String
        If IsNothing(TDB) OrElse IsNothing(CTabella1.TabellaDati) Then Return ""
        For Each NomeCampo As String In TDB.ListaCampi
            If Array.IndexOf(Tipi, TDB.Campi(NomeCampo).TipoCampo) >= 0 AndAlso CTabella1.TabellaDati.Columns.Contains(Prefisso & NomeCampo) Then Return NomeCampo
        Next
        Return ""
    End Function

    ''' <summary>Opens the card of a record of the list (from the map, the gallery or the agenda).</summary>
    Private Sub ApriRecord(GGUID As String)
        If GGUID = "" Or IsNothing(_VoceMenu) Then Exit Sub
        MMain.FM.AggiungiDettaglio(Me, GGUID, _VoceMenu.Modulo, PaginaTAB, Nothing, MMain.Errore)
        If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
    End Sub

    ''' <summary>
    ''' The map view: one callout, with the record's title, for each row at the coordinates
    ''' (lat_/lng_ columns) of each geographic-position field of the table; rows without
    ''' coordinates (0) are left out. The callout keeps the row's gguid; a double click opens it.
    ''' </summary>
    Friend Sub AggiornaMappa()
        Try
            ElementiMappa.Items.Clear()
            Dim TDB As CDati.CTabellaDB = TabellaModulo()
            If IsNothing(TDB) OrElse IsNothing(CTabella1.TabellaDati) Then Exit Sub
            Dim Dati As DataTable = CTabella1.TabellaDati
            For Each NomeCampo As String In TDB.ListaCampi
                If TDB.Campi(NomeCampo).TipoCampo <> CDati.TipoCampo.PosizioneGeografica Then Continue For
                If Not Dati.Columns.Contains("lat_" & NomeCampo) Or Not Dati.Columns.Contains("lng_" & NomeCampo) Then Continue For
                For Each Riga As DataRow In RigheDati()
                    If IsDBNull(Riga("lat_" & NomeCampo)) Or IsDBNull(Riga("lng_" & NomeCampo)) Then Continue For
                    Dim Lat As Double = CDbl(Riga("lat_" & NomeCampo))
                    Dim Lng As Double = CDbl(Riga("lng_" & NomeCampo))
                    If Lat = 0 Or Lng = 0 Then Continue For
                    Dim Callout As New DevExpress.XtraMap.MapCallout
                    Callout.Location = New DevExpress.XtraMap.GeoPoint(Lat, Lng)
                    Callout.Text = MMain.DB.CreaTitolo(MMain.NT.Sistema, TDB.NomeTabella, Riga)
                    Dim Attributo As New DevExpress.XtraMap.MapItemAttribute
                    Attributo.Name = "gguid"
                    Attributo.Value = CStr(Riga("gguid"))
                    Callout.Attributes.Add(Attributo)
                    ElementiMappa.Items.Add(Callout)
                Next
            Next
            If ElementiMappa.Items.Count > 0 Then MapControl1.ZoomToFit(ElementiMappa.Items)
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    Private Sub MapControl1_MapItemDoubleClick(sender As Object, e As DevExpress.XtraMap.MapItemClickEventArgs) Handles MapControl1.MapItemDoubleClick
        ApriRecord(CStr(e.Item.Attributes.Item("gguid").Value))
    End Sub

    ''' <summary>
    ''' The gallery view: one tile for each row, with the thumbnail (thumb_ column) of the table's
    ''' first image or signature field and the record's title; a double click opens the record.
    ''' </summary>
    Friend Sub ImpostaGalleria()
        FlowLayoutGalleria.SuspendLayout()
        Try
            For Each Tessera As Control In New List(Of Control)(FlowLayoutGalleria.Controls.Cast(Of Control))
                Tessera.Dispose()
            Next
            FlowLayoutGalleria.Controls.Clear()
            Dim TDB As CDati.CTabellaDB = TabellaModulo()
            If IsNothing(TDB) Then Exit Sub
            Dim CampoImmagine As String = PrimoCampo(TDB, {CDati.TipoCampo.Immagine, CDati.TipoCampo.Firma}, "thumb_")
            For Each Riga As DataRow In RigheDati()
                Dim GGUIDRiga As String = CStr(Riga("gguid"))
                Dim Tessera As New Panel With {.Size = New Size(160, 190), .Margin = New Padding(8), .BackColor = Color.WhiteSmoke, .Tag = GGUIDRiga}
                Dim Immagine As New PictureBox With {.Dock = DockStyle.Top, .Height = 150, .SizeMode = PictureBoxSizeMode.Zoom, .Tag = GGUIDRiga}
                If CampoImmagine <> "" AndAlso TypeOf Riga("thumb_" & CampoImmagine) Is Byte() Then
                    Try
                        Using Flusso As New IO.MemoryStream(CType(Riga("thumb_" & CampoImmagine), Byte()))
                            Immagine.Image = New Bitmap(Image.FromStream(Flusso))
                        End Using
                    Catch ex As Exception
                        ' A thumbnail that is not an image leaves the tile without a picture.
                    End Try
                End If
                Dim Titolo As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .AutoEllipsis = True, .Tag = GGUIDRiga}
                Titolo.Text = MMain.DB.CreaTitolo(MMain.NT.Sistema, TDB.NomeTabella, Riga)
                Tessera.Controls.Add(Titolo)
                Tessera.Controls.Add(Immagine)
                AddHandler Tessera.DoubleClick, AddressOf TesseraGalleria_DoubleClick
                AddHandler Immagine.DoubleClick, AddressOf TesseraGalleria_DoubleClick
                AddHandler Titolo.DoubleClick, AddressOf TesseraGalleria_DoubleClick
                FlowLayoutGalleria.Controls.Add(Tessera)
            Next
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        Finally
            FlowLayoutGalleria.ResumeLayout()
        End Try
    End Sub

    Private Sub TesseraGalleria_DoubleClick(sender As Object, e As EventArgs)
        ApriRecord(CStr(CType(sender, Control).Tag))
    End Sub

    ''' <summary>
    ''' Sets up the agenda view: its columns (date, title) and one group for each user of the
    ''' system (Sistema.ListaUtenti, by user name), plus one for the records assigned to nobody.
    ''' Run again when users are added.
    ''' </summary>
    Friend Sub ImpostaAgenda()
        ListViewAgenda.BeginUpdate()
        ListViewAgenda.Items.Clear()
        ListViewAgenda.Groups.Clear()
        ListViewAgenda.Columns.Clear()
        ListViewAgenda.Columns.Add(MMain.NT.TR("DATE"), 140)
        ListViewAgenda.Columns.Add(MMain.NT.TR("TITLE"), 400)
        If Not IsNothing(MMain.NT.Sistema) Then
            For Each Utente As KeyValuePair(Of String, String) In MMain.NT.Sistema.ListaUtenti
                ListViewAgenda.Groups.Add(Utente.Key, Utente.Value)
            Next
        End If
        ListViewAgenda.Groups.Add("", "-")
        ListViewAgenda.EndUpdate()
    End Sub

    ''' <summary>
    ''' Fills the agenda with the rows whose date (the table's first date field) falls in the days
    ''' chosen on the calendar, in date order, each under the user it is assigned to (uta); a
    ''' double click opens the record.
    ''' </summary>
    Friend Sub AggiornaAgenda()
        If ListViewAgenda.Columns.Count = 0 Then ImpostaAgenda()
        ListViewAgenda.BeginUpdate()
        Try
            ListViewAgenda.Items.Clear()
            Dim TDB As CDati.CTabellaDB = TabellaModulo()
            Dim CampoData As String = PrimoCampo(TDB, {CDati.TipoCampo.Data}, "")
            If CampoData = "" Then Exit Sub
            Dim Inizio As Date = MonthCalendarAgenda.SelectionStart.Date
            Dim Fine As Date = MonthCalendarAgenda.SelectionEnd.Date.AddDays(1)
            Dim Righe As New List(Of DataRow)
            For Each Riga As DataRow In RigheDati()
                If Not TypeOf Riga(CampoData) Is Date Then Continue For
                If CDate(Riga(CampoData)) >= Inizio And CDate(Riga(CampoData)) < Fine Then Righe.Add(Riga)
            Next
            Righe.Sort(Function(x, y) CDate(x(CampoData)).CompareTo(CDate(y(CampoData))))
            For Each Riga As DataRow In Righe
                Dim Voce As New ListViewItem(CDate(Riga(CampoData)).ToString("g"))
                Voce.SubItems.Add(MMain.DB.CreaTitolo(MMain.NT.Sistema, TDB.NomeTabella, Riga))
                Voce.Tag = CStr(Riga("gguid"))
                Dim Utente As String = ""
                If Riga.Table.Columns.Contains("uta") AndAlso Not IsDBNull(Riga("uta")) Then Utente = CStr(Riga("uta"))
                Voce.Group = If(ListViewAgenda.Groups(Utente), ListViewAgenda.Groups(""))
                ListViewAgenda.Items.Add(Voce)
            Next
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        Finally
            ListViewAgenda.EndUpdate()
        End Try
    End Sub

    Private Sub MonthCalendarAgenda_DateChanged(sender As Object, e As DateRangeEventArgs) Handles MonthCalendarAgenda.DateChanged
        AggiornaAgenda()
    End Sub

    Private Sub ListViewAgenda_DoubleClick(sender As Object, e As EventArgs) Handles ListViewAgenda.DoubleClick
        If ListViewAgenda.SelectedItems.Count = 0 Then Exit Sub
        ApriRecord(CStr(ListViewAgenda.SelectedItems(0).Tag))
    End Sub

    ''' <summary>The page handles the grid's Add button: a new record opens as a new card; the grid has no Delete button.</summary>
    Private Sub CAnagrafica_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CTabella1.Modificabile(CTabella.TipoBottone.Aggiungi) = True
        ' A record is deleted through its card (Actions, Delete), as it is added through one.
        CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
        AddHandler CTabella1.VistaGriglia.DoubleClick, AddressOf VistaGriglia_DoubleClick
        AddHandler CTabella1.VistaGriglia.CellValueChanged, AddressOf VistaGriglia_CellValueChanged
    End Sub

    ''' <summary>A Tabella module's cell edited in the grid (with a link's gguid_ column) is written to its record at once and queued for sync; the totals follow.</summary>
    Private Sub VistaGriglia_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(e.RowHandle)
        If Not Editabile OrElse IsNothing(Riga) OrElse IsNothing(e.Column) OrElse Not _VoceMenu.Modulo.TabellaDB.Campi.ContainsKey(e.Column.FieldName) Then Exit Sub
        Riga("tid") = MMain.NT.NTID()
        If Not MMain.DB.SalvaDatiRiga(_VoceMenu.Modulo.NomeTabella, Riga, MMain.NT.Sistema, MMain.Errore, New List(Of String) From {e.Column.FieldName, "gguid_" & e.Column.FieldName, "tid"}, True) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        CalcolaTotali()
    End Sub

    Private Sub CTabella1_EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String) Handles CTabella1.EventoBottonePremuto
        Select Case Verbo
            Case "AGGIUNGI"
                MMain.FM.AggiungiDettaglio(Me, "", _VoceMenu.Modulo, PaginaTAB, Nothing, MMain.Errore)
                If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Select
    End Sub

    ''' <summary>A double click on a row opens that record's card.</summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) OrElse Not Riga.Table.Columns.Contains("gguid") Then Exit Sub
        MMain.FM.AggiungiDettaglio(Me, CStr(Riga("gguid")), _VoceMenu.Modulo, PaginaTAB, Nothing, MMain.Errore)
        If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
    End Sub
End Class
