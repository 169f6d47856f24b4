' Lists table fields in a DevExpress grid for picking. Callers clear it with ResettaTabella, add
' rows with AggiungiRiga, then call ApplicaTabella to bind a copy of the staging DataTable. Each
' row gets a fresh GUID key that maps in DatiAggiuntivi to the caller's object array, so a
' double-click can raise ClickRiga with both. Mouse moves track the hovered row, which
' RowCellStyle paints along with selected and filter rows.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Friend Class CSelettoreCampo

    ''' <summary>
    ''' Maps each row's gguid to the object array passed to AggiungiRiga. ResettaTabella does not
    ''' clear it, so entries from earlier fills stay.
    ''' </summary>
    Public DatiAggiuntivi As New Dictionary(Of String, Object())
    ''' <summary>
    ''' Staging table: the grid only ever shows copies of it, so rows added after ApplicaTabella
    ''' appear only when ApplicaTabella is called again.
    ''' </summary>
    Dim Tabella As New DataTable

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().

        Dim ColGuid As New DataColumn
        ColGuid.ColumnName = "gguid"
        ColGuid.DataType = Type.GetType("System.String")
        Tabella.Columns.Add(ColGuid)

        Dim Col1 As New DataColumn
        Col1.ColumnName = "campo1"
        Col1.DataType = Type.GetType("System.String")
        Tabella.Columns.Add(Col1)

        Dim Col2 As New DataColumn
        Col2.ColumnName = "campo2"
        Col2.DataType = Type.GetType("System.String")
        Tabella.Columns.Add(Col2)

        Dim Col3 As New DataColumn
        Col3.ColumnName = "tipo"
        Col3.DataType = Type.GetType("System.Int32")
        Tabella.Columns.Add(Col3)

    End Sub

    Public Sub ResettaTabella()

        Tabella.Rows.Clear()
        Griglia.DataSource = Nothing

    End Sub

    ''' <summary>
    ''' Oggetto needs at least three elements. If element 2 is already a CCampo the array is kept as
    ''' is; otherwise it is filled with the bracketed name, 0 and a CCampo from DB, or one built
    ''' from the names when DB returns Nothing. With NomeCampo "Prezzo", Oggetto(0) becomes
    ''' "[Prezzo]".
    ''' </summary>
    Public Sub AggiungiRiga(NomeTabella As String, NomeCampo As String, Oggetto() As Object)

        Dim Campo As CDati.CCampo = Nothing
        If TypeOf Oggetto(2) Is CDati.CCampo Then
            Campo = Oggetto(2)
        Else
            Campo = DB.CreaCCampo(NT.Sistema, NomeTabella, NomeCampo)
            If IsNothing(Campo) Then
                Campo = New CDati.CCampo
                Campo.NomeTabella = NomeTabella
                Campo.NomeCampo = NomeCampo
                Campo.EtichettaCampo = NomeCampo
            End If
            Oggetto(0) = "[" & NomeCampo & "]"
            Oggetto(1) = 0
            Oggetto(2) = Campo
        End If

        Dim Riga As DataRow
        Riga = Tabella.NewRow

        Riga.Item("gguid") = Guid.NewGuid.ToString
        Riga.Item("campo1") = NomeTabella
        ' With the fallback CCampo the label equals the name, giving "Prezzo (Prezzo)".
        Riga.Item("campo2") = NomeCampo & " (" & Campo.EtichettaCampo & ")"

        ' The key is a new GUID, so Add will not hit a duplicate.
        DatiAggiuntivi.Add(Riga.Item("gguid"), Oggetto)

        Tabella.Rows.Add(Riga)

    End Sub

    Public Sub ApplicaTabella()

        VistaGriglia.BeginDataUpdate()
        Griglia.DataSource = Tabella.Copy
        VistaGriglia.EndDataUpdate()
        VistaGriglia.ExpandAllGroups()

    End Sub

    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle

        Try

            ' Filter row exits early, so hover and selection colours never apply to it.
            If VistaGriglia.IsFilterRow(e.RowHandle) Then
                e.Appearance.BackColor = NT.ColoreFiltro
                Exit Sub
            End If

            If e.RowHandle = HotTrackRow Then
                e.Appearance.BackColor = NT.ColoreFocusSfondoRiga
                e.Appearance.ForeColor = NT.ColoreFocusTestoRiga
            End If

            ' Checked after hover, so a hovered selected row shows selection colours.
            If VistaGriglia.IsRowSelected(e.RowHandle) Then
                e.Appearance.BackColor = NT.ColoreSelezioneSfondoRiga
                e.Appearance.ForeColor = NT.ColoreSelezioneTestoRiga
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Event ClickRiga(Selettore As CSelettoreCampo, Riga As DataRow, Oggetto() As Object)

    Private Sub VistaGriglia_MouseDown(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseDown

        Dim Hit As GridHitInfo = CType(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
        If Hit.InRowCell Then
        End If

    End Sub

    Private Sub VistaGriglia_MouseLeave(sender As Object, e As EventArgs) Handles VistaGriglia.MouseLeave
        ' Integer.MinValue means no row is hovered.
        HotTrackRow = Integer.MinValue
    End Sub

    Private Sub VistaGriglia_MouseMove(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseMove

        Dim Hit As GridHitInfo = CType(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
        If Hit.InRowCell Then
            HotTrackRow = Hit.RowHandle
        Else
            HotTrackRow = Integer.MinValue
        End If
        Hit = Nothing

    End Sub

    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs) Handles VistaGriglia.DoubleClick

        ' Uses the focused row rather than the click point. GetDataRow gives Nothing when no data
        ' row is focused, such as a group row.
        Dim Riga As DataRow = VistaGriglia.GetDataRow(VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        RaiseEvent ClickRiga(Me, Riga, DatiAggiuntivi(Riga.Item("gguid")))

    End Sub

    Dim HotTrackRowValue As Integer = Integer.MinValue
    Private Property HotTrackRow() As Integer
        Get
            Return HotTrackRowValue
        End Get
        Set(value As Integer)
            ' Both the old and new rows are refreshed so the old highlight is cleared. The hand
            ' cursor appears only for non-negative handles, which are data rows.
            If Me.HotTrackRowValue <> value Then
                Dim OldHotTrackRow As Integer = HotTrackRowValue
                Me.HotTrackRowValue = value
                VistaGriglia.RefreshRow(OldHotTrackRow)
                VistaGriglia.RefreshRow(HotTrackRowValue)
                Try
                    If HotTrackRowValue >= 0 Then
                        Griglia.Cursor = Cursors.Hand
                    Else
                        Griglia.Cursor = Cursors.Default
                    End If
                Catch ex As Exception

                End Try

            End If
        End Set
    End Property

End Class
