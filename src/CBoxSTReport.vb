' Implements a drop-down picker that lists the records of a database table in a grid so the user
' can choose one for a field. Assigning Campo (or NomeTabella) builds the query, loads the grid
' and prepares the Abbinamento and Espressione strings used later. Typing in TextEdit1 narrows the
' grid through its find filter, and mouse movement highlights the row under the pointer. A left
' click on a data row, or Enter when only one row is left, completes the selection. It stores the
' result in Valore, RigaSelezionata and the attached editor row, raises EventoRigaSelezionata and
' closes Contenitore.
Imports DevExpress.XtraEditors.Controls
Imports NCalc
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq

Friend Class CBoxSTReport
    ''' <summary>
    ''' Host drop-down that is closed after every selection, so it must be assigned before the user
    ''' can pick a row.
    ''' </summary>
    Public Contenitore As System.Windows.Forms.ToolStripDropDown = Nothing
    Private _Campo As CDati.CCampo = Nothing
    ''' <summary>
    ''' Grid handle of the row under the pointer; Integer.MinValue means no row is hovered.
    ''' </summary>
    Private HotTrackRowValue As Integer = Integer.MinValue

    'Evento
    Public Event EventoRigaSelezionata(ByVal Riga As DataRow)

    'Nome della tabella
    Private _NomeTabella As String = ""
    ''' <summary>
    ''' Filled from the field's "cond" parameter when present; otherwise stays empty.
    ''' </summary>
    Private _Condizioni As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private StringaSQLOriginale As String = ""
    ''' <summary>
    ''' Text passed to DB.CreaAbbinamenti to build the display value written into the editor row.
    ''' </summary>
    Public Abbinamento As String = ""
    ''' <summary>
    ''' Prefix of Valore, for example "gguid_cliente='" when the field is named cliente.
    ''' </summary>
    Public Espressione As String = ""
    Public Sub New()

        '' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Gestione del bottone principale 
        XtraTabControl1.Left = 0
        XtraTabControl1.Top = 0
        Width = XtraTabControl1.Width
        Height = XtraTabControl1.Height
        XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False

        TextEdit1.Properties.AppearanceFocused.Options.UseBackColor = True
        TextEdit1.Properties.AppearanceFocused.Options.UseForeColor = True
        TextEdit1.Properties.AppearanceFocused.BackColor = NT.ColoreFocusCampo
        TextEdit1.Properties.AppearanceFocused.ForeColor = NT.ColoreTestoFocusCampo

        'Colori Skin
        TextEdit1.Properties.LookAndFeel.SkinName = SkinControllo
        Griglia.LookAndFeel.SkinName = SkinTabella
        Me.BackColor = NT.ColoreSfondoFinestre
        TableLayoutPanel1.BackColor = NT.ColoreSfondoFinestre
    End Sub

    ''' <summary>
    ''' Setting the table regenerates the grid columns and reloads every row that has eli=0 and
    ''' arc&lt;9000, ordered by IND, without any extra condition. Errors are shown to the user and
    ''' leave the grid as it was.
    ''' </summary>
    Public Property NomeTabella
        Get
            Return _NomeTabella
        End Get
        Set(ByVal value)
            _NomeTabella = value
            Try
                If Not DB.GeneraGrigliaDati(NT.Sistema, _NomeTabella, VistaGriglia, False, Errore) Then

                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Property

                End If


                StringaSQLOriginale = "SELECT * FROM " & _NomeTabella & " WHERE eli=0 AND arc<9000 ORDER BY IND"
                DB.CreaCTabellaDB(NT.Sistema, _NomeTabella)
                Dim Tabella = NT.Sistema.Tabella(StringaSQLOriginale)
                Griglia.DataSource = Tabella
            Catch ex As Exception
                FM.VisualizzaErrore(ex.Message)

            End Try

        End Set
    End Property

    Public Property Campo As CDati.CCampo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampo)

            ' Assigning Nothing is ignored, so the previous field and grid stay in place.
            If Not IsNothing(value) Then
                _Campo = value

                Dim NomeTabellaSel As String
                Try
                    If _Campo.Parametri.ContainsKey("ntab") Then
                        NomeTabellaSel = _Campo.Parametri("ntab")
                        _NomeTabella = NomeTabellaSel
                    Else
                        ' Without "ntab" the field is stored, but the grid, query and Espressione
                        ' are left unchanged.
                        Exit Property
                    End If
                    If Not DB.GeneraGrigliaDati(NT.Sistema, _NomeTabella, VistaGriglia, False, Errore) Then

                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Property

                    End If

                    Dim Cond As String = ""
                    If _Campo.Parametri.ContainsKey("cond") Then
                        Cond = _Campo.Parametri("cond")
                    End If
                    If Cond <> "" Then
                        ' With cond "x=1" and table T the final query is "SELECT * FROM T WHERE
                        ' eli=0 AND arc<9000 AND (x=1) ORDER BY IND". The parentheses keep an OR
                        ' inside the condition from escaping the fixed filters.
                        StringaSQLOriginale = "SELECT * FROM " & _NomeTabella & " WHERE eli=0 AND arc<9000 AND (" & Cond & ")"
                        _Condizioni = NT.EstraiDizionarioCondizioni(_Campo.Parametri("cond").ToString)
                    Else
                        StringaSQLOriginale = "SELECT * FROM " & _NomeTabella & " WHERE eli=0 AND arc<9000"
                    End If
                    Dim TabellaDB = DB.CreaCTabellaDB(NT.Sistema, _NomeTabella)

                    StringaSQLOriginale = StringaSQLOriginale & " ORDER BY IND"


                    Dim Tabella = NT.Sistema.Tabella(StringaSQLOriginale)
                    Griglia.DataSource = Tabella

                    'Determino l'abbinamento se definito
                    If _Campo.Parametri.ContainsKey("ABBI") Then
                        Dim AbbinamentoVettore As JArray = _Campo.Parametri("ABBI")
                        If AbbinamentoVettore.Count > 0 Then
                            ' Only the first entry of the ABBI array is used, through its FROM
                            ' value.
                            Abbinamento = AbbinamentoVettore(0).Item("FROM").ToString
                        End If
                    End If

                    ' A list_layout title in the table's parameters overrides any ABBI value read
                    ' just above, because it is assigned afterwards.
                    If TabellaDB.Parametri.ContainsKey("list_layout") Then
                        Dim ListLayoutPar As JObject = TabellaDB.Parametri("list_layout")
                        Abbinamento = ListLayoutPar.Item("title").ToString

                    End If

                    ' The closing quote is added at selection time, after the row's gguid.
                    Espressione = "gguid_" & Campo.NomeCampo & "='"

                Catch ex As Exception

                    FM.VisualizzaErrore(ex.Message)
                    Exit Property
                End Try

            End If
        End Set
    End Property
    Private _Riga As DevExpress.XtraVerticalGrid.Rows.EditorRow = Nothing
    ''' <summary>
    ''' Editor row of a vertical grid that receives the display text of the chosen record; it may be
    ''' left unset, and then only Valore and the event carry the result.
    ''' </summary>
    Public Property Riga() As DevExpress.XtraVerticalGrid.Rows.EditorRow
        Get
            Return _Riga

        End Get
        Set(ByVal value As DevExpress.XtraVerticalGrid.Rows.EditorRow)
            _Riga = value
        End Set
    End Property
    ''' <summary>
    ''' After a selection this holds Espressione, the row's gguid and a closing quote, for example
    ''' gguid_cliente='abc'.
    ''' </summary>
    Public Valore As String = ""

    Public RigaSelezionata As DataRow = Nothing

    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle

        Try
            ' The filter row colour takes precedence over the hover colour.
            If Me.VistaGriglia.IsFilterRow(e.RowHandle) Then
                e.Appearance.BackColor = NT.ColoreFiltro
            ElseIf e.RowHandle = Me.HotTrackRow Then
                e.Appearance.BackColor = NT.ColoreFocusSfondoRiga
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changing the hovered row repaints both the old and the new row, so RowCellStyle clears the
    ''' old highlight and draws the new one. Handles of zero or more show a hand cursor.
    ''' </summary>
    Private Property HotTrackRow As Integer
        Get
            Return HotTrackRowValue
        End Get
        Set(ByVal value As Integer)
            ' Skipping equal values avoids repainting on every mouse move inside the same row.
            If HotTrackRowValue <> value Then
                Dim PrevHotTrackRow As Integer = HotTrackRowValue
                HotTrackRowValue = value
                VistaGriglia.RefreshRow(PrevHotTrackRow)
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
    Private Sub VistaGriglia_MouseLeave(sender As Object, e As EventArgs) Handles VistaGriglia.MouseLeave
        HotTrackRow = Integer.MinValue
    End Sub

    Private Sub VistaGriglia_MouseMove(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseMove
        Dim view As GridView = CType(sender, GridView)
        Dim hInfo As GridHitInfo = view.CalcHitInfo(New Point(e.X, e.Y))
        ' Only data cells count as hovered; headers and empty space clear the highlight.
        If hInfo.InRowCell Then
            HotTrackRow = hInfo.RowHandle
        Else
            HotTrackRow = Integer.MinValue
        End If
        hInfo = Nothing
    End Sub

    Private Sub VistaGriglia_MouseDown(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseDown

        Dim pippo = CType(sender, GridView)
        Dim hInfo As GridHitInfo = pippo.CalcHitInfo(New Point(e.X, e.Y))

        ' Seleziono la riga... Mi serve per la modifica...
        If hInfo.InRowCell Then

            ' Mi assicuro di non aver cliccato sulla riga dei filtri
            If Me.VistaGriglia.IsFilterRow(hInfo.RowHandle) Then Exit Sub

            If e.Button = System.Windows.Forms.MouseButtons.Left Then


                Dim RigaDatiSel As DataRow = pippo.GetDataRow(hInfo.RowHandle)
                If Not IsNothing(_Riga) Then
                    ' The editor row is updated first, so its value is already in place when the
                    ' event handlers run.
                    _Riga.Properties.Value = DB.CreaAbbinamenti(NT.Sistema, RigaDatiSel, Abbinamento, True)
                End If
                Valore = Espressione & RigaDatiSel("gguid") & "'"
                RigaSelezionata = RigaDatiSel

                ' Clearing the search text and the find filter resets the list for the next time
                ' the drop-down opens.
                TextEdit1.Text = ""

                VistaGriglia.ApplyFindFilter("")
                CancelSelection()
                RaiseEvent EventoRigaSelezionata(RigaDatiSel)
                Contenitore.Close()


            End If
        End If


        hInfo = Nothing

    End Sub

    ''' <summary>
    ''' Each keystroke reapplies the find filter to all columns, and the selection is cleared so no
    ''' stale highlight remains.
    ''' </summary>
    Private Sub TextEdit1_EditValueChanged(sender As Object, e As EventArgs) Handles TextEdit1.EditValueChanged
        VistaGriglia.ApplyFindFilter(TextEdit1.Text)
        CancelSelection()

    End Sub

    ''' <summary>
    ''' The editor button empties the search and restores the full list.
    ''' </summary>
    Private Sub TextEdit1_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        TextEdit1.Text = ""
        VistaGriglia.ApplyFindFilter("")
        CancelSelection()
    End Sub

    Private Sub TextEdit1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextEdit1.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Devo vedere se c'è solo una riga visibile nella griglia...
            If VistaGriglia.RowCount = 1 Then

                Dim RigaDatiSel As DataRow = VistaGriglia.GetDataRow(0)
                If Not IsNothing(_Riga) Then
                    _Riga.Properties.Value = DB.CreaAbbinamenti(NT.Sistema, RigaDatiSel, Abbinamento, True)
                End If
                Valore = Espressione & RigaDatiSel("gguid") & "'"
                RigaSelezionata = RigaDatiSel

                TextEdit1.Text = ""

                VistaGriglia.ApplyFindFilter("")
                CancelSelection()
                RaiseEvent EventoRigaSelezionata(RigaDatiSel)

                Contenitore.Close()


            End If

        End If

    End Sub
End Class
