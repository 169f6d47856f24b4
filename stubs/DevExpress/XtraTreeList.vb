' Stand-in for DevExpress.XtraTreeList: a tree of nodes with columns, hosting a WinForms DataGridView.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList

    ''' <summary>Nodes shown one per line, indented under their parent, with one text column per TreeList column.</summary>
    Public Class TreeList
        Inherits UserControl
        Implements ISupportInitialize

        Public Event NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs)

        Private ReadOnly Griglia As New DataGridView
        Private ReadOnly Titolo As New Label
        Private mAggiornamento As Integer
        Private mDaRicostruire As Boolean
        Private mInAttesa As Boolean
        Private mCostruendo As Boolean
        Private mFocus As TreeListNode
        Private mRowHeight As Integer = -1

        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property Columns As TreeListColumnCollection
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior
        Public ReadOnly Property OptionsLayout As New TreeListOptionsLayout
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection
        Public ReadOnly Property OptionsView As New TreeListOptionsView
        Public ReadOnly Property Appearance As New TreeListAppearanceCollection
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        Public Property ColumnPanelRowHeight As Integer = -1
        ''' <summary>
        ''' Stored but never read: the grid draws the rows with no tree lines, where DevExpress
        ''' draws them in this style.
        ''' </summary>
        Public Property TreeLineStyle As LineStyle = LineStyle.Percent50

        Public Sub New()
            Nodes = New TreeListNodes(Me, Nothing)
            Columns = New TreeListColumnCollection(Me)
            OptionsBehavior.Albero = Me
            OptionsView.Albero = Me
            With Griglia
                .Dock = DockStyle.Fill
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .BackgroundColor = SystemColors.Window
                .BorderStyle = BorderStyle.None
                .ReadOnly = True
            End With
            Titolo.Dock = DockStyle.Top
            Titolo.TextAlign = ContentAlignment.MiddleCenter
            Titolo.Height = 24
            Titolo.Visible = False
            Controls.Add(Griglia)
            Controls.Add(Titolo)
            AddHandler Griglia.CellFormatting, AddressOf FormattaCella
            AddHandler Griglia.CellMouseClick, AddressOf ClickCella
            AddHandler Griglia.CellValueChanged, AddressOf CambioCella
            AddHandler Griglia.CurrentCellChanged, AddressOf CambioFocus
            AddHandler Griglia.Click, Sub(s, e) OnClick(e)
            AddHandler Griglia.MouseDoubleClick, Sub(s, e) OnDoubleClick(Sposta(e))
            AddHandler Griglia.MouseMove, Sub(s, e) OnMouseMove(Sposta(e))
            AddHandler Griglia.MouseDown, Sub(s, e) OnMouseDown(Sposta(e))
            AddHandler Griglia.MouseUp, Sub(s, e) OnMouseUp(Sposta(e))
            AddHandler Griglia.MouseLeave, Sub(s, e) OnMouseLeave(e)
            AddHandler Griglia.KeyDown, Sub(s, e) OnKeyDown(e)
            Size = New Size(300, 200)
        End Sub

        Private Function Sposta(e As MouseEventArgs) As DXMouseEventArgs
            Return New DXMouseEventArgs(e.Button, e.Clicks, e.X + Griglia.Left, e.Y + Griglia.Top, e.Delta)
        End Function

        Public Property Caption As String
            Get
                Return Titolo.Text
            End Get
            Set(value As String)
                Titolo.Text = value
            End Set
        End Property

        Public Property RowHeight As Integer
            Get
                Return mRowHeight
            End Get
            Set(value As Integer)
                mRowHeight = value
                Ricostruisci()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Public Sub BeginUpdate()
            mAggiornamento += 1
        End Sub

        Public Sub EndUpdate()
            If mAggiornamento > 0 Then mAggiornamento -= 1
            If mAggiornamento = 0 AndAlso mDaRicostruire Then Ricostruisci()
        End Sub

        ''' <summary>Adds a node whose cells hold valori (one per column) under parentNode (Nothing: at top level).</summary>
        Public Function AppendNode(valori As Object, parentNode As TreeListNode) As TreeListNode
            Dim n As New TreeListNode(valori)
            If parentNode Is Nothing Then Nodes.Add(n) Else parentNode.Nodes.Add(n)
            Return n
        End Function

        Public Property FocusedNode As TreeListNode
            Get
                Return mFocus
            End Get
            Set(value As TreeListNode)
                mFocus = value
                For Each r As DataGridViewRow In Griglia.Rows
                    If r.Tag Is value AndAlso Griglia.Columns.Count > 0 Then Griglia.CurrentCell = r.Cells(0)
                Next
            End Set
        End Property

        ''' <summary>The node and column under a point of the control.</summary>
        Public Function CalcHitInfo(pt As Point) As TreeListHitInfo
            Dim info As New TreeListHitInfo
            ' Only Node is filled in, and only for a point over a grid row; DevExpress also
            ' reports the column and the kind of area hit.
            If Not Griglia.Bounds.Contains(pt) Then Return info
            Dim ht = Griglia.HitTest(pt.X - Griglia.Left, pt.Y - Griglia.Top)
            If ht.RowIndex >= 0 Then info.Node = TryCast(Griglia.Rows(ht.RowIndex).Tag, TreeListNode)
            Return info
        End Function

        Public Overrides Sub Refresh()
            If mDaRicostruire Then Ricostruisci()
            Griglia.Invalidate()
            MyBase.Refresh()
        End Sub

        ''' <summary>Asks for the lines to be laid out again once the current work is done.</summary>
        Friend Sub Cambia()
            mDaRicostruire = True
            If mAggiornamento > 0 OrElse mInAttesa Then Return
            If IsHandleCreated Then
                mInAttesa = True
                BeginInvoke(New MethodInvoker(Sub()
                                                  mInAttesa = False
                                                  If mDaRicostruire AndAlso mAggiornamento = 0 Then Ricostruisci()
                                              End Sub))
            End If
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If mDaRicostruire Then Ricostruisci()
        End Sub

        ''' <summary>Shows a node's changed value.</summary>
        Friend Sub AggiornaNodo(n As TreeListNode)
            If mDaRicostruire Then Return
            For Each r As DataGridViewRow In Griglia.Rows
                If r.Tag Is n Then
                    mCostruendo = True
                    Try
                        For Each c As DataGridViewColumn In Griglia.Columns
                            r.Cells(c.Index).Value = Testo(n, c)
                        Next
                    Finally
                        mCostruendo = False
                    End Try
                    Return
                End If
            Next
        End Sub

        Private Function Testo(n As TreeListNode, c As DataGridViewColumn) As String
            Dim v = n.GetValue(Columns.IndexOf(DirectCast(c.Tag, TreeListColumn)))
            Dim s As String = If(v Is Nothing OrElse IsDBNull(v), "", v.ToString)
            If c.Index = 0 Then
                ' Indent and expand mark are plain text in the first column, where DevExpress
                ' draws them as graphics. Each level adds four spaces. A node with children then
                ' gets a glyph chosen by Expanded and a space; a leaf gets three spaces. For
                ' example, a node at level 2 with value A shows 8 spaces, the glyph, a space, then
                ' A.
                Dim segno As String = If(n.Nodes.Count = 0, "   ", If(n.Expanded, ChrW(&H25BE) & " ", ChrW(&H25B8) & " "))
                s = New String(" "c, 4 * n.Level) & segno & s
            End If
            Return s
        End Function

        ''' <summary>Lays out the columns and the expanded nodes.</summary>
        Friend Sub Ricostruisci()
            If mAggiornamento > 0 Then
                mDaRicostruire = True
                Return
            End If
            mDaRicostruire = False
            mCostruendo = True
            Try
                Titolo.Visible = OptionsView.ShowCaption
                If Appearance.Caption.Options.UseFont AndAlso Appearance.Caption.Font IsNot Nothing Then Titolo.Font = Appearance.Caption.Font
                Griglia.ReadOnly = Not OptionsBehavior.Editable
                Griglia.ColumnHeadersVisible = OptionsView.ShowColumns
                Griglia.RowHeadersVisible = OptionsView.ShowIndicator
                Griglia.CellBorderStyle = If(OptionsView.ShowVertLines, DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.SingleHorizontal)
                If ColumnPanelRowHeight > 0 Then
                    Griglia.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    Griglia.ColumnHeadersHeight = ColumnPanelRowHeight
                End If
                If Appearance.Row.Options.UseFont AndAlso Appearance.Row.Font IsNot Nothing Then Griglia.DefaultCellStyle.Font = Appearance.Row.Font
                Griglia.Rows.Clear()
                Griglia.Columns.Clear()
                Dim visibili = Columns.Where(Function(c) c.VisibleIndex >= 0).OrderBy(Function(c) c.VisibleIndex).ToList()
                For Each c In visibili
                    ' NotSortable means clicking a header never sorts here, where DevExpress sorts
                    ' by the clicked column by default.
                    Dim gc As New DataGridViewTextBoxColumn With {.HeaderText = c.Caption, .Name = If(c.Name <> "", c.Name, c.FieldName), .Tag = c, .SortMode = DataGridViewColumnSortMode.NotSortable}
                    gc.ReadOnly = Not c.OptionsColumn.AllowEdit OrElse c.OptionsColumn.ReadOnly
                    If c.OptionsColumn.FixedWidth Then
                        gc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        gc.Width = Math.Max(5, c.Width)
                    Else
                        gc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        gc.FillWeight = Math.Max(1, c.Width)
                    End If
                    If c.AppearanceCell.Options.UseFont AndAlso c.AppearanceCell.Font IsNot Nothing Then gc.DefaultCellStyle.Font = c.AppearanceCell.Font
                    ' Only a centered alignment is carried over; the near or far alignments that
                    ' DevExpress honours leave the grid default.
                    If c.AppearanceCell.Options.UseTextOptions AndAlso c.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center Then gc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    If c.AppearanceHeader.Options.UseFont AndAlso c.AppearanceHeader.Font IsNot Nothing Then gc.HeaderCell.Style.Font = c.AppearanceHeader.Font
                    If c.AppearanceHeader.Options.UseTextOptions Then
                        If c.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center Then gc.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        If c.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap Then gc.HeaderCell.Style.WrapMode = DataGridViewTriState.True
                    End If
                    Griglia.Columns.Add(gc)
                Next
                If Griglia.Columns.Count > 0 Then
                    Dim aggiungi As Action(Of TreeListNodes) = Nothing
                    aggiungi = Sub(elenco)
                                   For Each n In elenco
                                       Dim i = Griglia.Rows.Add()
                                       Dim r = Griglia.Rows(i)
                                       r.Tag = n
                                       If mRowHeight > 0 Then r.Height = mRowHeight
                                       For Each c As DataGridViewColumn In Griglia.Columns
                                           r.Cells(c.Index).Value = Testo(n, c)
                                       Next
                                       If n.Expanded Then aggiungi(n.Nodes)
                                   Next
                               End Sub
                    aggiungi(Nodes)
                    For Each r As DataGridViewRow In Griglia.Rows
                        If r.Tag Is mFocus Then Griglia.CurrentCell = r.Cells(0)
                    Next
                End If
            Finally
                mCostruendo = False
            End Try
        End Sub

        Private Sub FormattaCella(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim n = TryCast(Griglia.Rows(e.RowIndex).Tag, TreeListNode)
            Dim c = TryCast(Griglia.Columns(e.ColumnIndex).Tag, TreeListColumn)
            If n Is Nothing OrElse c Is Nothing Then Return
            Dim a As New AppearanceObject
            RaiseEvent NodeCellStyle(Me, New GetCustomNodeCellStyleEventArgs(n, c, a))
            ' Of what the handler sets, only back color, fore color and font reach the cell;
            ' DevExpress also applies other appearance settings, such as alignment.
            If a.BackColor <> Color.Empty Then e.CellStyle.BackColor = a.BackColor
            If a.ForeColor <> Color.Empty Then e.CellStyle.ForeColor = a.ForeColor
            If a.Font IsNot Nothing Then e.CellStyle.Font = a.Font
            If Not OptionsSelection.EnableAppearanceFocusedRow Then
                e.CellStyle.SelectionBackColor = If(a.BackColor <> Color.Empty, a.BackColor, SystemColors.Window)
                e.CellStyle.SelectionForeColor = If(a.ForeColor <> Color.Empty, a.ForeColor, SystemColors.WindowText)
            End If
        End Sub

        Private Sub ClickCella(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex <> 0 Then Return
            Dim n = TryCast(Griglia.Rows(e.RowIndex).Tag, TreeListNode)
            If n Is Nothing OrElse n.Nodes.Count = 0 Then Return
            ' A click toggles expansion only over the indent and glyph. That area is the width of
            ' 4 × Level + 2 spaces in the grid font, plus 8 pixels (six spaces at level 1).
            ' DevExpress reacts to its drawn expand button instead.
            Dim larghezzaSegno = TextRenderer.MeasureText(New String(" "c, 4 * n.Level + 2), Griglia.Font).Width + 8
            If e.X <= larghezzaSegno Then n.Expanded = Not n.Expanded
        End Sub

        Private Sub CambioCella(sender As Object, e As DataGridViewCellEventArgs)
            ' Edits in the first column are never stored back, because its text carries the indent
            ' and glyph; in DevExpress that column edits like any other. Elsewhere the value saved
            ' is whatever the grid cell holds, not converted to another type.
            If mCostruendo OrElse e.RowIndex < 0 OrElse e.ColumnIndex <= 0 Then Return
            Dim n = TryCast(Griglia.Rows(e.RowIndex).Tag, TreeListNode)
            Dim c = TryCast(Griglia.Columns(e.ColumnIndex).Tag, TreeListColumn)
            If n IsNot Nothing AndAlso c IsNot Nothing Then n.SetValue(Columns.IndexOf(c), Griglia.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        End Sub

        Private Sub CambioFocus(sender As Object, e As EventArgs)
            If mCostruendo OrElse Griglia.CurrentCell Is Nothing Then Return
            Dim n = TryCast(Griglia.Rows(Griglia.CurrentCell.RowIndex).Tag, TreeListNode)
            mFocus = n
        End Sub
    End Class

    Public Class GetCustomNodeCellStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property Node As TreeListNode
        Public ReadOnly Property Column As TreeListColumn
        Public ReadOnly Property Appearance As AppearanceObject
        Public Sub New(node As TreeListNode, column As TreeListColumn, appearance As AppearanceObject)
            Me.Node = node
            Me.Column = column
            Me.Appearance = appearance
        End Sub
    End Class

    ''' <summary>What is under a point of a tree list.</summary>
    Public Class TreeListHitInfo
        Public Property Node As TreeListNode
    End Class

    Public Enum DrawFocusRectStyle
        None
        CellFocus
        RowFocus
    End Enum

    Public Enum LineStyle
        None
        Percent50
        Dark
        Solid
    End Enum

    Public Class TreeListOptionsBehavior
        Friend Albero As TreeList
        Private mModificabile As Boolean = True
        Public Property Editable As Boolean
            Get
                Return mModificabile
            End Get
            Set(value As Boolean)
                mModificabile = value
                If Albero IsNot Nothing Then Albero.Cambia()
            End Set
        End Property
    End Class

    Public Class TreeListOptionsLayout
        ''' <summary>
        ''' Never read here; in DevExpress these decide which columns a restored layout adds or
        ''' removes.
        ''' </summary>
        Public Property AddNewColumns As Boolean = True
        Public Property RemoveOldColumns As Boolean
    End Class

    Public Class TreeListOptionsSelection
        ''' <summary>
        ''' EnableAppearanceFocusedCell is never read, so the grid's full-row selection is all that
        ''' shows, where DevExpress also highlights the focused cell.
        ''' </summary>
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property EnableAppearanceFocusedRow As Boolean = True
    End Class

    Public Class TreeListOptionsView
        Friend Albero As TreeList
        Private mTitolo As Boolean, mColonne As Boolean = True, mIndicatore As Boolean = True, mLinee As Boolean = True
        ''' <summary>
        ''' Never read: the grid draws its own focus, where DevExpress draws the focus rectangle in
        ''' this style.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Private Sub Imposta(ByRef campo As Boolean, valore As Boolean)
            campo = valore
            If Albero IsNot Nothing Then Albero.Cambia()
        End Sub
        Public Property ShowCaption As Boolean
            Get
                Return mTitolo
            End Get
            Set(value As Boolean)
                Imposta(mTitolo, value)
            End Set
        End Property
        Public Property ShowColumns As Boolean
            Get
                Return mColonne
            End Get
            Set(value As Boolean)
                Imposta(mColonne, value)
            End Set
        End Property
        Public Property ShowIndicator As Boolean
            Get
                Return mIndicatore
            End Get
            Set(value As Boolean)
                Imposta(mIndicatore, value)
            End Set
        End Property
        Public Property ShowVertLines As Boolean
            Get
                Return mLinee
            End Get
            Set(value As Boolean)
                Imposta(mLinee, value)
            End Set
        End Property
    End Class

    Public Class TreeListAppearanceCollection
        Public ReadOnly Property Caption As New AppearanceObject
        Public ReadOnly Property Row As New AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    ''' <summary>A node: one value per column, a Tag, and child nodes.</summary>
    Public Class TreeListNode
        Private mValori As New List(Of Object)
        Private mAperto As Boolean
        Friend Albero As TreeList
        Friend Padre As TreeListNode

        Public Property Tag As Object
        Public ReadOnly Property Nodes As TreeListNodes

        Friend Sub New(valori As Object)
            Nodes = New TreeListNodes(Nothing, Me)
            If TypeOf valori Is IEnumerable AndAlso Not TypeOf valori Is String Then
                For Each v In DirectCast(valori, IEnumerable)
                    mValori.Add(v)
                Next
            Else
                mValori.Add(valori)
            End If
        End Sub

        Public ReadOnly Property ParentNode As TreeListNode
            Get
                Return Padre
            End Get
        End Property

        Friend ReadOnly Property TreeList As TreeList
            Get
                Return If(Padre IsNot Nothing, Padre.TreeList, Albero)
            End Get
        End Property

        Friend ReadOnly Property Level As Integer
            Get
                Return If(Padre Is Nothing, 0, Padre.Level + 1)
            End Get
        End Property

        Public Property Expanded As Boolean
            Get
                Return mAperto
            End Get
            Set(value As Boolean)
                If mAperto = value Then Return
                mAperto = value
                If TreeList IsNot Nothing Then TreeList.Cambia()
            End Set
        End Property

        ''' <summary>The value of a column (by its index).</summary>
        Public Function GetValue(i As Integer) As Object
            If i < 0 OrElse i >= mValori.Count Then Return Nothing
            Return mValori(i)
        End Function

        Public Sub SetValue(i As Integer, valore As Object)
            If i < 0 Then Return
            Do While mValori.Count <= i
                mValori.Add(Nothing)
            Loop
            mValori(i) = valore
            If TreeList IsNot Nothing Then TreeList.AggiornaNodo(Me)
        End Sub

    End Class

    ''' <summary>The top nodes of a tree list or the children of a node.</summary>
    Public Class TreeListNodes
        Inherits System.Collections.ObjectModel.Collection(Of TreeListNode)

        Private ReadOnly Albero As TreeList
        Private ReadOnly Padre As TreeListNode

        Friend Sub New(albero As TreeList, padre As TreeListNode)
            Me.Albero = albero
            Me.Padre = padre
        End Sub

        Private Sub Cambia()
            Dim t = If(Padre IsNot Nothing, Padre.TreeList, Albero)
            If t IsNot Nothing Then t.Cambia()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As TreeListNode)
            item.Padre = Padre
            item.Albero = Albero
            MyBase.InsertItem(index, item)
            Cambia()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Cambia()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Cambia()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    ''' <summary>A column of a tree list; nodes keep one value per column, by the column's index.</summary>
    Public Class TreeListColumn
        Inherits Component

        Friend Albero As TreeList
        Private mIndice As Integer = -1

        Public Property Name As String = ""
        Private mTitolo As String = ""
        Public Property FieldName As String = ""
        Public Property Width As Integer = 75
        Public ReadOnly Property OptionsColumn As New DevExpress.XtraGrid.Columns.OptionsColumn

        Public Property Caption As String
            Get
                Return mTitolo
            End Get
            Set(value As String)
                mTitolo = If(value, "")
                If Albero IsNot Nothing Then Albero.Cambia()
            End Set
        End Property
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject

        Public Property VisibleIndex As Integer
            Get
                Return mIndice
            End Get
            Set(value As Integer)
                mIndice = Math.Max(-1, value)
                If Albero IsNot Nothing Then Albero.Cambia()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return mIndice >= 0
            End Get
            Set(value As Boolean)
                If value = (mIndice >= 0) Then Return
                VisibleIndex = If(value, If(Albero Is Nothing, 0, Albero.Columns.Where(Function(c) c.VisibleIndex >= 0).Count()), -1)
            End Set
        End Property

    End Class

    Public Class TreeListColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of TreeListColumn)

        Private ReadOnly Albero As TreeList

        Friend Sub New(albero As TreeList)
            Me.Albero = albero
        End Sub

        Public Sub AddRange(colonne() As TreeListColumn)
            For Each c In colonne
                Add(c)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As TreeListColumn)
            item.Albero = Albero
            MyBase.InsertItem(index, item)
            Albero.Cambia()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Albero = Nothing
            MyBase.RemoveItem(index)
            Albero.Cambia()
        End Sub
    End Class

End Namespace
