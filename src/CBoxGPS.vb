' Shows geocoded address candidates in a grid inside a drop-down and, on a left click, copies the
' chosen address and coordinates back to an owner. Elenco turns a JSON array into a four-column
' DataTable bound to the grid. MouseMove and MouseLeave set HotTrackRow, whose setter repaints
' rows so RowCellStyle can colour the hovered one. On a click the pick goes to ControlloPadre's
' fields, the focused row of VistaGrigliaPadre when TabellaPadre is set, or both. Either target
' may also be saved at once with an UPDATE keyed by gguid; Contenitore is closed afterwards, so it
' must be assigned before any click.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Friend Class CBoxGPS
    Public Contenitore As ToolStripDropDown = Nothing
    ''' <summary>
    ''' Integer.MinValue is the "no row hovered" sentinel; the setter gives the hand cursor only to
    ''' handles of zero or more.
    ''' </summary>
    Private HotTrackRowValue As Integer = Integer.MinValue

    Private _ControlloPadre As CPosizioneGeografica = Nothing
    ''' <summary>
    ''' Read only when TabellaPadre is set, so it must be assigned whenever TabellaPadre is.
    ''' </summary>
    Private _VistaGrigliaPadre As DevExpress.XtraGrid.Views.Grid.GridView
    Private _Dettaglio As IDettaglio = Nothing
    Property ControlloPadre() As CPosizioneGeografica
        Set(value As CPosizioneGeografica)
            _ControlloPadre = value
        End Set
        Get
            Return _ControlloPadre
        End Get
    End Property
    Property VistaGrigliaPadre() As DevExpress.XtraGrid.Views.Grid.GridView
        Set(value As DevExpress.XtraGrid.Views.Grid.GridView)
            _VistaGrigliaPadre = value
        End Set
        Get
            Return _VistaGrigliaPadre
        End Get
    End Property
    Property Dettaglio() As IDettaglio
        Set(value As IDettaglio)
            _Dettaglio = value
        End Set
        Get
            Return _Dettaglio
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
        ' Putting the panel at the origin and copying its size makes the control's bounds match
        ' the panel exactly.
        TableLayoutPanel1.Left = 0
        TableLayoutPanel1.Top = 0
        Me.Width = TableLayoutPanel1.Width
        Me.Height = TableLayoutPanel1.Height
        Griglia.LookAndFeel.SkinName = SkinTabella
        Me.BackColor = NT.ColoreSfondoFinestre
        TableLayoutPanel1.BackColor = NT.ColoreSfondoFinestre
        GridColumn1.Caption = NT.TR("SELECTADDRESS")
    End Sub
    ''' <summary>
    ''' Used only as a switch: when it is not Nothing, the pick is written into the focused row of
    ''' VistaGrigliaPadre.
    ''' </summary>
    Private _TabellaPadre As CTabella = Nothing
    Property TabellaPadre() As CTabella
        Set(value As CTabella)
            _TabellaPadre = value
        End Set
        Get
            Return _TabellaPadre
        End Get
    End Property
    ''' <summary>
    ''' Each assignment builds a new table and replaces the grid's data source; nothing from earlier
    ''' lists is kept.
    ''' </summary>
    WriteOnly Property Elenco As JArray
        Set(value As JArray)
            Dim dtDati As New DataTable
            Dim dcDati As DataColumn
            dcDati = New DataColumn
            dcDati.ColumnName = "indirizzo"
            dcDati.DataType = System.Type.GetType("System.String")
            dtDati.Columns.Add(dcDati)
            dcDati = New DataColumn
            dcDati.ColumnName = "posizione"
            dcDati.DataType = System.Type.GetType("System.String")
            dtDati.Columns.Add(dcDati)
            dcDati = New DataColumn
            dcDati.ColumnName = "lat"
            dcDati.DataType = System.Type.GetType("System.Double")
            dtDati.Columns.Add(dcDati)
            dcDati = New DataColumn
            dcDati.ColumnName = "lng"
            dcDati.DataType = System.Type.GetType("System.Double")
            dtDati.Columns.Add(dcDati)
            ' Every element must be a JObject with "formatted" and a "location" object holding
            ' "lat" and "lng". A missing key yields Nothing and the indexing throws, and a
            ' non-object element fails the cast.
            For Each oggetto As JObject In value
                Dim dr As DataRow = dtDati.NewRow
                dr("indirizzo") = oggetto("formatted").ToString
                ' posizione holds the coordinates as JSON text. For example, lat 45.5 and lng 9.2
                ' become {"lat":45.5,"lng":9.2}, which is later written to the dat_ column.
                Dim DictArgs As New Dictionary(Of String, Object)
                DictArgs.Add("lat", oggetto("location")("lat"))
                DictArgs.Add("lng", oggetto("location")("lng"))
                dr("posizione") = JsonConvert.SerializeObject(DictArgs)
                ' Numeric copies are kept so the lat_ and lng_ targets receive Doubles rather than
                ' text.
                dr("lat") = oggetto("location")("lat").ToObject(Of Double)
                dr("lng") = oggetto("location")("lng").ToObject(Of Double)
                dtDati.Rows.Add(dr)
            Next
            Griglia.DataSource = dtDati
        End Set
    End Property
    Private Sub VistaGriglia_MouseLeave(sender As Object, e As EventArgs) Handles VistaGriglia.MouseLeave
        HotTrackRow = Integer.MinValue
    End Sub
    Private Sub VistaGriglia_MouseMove(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseMove
        ' The hit test uses the mouse position in the view's own coordinates, as given by the
        ' event.
        Dim info As GridHitInfo = DirectCast(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
        If info.InRowCell Then
            HotTrackRow = info.RowHandle
        Else
            ' Headers, empty space and other non-cell areas clear the highlight.
            HotTrackRow = Integer.MinValue
        End If
        info = Nothing
    End Sub
    ''' <summary>
    ''' Errors are swallowed so a styling failure cannot interrupt grid painting.
    ''' </summary>
    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle
        Try
            ' Checking the filter row first keeps its colour even when it is hovered.
            If VistaGriglia.IsFilterRow(e.RowHandle) Then
                e.Appearance.BackColor = NT.ColoreFiltro
            ElseIf (e.RowHandle = HotTrackRow) Then
                e.Appearance.BackColor = NT.ColoreFocusSfondoRiga
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Property HotTrackRow() As Integer
        Get
            Return HotTrackRowValue
        End Get
        Set(value As Integer)
            ' Returning early skips repainting on every mouse move within the same row.
            If HotTrackRowValue = value Then Return
            Dim oldHotTrackRow As Integer = HotTrackRowValue
            HotTrackRowValue = value
            ' Both rows are refreshed: the old one to drop its highlight and the new one to show
            ' it.
            VistaGriglia.RefreshRow(oldHotTrackRow)
            VistaGriglia.RefreshRow(HotTrackRowValue)
            Try
                If HotTrackRowValue >= 0 Then
                    Griglia.Cursor = Cursors.Hand
                Else
                    Griglia.Cursor = Cursors.Default

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Private Sub VistaGriglia_MouseDown(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseDown
        Dim info As GridHitInfo = DirectCast(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
        If info.InRowCell Then
            ' Clicks in the filter row are ignored so typing a filter never picks an address.
            If VistaGriglia.IsFilterRow(info.RowHandle) Then Exit Sub
            If e.Button = MouseButtons.Left Then
                Dim riga As DataRow = VistaGriglia.GetDataRow(info.RowHandle)
                If IsNothing(riga) Then Exit Sub
                If Not IsNothing(_ControlloPadre) Then
                    ' The target field is named by Campo.NomeCampo, and its companions use the
                    ' prefixes dat_, lat_ and lng_. For example, field "sede" also fills dat_sede,
                    ' lat_sede and lng_sede.
                    _ControlloPadre.ValoreCampo(False) = riga("indirizzo")
                    _ControlloPadre.ElencoCampi(_ControlloPadre.Campo.NomeCampo)(False) = riga("indirizzo")
                    _ControlloPadre.ElencoCampi("dat_" & _ControlloPadre.Campo.NomeCampo)(False) = riga("posizione")
                    _ControlloPadre.ElencoCampi("lat_" & _ControlloPadre.Campo.NomeCampo)(False) = riga("lat")
                    _ControlloPadre.ElencoCampi("lng_" & _ControlloPadre.Campo.NomeCampo)(False) = riga("lng")
                    ' The record is written to the database only when gguid is not empty;
                    ' otherwise the values stay in ElencoCampi.
                    If _ControlloPadre.ElencoCampi("gguid")(False) <> "" Then
                        ' The UPDATE sets tid, ut, the address, both coordinates and the JSON
                        ' text. Text values go through CONVAP and numbers through CONVI.
                        Dim query As String = "UPDATE " & _ControlloPadre.Campo.NomeTabella & " SET tid=" & NT.NTID() & ","
                        query = query & "ut='" & NT.CONVAP(NT.Sistema.NomeUtente & "") & "',"
                        query = query & _ControlloPadre.Campo.NomeCampo & "='" & NT.CONVAP(_ControlloPadre.ElencoCampi(_ControlloPadre.Campo.NomeCampo)(False)) & "',"
                        query = query & "lat_" & _ControlloPadre.Campo.NomeCampo & "=" & NT.CONVI(_ControlloPadre.ElencoCampi("lat_" & _ControlloPadre.Campo.NomeCampo)(False)) & ","
                        query = query & "lng_" & _ControlloPadre.Campo.NomeCampo & "=" & NT.CONVI(_ControlloPadre.ElencoCampi("lng_" & _ControlloPadre.Campo.NomeCampo)(False)) & ","
                        query = query & "dat_" & _ControlloPadre.Campo.NomeCampo & "='" & NT.CONVAP(_ControlloPadre.ElencoCampi("dat_" & _ControlloPadre.Campo.NomeCampo)(False)) & "' WHERE gguid='" & NT.CONVAP(_ControlloPadre.ElencoCampi("gguid")(False).ToString()) & "'"
                        ' On failure the error is shown and the handler exits before the grid
                        ' branch, the confirmation and closing, so the drop-down stays open.
                        If NT.Sistema.EseguiSQL(query, Errore, "243", False) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If
                End If
                If Not IsNothing(_TabellaPadre) Then
                    ' The focused column's editor must be a RepositoryItemButtonEdit, or this cast
                    ' throws.
                    Dim TipoControllo As DevExpress.XtraEditors.Controls.TextEditStyles = CType(_VistaGrigliaPadre.FocusedColumn.ColumnEdit, RepositoryItemButtonEdit).TextEditStyle
                    Dim NomeCampo As String = ""
                    Dim NomeTabella As String = ""
                    ' The column Tag may be a CCampo or a CCampoControllo. If it is neither,
                    ' NomeCampo stays empty and the row assignments below fail.
                    If TypeOf _VistaGrigliaPadre.FocusedColumn.Tag Is CDati.CCampo Then
                        Dim cc As CDati.CCampo = CType(_VistaGrigliaPadre.FocusedColumn.Tag, CDati.CCampo)
                        NomeCampo = cc.NomeCampo
                        NomeTabella = cc.NomeTabella
                    End If
                    If TypeOf _VistaGrigliaPadre.FocusedColumn.Tag Is CDati.CCampoControllo Then
                        Dim cc As CDati.CCampoControllo = CType(_VistaGrigliaPadre.FocusedColumn.Tag, CDati.CCampoControllo)
                        NomeCampo = cc.NomeCampo
                        NomeTabella = cc.NomeTabella
                    End If
                    ' The parent row must contain the field, its lat_, lng_ and dat_ companions,
                    ' gguid and NN.
                    Dim rigapadre As DataRow = _VistaGrigliaPadre.GetDataRow(_VistaGrigliaPadre.FocusedRowHandle)
                    rigapadre(NomeCampo) = riga("indirizzo")
                    rigapadre("lat_" & NomeCampo) = riga("lat")
                    rigapadre("lng_" & NomeCampo) = riga("lng")
                    rigapadre("dat_" & NomeCampo) = riga("posizione")
                    ' With HideTextEditor the pick is saved at once. Otherwise the row is only
                    ' flagged through its NN column.
                    If TipoControllo = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor Then
                        Dim query As String = "UPDATE " & NomeTabella & " SET tid=" & NT.NTID() & ","
                        query = query & "ut='" & NT.CONVAP(NT.Sistema.NomeUtente & "") & "',"
                        query = query & NomeCampo & "='" & NT.CONVAP(rigapadre(NomeCampo)) & "',"
                        query = query & "lat_" & NomeCampo & "=" & NT.CONVI(rigapadre("lat_" & NomeCampo)) & ","
                        query = query & "lng_" & NomeCampo & "=" & NT.CONVI(rigapadre("lng_" & NomeCampo)) & ","
                        query = query & "dat_" & NomeCampo & "='" & NT.CONVAP(rigapadre("dat_" & NomeCampo)) & "' WHERE gguid='" & NT.CONVAP(rigapadre("gguid").ToString()) & "'"
                        If NT.Sistema.EseguiSQL(query, Errore, "244", False) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    Else
                        rigapadre("NN") = True
                    End If
                    ' Repaints the parent row so the new address shows without moving focus.
                    _VistaGrigliaPadre.RefreshRow(_VistaGrigliaPadre.FocusedRowHandle)
                End If
                ' Runs whether or not either target was set, so a click with no owner still
                ' confirms and closes.
                FM.VisualizzaConferma(NT.TR("GPSACQUIRED"))
                Contenitore.Close()
            End If
        End If
        info = Nothing
    End Sub
End Class
