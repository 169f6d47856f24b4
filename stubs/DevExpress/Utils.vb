' Stand-in for DevExpress.Utils (appearances, images, tool tips, shortcuts): only the members the program calls.
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Enum ContextItemVisibility
        Auto
        Visible
        Hidden
    End Enum

    ''' <summary>Which parts of an appearance are in force.</summary>
    Public Class AppearanceOptions
        Friend Owner As AppearanceObject
        Private mBack, mFore, mFont, mBorder, mText, mImage As Boolean
        Private Sub Imposta(ByRef campo As Boolean, v As Boolean)
            campo = v
            If Owner IsNot Nothing Then Owner.Cambiato()
        End Sub
        Public Property UseBackColor As Boolean
            Get
                Return mBack
            End Get
            Set(v As Boolean)
                Imposta(mBack, v)
            End Set
        End Property
        Public Property UseForeColor As Boolean
            Get
                Return mFore
            End Get
            Set(v As Boolean)
                Imposta(mFore, v)
            End Set
        End Property
        Public Property UseFont As Boolean
            Get
                Return mFont
            End Get
            Set(v As Boolean)
                Imposta(mFont, v)
            End Set
        End Property
        Public Property UseBorderColor As Boolean
            Get
                Return mBorder
            End Get
            Set(v As Boolean)
                Imposta(mBorder, v)
            End Set
        End Property
        Public Property UseTextOptions As Boolean
            Get
                Return mText
            End Get
            Set(v As Boolean)
                Imposta(mText, v)
            End Set
        End Property
        Public Property UseImage As Boolean
            Get
                Return mImage
            End Get
            Set(v As Boolean)
                Imposta(mImage, v)
            End Set
        End Property
    End Class

    ''' <summary>Text placement of an appearance.</summary>
    Public Class TextOptions
        Friend Owner As AppearanceObject
        Private mH As HorzAlignment, mV As VertAlignment, mW As WordWrap
        Public Property HAlignment As HorzAlignment
            Get
                Return mH
            End Get
            Set(v As HorzAlignment)
                mH = v
                If Owner IsNot Nothing Then Owner.Cambiato()
            End Set
        End Property
        Public Property VAlignment As VertAlignment
            Get
                Return mV
            End Get
            Set(v As VertAlignment)
                mV = v
                If Owner IsNot Nothing Then Owner.Cambiato()
            End Set
        End Property
        Public Property WordWrap As WordWrap
            Get
                Return mW
            End Get
            Set(v As WordWrap)
                mW = v
                If Owner IsNot Nothing Then Owner.Cambiato()
            End Set
        End Property

        ''' <summary>The WinForms ContentAlignment for these options (Near/Top when default).</summary>
        Public Function Allineamento() As ContentAlignment
            Dim riga As Integer = If(mV = VertAlignment.Center, 1, If(mV = VertAlignment.Bottom, 2, 0))
            Dim col As Integer = If(mH = HorzAlignment.Center, 1, If(mH = HorzAlignment.Far, 2, 0))
            Dim tutti() As ContentAlignment = {ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight,
                ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight,
                ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight}
            Return tutti(riga * 3 + col)
        End Function
    End Class

    ''' <summary>Colours, font and text options; raises Changed so the owner control applies them.</summary>
    Public Class AppearanceObject
        Private mBack As Color = Color.Empty, mFore As Color = Color.Empty, mBorder As Color = Color.Empty, mLink As Color = Color.Empty
        Private mFont As Font
        Private ReadOnly mOptions As New AppearanceOptions
        Private ReadOnly mText As New TextOptions
        Public Event Changed As EventHandler

        Public Sub New()
            mOptions.Owner = Me
            mText.Owner = Me
        End Sub

        Friend Sub Cambiato()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property BackColor As Color
            Get
                Return mBack
            End Get
            Set(v As Color)
                mBack = v
                mOptions.UseBackColor = Not v.IsEmpty
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return mFore
            End Get
            Set(v As Color)
                mFore = v
                mOptions.UseForeColor = Not v.IsEmpty
            End Set
        End Property
        Public Property BorderColor As Color
            Get
                Return mBorder
            End Get
            Set(v As Color)
                mBorder = v
                mOptions.UseBorderColor = Not v.IsEmpty
            End Set
        End Property
        Public Property LinkColor As Color
            Get
                Return mLink
            End Get
            Set(v As Color)
                mLink = v
                Cambiato()
            End Set
        End Property
        Public Property Font As Font
            Get
                Return mFont
            End Get
            Set(v As Font)
                mFont = v
                mOptions.UseFont = v IsNot Nothing
            End Set
        End Property
        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return mOptions
            End Get
        End Property
        Public ReadOnly Property TextOptions As TextOptions
            Get
                Return mText
            End Get
        End Property

        ''' <summary>Puts the colours and font in force on a control.</summary>
        Public Sub Applica(c As Control)
            If c Is Nothing Then Return
            If mOptions.UseBackColor AndAlso Not mBack.IsEmpty Then c.BackColor = mBack
            If mOptions.UseForeColor AndAlso Not mFore.IsEmpty Then c.ForeColor = mFore
            If mOptions.UseFont AndAlso mFont IsNot Nothing Then c.Font = mFont
        End Sub
    End Class

    Public Class SerializableAppearanceObject
        Inherits AppearanceObject
    End Class

    ''' <summary>A keyboard shortcut of a button.</summary>
    Public Class KeyShortcut
        Public ReadOnly Property Key As Keys
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub
    End Class

    ''' <summary>The image list a designer stores; kept only as a stream of images.</summary>
    <Serializable>
    Public Class ImageCollectionStreamer
        Public Images As New List(Of Image)
    End Class

    ''' <summary>The images of an ImageCollection, by index and by key.</summary>
    Public Class ImageCollectionImages
        Inherits List(Of Image)
        Private ReadOnly mChiavi As New List(Of String)

        Public Shadows Sub Add(img As Image, Optional chiave As String = "")
            MyBase.Add(img)
            mChiavi.Add(chiave)
        End Sub

        Public Sub SetKeyName(indice As Integer, chiave As String)
            While mChiavi.Count <= indice
                mChiavi.Add("")
            End While
            mChiavi(indice) = chiave
        End Sub

        Public ReadOnly Property Keys As List(Of String)
            Get
                Return mChiavi.Take(Count).ToList
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(chiave As String) As Image
            Get
                Dim i As Integer = mChiavi.IndexOf(chiave)
                If i < 0 OrElse i >= Count Then Return Nothing
                Return MyBase.Item(i)
            End Get
        End Property
    End Class

    ''' <summary>Images kept by index and key.</summary>
    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize
        Public ReadOnly Property Images As New ImageCollectionImages

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub AddImage(img As Image, chiave As String)
            Images.Add(img, chiave)
        End Sub

        Public Property ImageStream As ImageCollectionStreamer
            Get
                Dim s As New ImageCollectionStreamer
                s.Images.AddRange(Images)
                Return s
            End Get
            Set(v As ImageCollectionStreamer)
                Images.Clear()
                If v Is Nothing Then Return
                For Each img In v.Images
                    Images.Add(img)
                Next
            End Set
        End Property
    End Class

    Public Class ToolTipItem
        Public Property Text As String = ""
    End Class

    Public Class ToolTipTitleItem
        Inherits ToolTipItem
    End Class

    ''' <summary>A tool tip made of items; its text is the items' texts, one per line.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of ToolTipItem)
        Public Function Testo() As String
            Return String.Join(vbCrLf, Items.Select(Function(i) i.Text))
        End Function
    End Class

    ''' <summary>Shows tool tips for the controls of a form.</summary>
    Public Class ToolTipController
        Inherits Component

        ''' <summary>
        ''' This stub shows no tool tip at all, whereas the DevExpress ToolTipController displays
        ''' tool tips for the controls and items it is assigned to.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class ContextItemClickEventArgs
        Inherits EventArgs
        Public Property Item As Object
        Public Property DataItem As Object
        ''' <summary>Where the clicked context button is, in screen coordinates.</summary>
        Public Property ScreenBounds As Rectangle
        Public Sub New(item As Object, dataItem As Object)
            Me.Item = item
            Me.DataItem = dataItem
        End Sub
        Public Sub New(item As Object, dataItem As Object, screenBounds As Rectangle)
            Me.New(item, dataItem)
            Me.ScreenBounds = screenBounds
        End Sub
    End Class
    Public Delegate Sub ContextItemClickEventHandler(sender As Object, e As ContextItemClickEventArgs)

    ''' <summary>Mouse event arguments that a handler can mark as handled.</summary>
    Public Class DXMouseEventArgs
        Inherits MouseEventArgs
        Public Property Handled As Boolean
        Public Sub New(button As MouseButtons, clicks As Integer, x As Integer, y As Integer, delta As Integer)
            MyBase.New(button, clicks, x, y, delta)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.VisualEffects

    ''' <summary>Draws badges and hints over a form's controls: here it only keeps its owner.</summary>
    Public Class AdornerUIManager
        Inherits Component
        Implements ISupportInitialize
        Public Property Owner As ContainerControl
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

End Namespace
