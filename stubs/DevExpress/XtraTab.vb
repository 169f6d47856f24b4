' Stand-in for DevExpress.XtraTab: a tab control on the WinForms TabControl, with pages that can hide their headers.
Imports System.ComponentModel

Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage

        Public Sub New()
            MyBase.New()
            Me.UseVisualStyleBackColor = False
        End Sub

        Public Sub New(text As String)
            Me.New()
            Me.Text = text
        End Sub
    End Class

    Public Class XtraTabPageCollection
        Implements IEnumerable

        Private ReadOnly Owner As XtraTabControl

        Friend Sub New(owner As XtraTabControl)
            Me.Owner = owner
        End Sub

        Private ReadOnly Property Pagine As TabControl.TabPageCollection
            Get
                Return Owner.PagineBase
            End Get
        End Property

        Public Function Add() As XtraTabPage
            Return Add("")
        End Function

        Public Function Add(text As String) As XtraTabPage
            Dim p As New XtraTabPage(text)
            Pagine.Add(p)
            Return p
        End Function

        Public Sub Add(page As XtraTabPage)
            Pagine.Add(page)
        End Sub

        Public Sub AddRange(pages As XtraTabPage())
            Pagine.AddRange(pages)
        End Sub

        Public Sub Remove(page As XtraTabPage)
            ' Mono's TabControl keeps the index of a selected page removed from the end: the page before it is selected first.
            Dim i As Integer = Pagine.IndexOf(page)
            If i > 0 AndAlso i = Owner.SelectedIndex Then Owner.SelectedIndex = i - 1
            Pagine.Remove(page)
        End Sub

        Public Sub Clear()
            Pagine.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Pagine.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' A copy, so a loop may remove pages while it runs.
            Dim copia As New List(Of TabPage)
            For Each p As TabPage In Pagine
                copia.Add(p)
            Next
            Return copia.GetEnumerator()
        End Function
    End Class

    Public Class TabPageChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevPage As XtraTabPage, page As XtraTabPage)
            Me.PrevPage = prevPage
            Me.Page = page
        End Sub

        Public ReadOnly Property PrevPage As XtraTabPage
        Public ReadOnly Property Page As XtraTabPage
    End Class

    Public Delegate Sub TabPageChangedEventHandler(sender As Object, e As TabPageChangedEventArgs)

    Public Class PageAppearance
        Public ReadOnly Property Header As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property PageClient As New DevExpress.Utils.AppearanceObject
    End Class

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private ReadOnly _TabPages As XtraTabPageCollection
        Private PaginaPrecedente As XtraTabPage

        Public Event SelectedPageChanged As TabPageChangedEventHandler

        Private _ShowTabHeader As DevExpress.Utils.DefaultBoolean = DevExpress.Utils.DefaultBoolean.Default

        Public Sub New()
            MyBase.New()
            _TabPages = New XtraTabPageCollection(Me)
            AddHandler Appearance.Changed, Sub() Appearance.Applica(Me)
            ' Only the header font is taken from AppearancePage.Header. It becomes the font of the
            ' whole control, and the pages inherit it. DevExpress styles the headers alone and
            ' applies the header's other settings too.
            AddHandler AppearancePage.Header.Changed, Sub() If AppearancePage.Header.Options.UseFont AndAlso AppearancePage.Header.Font IsNot Nothing Then Font = AppearancePage.Header.Font
            AddHandler AppearancePage.PageClient.Changed, Sub() ColoraPagine()
        End Sub

        Public Shadows ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearancePage As New PageAppearance
        ''' <summary>
        ''' Never read here, so nothing set on it changes how the control looks, unlike DevExpress,
        ''' where it selects the skin and style.
        ''' </summary>
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        ''' <summary>
        ''' BorderStyle and BorderStylePage are only stored; nothing here draws with them, where
        ''' DevExpress draws the borders they name.
        ''' </summary>
        Public Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles
        Public Property BorderStylePage As DevExpress.XtraEditors.Controls.BorderStyles

        ' False hides the page headers: each page then covers the whole control, headers included, and the pages
        ' are switched only through SelectedTabPage.
        Public Property ShowTabHeader As DevExpress.Utils.DefaultBoolean
            Get
                Return _ShowTabHeader
            End Get
            Set(value As DevExpress.Utils.DefaultBoolean)
                _ShowTabHeader = value
                For Each p As TabPage In MyBase.TabPages
                    p.Bounds = DisplayRectangle
                Next
                Invalidate()
            End Set
        End Property

        ' With the headers hidden a page takes the whole control, frame included.
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                If _ShowTabHeader = DevExpress.Utils.DefaultBoolean.False Then Return ClientRectangle
                Return MyBase.DisplayRectangle
            End Get
        End Property

        Private Sub ColoraPagine()
            Dim a As DevExpress.Utils.AppearanceObject = AppearancePage.PageClient
            ' Only the back color of PageClient reaches the pages, and only when UseBackColor is
            ' set; DevExpress also applies the other page appearance settings.
            If Not a.Options.UseBackColor OrElse a.BackColor.IsEmpty Then Return
            For Each p As TabPage In MyBase.TabPages
                p.BackColor = a.BackColor
            Next
        End Sub

        Friend ReadOnly Property PagineBase As TabControl.TabPageCollection
            Get
                Return MyBase.TabPages
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages As XtraTabPageCollection
            Get
                Return _TabPages
            End Get
        End Property

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(MyBase.SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing Then MyBase.SelectedTab = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim attuale As XtraTabPage = SelectedTabPage
            If attuale Is PaginaPrecedente Then Return
            Dim prima As XtraTabPage = PaginaPrecedente
            PaginaPrecedente = attuale
            RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(prima, attuale))
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            ColoraPagine()
            ' The first page added becomes the selected one, as TabControl shows it.
            If PaginaPrecedente Is Nothing AndAlso SelectedTabPage IsNot Nothing Then OnSelectedIndexChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnControlRemoved(e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            If e.Control Is PaginaPrecedente Then PaginaPrecedente = Nothing
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
