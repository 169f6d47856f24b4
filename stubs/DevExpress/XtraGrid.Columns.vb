' Stand-in for DevExpress.XtraGrid.Columns: the columns of a grid view.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>One column of a grid view: the DataTable column it shows (FieldName), its caption, place, width and editor.</summary>
    Public Class GridColumn
        Inherits System.ComponentModel.Component

        Friend Vista As GridView
        Private mCampo As String = ""
        Private mSuggerimento As String = ""
        Private mTitolo As String = ""
        Private mIndice As Integer = -1
        Private mLarghezza As Integer = 75
        Private mEditor As DevExpress.XtraEditors.Repository.RepositoryItem

        Public Property Name As String = ""
        Public Property Tag As Object
        ''' <summary>The hint the column header shows.</summary>
        Public Property ToolTip As String
            Get
                Return mSuggerimento
            End Get
            Set(value As String)
                mSuggerimento = If(value, "")
                Cambia()
            End Set
        End Property
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property OptionsFilter As New OptionsColumnFilter
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject

        Public Sub New()
            AddHandler AppearanceCell.Changed, Sub(s, e) Cambia()
            AddHandler AppearanceHeader.Changed, Sub(s, e) Cambia()
            OptionsColumn.Colonna = Me
        End Sub

        Friend Sub Cambia()
            If Vista IsNot Nothing Then Vista.Ricostruisci()
        End Sub

        Public Property FieldName As String
            Get
                Return mCampo
            End Get
            Set(value As String)
                mCampo = If(value, "")
                Cambia()
            End Set
        End Property

        Public Property Caption As String
            Get
                Return mTitolo
            End Get
            Set(value As String)
                mTitolo = If(value, "")
                Cambia()
            End Set
        End Property

        ''' <summary>The caption shown: Caption, or the field name when it is empty.</summary>
        Friend ReadOnly Property TestoTitolo As String
            Get
                Return If(mTitolo <> "", mTitolo, mCampo)
            End Get
        End Property

        ''' <summary>The place among the shown columns; -1 hides the column.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return mIndice
            End Get
            Set(value As Integer)
                mIndice = Math.Max(-1, value)
                Cambia()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return mIndice >= 0
            End Get
            Set(value As Boolean)
                If value = (mIndice >= 0) Then Return
                If value Then
                    VisibleIndex = If(Vista Is Nothing, 0, Vista.Columns.Where(Function(c) c.VisibleIndex >= 0).Select(Function(c) c.VisibleIndex + 1).DefaultIfEmpty(0).Max())
                Else
                    VisibleIndex = -1
                End If
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return mLarghezza
            End Get
            Set(value As Integer)
                mLarghezza = value
                Cambia()
            End Set
        End Property

        ''' <summary>The width the user dragged the column to.</summary>
        Friend Sub ImpostaLarghezza(value As Integer)
            mLarghezza = value
        End Sub

        ''' <summary>The repository item that shows and edits the cells.</summary>
        Public Property ColumnEdit As DevExpress.XtraEditors.Repository.RepositoryItem
            Get
                Return mEditor
            End Get
            Set(value As DevExpress.XtraEditors.Repository.RepositoryItem)
                mEditor = value
                Cambia()
            End Set
        End Property
    End Class

    ''' <summary>The columns of a grid view.</summary>
    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Private ReadOnly Vista As GridView

        Friend Sub New(vista As GridView)
            Me.Vista = vista
        End Sub

        Public Sub AddRange(colonne() As GridColumn)
            Vista.BeginUpdate()
            For Each c In colonne
                Add(c)
            Next
            Vista.EndUpdate()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            item.Vista = Vista
            MyBase.InsertItem(index, item)
            Vista.Ricostruisci()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As GridColumn)
            Me(index).Vista = Nothing
            item.Vista = Vista
            MyBase.SetItem(index, item)
            Vista.Ricostruisci()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Vista = Nothing
            MyBase.RemoveItem(index)
            Vista.Ricostruisci()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c In Me
                c.Vista = Nothing
            Next
            MyBase.ClearItems()
            Vista.Ricostruisci()
        End Sub
    End Class

    ''' <summary>What the user may do with a column.</summary>
    Public Class OptionsColumn
        Friend Colonna As GridColumn
        Private mModifica As Boolean = True, mSolaLettura As Boolean, mFissa As Boolean, mOrdina As Boolean = True, mTitolo As Boolean = True

        Private Sub Imposta(ByRef campo As Boolean, valore As Boolean)
            campo = valore
            If Colonna IsNot Nothing Then Colonna.Cambia()
        End Sub

        Public Property AllowEdit As Boolean
            Get
                Return mModifica
            End Get
            Set(value As Boolean)
                Imposta(mModifica, value)
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                Return mSolaLettura
            End Get
            Set(value As Boolean)
                Imposta(mSolaLettura, value)
            End Set
        End Property
        Public Property FixedWidth As Boolean
            Get
                Return mFissa
            End Get
            Set(value As Boolean)
                Imposta(mFissa, value)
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
        Public Property ShowCaption As Boolean
            Get
                Return mTitolo
            End Get
            Set(value As Boolean)
                Imposta(mTitolo, value)
            End Set
        End Property
        ''' <summary>
        ''' AllowMove, AllowMoveToCustomizationForm and ShowInCustomizationForm are only stored:
        ''' neither this stub's columns nor its view read them. In DevExpress, setting AllowMove to
        ''' False stops the user from dragging the column's header to a new place.
        ''' </summary>
        Public Property AllowMove As Boolean = True
        Public Property AllowMoveToCustomizationForm As Boolean = True
        Public Property ShowInCustomizationForm As Boolean = True
    End Class

    ''' <summary>Whether the auto-filter row filters a column.</summary>
    Public Class OptionsColumnFilter
        Public Property AllowFilter As Boolean = True
        Public Property AllowAutoFilter As Boolean = True
    End Class

    ''' <summary>A column and the order the rows are sorted by it.</summary>
    Public Class GridColumnSortInfo
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property SortOrder As DevExpress.Data.ColumnSortOrder
        Public Sub New(column As GridColumn, sortOrder As DevExpress.Data.ColumnSortOrder)
            Me.Column = column
            Me.SortOrder = sortOrder
        End Sub
    End Class

    Public Class GridColumnSortInfoCollection
        Inherits List(Of GridColumnSortInfo)
        Friend Event Cambiato()
        ''' <summary>
        ''' Only AddRange raises Cambiato, so only AddRange makes the view rebuild and re-sort. Add,
        ''' Remove, Clear and the other List members change the entries without notice, unlike
        ''' DevExpress, where any change to a view's sort info re-sorts its rows.
        ''' </summary>
        Public Shadows Sub AddRange(elementi() As GridColumnSortInfo)
            MyBase.AddRange(elementi)
            RaiseEvent Cambiato()
        End Sub
    End Class

End Namespace
