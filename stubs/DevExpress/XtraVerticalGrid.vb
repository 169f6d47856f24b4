' Stand-in for DevExpress.XtraVerticalGrid: a property grid of caption/value rows hosting a WinForms DataGridView.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraVerticalGrid.Rows

Namespace DevExpress.XtraVerticalGrid

    ''' <summary>Rows of a caption and a value; category rows head their child rows. The user edits the values in place.</summary>
    Public Class VGridControl
        Inherits UserControl
        Implements ISupportInitialize

        Friend ReadOnly Griglia As New DevExpress.XtraGrid.GrigliaConEditor
        Private ReadOnly Editor As DevExpress.XtraGrid.EditorInCella
        Private ReadOnly Righe As New List(Of BaseRow)
        Private mAggiornamento As Integer
        Private mCostruendo As Boolean
        Private mFocus As BaseRow

        Public ReadOnly Property Rows As VGridRows
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        ''' <summary>
        ''' LookAndFeel is created but nothing here reads it, so skins or styles set on it change
        ''' nothing; in DevExpress it decides how the control is painted.
        ''' </summary>
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        Public ReadOnly Property Appearance As New VGridAppearanceCollection
        Public ReadOnly Property ViewInfo As DevExpress.XtraVerticalGrid.ViewInfo.VGridViewInfo
        ''' <summary>
        ''' LayoutStyle is stored but never read, so the rows always show as one caption column
        ''' beside one value column; in DevExpress this property changes how the grid is laid out.
        ''' </summary>
        Public Property LayoutStyle As LayoutViewStyle = LayoutViewStyle.BandsView

        Public Sub New()
            Rows = New VGridRows(Me, Nothing)
            ViewInfo = New DevExpress.XtraVerticalGrid.ViewInfo.VGridViewInfo(Me)
            With Griglia
                .Dock = DockStyle.Fill
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .ColumnHeadersVisible = False
                .RowHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .MultiSelect = False
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                .BackgroundColor = SystemColors.Window
                .BorderStyle = BorderStyle.None
                .Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Caption", .ReadOnly = True, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 45, .SortMode = DataGridViewColumnSortMode.NotSortable})
                .Columns.Add(New DataGridViewTextBoxColumn With {.Name = "Value", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 55, .SortMode = DataGridViewColumnSortMode.NotSortable})
            End With
            Controls.Add(Griglia)
            Editor = New DevExpress.XtraGrid.EditorInCella(Griglia, AddressOf ValoreDaEditor)
            AddHandler Griglia.CellBeginEdit, AddressOf InizioModifica
            AddHandler Griglia.CellClick, AddressOf ClickCella
            AddHandler Griglia.CellValueChanged, AddressOf CambioCella
            AddHandler Griglia.CurrentCellDirtyStateChanged, Sub(s, e)
                                                                 If TypeOf Griglia.CurrentCell Is DataGridViewCheckBoxCell AndAlso Griglia.IsCurrentCellDirty Then Griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                             End Sub
            AddHandler Griglia.CurrentCellChanged, AddressOf CambioFocus
            AddHandler Griglia.DataError, Sub(s, e) e.ThrowException = False
            Size = New Size(300, 300)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Friend Sub BeginUpdate()
            mAggiornamento += 1
        End Sub

        Friend Sub EndUpdate()
            If mAggiornamento > 0 Then mAggiornamento -= 1
            If mAggiornamento = 0 Then Ricostruisci()
        End Sub

        Public Sub BeginDataUpdate()
            BeginUpdate()
        End Sub

        Public Sub EndDataUpdate()
            EndUpdate()
        End Sub

        ''' <summary>The rows shown, top to bottom.</summary>
        Friend ReadOnly Property RigheMostrate As List(Of BaseRow)
            Get
                Return Righe
            End Get
        End Property

        ''' <summary>Lays the visible rows out again after rows or their settings changed.</summary>
        Friend Sub Ricostruisci()
            If mAggiornamento > 0 Then Return
            Editor.Chiudi(True)
            mCostruendo = True
            Try
                Righe.Clear()
                Dim aggiungi As Action(Of VGridRows, Integer) = Nothing
                aggiungi = Sub(elenco, livello)
                               For Each r In elenco
                                   If Not r.Visible Then Continue For
                                   r.Livello = livello
                                   Righe.Add(r)
                                   ' Child rows are always laid out under their parent, because
                                   ' this stub has no expanded or collapsed state for a row. In
                                   ' DevExpress, child rows show only while the parent row is
                                   ' expanded, and the user can collapse a category to hide them.
                                   aggiungi(r.ChildRows, livello + 1)
                               Next
                           End Sub
                aggiungi(Rows, 0)
                Griglia.Rows.Clear()
                If Appearance.RowHeaderPanel.Options.UseFont AndAlso Appearance.RowHeaderPanel.Font IsNot Nothing Then Griglia.Columns(0).DefaultCellStyle.Font = Appearance.RowHeaderPanel.Font
                If Appearance.RecordValue.Options.UseFont AndAlso Appearance.RecordValue.Font IsNot Nothing Then Griglia.Columns(1).DefaultCellStyle.Font = Appearance.RecordValue.Font
                For i As Integer = 0 To Righe.Count - 1
                    Dim r = Righe(i)
                    Dim dr As New DataGridViewRow
                    dr.Cells.Add(New DataGridViewTextBoxCell)
                    Dim chk = TryCast(r.Properties.RowEdit, RepositoryItemCheckEdit)
                    If chk IsNot Nothing Then
                        dr.Cells.Add(New DataGridViewCheckBoxCell With {.TrueValue = chk.ValueChecked, .FalseValue = chk.ValueUnchecked})
                    Else
                        dr.Cells.Add(New DataGridViewTextBoxCell)
                    End If
                    If r.Height > 0 Then dr.Height = r.Height
                    Griglia.Rows.Add(dr)
                    dr.Cells(0).Value = r.Properties.Caption
                    dr.Cells(0).Style.Padding = New Padding(12 * r.Livello, 0, 0, 0)
                    If TypeOf r Is CategoryRow Then
                        dr.DefaultCellStyle.BackColor = If(Appearance.Category.Options.UseBackColor, Appearance.Category.BackColor, SystemColors.ControlLight)
                        Dim fc As Font = If(Appearance.Category.Options.UseFont AndAlso Appearance.Category.Font IsNot Nothing, Appearance.Category.Font, Griglia.Font)
                        dr.DefaultCellStyle.Font = New Font(fc, FontStyle.Bold)
                        dr.ReadOnly = True
                    Else
                        dr.Cells(1).ReadOnly = r.Properties.ReadOnly OrElse Not r.Enabled
                        If Not r.Enabled Then dr.DefaultCellStyle.ForeColor = SystemColors.GrayText
                        MostraValore(i)
                    End If
                Next
                Dim indice = Righe.IndexOf(mFocus)
                If indice >= 0 Then
                    Griglia.CurrentCell = Griglia.Rows(indice).Cells(1)
                Else
                    Griglia.CurrentCell = Nothing
                End If
            Finally
                mCostruendo = False
            End Try
        End Sub

        ''' <summary>Puts a row's value in its value cell (and in its open editor).</summary>
        Friend Sub AggiornaValore(r As BaseRow)
            Dim i = Righe.IndexOf(r)
            If i < 0 OrElse mCostruendo Then Return
            If Editor.Aperto AndAlso Griglia.CurrentCell IsNot Nothing AndAlso Griglia.CurrentCell.RowIndex = i Then Editor.Attivo.EditValue = r.Properties.Value
            mCostruendo = True
            Try
                MostraValore(i)
            Finally
                mCostruendo = False
            End Try
        End Sub

        Private Sub MostraValore(i As Integer)
            Dim r = Righe(i)
            Dim cella = Griglia.Rows(i).Cells(1)
            Dim v = r.Properties.Value
            If TypeOf cella Is DataGridViewCheckBoxCell Then
                cella.Value = v
            ElseIf r.Properties.RowEdit IsNot Nothing Then
                cella.Value = r.Properties.RowEdit.GetDisplayText(v)
            Else
                cella.Value = If(v Is Nothing OrElse IsDBNull(v), "", v.ToString)
            End If
        End Sub

        Private Function RigaDi(indice As Integer) As BaseRow
            If indice < 0 OrElse indice >= Righe.Count Then Return Nothing
            Return Righe(indice)
        End Function

        Private Function EditorDi(r As BaseRow) As RepositoryItem
            If r Is Nothing OrElse TypeOf r Is CategoryRow Then Return Nothing
            Dim it = r.Properties.RowEdit
            If it Is Nothing OrElse TypeOf it Is RepositoryItemCheckEdit Then Return Nothing
            Return it
        End Function

        Private Sub InizioModifica(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim r = RigaDi(e.RowIndex)
            Dim it = EditorDi(r)
            If it IsNot Nothing Then
                e.Cancel = True
                Editor.Apri(it, e.RowIndex, 1, r.Properties.Value)
            End If
        End Sub

        Private Sub ClickCella(sender As Object, e As DataGridViewCellEventArgs)
            Dim r = RigaDi(e.RowIndex)
            If r Is Nothing OrElse TypeOf r Is CategoryRow Then Return
            Dim cella = Griglia.Rows(e.RowIndex).Cells(1)
            If cella.ReadOnly Then Return
            If Griglia.CurrentCell IsNot cella Then Griglia.CurrentCell = cella
            Dim it = EditorDi(r)
            If it IsNot Nothing Then
                Editor.Apri(it, e.RowIndex, 1, r.Properties.Value)
            ElseIf TypeOf cella Is DataGridViewTextBoxCell Then
                Griglia.BeginEdit(True)
            End If
        End Sub

        Private Sub ValoreDaEditor(riga As Integer, colonna As Integer, valore As Object)
            Dim r = RigaDi(riga)
            If r Is Nothing OrElse Object.Equals(r.Properties.Value, valore) Then Return
            r.Properties.Value = valore
        End Sub

        Private Sub CambioCella(sender As Object, e As DataGridViewCellEventArgs)
            If mCostruendo OrElse e.ColumnIndex <> 1 Then Return
            Dim r = RigaDi(e.RowIndex)
            If r Is Nothing OrElse EditorDi(r) IsNot Nothing Then Return
            Dim v = Griglia.Rows(e.RowIndex).Cells(1).Value
            mCostruendo = True
            Try
                r.Properties.Value = v
            Finally
                mCostruendo = False
            End Try
        End Sub

        Private Sub CambioFocus(sender As Object, e As EventArgs)
            If mCostruendo OrElse Griglia.CurrentCell Is Nothing Then Return
            Dim r = RigaDi(Griglia.CurrentCell.RowIndex)
            mFocus = r
        End Sub

        ''' <summary>The row of the focused cell.</summary>
        Public Property FocusedRow As BaseRow
            Get
                Return mFocus
            End Get
            Set(value As BaseRow)
                mFocus = value
                Dim i = Righe.IndexOf(value)
                If i >= 0 Then Griglia.CurrentCell = Griglia.Rows(i).Cells(1)
            End Set
        End Property

        ''' <summary>Closes the open value editor, keeping its value.</summary>
        Public Sub CloseEditor()
            Editor.Chiudi(True)
            If Griglia.IsCurrentCellInEditMode Then Griglia.EndEdit()
        End Sub

        ''' <summary>
        ''' This stub always returns True and closes the editor. In DevExpress, PostEditor validates
        ''' and saves the active editor's value, returns False when the value is not accepted, and
        ''' leaves the editor open.
        ''' </summary>
        Public Function PostEditor() As Boolean
            CloseEditor()
            Return True
        End Function
    End Class

    Public Enum LayoutViewStyle
        BandsView
        SingleRecordView
        MultiRecordView
    End Enum

    ''' <summary>The appearances of a vertical grid; the fonts of the captions, values and categories are shown.</summary>
    Public Class VGridAppearanceCollection
        ''' <summary>
        ''' Besides the fonts, only Category's back colour is read. Every other appearance here,
        ''' such as FocusedRow, DisabledRow or ReadOnlyRecordValue, is never read by this stub,
        ''' while DevExpress paints the grid with them.
        ''' </summary>
        Public ReadOnly Property BandBorder As New AppearanceObject
        Public ReadOnly Property Category As New AppearanceObject
        Public ReadOnly Property CategoryExpandButton As New AppearanceObject
        Public ReadOnly Property DisabledRecordValue As New AppearanceObject
        Public ReadOnly Property DisabledRow As New AppearanceObject
        Public ReadOnly Property Empty As New AppearanceObject
        Public ReadOnly Property ExpandButton As New AppearanceObject
        Public ReadOnly Property FixedLine As New AppearanceObject
        Public ReadOnly Property FocusedCell As New AppearanceObject
        Public ReadOnly Property FocusedRecord As New AppearanceObject
        Public ReadOnly Property FocusedRow As New AppearanceObject
        Public ReadOnly Property HideSelectionRow As New AppearanceObject
        Public ReadOnly Property HorzLine As New AppearanceObject
        Public ReadOnly Property ModifiedRecordValue As New AppearanceObject
        Public ReadOnly Property ModifiedRow As New AppearanceObject
        Public ReadOnly Property PressedRow As New AppearanceObject
        Public ReadOnly Property ReadOnlyRecordValue As New AppearanceObject
        Public ReadOnly Property ReadOnlyRow As New AppearanceObject
        Public ReadOnly Property RecordValue As New AppearanceObject
        Public ReadOnly Property RowHeaderPanel As New AppearanceObject
        Public ReadOnly Property VertLine As New AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraVerticalGrid.ViewInfo

    ''' <summary>Where the rows of a vertical grid are drawn.</summary>
    Public Class VGridViewInfo
        Private ReadOnly Controllo As VGridControl
        Friend Sub New(controllo As VGridControl)
            Me.Controllo = controllo
        End Sub

        ''' <summary>The rows now on screen with their rectangles in the control's coordinates.</summary>
        Public ReadOnly Property RowsViewInfo As RowViewInfoReadOnlyCollection
            Get
                Dim elenco As New List(Of BaseRowViewInfo)
                Dim g = Controllo.Griglia
                For i As Integer = 0 To Controllo.RigheMostrate.Count - 1
                    If i >= g.Rows.Count OrElse Not g.Rows(i).Displayed Then Continue For
                    Dim rect = g.GetRowDisplayRectangle(i, False)
                    rect.Offset(g.Location)
                    elenco.Add(New BaseRowViewInfo(Controllo.RigheMostrate(i), rect))
                Next
                Return New RowViewInfoReadOnlyCollection(elenco)
            End Get
        End Property
    End Class

    Public Class BaseRowViewInfo
        Public ReadOnly Property Row As BaseRow
        Public ReadOnly Property RowRect As Rectangle
        Public Sub New(row As BaseRow, rowRect As Rectangle)
            Me.Row = row
            Me.RowRect = rowRect
        End Sub
    End Class

    Public Class RowViewInfoReadOnlyCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of BaseRowViewInfo)
        Public Sub New(elenco As IList(Of BaseRowViewInfo))
            MyBase.New(elenco)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraVerticalGrid.Rows

    ''' <summary>A row of a vertical grid: a caption, a value and its editor, and child rows.</summary>
    Public MustInherit Class BaseRow
        Inherits Component

        Friend Padre As BaseRow
        Friend Controllo As VGridControl
        Friend Livello As Integer
        Private mVisibile As Boolean = True
        Private mAbilitata As Boolean = True
        Private mAltezza As Integer = -1

        Public Property Name As String = ""
        Public Property Tag As Object
        Public ReadOnly Property Properties As RowProperties
        Public ReadOnly Property ChildRows As VGridRows

        Protected Sub New()
            Properties = New RowProperties(Me)
            ChildRows = New VGridRows(Nothing, Me)
        End Sub

        ''' <summary>The grid the row is in, through its parents.</summary>
        Friend ReadOnly Property Grid As VGridControl
            Get
                Return If(Padre IsNot Nothing, Padre.Grid, Controllo)
            End Get
        End Property

        Friend Sub Cambia()
            Dim g = Grid
            If g IsNot Nothing Then g.Ricostruisci()
        End Sub

        Public Property Visible As Boolean
            Get
                Return mVisibile
            End Get
            Set(value As Boolean)
                mVisibile = value
                Cambia()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return mAbilitata
            End Get
            Set(value As Boolean)
                mAbilitata = value
                Cambia()
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return mAltezza
            End Get
            Set(value As Integer)
                mAltezza = value
                Cambia()
            End Set
        End Property
    End Class

    Public Class EditorRow
        Inherits BaseRow
    End Class

    Public Class CategoryRow
        Inherits BaseRow
    End Class

    ''' <summary>The caption, value and editor of a row.</summary>
    Public Class RowProperties
        Private ReadOnly Riga As BaseRow
        Private mTitolo As String = ""
        Private mValore As Object
        Private mEditor As RepositoryItem
        Private mSolaLettura As Boolean

        Friend Sub New(riga As BaseRow)
            Me.Riga = riga
        End Sub

        Public Property Caption As String
            Get
                Return mTitolo
            End Get
            Set(value As String)
                mTitolo = If(value, "")
                Riga.Cambia()
            End Set
        End Property

        Public Property Value As Object
            Get
                Return mValore
            End Get
            Set(value As Object)
                mValore = value
                Dim g = Riga.Grid
                If g IsNot Nothing Then g.AggiornaValore(Riga)
            End Set
        End Property

        ''' <summary>The repository item that shows and edits the value.</summary>
        Public Property RowEdit As RepositoryItem
            Get
                Return mEditor
            End Get
            Set(value As RepositoryItem)
                mEditor = value
                Riga.Cambia()
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return mSolaLettura
            End Get
            Set(value As Boolean)
                mSolaLettura = value
                Riga.Cambia()
            End Set
        End Property
    End Class

    ''' <summary>The rows of a grid or the child rows of a row.</summary>
    Public Class VGridRows
        Inherits System.Collections.ObjectModel.Collection(Of BaseRow)

        Private ReadOnly Controllo As VGridControl
        Private ReadOnly Padre As BaseRow

        Friend Sub New(controllo As VGridControl, padre As BaseRow)
            Me.Controllo = controllo
            Me.Padre = padre
        End Sub

        Private Sub Cambia()
            Dim g = If(Padre IsNot Nothing, Padre.Grid, Controllo)
            If g IsNot Nothing Then g.Ricostruisci()
        End Sub

        Public Sub AddRange(righe() As BaseRow)
            For Each r In righe
                Items.Add(r)
                r.Padre = Padre
                r.Controllo = Controllo
            Next
            Cambia()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BaseRow)
            item.Padre = Padre
            item.Controllo = Controllo
            MyBase.InsertItem(index, item)
            Cambia()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Padre = Nothing
            Me(index).Controllo = Nothing
            MyBase.RemoveItem(index)
            Cambia()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each r In Me
                r.Padre = Nothing
                r.Controllo = Nothing
            Next
            MyBase.ClearItems()
            Cambia()
        End Sub
    End Class

End Namespace
