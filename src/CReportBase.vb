' A user control that builds a vertical grid of report filters and lets callers read and write
' each filter's value by a key. AggiungiRiga adds typed editor rows or title rows, and
' AggiungiSottoTabella adds a button row that opens a floating picker box. Both methods use the
' first element of the key array as the key and can nest the new row under a parent row. Plain
' filter rows live in one dictionary and picker rows in another, so the indexer and Valore only
' see the first, while ValoreSottoTabella only sees the second. Picker buttons come back through
' BottoneRigaSottoTabella, which finds its box from the focused row's Tag.
Imports DevExpress.XtraVerticalGrid.Rows
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraVerticalGrid
Imports Zenrerex.CPocketSell
Imports NCalc
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraVerticalGrid.ViewInfo
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MoonSharp.Interpreter

Friend Class CReportBase
    Inherits UserControl
    ''' <summary>
    ''' Keyed by Verbo(0); holds the editor rows made by AggiungiRiga, but never title rows.
    ''' </summary>
    Private ElencoFiltri As New Dictionary(Of String, EditorRow)
    ''' <summary>
    ''' Keyed by Verbo(0); holds the picker boxes made by AggiungiSottoTabella.
    ''' </summary>
    Private ListaBOXReport As New Dictionary(Of String, CBoxSTReport)

    Public Sub New()
        InitializeComponent()
        CTabella1.VisualizzaBottoni = False

        Me.BackColor = NT.ColoreSfondo
        Me.CTabella1.Sfondo = NT.ColoreSfondo
        Me.TableLayoutPanel1.BackColor = NT.ColoreSfondo
        Me.TableLayoutPanel3.BackColor = NT.ColoreSfondo
        Me.TableLayoutPanel4.BackColor = NT.ColoreSfondo

        ' Users are loaded here so that Utenti rows added later can fill their combo from
        ' NT.Sistema.ListaUtenti.
        NT.Sistema.CaricaListaUtenti(Errore)
    End Sub

    ''' <summary>
    ''' Unknown keys, title rows and picker rows all return Nothing here.
    ''' </summary>
    Default Public ReadOnly Property RigaValore(Verbo As String) As DevExpress.XtraVerticalGrid.Rows.EditorRow
        Get
            If ElencoFiltri.ContainsKey(Verbo) Then
                Return ElencoFiltri.Item(Verbo)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property ValoreSottoTabella(Verbo As String) As String
        Get
            If ListaBOXReport.ContainsKey(Verbo) Then
                Return ListaBOXReport(Verbo).Valore
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' The getter returns an empty string for an unknown key, and the setter ignores such a key
    ''' without raising an error.
    ''' </summary>
    Public Property Valore(Verbo As String) As Object
        Get
            If ElencoFiltri.ContainsKey(Verbo) Then
                Return ElencoFiltri.Item(Verbo).Properties.Value
            Else
                Return ""
            End If
        End Get
        Set(value As Object)
            If ElencoFiltri.ContainsKey(Verbo) Then
                ElencoFiltri.Item(Verbo).Properties.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared by every picker row: button Tag "0" opens the box and "1" clears it. The box is found
    ''' through the focused row's Tag(0), which is the key array stored when the row was made.
    ''' </summary>
    Public Sub BottoneRigaSottoTabella(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim btn As DevExpress.XtraEditors.ButtonEdit = sender
        If e.Button.Tag = "0" Then
            Dim bx As CBoxSTReport = ListaBOXReport(Me.VGridControl2.FocusedRow.Tag(0))
            Dim rectrighe As RowViewInfoReadOnlyCollection = Me.VGridControl2.ViewInfo.RowsViewInfo

            ' Falls back to the first visible row's rectangle when the focused row is not among
            ' the visible row infos.
            Dim rect As Rectangle = rectrighe(0).RowRect
            For Each rigavi In rectrighe
                If rigavi.Row.Equals(Me.VGridControl2.FocusedRow) Then
                    rect = rigavi.RowRect
                    Exit For
                End If
            Next
            ' Opens the drop-down just under the row's bottom-left corner, in screen coordinates.
            bx.Contenitore.Show(Me.VGridControl2.PointToScreen(New Point(rect.Left, rect.Bottom)))
        End If
        If e.Button.Tag = "1" Then
            Dim bx As CBoxSTReport = ListaBOXReport(Me.VGridControl2.FocusedRow.Tag(0))
            ' Clears both the box's stored value and the text shown in the grid so that they stay
            ' in step.
            bx.Valore = ""
            bx.Riga.Properties.Value = ""
        End If
        Return
    End Sub

    ''' <summary>
    ''' Returns the new row, or Nothing with errore set. A duplicate is only checked against
    ''' ElencoFiltri, so a repeated picker key reaches ListaBOXReport.Add, throws there, and comes
    ''' back as E345.
    ''' </summary>
    Public Function AggiungiSottoTabella(Verbo() As Object, NomeTabella As String, NomeCampo As String, ByRef errore As CErrore, Optional RigaPadre As DevExpress.XtraVerticalGrid.Rows.BaseRow = Nothing) As DevExpress.XtraVerticalGrid.Rows.EditorRow

        errore.Reset()

        Try
            ' An empty key skips the duplicate check altogether.
            If Verbo(0) <> "" AndAlso ElencoFiltri.ContainsKey(Verbo(0)) Then
                errore.CodiceErrore = "E344"
                errore.MessaggioErrore = NT.TR("FILTERREPORTALEX")
                Return Nothing
            Else
                ' Field metadata supplies the caption. Nothing here means the table and field pair
                ' was not resolved, which gives error code "-".
                Dim campo As CDati.CCampo = MMain.DB.CreaCCampo(NT.Sistema, NomeTabella, NomeCampo)
                If Not (IsNothing(campo)) Then
                    Dim row As DevExpress.XtraVerticalGrid.Rows.EditorRow = New EditorRow
                    row.Properties.Caption = campo.EtichettaCampo
                    row.Height = 25
                    row.Tag = Verbo

                    Dim btn As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
                    With btn
                        ' Typing is disabled, so the value can only change through the picker box
                        ' or the delete button.
                        .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                        .Buttons.Clear()
                        Dim BottoneGrid As New EditorButton
                        BottoneGrid.Kind = ButtonPredefines.Glyph
                        BottoneGrid.Tag = "0"
                        btn.Buttons.Add(BottoneGrid)
                        Dim BottoneDelete As New EditorButton
                        BottoneDelete.Kind = ButtonPredefines.Delete
                        BottoneDelete.Tag = "1"
                        btn.Buttons.Add(BottoneDelete)
                        AddHandler btn.ButtonClick, AddressOf BottoneRigaSottoTabella
                    End With
                    row.Properties.RowEdit = btn

                    Dim cbx As New CBoxSTReport
                    cbx.Riga = row
                    cbx.Campo = campo

                    Dim tscbx As New ToolStripDropDown()
                    cbx.Contenitore = tscbx

                    ' The box is hosted inside a ToolStripDropDown so that it can float over the
                    ' form when BottoneRigaSottoTabella shows it.
                    Dim btscbx As New ToolStripControlHost(cbx)
                    cbx.Contenitore.Items.Add(btscbx)

                    ListaBOXReport.Add(Verbo(0), cbx)
                    If Not IsNothing(RigaPadre) Then
                        RigaPadre.ChildRows.Add(row)
                    Else
                        Me.VGridControl2.Rows.Add(row)
                    End If

                    Return row
                Else
                    errore.CodiceErrore = "-"
                    errore.MessaggioErrore = NT.TR("PARAMNOTVALID")
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E345"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Title rows are never stored in ElencoFiltri, so their keys may repeat and the indexer never
    ''' finds them.
    ''' </summary>
    Public Function AggiungiRiga(Tipo As TipoRiga, Etichetta As String, Verbo() As Object, ByRef errore As CErrore, Optional RigaPadre As DevExpress.XtraVerticalGrid.Rows.BaseRow = Nothing) As DevExpress.XtraVerticalGrid.Rows.BaseRow

        errore.Reset()

        Try
            If Verbo(0) <> "" AndAlso ElencoFiltri.ContainsKey(Verbo(0)) Then
                errore.CodiceErrore = "E346"
                errore.MessaggioErrore = NT.TR("FILTERREPORTALEX")
                Return Nothing
            Else
                Dim row As DevExpress.XtraVerticalGrid.Rows.BaseRow = Nothing
                Select Case Tipo
                    Case TipoRiga.Utenti
                        row = New EditorRow
                        row.Properties.Caption = Etichetta
                        row.Height = 25
                        row.Tag = Verbo

                        Dim rp As New RepositoryItemComboBox
                        rp.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                        ' The localized "all" entry comes first, followed by each user's value
                        ' from ListaUtenti, and "all" is the default selection.
                        rp.Items.Add(NT.TR("ALLS"))
                        Dim lstutenti As List(Of String) = NT.Sistema.ListaUtenti.Keys.ToList
                        For Each utente In lstutenti
                            rp.Items.Add(NT.Sistema.ListaUtenti(utente))
                        Next

                        row.Properties.RowEdit = rp
                        row.Properties.Value = NT.TR("ALLS")

                        ElencoFiltri.Add(Verbo(0), row)

                    Case TipoRiga.Testo
                        row = New EditorRow
                        row.Properties.Caption = Etichetta
                        row.Height = 25
                        row.Tag = Verbo
                        row.Properties.Value = ""

                        ElencoFiltri.Add(Verbo(0), row)

                    Case TipoRiga.Titolo
                        row = New DevExpress.XtraVerticalGrid.Rows.CategoryRow
                        row.Height = 25
                        row.Tag = Verbo
                        row.Properties.Caption = Etichetta

                    Case TipoRiga.Check
                        row = New EditorRow
                        row.Properties.Caption = Etichetta
                        row.Height = 25
                        row.Tag = Verbo

                        Dim rp As New RepositoryItemCheckEdit
                        row.Properties.RowEdit = rp
                        ' The check editor stores 1 or 0 instead of a Boolean, so Valore returns 0
                        ' until the box is ticked.
                        rp.ValueChecked = 1
                        rp.ValueUnchecked = 0
                        row.Properties.Value = 0

                        ElencoFiltri.Add(Verbo(0), row)

                    Case TipoRiga.Data
                        row = New EditorRow
                        row.Properties.Caption = Etichetta
                        row.Height = 25
                        row.Tag = Verbo

                        ' A date row starts with no value, unlike the text and check rows, which
                        ' get "" and 0.
                        Dim rp As New RepositoryItemDateEdit
                        row.Properties.RowEdit = rp

                        ElencoFiltri.Add(Verbo(0), row)

                End Select

                ' With a parent the row is nested under it; otherwise it becomes a top-level row
                ' of the grid.
                If Not IsNothing(RigaPadre) Then
                    RigaPadre.ChildRows.Add(row)
                Else
                    Me.VGridControl2.Rows.Add(row)
                End If

                Return row
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E347"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nessuna matches no Case in AggiungiRiga, so for that value no row is built.
    ''' </summary>
    Public Enum TipoRiga
        Nessuna = 0
        Titolo = 1
        Check = 2
        Data = 3
        Testo = 4
        Utenti = 5
    End Enum

End Class
