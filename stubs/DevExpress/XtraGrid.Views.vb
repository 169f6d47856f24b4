' Stand-in for DevExpress.XtraGrid.Views: the grid view that shows and edits the grid control's data.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns

Namespace DevExpress.XtraGrid.Views.Base

    ''' <summary>A way of showing the data of a grid control.</summary>
    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private mGriglia As GridControl

        Public Property Name As String = ""

        ''' <summary>The grid control this view shows its data in.</summary>
        Public Property GridControl As GridControl
            Get
                Return mGriglia
            End Get
            Set(value As GridControl)
                If mGriglia Is value Then Return
                mGriglia = value
                If value IsNot Nothing Then
                    ' A further view of the grid leaves the main view the designer set in place.
                    If value.MainView Is Nothing Then value.MainView = Me
                    If value.MainView Is Me Then Collega()
                End If
            End Set
        End Property

        ''' <summary>Hooks the view to its grid control's inner grids.</summary>
        Protected Overridable Sub Collega()
        End Sub

        ''' <summary>
        ''' Empty here, as EndInit is: unlike DevExpress, changes made between BeginInit and EndInit
        ''' are not held back, so each property that designer code sets can rebuild the view at
        ''' once.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' Carries only the row handle and the column. The DevExpress arguments also give the new
    ''' Value, which a handler here must read from the row itself.
    ''' </summary>
    Public Class CellValueChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public Sub New(rowHandle As Integer, column As GridColumn)
            Me.RowHandle = rowHandle
            Me.Column = column
        End Sub
    End Class

    ''' <summary>
    ''' Carries no data, unlike DevExpress, whose arguments give the previous and the new focused
    ''' row handles; a handler here has to read FocusedRowHandle.
    ''' </summary>
    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    ''' <summary>Rows and columns of the grid control's DataTable; row handles are the indexes of the visible rows.</summary>
    Public Class GridView
        Inherits DevExpress.XtraGrid.Views.Base.BaseView

        Public Event RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        Public Event MouseDown(sender As Object, e As MouseEventArgs)
        Public Event MouseMove(sender As Object, e As MouseEventArgs)
        Public Event MouseLeave(sender As Object, e As EventArgs)
        Public Event DoubleClick(sender As Object, e As EventArgs)
        Public Event CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Public Event FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)

        Private mVistaDati As DataView
        Private mFiltroBase As String = ""
        Private mFiltroAuto As String = ""
        Private mFiltroTrova As String = ""
        Private mAggiornamento As Integer
        Private mDaRicostruire As Boolean
        Private mRigaFocus As Integer = GridControl.InvalidRowHandle
        Private mCollegata As DataGridView
        Private mEditor As EditorInCella
        ''' <summary>The cell the inner grid edits and its value when that began: Mono's grid reports a text left as it was as changed.</summary>
        Private mCellaModificata As DataGridViewCell
        Private mValoreIniziale As Object
        Private mCostruendo As Boolean
        Private mRowHeight As Integer = -1

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property SortInfo As New GridColumnSortInfoCollection
        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu
        Public ReadOnly Property OptionsNavigation As New GridOptionsNavigation
        Public ReadOnly Property OptionsPrint As New GridOptionsPrint
        Public ReadOnly Property Appearance As New GridViewAppearances
        Public Property ColumnPanelRowHeight As Integer = -1
        ''' <summary>
        ''' FocusRectStyle, GroupCount, GroupFormat and GroupRowHeight are stored only, and nothing
        ''' in this view reads them. Rows are never grouped and the focus frame is the inner grid's
        ''' own, whereas in DevExpress FocusRectStyle chooses how the focused cell or row is framed.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public Property GroupCount As Integer
        Public Property GroupFormat As String = ""
        Public Property GroupRowHeight As Integer = -1

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            For Each o As OpzioniVista In {OptionsView, OptionsBehavior, OptionsSelection, OptionsCustomization}
                o.Vista = Me
            Next
            AddHandler SortInfo.Cambiato, Sub() Ricostruisci()
            For Each a In {Appearance.Row, Appearance.HeaderPanel, Appearance.SelectedRow}
                AddHandler a.Changed, Sub(s, e) ApplicaOpzioni()
            Next
        End Sub

        Public Property RowHeight As Integer
            Get
                Return mRowHeight
            End Get
            Set(value As Integer)
                mRowHeight = value
                ApplicaOpzioni()
            End Set
        End Property

        Private ReadOnly Property Griglia As DataGridView
            Get
                Return If(GridControl Is Nothing, Nothing, GridControl.Tabella)
            End Get
        End Property

        Protected Overrides Sub Collega()
            Dim g = GridControl.Tabella
            If mCollegata Is g Then Return
            mCollegata = g
            Dim f = GridControl.Filtro
            mEditor = New EditorInCella(g, AddressOf ValoreDaEditor)
            AddHandler g.CellFormatting, AddressOf FormattaCella
            AddHandler g.CellPainting, AddressOf DisegnaCasella
            AddHandler f.CellFormatting, AddressOf FormattaFiltro
            AddHandler g.CellBeginEdit, AddressOf InizioModifica
            AddHandler g.CellClick, AddressOf ClickCella
            AddHandler g.CellValueChanged, AddressOf CambioCella
            ' A check cell's toggle (click or Space) is stored at once (Mono's check cell does not mark the cell dirty).
            AddHandler g.CellContentClick, Sub(s, e)
                                               If TypeOf g.CurrentCell Is DataGridViewCheckBoxCell AndAlso g.IsCurrentCellInEditMode Then g.EndEdit()
                                           End Sub
            AddHandler g.CurrentCellChanged, Sub(s, e)
                                                If Not mCostruendo Then ControllaFocus()
                                            End Sub
            AddHandler g.DataError, Sub(s, e) e.ThrowException = False
            AddHandler g.ColumnWidthChanged, Sub(s, e)
                                                 If e.Column.Index < f.Columns.Count Then f.Columns(e.Column.Index).Width = e.Column.Width
                                                 Dim c = TryCast(e.Column.Tag, GridColumn)
                                                 If c IsNot Nothing AndAlso Not mCostruendo Then c.ImpostaLarghezza(e.Column.Width)
                                             End Sub
            AddHandler g.Scroll, Sub(s, e)
                                     If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then f.HorizontalScrollingOffset = g.HorizontalScrollingOffset
                                 End Sub
            AddHandler f.CellValueChanged, Sub(s, e) AggiornaFiltroAuto()
            AddHandler f.ColumnWidthChanged, Sub(s, e)
                                                 If e.Column.Index < g.Columns.Count AndAlso g.Columns(e.Column.Index).Width <> e.Column.Width Then g.Columns(e.Column.Index).Width = e.Column.Width
                                             End Sub
            AddHandler f.ColumnHeaderMouseClick, Sub(s, e)
                                                     Dim gc = g.Columns(e.ColumnIndex)
                                                     If gc.SortMode = DataGridViewColumnSortMode.NotSortable OrElse g.DataSource Is Nothing Then Return
                                                     Dim verso = If(g.SortedColumn Is gc AndAlso g.SortOrder = SortOrder.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending)
                                                     g.Sort(gc, verso)
                                                     For Each fc As DataGridViewColumn In f.Columns
                                                         fc.HeaderCell.SortGlyphDirection = If(fc.Index = e.ColumnIndex, If(verso = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending), SortOrder.None)
                                                     Next
                                                 End Sub
            For Each c As Control In {g, f}
                Dim sorgente = c
                AddHandler c.MouseDown, Sub(s, e) RaiseEvent MouseDown(Me, Sposta(sorgente, e))
                AddHandler c.MouseMove, Sub(s, e) RaiseEvent MouseMove(Me, Sposta(sorgente, e))
                AddHandler c.MouseDoubleClick, Sub(s, e) RaiseEvent DoubleClick(Me, Sposta(sorgente, e))
            Next
            AddHandler g.MouseLeave, Sub(s, e)
                                         If Not GridControl.Filtro.Bounds.Contains(GridControl.PointToClient(Control.MousePosition)) Then RaiseEvent MouseLeave(Me, e)
                                     End Sub
            AddHandler f.MouseLeave, Sub(s, e)
                                         If Not g.Bounds.Contains(GridControl.PointToClient(Control.MousePosition)) Then RaiseEvent MouseLeave(Me, e)
                                     End Sub
            ApplicaOpzioni()
            CaricaDati()
        End Sub

        Private Shared ReadOnly ImmagineVuota As New Bitmap(1, 1)

        ''' <summary>Mouse arguments in grid control coordinates.</summary>
        Private Function Sposta(sorgente As Control, e As MouseEventArgs) As DXMouseEventArgs
            Return New DXMouseEventArgs(e.Button, e.Clicks, e.X + sorgente.Left, e.Y + sorgente.Top, e.Delta)
        End Function

        ''' <summary>Binds the grid control's DataSource (DataTable or DataView) to the inner grid.</summary>
        Friend Sub CaricaDati()
            Dim g = Griglia
            If g Is Nothing Then Return
            mEditor.Chiudi(False)
            Dim sorgente As Object = GridControl.DataSource
            mFiltroBase = ""
            If TypeOf sorgente Is DataTable Then
                mVistaDati = New DataView(DirectCast(sorgente, DataTable))
            ElseIf TypeOf sorgente Is DataView Then
                Dim dv = DirectCast(sorgente, DataView)
                mVistaDati = New DataView(dv.Table, "", dv.Sort, dv.RowStateFilter)
                mFiltroBase = dv.RowFilter
            ElseIf TypeOf sorgente Is DataSet AndAlso DirectCast(sorgente, DataSet).Tables.Count > 0 Then
                mVistaDati = New DataView(DirectCast(sorgente, DataSet).Tables(0))
            Else
                ' Any other source, such as a list or a BindingSource, shows no rows here, while
                ' DevExpress binds any IList or IListSource.
                mVistaDati = Nothing
            End If
            mFiltroAuto = ""
            mFiltroTrova = ""
            If mVistaDati IsNot Nothing AndAlso Columns.Count = 0 Then PopulateColumns()
            mRigaFocus = GridControl.InvalidRowHandle
            Ricostruisci()
        End Sub

        ''' <summary>One column for each column of the data.</summary>
        Friend Sub PopulateColumns()
            If mVistaDati Is Nothing Then Return
            BeginUpdate()
            For Each dc As DataColumn In mVistaDati.Table.Columns
                Columns.Add(New GridColumn With {.FieldName = dc.ColumnName, .Caption = dc.Caption, .Name = "col" & dc.ColumnName, .Visible = True})
            Next
            EndUpdate()
        End Sub

        ''' <summary>Rebuilds the inner grid's columns and binding from the columns and options.</summary>
        Friend Sub Ricostruisci()
            Dim g = Griglia
            If g Is Nothing Then Return
            If mAggiornamento > 0 Then
                mDaRicostruire = True
                Return
            End If
            mDaRicostruire = False
            mCostruendo = True
            Dim prima As Integer = If(g.CurrentCell Is Nothing, -1, g.CurrentCell.RowIndex)
            Try
                mEditor.Chiudi(True)
                Dim f = GridControl.Filtro
                g.DataSource = Nothing
                g.Columns.Clear()
                f.Rows.Clear()
                f.Columns.Clear()
                Dim tabella As DataTable = If(mVistaDati Is Nothing, Nothing, mVistaDati.Table)
                For Each c In ColonneVisibili()
                    Dim dc As DataColumn = If(tabella IsNot Nothing AndAlso tabella.Columns.Contains(c.FieldName), tabella.Columns(c.FieldName), Nothing)
                    Dim gc As DataGridViewColumn
                    Dim chk = TryCast(c.ColumnEdit, RepositoryItemCheckEdit)
                    If chk IsNot Nothing OrElse (c.ColumnEdit Is Nothing AndAlso dc IsNot Nothing AndAlso dc.DataType Is GetType(Boolean)) Then
                        Dim cc As New DataGridViewCheckBoxColumn
                        If chk IsNot Nothing Then
                            cc.TrueValue = ValoreCasella(chk.ValueChecked, dc)
                            cc.FalseValue = ValoreCasella(chk.ValueUnchecked, dc)
                        End If
                        gc = cc
                    ElseIf c.ColumnEdit Is Nothing AndAlso dc IsNot Nothing AndAlso dc.DataType Is GetType(Byte()) Then
                        ' A column of picture bytes (a thumbnail) shows the picture, as the grid does for binary data.
                        gc = New DataGridViewImageColumn With {.ImageLayout = DataGridViewImageCellLayout.Zoom}
                    Else
                        gc = New DataGridViewTextBoxColumn
                    End If
                    If dc IsNot Nothing Then gc.DataPropertyName = dc.ColumnName
                    gc.Name = If(c.Name <> "", c.Name, c.FieldName)
                    gc.HeaderText = If(c.OptionsColumn.ShowCaption, c.TestoTitolo, "")
                    gc.Tag = c
                    gc.ToolTipText = c.ToolTip
                    gc.ReadOnly = Not OptionsBehavior.Editable OrElse Not c.OptionsColumn.AllowEdit OrElse c.OptionsColumn.ReadOnly
                    gc.SortMode = If(OptionsCustomization.AllowSort AndAlso c.OptionsColumn.AllowSort, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
                    gc.Resizable = If(OptionsCustomization.AllowColumnResizing AndAlso Not c.OptionsColumn.FixedWidth, DataGridViewTriState.True, DataGridViewTriState.False)
                    If OptionsView.ColumnAutoWidth AndAlso Not c.OptionsColumn.FixedWidth Then
                        gc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        gc.FillWeight = Math.Max(1, c.Width)
                    Else
                        gc.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        gc.Width = Math.Max(5, c.Width)
                    End If
                    Dim a = c.AppearanceCell
                    If a.Options.UseFont AndAlso a.Font IsNot Nothing Then gc.DefaultCellStyle.Font = a.Font
                    If a.Options.UseTextOptions Then gc.DefaultCellStyle.Alignment = Allinea(a.TextOptions.HAlignment)
                    Dim h = c.AppearanceHeader
                    If h.Options.UseFont AndAlso h.Font IsNot Nothing Then gc.HeaderCell.Style.Font = h.Font
                    If h.Options.UseTextOptions Then
                        gc.HeaderCell.Style.Alignment = Allinea(h.TextOptions.HAlignment)
                        If h.TextOptions.WordWrap <> WordWrap.Default Then gc.HeaderCell.Style.WrapMode = If(h.TextOptions.WordWrap = WordWrap.Wrap, DataGridViewTriState.True, DataGridViewTriState.False)
                    End If
                    g.Columns.Add(gc)
                    Dim fc As New DataGridViewTextBoxColumn With {.Name = gc.Name, .Tag = c, .Width = gc.Width, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None,
                        .HeaderText = gc.HeaderText, .ToolTipText = gc.ToolTipText, .SortMode = DataGridViewColumnSortMode.Programmatic, .Resizable = gc.Resizable,
                        .ReadOnly = Not (OptionsCustomization.AllowFilter AndAlso c.OptionsFilter.AllowFilter AndAlso c.OptionsFilter.AllowAutoFilter)}
                    fc.HeaderCell.Style = gc.HeaderCell.Style.Clone()
                    f.Columns.Add(fc)
                Next
                If f.Columns.Count > 0 Then f.Rows.Add()
                If mVistaDati IsNot Nothing Then
                    ApplicaFiltro()
                    Dim ordine = SortInfo.Where(Function(s) s.SortOrder <> DevExpress.Data.ColumnSortOrder.None AndAlso tabella.Columns.Contains(s.Column.FieldName)).
                        Select(Function(s) "[" & s.Column.FieldName & "]" & If(s.SortOrder = DevExpress.Data.ColumnSortOrder.Descending, " DESC", ""))
                    If ordine.Any Then mVistaDati.Sort = String.Join(", ", ordine)
                    ApplicaOpzioni()
                    g.DataSource = mVistaDati
                End If
                ApplicaOpzioni()
                For Each gc As DataGridViewColumn In g.Columns
                    If f.Columns.Count > gc.Index Then f.Columns(gc.Index).Width = gc.Width
                Next
                If prima >= 0 AndAlso prima < g.Rows.Count AndAlso g.Columns.Count > 0 Then
                    Try
                        g.CurrentCell = g.Rows(prima).Cells(0)
                    Catch ex As InvalidOperationException
                    End Try
                End If
            Finally
                mCostruendo = False
            End Try
            ControllaFocus()
        End Sub

        ''' <summary>A check value in the type of the data column (True is 1 in a number column).</summary>
        Private Shared Function ValoreCasella(v As Object, dc As DataColumn) As Object
            If dc Is Nothing OrElse v Is Nothing OrElse v.GetType() Is dc.DataType Then Return v
            Try
                Return Convert.ChangeType(v, dc.DataType, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return v
            End Try
        End Function

        Private Shared Function Allinea(h As HorzAlignment) As DataGridViewContentAlignment
            Select Case h
                Case HorzAlignment.Center : Return DataGridViewContentAlignment.MiddleCenter
                Case HorzAlignment.Far : Return DataGridViewContentAlignment.MiddleRight
                Case Else : Return DataGridViewContentAlignment.MiddleLeft
            End Select
        End Function

        ''' <summary>Applies the options that change what the user sees and can do.</summary>
        Friend Sub ApplicaOpzioni()
            Dim g = Griglia
            If g Is Nothing Then Return
            Dim f = GridControl.Filtro
            g.ReadOnly = False
            g.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            g.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            g.MultiSelect = OptionsSelection.MultiSelect
            g.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing
            g.AllowUserToOrderColumns = OptionsCustomization.AllowColumnMoving
            g.RowHeadersVisible = OptionsView.ShowIndicator
            f.RowHeadersVisible = OptionsView.ShowIndicator
            ' What is set, not f.Visible, which stays False while the grid's form is not shown yet.
            Dim ConFiltro As Boolean = OptionsView.ShowAutoFilterRow AndAlso f.Columns.Count > 0
            f.Visible = ConFiltro
            g.ColumnHeadersVisible = OptionsView.ShowColumnHeaders AndAlso Not ConFiltro
            f.ColumnHeadersVisible = OptionsView.ShowColumnHeaders
            f.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing
            If mRowHeight > 0 Then
                g.RowTemplate.Height = mRowHeight
                If g.Rows.Count > 0 AndAlso g.Rows(0).Height <> mRowHeight Then
                    For Each r As DataGridViewRow In g.Rows
                        r.Height = mRowHeight
                    Next
                End If
            End If
            g.DefaultCellStyle.WrapMode = If(OptionsView.RowAutoHeight, DataGridViewTriState.True, DataGridViewTriState.False)
            g.AutoSizeRowsMode = If(OptionsView.RowAutoHeight, DataGridViewAutoSizeRowsMode.DisplayedCells, DataGridViewAutoSizeRowsMode.None)
            If f.Rows.Count > 0 Then f.Rows(0).Height = Math.Max(22, g.RowTemplate.Height)
            If ColumnPanelRowHeight > 0 Then
                For Each d In {g, f}
                    d.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    d.ColumnHeadersHeight = ColumnPanelRowHeight
                Next
            End If
            f.Height = If(f.Rows.Count > 0, f.Rows(0).Height + 2, 0) + If(f.ColumnHeadersVisible, f.ColumnHeadersHeight, 0)
            g.DefaultCellStyle.BackColor = If(Appearance.Row.Options.UseBackColor, Appearance.Row.BackColor, SystemColors.Window)
            g.BackgroundColor = g.DefaultCellStyle.BackColor
            g.DefaultCellStyle.ForeColor = If(Appearance.Row.Options.UseForeColor, Appearance.Row.ForeColor, SystemColors.WindowText)
            If Appearance.Row.Options.UseFont AndAlso Appearance.Row.Font IsNot Nothing Then
                g.DefaultCellStyle.Font = Appearance.Row.Font
                f.DefaultCellStyle.Font = Appearance.Row.Font
            End If
            If Appearance.HeaderPanel.Options.UseFont AndAlso Appearance.HeaderPanel.Font IsNot Nothing Then
                g.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font
                f.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font
            End If
            g.DefaultCellStyle.SelectionBackColor = If(Appearance.SelectedRow.Options.UseBackColor, Appearance.SelectedRow.BackColor, SystemColors.Highlight)
            g.DefaultCellStyle.SelectionForeColor = If(Appearance.SelectedRow.Options.UseForeColor, Appearance.SelectedRow.ForeColor, SystemColors.HighlightText)
        End Sub

        ''' <summary>The columns shown, in VisibleIndex order.</summary>
        Friend Function ColonneVisibili() As List(Of GridColumn)
            Return Columns.Where(Function(c) c.VisibleIndex >= 0).
                Select(Function(c, i) New With {c, i}).OrderBy(Function(x) x.c.VisibleIndex).ThenBy(Function(x) x.i).Select(Function(x) x.c).ToList()
        End Function

        Private Sub ApplicaFiltro()
            If mVistaDati Is Nothing Then Return
            Dim parti = {mFiltroBase, mFiltroAuto, mFiltroTrova}.Where(Function(p) p <> "").Select(Function(p) "(" & p & ")")
            Try
                mVistaDati.RowFilter = String.Join(" AND ", parti)
            Catch ex As Exception
                mVistaDati.RowFilter = mFiltroBase
            End Try
        End Sub

        Private Shared Function Simile(campo As String, testo As String) As String
            Dim t As New Text.StringBuilder
            For Each ch As Char In testo
                If ch = "*"c OrElse ch = "%"c OrElse ch = "["c OrElse ch = "]"c Then
                    t.Append("[").Append(ch).Append("]")
                ElseIf ch = "'"c Then
                    t.Append("''")
                Else
                    t.Append(ch)
                End If
            Next
            Return "Convert([" & campo & "], 'System.String') LIKE '%" & t.ToString & "%'"
        End Function

        Private Sub AggiornaFiltroAuto()
            Dim f = GridControl.Filtro
            If f.Rows.Count = 0 OrElse mVistaDati Is Nothing Then Return
            Dim parti As New List(Of String)
            For Each fc As DataGridViewColumn In f.Columns
                Dim testo = Convert.ToString(f.Rows(0).Cells(fc.Index).Value)
                Dim c = DirectCast(fc.Tag, GridColumn)
                If testo <> "" AndAlso mVistaDati.Table.Columns.Contains(c.FieldName) Then parti.Add(Simile(c.FieldName, testo))
            Next
            mFiltroAuto = String.Join(" AND ", parti)
            ApplicaFiltro()
        End Sub

        ''' <summary>Shows only the rows where some visible column contains testo ("" shows all).</summary>
        Public Sub ApplyFindFilter(testo As String)
            mFiltroTrova = ""
            If testo <> "" AndAlso mVistaDati IsNot Nothing Then
                Dim parti = ColonneVisibili().Where(Function(c) mVistaDati.Table.Columns.Contains(c.FieldName)).Select(Function(c) Simile(c.FieldName, testo))
                mFiltroTrova = String.Join(" OR ", parti)
            End If
            ApplicaFiltro()
        End Sub

        Private Function Colonna(indice As Integer) As GridColumn
            If indice < 0 OrElse Griglia Is Nothing OrElse indice >= Griglia.Columns.Count Then Return Nothing
            Return TryCast(Griglia.Columns(indice).Tag, GridColumn)
        End Function

        Private Sub FormattaCella(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 Then Return
            Dim c = Colonna(e.ColumnIndex)
            If c Is Nothing Then Return
            If c.ColumnEdit IsNot Nothing AndAlso Not TypeOf c.ColumnEdit Is RepositoryItemCheckEdit Then
                e.Value = c.ColumnEdit.GetDisplayText(e.Value)
                e.FormattingApplied = True
            ElseIf IsDBNull(e.Value) AndAlso TypeOf Griglia.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
                ' An empty picture cell shows nothing (Mono's image cell would convert DBNull and fail, or draw its error mark).
                e.Value = ImmagineVuota
                e.FormattingApplied = True
            End If
            Stile(e.RowIndex, c, e.CellStyle)
        End Sub

        ''' <summary>Mono's check box cell ticks only Boolean values: a check column over other values (1/0) is drawn from ValueChecked.</summary>
        Private Sub DisegnaCasella(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse TypeOf e.Value Is Boolean Then Return
            Dim c = Colonna(e.ColumnIndex)
            Dim chk = If(c Is Nothing, Nothing, TryCast(c.ColumnEdit, RepositoryItemCheckEdit))
            If chk Is Nothing Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
            ControlPaint.DrawCheckBox(e.Graphics, New Rectangle(e.CellBounds.X + (e.CellBounds.Width - 13) \ 2, e.CellBounds.Y + (e.CellBounds.Height - 13) \ 2, 13, 13), If(chk.IsChecked(e.Value), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
            e.Handled = True
        End Sub

        Private Sub FormattaFiltro(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 Then Return
            Dim c = Colonna(e.ColumnIndex)
            If c Is Nothing Then Return
            Stile(GridControl.AutoFilterRowHandle, c, e.CellStyle)
            e.CellStyle.SelectionBackColor = If(e.CellStyle.BackColor.IsEmpty, SystemColors.Window, e.CellStyle.BackColor)
            e.CellStyle.SelectionForeColor = If(e.CellStyle.ForeColor.IsEmpty, SystemColors.WindowText, e.CellStyle.ForeColor)
        End Sub

        ''' <summary>Lets RowStyle and RowCellStyle colour one cell.</summary>
        Private Sub Stile(riga As Integer, c As GridColumn, stile As DataGridViewCellStyle)
            Dim a As New AppearanceObject
            If c.AppearanceCell.Options.UseBackColor Then a.BackColor = c.AppearanceCell.BackColor
            If c.AppearanceCell.Options.UseForeColor Then a.ForeColor = c.AppearanceCell.ForeColor
            If c.AppearanceCell.Options.UseFont Then a.Font = c.AppearanceCell.Font
            RaiseEvent RowCellStyle(Me, New RowCellStyleEventArgs(riga, c, a))
            If a.BackColor <> Color.Empty Then stile.BackColor = a.BackColor
            If a.ForeColor <> Color.Empty Then stile.ForeColor = a.ForeColor
            If a.Font IsNot Nothing Then stile.Font = a.Font
            If Not OptionsSelection.EnableAppearanceFocusedRow AndAlso Not Appearance.SelectedRow.Options.UseBackColor Then
                stile.SelectionBackColor = If(a.BackColor <> Color.Empty, a.BackColor, If(Griglia.DefaultCellStyle.BackColor.IsEmpty, SystemColors.Window, Griglia.DefaultCellStyle.BackColor))
                stile.SelectionForeColor = If(a.ForeColor <> Color.Empty, a.ForeColor, SystemColors.WindowText)
            End If
        End Sub

        Private Function PuoModificare(riga As Integer, col As Integer) As Boolean
            Dim c = Colonna(col)
            Return c IsNot Nothing AndAlso riga >= 0 AndAlso Not Griglia.Columns(col).ReadOnly
        End Function

        Private Sub InizioModifica(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim c = Colonna(e.ColumnIndex)
            If c IsNot Nothing AndAlso c.ColumnEdit IsNot Nothing AndAlso Not TypeOf c.ColumnEdit Is RepositoryItemCheckEdit Then
                e.Cancel = True
                mEditor.Apri(c.ColumnEdit, e.RowIndex, e.ColumnIndex, GetRowCellValue(e.RowIndex, c))
            Else
                mCellaModificata = Griglia(e.ColumnIndex, e.RowIndex)
                mValoreIniziale = mCellaModificata.Value
                ' Mono's check cell toggles only a Boolean value: a check over a number starts from its own state.
                Dim casella = TryCast(mCellaModificata, DataGridViewCheckBoxCell)
                If casella IsNot Nothing AndAlso TypeOf c?.ColumnEdit Is RepositoryItemCheckEdit AndAlso Not TypeOf mValoreIniziale Is Boolean Then
                    casella.EditingCellFormattedValue = DirectCast(c.ColumnEdit, RepositoryItemCheckEdit).IsChecked(mValoreIniziale)
                    casella.EditingCellValueChanged = True
                End If
            End If
        End Sub

        Private Sub ClickCella(sender As Object, e As DataGridViewCellEventArgs)
            Dim c = Colonna(e.ColumnIndex)
            If c IsNot Nothing AndAlso c.ColumnEdit IsNot Nothing AndAlso Not TypeOf c.ColumnEdit Is RepositoryItemCheckEdit AndAlso PuoModificare(e.RowIndex, e.ColumnIndex) Then
                mEditor.Apri(c.ColumnEdit, e.RowIndex, e.ColumnIndex, GetRowCellValue(e.RowIndex, c))
            ElseIf c IsNot Nothing AndAlso c.ColumnEdit Is Nothing AndAlso PuoModificare(e.RowIndex, e.ColumnIndex) AndAlso TypeOf Griglia.Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn Then
                Griglia.BeginEdit(True)
            End If
        End Sub

        Private Sub ValoreDaEditor(riga As Integer, col As Integer, valore As Object)
            Dim c = Colonna(col)
            If c Is Nothing OrElse riga >= RowCount Then Return
            If Object.Equals(GetRowCellValue(riga, c), If(valore, DBNull.Value)) Then Return
            SetRowCellValue(riga, c, valore)
        End Sub

        Private Sub CambioCella(sender As Object, e As DataGridViewCellEventArgs)
            If mCostruendo OrElse e.RowIndex < 0 Then Return
            Dim c = Colonna(e.ColumnIndex)
            If c Is Nothing Then Return
            If mCellaModificata IsNot Nothing AndAlso mCellaModificata.RowIndex = e.RowIndex AndAlso mCellaModificata.ColumnIndex = e.ColumnIndex Then
                mCellaModificata = Nothing
                If Object.Equals(Griglia(e.ColumnIndex, e.RowIndex).Value, mValoreIniziale) Then Return
            End If
            Dim dr = GetDataRow(e.RowIndex)
            If Griglia.IsHandleCreated Then
                Griglia.BeginInvoke(New MethodInvoker(Sub() DopoCambio(dr, c)))
            Else
                DopoCambio(dr, c)
            End If
        End Sub

        ''' <summary>Once the inner grid has finished committing the cell: posts the row and raises CellValueChanged.</summary>
        Private Sub DopoCambio(dr As DataRow, c As GridColumn)
            If Griglia Is Nothing OrElse mVistaDati Is Nothing Then Return
            Try
                If Not Griglia.IsCurrentCellInEditMode AndAlso Griglia.DataSource IsNot Nothing Then DirectCast(Griglia.BindingContext(Griglia.DataSource), CurrencyManager).EndCurrentEdit()
            Catch ex As Exception
            End Try
            Dim riga As Integer = GridControl.InvalidRowHandle
            For i As Integer = 0 To mVistaDati.Count - 1
                If mVistaDati(i).Row Is dr Then
                    riga = i
                    Exit For
                End If
            Next
            RaiseEvent CellValueChanged(Me, New DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(riga, c))
        End Sub

        Private Sub ControllaFocus()
            Dim nuova = FocusedRowHandle
            If nuova = mRigaFocus Then Return
            Dim vecchia = mRigaFocus
            mRigaFocus = nuova
            RaiseEvent FocusedRowChanged(Me, New DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        End Sub

        ''' <summary>The number of rows shown (after filters).</summary>
        Public ReadOnly Property RowCount As Integer
            Get
                Return If(mVistaDati Is Nothing OrElse Griglia Is Nothing OrElse Griglia.DataSource Is Nothing, 0, mVistaDati.Count)
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                Dim g = Griglia
                If g Is Nothing OrElse g.CurrentCell Is Nothing Then Return GridControl.InvalidRowHandle
                Return g.CurrentCell.RowIndex
            End Get
            Set(value As Integer)
                Dim g = Griglia
                If g Is Nothing OrElse value < 0 OrElse value >= g.Rows.Count Then Return
                Dim col As Integer = If(g.CurrentCell IsNot Nothing, g.CurrentCell.ColumnIndex, -1)
                If col < 0 OrElse Not g.Columns(col).Visible Then col = If(g.Columns.GetFirstColumn(DataGridViewElementStates.Visible)?.Index, -1)
                If col < 0 Then Return
                g.CurrentCell = g.Rows(value).Cells(col)
                If Not g.MultiSelect Then g.Rows(value).Selected = True
            End Set
        End Property

        ''' <summary>The column of the focused cell.</summary>
        Public Property FocusedColumn As GridColumn
            Get
                Dim g = Griglia
                If g Is Nothing OrElse g.CurrentCell Is Nothing Then Return Nothing
                Return Colonna(g.CurrentCell.ColumnIndex)
            End Get
            Set(value As GridColumn)
                Dim g = Griglia
                If g Is Nothing OrElse g.CurrentCell Is Nothing Then Return
                For Each gc As DataGridViewColumn In g.Columns
                    If gc.Tag Is value Then g.CurrentCell = g.Rows(g.CurrentCell.RowIndex).Cells(gc.Index)
                Next
            End Set
        End Property

        Public Function IsFilterRow(rowHandle As Integer) As Boolean
            Return rowHandle = GridControl.AutoFilterRowHandle
        End Function

        Public Function IsRowSelected(rowHandle As Integer) As Boolean
            Dim g = Griglia
            If g Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= g.Rows.Count Then Return False
            Return g.Rows(rowHandle).Selected
        End Function

        ''' <summary>The handles of the selected rows, in order; the focused row when none is selected.</summary>
        Public Function GetSelectedRows() As Integer()
            Dim g = Griglia
            If g Is Nothing Then Return New Integer() {}
            Dim righe As New SortedSet(Of Integer)
            For Each r As DataGridViewRow In g.SelectedRows
                righe.Add(r.Index)
            Next
            For Each c As DataGridViewCell In g.SelectedCells
                righe.Add(c.RowIndex)
            Next
            If righe.Count = 0 AndAlso FocusedRowHandle >= 0 Then righe.Add(FocusedRowHandle)
            Return righe.ToArray()
        End Function

        Public Function GetDataRow(rowHandle As Integer) As DataRow
            If mVistaDati Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= RowCount Then Return Nothing
            Return mVistaDati(rowHandle).Row
        End Function

        ''' <summary>
        ''' Friend here, so code outside this assembly cannot call it, while DevExpress makes
        ''' GetRowCellValue public. The same holds for GetRowCellDisplayText and PopulateColumns.
        ''' </summary>
        Friend Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            If rowHandle = GridControl.AutoFilterRowHandle AndAlso GridControl IsNot Nothing Then
                Dim f = GridControl.Filtro
                For Each fc As DataGridViewColumn In f.Columns
                    If fc.Tag Is column AndAlso f.Rows.Count > 0 Then Return f.Rows(0).Cells(fc.Index).Value
                Next
                Return Nothing
            End If
            Dim r = GetDataRow(rowHandle)
            If r Is Nothing OrElse column Is Nothing OrElse Not r.Table.Columns.Contains(column.FieldName) Then Return Nothing
            Return r(column.FieldName)
        End Function

        ''' <summary>The text a cell shows.</summary>
        Friend Function GetRowCellDisplayText(rowHandle As Integer, column As GridColumn) As String
            Dim v = GetRowCellValue(rowHandle, column)
            If column.ColumnEdit IsNot Nothing Then Return column.ColumnEdit.GetDisplayText(v)
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return v.ToString
        End Function

        Public Sub SetRowCellValue(rowHandle As Integer, column As GridColumn, value As Object)
            Dim r = GetDataRow(rowHandle)
            If r Is Nothing OrElse column Is Nothing OrElse Not r.Table.Columns.Contains(column.FieldName) Then Return
            r(column.FieldName) = If(value, DBNull.Value)
            Griglia.InvalidateRow(rowHandle)
            RaiseEvent CellValueChanged(Me, New DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs(rowHandle, column))
        End Sub

        ''' <summary>Repaints one row (or the auto-filter row).</summary>
        Public Sub RefreshRow(rowHandle As Integer)
            If GridControl Is Nothing Then Return
            If IsFilterRow(rowHandle) Then
                GridControl.Filtro.Invalidate()
            ElseIf rowHandle >= 0 AndAlso rowHandle < Griglia.Rows.Count Then
                Griglia.InvalidateRow(rowHandle)
            End If
        End Sub

        ''' <summary>Shows the data again after it was changed in code.</summary>
        Public Sub RefreshData()
            If Griglia Is Nothing Then Return
            PostEditor()
            Griglia.Refresh()
        End Sub

        ''' <summary>Summaries are not shown here; the rows are repainted.</summary>
        Public Sub UpdateSummary()
            If Griglia IsNot Nothing Then Griglia.Invalidate()
        End Sub

        ''' <summary>Rows are sorted by the grouped columns and never collapsed, so every group is already open.</summary>
        Public Sub ExpandAllGroups()
        End Sub

        Public Sub BeginDataUpdate()
            PostEditor()
            BeginUpdate()
        End Sub

        Public Sub EndDataUpdate()
            EndUpdate()
        End Sub

        Friend Sub BeginUpdate()
            mAggiornamento += 1
        End Sub

        Friend Sub EndUpdate()
            If mAggiornamento > 0 Then mAggiornamento -= 1
            If mAggiornamento = 0 Then
                If mDaRicostruire Then Ricostruisci()
                If Griglia IsNot Nothing Then Griglia.Refresh()
            End If
        End Sub

        ''' <summary>Closes the open cell editor, keeping its value.</summary>
        Public Sub CloseEditor()
            If Griglia Is Nothing Then Return
            mEditor.Chiudi(True)
            If Griglia.IsCurrentCellInEditMode Then Griglia.EndEdit()
        End Sub

        ''' <summary>
        ''' Only closes the in-cell editor, because this stub has no edit form, unlike DevExpress,
        ''' where CloseEditForm closes the separate row edit form.
        ''' </summary>
        Public Sub CloseEditForm()
            CloseEditor()
        End Sub

        ''' <summary>Writes the edited value and the edited row into the DataTable.</summary>
        Public Function PostEditor() As Boolean
            If Griglia Is Nothing Then Return True
            CloseEditor()
            Try
                If Griglia.DataSource IsNot Nothing Then DirectCast(Griglia.BindingContext(Griglia.DataSource), CurrencyManager).EndCurrentEdit()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>What is under a point of the grid control.</summary>
        Public Function CalcHitInfo(pt As Point) As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            Dim info As New DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            If GridControl Is Nothing Then Return info
            Dim f = GridControl.Filtro
            Dim g = Griglia
            Dim hg As DataGridView = If(f.Visible AndAlso f.Bounds.Contains(pt), f, If(g.Bounds.Contains(pt), g, Nothing))
            If hg Is Nothing Then Return info
            Dim ht = hg.HitTest(pt.X - hg.Left, pt.Y - hg.Top)
            If ht.RowIndex >= 0 Then info.RowHandle = If(hg Is f, GridControl.AutoFilterRowHandle, ht.RowIndex)
            info.InRowCell = ht.Type = DataGridViewHitTestType.Cell
            Return info
        End Function

        ''' <summary>Lets the user show or hide columns.</summary>
        Public Sub ColumnsCustomization()
            ' A modal dialog of check boxes whose choices apply only when it closes, whereas
            ' DevExpress opens a non-modal Customization Form that columns are dragged to and
            ' from.
            Using frm As New Form With {.Text = "Columns", .FormBorderStyle = FormBorderStyle.SizableToolWindow, .StartPosition = FormStartPosition.CenterParent, .Size = New Size(260, 360)}
                Dim lista As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
                Dim elenco = Columns.ToList()
                For Each c In elenco
                    lista.Items.Add(c.TestoTitolo, c.Visible)
                Next
                frm.Controls.Add(lista)
                frm.ShowDialog(GridControl)
                BeginUpdate()
                For i As Integer = 0 To elenco.Count - 1
                    elenco(i).Visible = lista.GetItemChecked(i)
                Next
                EndUpdate()
            End Using
        End Sub
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Appearance As AppearanceObject
        Public Sub New(rowHandle As Integer, column As GridColumn, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Appearance = appearance
        End Sub
    End Class

    Public Enum DrawFocusRectStyle
        None
        CellFocus
        RowFocus
    End Enum

    ''' <summary>Options whose change the view shows at once.</summary>
    Public Class OpzioniVista
        Friend Vista As GridView
        Protected Sub Imposta(Of T)(ByRef campo As T, valore As T)
            campo = valore
            If Vista IsNot Nothing Then Vista.Ricostruisci()
        End Sub
    End Class

    Public Class GridOptionsView
        Inherits OpzioniVista
        Private mFiltro, mAuto, mTitoli, mIndicatore As Boolean
        Public Sub New()
            mAuto = True
            mTitoli = True
            mIndicatore = True
        End Sub
        ''' <summary>
        ''' ShowGroupPanel, RowAutoHeight and HeaderFilterButtonShowMode are plain auto properties,
        ''' so setting them does not rebuild the view. ShowGroupPanel and HeaderFilterButtonShowMode
        ''' are never read, so no group panel or header filter button appears as it would in
        ''' DevExpress. RowAutoHeight takes effect only at the next ApplicaOpzioni.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
        Public Property RowAutoHeight As Boolean
        Public Property HeaderFilterButtonShowMode As DevExpress.XtraEditors.Controls.FilterButtonShowMode
        Public Property ShowAutoFilterRow As Boolean
            Get
                Return mFiltro
            End Get
            Set(value As Boolean)
                Imposta(mFiltro, value)
            End Set
        End Property
        Public Property ColumnAutoWidth As Boolean
            Get
                Return mAuto
            End Get
            Set(value As Boolean)
                Imposta(mAuto, value)
            End Set
        End Property
        Public Property ShowColumnHeaders As Boolean
            Get
                Return mTitoli
            End Get
            Set(value As Boolean)
                Imposta(mTitoli, value)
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
    End Class

    Public Class GridOptionsBehavior
        Inherits OpzioniVista
        Private mModificabile As Boolean = True
        Public Property Editable As Boolean
            Get
                Return mModificabile
            End Get
            Set(value As Boolean)
                Imposta(mModificabile, value)
            End Set
        End Property
    End Class

    Public Class GridOptionsSelection
        Inherits OpzioniVista
        Private mMulti As Boolean
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property EnableAppearanceFocusedRow As Boolean = True
        Public Property MultiSelect As Boolean
            Get
                Return mMulti
            End Get
            Set(value As Boolean)
                Imposta(mMulti, value)
            End Set
        End Property
    End Class

    Public Class GridOptionsCustomization
        Inherits OpzioniVista
        Private mSposta, mDimensiona, mFiltra, mOrdina As Boolean
        Public Sub New()
            mSposta = True
            mDimensiona = True
            mFiltra = True
            mOrdina = True
        End Sub
        Public Property AllowColumnMoving As Boolean
            Get
                Return mSposta
            End Get
            Set(value As Boolean)
                Imposta(mSposta, value)
            End Set
        End Property
        Public Property AllowColumnResizing As Boolean
            Get
                Return mDimensiona
            End Get
            Set(value As Boolean)
                Imposta(mDimensiona, value)
            End Set
        End Property
        Public Property AllowFilter As Boolean
            Get
                Return mFiltra
            End Get
            Set(value As Boolean)
                Imposta(mFiltra, value)
            End Set
        End Property
        Public Property AllowSort As Boolean
            Get
                Return mOrdina
            End Get
            Set(value As Boolean)
                Imposta(mOrdina, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' EnableColumnMenu and EnableFooterMenu are stored only: this stub shows no column header or
    ''' footer menu, unlike DevExpress, whose column menu these switch on and off.
    ''' </summary>
    Public Class GridOptionsMenu
        Public Property EnableColumnMenu As Boolean = True
        Public Property EnableFooterMenu As Boolean = True
    End Class

    Public Class GridOptionsNavigation
        Public Property AutoFocusNewRow As Boolean
    End Class

    Public Class GridOptionsPrint
        Public Property UsePrintStyles As Boolean
    End Class

    Public Class GridViewAppearances
        Public ReadOnly Property HeaderPanel As New AppearanceObject
        Public ReadOnly Property Row As New AppearanceObject
        Public ReadOnly Property GroupFooter As New AppearanceObject
        ''' <summary>
        ''' GroupFooter is neither hooked in the view's constructor nor read anywhere, so it has no
        ''' effect here, unlike Row, HeaderPanel and SelectedRow, whose changes the view applies at
        ''' once.
        ''' </summary>
        Public ReadOnly Property SelectedRow As New AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    ''' <summary>What is under a point of a grid: CalcHitInfo's answer.</summary>
    Public Class GridHitInfo
        ''' <summary>
        ''' Only these two members exist. DevExpress's GridHitInfo also gives the column and the hit
        ''' type, which callers of this stub cannot get.
        ''' </summary>
        Public Property RowHandle As Integer = GridControl.InvalidRowHandle
        Public Property InRowCell As Boolean
    End Class

End Namespace
