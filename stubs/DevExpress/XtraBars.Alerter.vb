' Stand-in for DevExpress.XtraBars.Alerter: small alert windows shown at the bottom right of the screen.
Imports System.ComponentModel

Namespace DevExpress.XtraBars.Alerter

    Public Enum AlertFormShowingEffect
        FadeIn
        SlideHorizontal
        SlideVertical
        MoveHorizontal
        MoveVertical
    End Enum

    Public Enum AlertFormCloseReason
        None
        UserClosing
        TimeUp
    End Enum

    Public Class AlertInfo
        Public Sub New(caption As String, text As String, hotTrackedText As String, image As Image, tag As Object)
            Me.Caption = caption
            Me.Text = text
            Me.HotTrackedText = hotTrackedText
            Me.Image = image
            Me.Tag = tag
        End Sub

        Public Property Caption As String
        Public Property Text As String
        Public Property HotTrackedText As String
        Public Property Image As Image
        Public Property Tag As Object
    End Class

    Public Class AlertButton
        Public Sub New()
        End Sub

        Public Property Hint As String
        Public Property Image As Image
        Public Property Name As String
        Public Property Visible As Boolean = True
    End Class

    Public Class AlertButtonCollection
        Inherits List(Of AlertButton)
    End Class

    Public Class AlertFormEventArgs
        Inherits EventArgs

        Public Sub New(form As AlertForm)
            Me.AlertForm = form
        End Sub

        Public ReadOnly Property AlertForm As AlertForm
    End Class

    Public Class AlertClickEventArgs
        Inherits AlertFormEventArgs

        Public Sub New(form As AlertForm)
            MyBase.New(form)
        End Sub

        Public ReadOnly Property Info As AlertInfo
            Get
                Return AlertForm.Info
            End Get
        End Property
    End Class

    Public Class AlertFormClosingEventArgs
        Inherits AlertFormEventArgs

        Public Sub New(form As AlertForm, reason As AlertFormCloseReason)
            MyBase.New(form)
            Me.CloseReason = reason
        End Sub

        Public ReadOnly Property CloseReason As AlertFormCloseReason
    End Class

    Public Delegate Sub AlertFormEventHandler(sender As Object, e As AlertFormEventArgs)
    Public Delegate Sub AlertClickEventHandler(sender As Object, e As AlertClickEventArgs)
    Public Delegate Sub AlertFormClosingEventHandler(sender As Object, e As AlertFormClosingEventArgs)

    ' The alert window: image at the left, caption and text beside it, a close cross, and the buttons of its control.
    Public Class AlertForm
        Inherits Form

        Private ReadOnly Controllo As AlertControl
        Private WithEvents Orologio As New Timer
        Private Motivo As AlertFormCloseReason = AlertFormCloseReason.UserClosing
        Private Const Lato As Integer = 18
        ' The buttons visible when the alert was shown.
        Private ReadOnly Bottoni As New List(Of AlertButton)

        Friend Sub New(controllo As AlertControl, info As AlertInfo)
            Me.Controllo = controllo
            Me.Info = info
            Bottoni.AddRange(controllo.Buttons.Where(Function(b) b.Visible))
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            TopMost = True
            StartPosition = FormStartPosition.Manual
            BackColor = Color.White
            ' Every alert gets this fixed size, and AutoHeight is kept but never read, whereas
            ' DevExpress can grow the window to fit its text.
            Size = New Size(300, 100)
            Cursor = Cursors.Hand
        End Sub

        Public ReadOnly Property Info As AlertInfo

        Public Property OpacityLevel As Double
            Get
                Return Opacity
            End Get
            Set(value As Double)
                Opacity = value
            End Set
        End Property

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Sub Mostra(owner As Form)
            Dim area As Rectangle = If(owner IsNot Nothing, Screen.FromControl(owner), Screen.PrimaryScreen).WorkingArea
            Dim y As Integer = area.Bottom - Height - 8
            For Each altro As AlertForm In Controllo.AlertAperti
                If altro IsNot Me AndAlso altro.Visible Then y = Math.Min(y, altro.Top - Height - 8)
            Next
            Location = New Point(area.Right - Width - 8, y)
            If Controllo.AutoFormDelay > 0 Then
                Orologio.Interval = Controllo.AutoFormDelay
                Orologio.Start()
            End If
            Show()
        End Sub

        Private ReadOnly Property RettangoloChiudi As Rectangle
            Get
                Return New Rectangle(ClientSize.Width - Lato - 6, 6, Lato, Lato)
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Using bordo As New Pen(Color.Gray)
                g.DrawRectangle(bordo, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
            If Info.Image IsNot Nothing Then g.DrawImage(Info.Image, New Rectangle(12, 12, Math.Min(64, Info.Image.Width), Math.Min(64, Info.Image.Height)))
            Dim x As Integer = If(Info.Image IsNot Nothing, 90, 12)
            Dim larghezza As Integer = ClientSize.Width - x - Lato - 12
            Dim fTitolo As Font = Controllo.CarattereTitolo(Me.Font)
            Dim fTesto As Font = Controllo.CarattereTesto(Me.Font)
            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix
            Dim hTitolo As Integer = TextRenderer.MeasureText(If(Info.Caption, ""), fTitolo, New Size(larghezza, Integer.MaxValue), flags).Height
            TextRenderer.DrawText(g, If(Info.Caption, ""), fTitolo, New Rectangle(x, 10, larghezza, hTitolo), Color.Black, flags)
            TextRenderer.DrawText(g, If(Info.Text, ""), fTesto, New Rectangle(x, 18 + hTitolo, larghezza, ClientSize.Height - 24 - hTitolo), Color.DimGray, flags)
            TextRenderer.DrawText(g, "×", fTitolo, RettangoloChiudi, Color.Gray, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Dim bx As Integer = RettangoloChiudi.X
            For Each b As AlertButton In Bottoni
                If b.Image IsNot Nothing Then
                    bx -= Lato + 4
                    g.DrawImage(b.Image, New Rectangle(bx, 6, Lato, Lato))
                End If
            Next
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            ' Clicking a button image raises no event in this stub, whereas DevExpress
            ' AlertControl raises ButtonClick for its alert buttons.
            If RettangoloChiudi.Contains(e.Location) Then
                Close()
            ElseIf e.X > RettangoloChiudi.X - (Lato + 4) * Bottoni.Count AndAlso e.Y < 6 + Lato Then
                ' The alert buttons: nothing to do.
            Else
                Controllo.Cliccato(Me)
            End If
        End Sub

        Private Sub Orologio_Tick(sender As Object, e As EventArgs) Handles Orologio.Tick
            ' The alert waits while the pointer rests on it.
            If ClientRectangle.Contains(PointToClient(Control.MousePosition)) Then Return
            Orologio.Stop()
            Motivo = AlertFormCloseReason.TimeUp
            Close()
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            Orologio.Stop()
            Controllo.InChiusura(Me, Motivo)
            MyBase.OnFormClosing(e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Orologio.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class AlertControl
        Inherits Component

        Public Event BeforeFormShow As AlertFormEventHandler
        Public Event AlertClick As AlertClickEventHandler
        Public Event FormClosing As AlertFormClosingEventHandler

        Private ReadOnly Aperti As New List(Of AlertForm)

        Friend ReadOnly Property AlertAperti As List(Of AlertForm)
            Get
                Return Aperti
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Buttons As New AlertButtonCollection
        Public Property AutoFormDelay As Integer = 7000
        Public Property AutoHeight As Boolean
        Public Property FormMaxCount As Integer
        ''' <summary>
        ''' The showing effect is stored but never read, so alerts appear at once, whereas
        ''' DevExpress animates them in with the chosen effect.
        ''' </summary>
        Public Property FormShowingEffect As AlertFormShowingEffect
        Public Property AllowHotTrack As Boolean = True
        ''' <summary>
        ''' Hot tracking, the pin button, the hot-tracked appearance and the look and feel are only
        ''' kept: the alert draws no pin button and never shows HotTrackedText.
        ''' </summary>
        Public Property ShowPinButton As Boolean = True
        Public ReadOnly Property AppearanceCaption As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceText As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceHotTrackedText As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Friend Function CarattereTitolo(predefinito As Font) As Font
            If AppearanceCaption.Options.UseFont AndAlso AppearanceCaption.Font IsNot Nothing Then Return AppearanceCaption.Font
            Return New Font(predefinito, FontStyle.Bold)
        End Function

        Friend Function CarattereTesto(predefinito As Font) As Font
            If AppearanceText.Options.UseFont AndAlso AppearanceText.Font IsNot Nothing Then Return AppearanceText.Font
            Return predefinito
        End Function

        Public Sub Show(owner As Form, caption As String, text As String, hotTrackedText As String, image As Image, tag As Object)
            If FormMaxCount > 0 AndAlso Aperti.Count >= FormMaxCount Then Aperti(0).Close()
            Dim f As New AlertForm(Me, New AlertInfo(caption, text, hotTrackedText, image, tag))
            RaiseEvent BeforeFormShow(Me, New AlertFormEventArgs(f))
            Aperti.Add(f)
            f.Mostra(owner)
        End Sub

        Friend Sub Cliccato(f As AlertForm)
            RaiseEvent AlertClick(Me, New AlertClickEventArgs(f))
        End Sub

        Friend Sub InChiusura(f As AlertForm, motivo As AlertFormCloseReason)
            Aperti.Remove(f)
            RaiseEvent FormClosing(Me, New AlertFormClosingEventArgs(f, motivo))
        End Sub
    End Class

End Namespace
