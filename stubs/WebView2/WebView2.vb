' Stand-in for the WebView2 browser control (Microsoft.Web.WebView2.WinForms): keeps the address or HTML it is given and shows it as text.
Imports System.ComponentModel
Imports System.Threading.Tasks
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _Vista As New RichTextBox With {.ReadOnly = True, .DetectUrls = False,
                                                      .BorderStyle = BorderStyle.None, .BackColor = Color.White}
        Private ReadOnly _Collegamenti As New ListBox With {.Dock = DockStyle.Bottom, .Height = 80, .Visible = False}
        Private _Core As CoreWebView2
        Private _SourceIniziale As Uri

        Public Sub New()
            Controls.Add(_Vista)
            Controls.Add(_Collegamenti)
            _Vista.Dock = DockStyle.Fill
            AddHandler _Vista.MouseUp, AddressOf Vista_MouseUp
            AddHandler _Collegamenti.DoubleClick, AddressOf Collegamenti_DoubleClick
        End Sub

        Public Property AllowExternalDrop As Boolean
        Public Property CreationProperties As CoreWebView2CreationProperties
        ''' <summary>
        ''' ZoomFactor is only stored here and changes nothing that is shown, unlike the real
        ''' control, which scales the page by it.
        ''' </summary>
        Public Property ZoomFactor As Double = 1.0

        Public Property DefaultBackgroundColor As Color
            Get
                Return _Vista.BackColor
            End Get
            Set(value As Color)
                _Vista.BackColor = value
            End Set
        End Property

        ''' <summary>Nothing until EnsureCoreWebView2Async (or setting Source) has created it.</summary>
        Public ReadOnly Property CoreWebView2 As CoreWebView2
            Get
                Return _Core
            End Get
        End Property

        ''' <summary>The current address; setting it navigates there.</summary>
        Public Property Source As Uri
            Get
                If _Core Is Nothing Then Return _SourceIniziale
                Return New Uri(_Core.Source)
            End Get
            Set(value As Uri)
                If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
                If _Core Is Nothing Then
                    _SourceIniziale = value
                    CreaCore()
                Else
                    _Core.Navigate(value.ToString())
                End If
            End Set
        End Property

        ''' <summary>
        ''' Here the core is made at once, the returned task is already complete, and both arguments
        ''' are ignored; the real control initializes asynchronously and uses an environment when
        ''' one is given.
        ''' </summary>
        Public Function EnsureCoreWebView2Async(Optional environment As CoreWebView2Environment = Nothing, Optional controllerOptions As CoreWebView2ControllerOptions = Nothing) As Task
            If _Core Is Nothing Then CreaCore()
            Return Task.FromResult(True)
        End Function

        Private Sub CreaCore()
            _Core = New CoreWebView2(Me, New CoreWebView2Environment())
            If _SourceIniziale IsNot Nothing Then
                Dim u = _SourceIniziale
                _SourceIniziale = Nothing
                _Core.Navigate(u.ToString())
            End If
        End Sub

        Public Sub NavigateToString(htmlContent As String)
            If _Core Is Nothing Then CreaCore()
            _Core.NavigateToString(htmlContent)
        End Sub

        ''' <summary>Shows the page's text and, below it, its links; a double-click on a link follows it.</summary>
        Friend Sub Mostra(testo As String, collegamenti As List(Of CoreWebView2.Collegamento))
            _Vista.Text = testo
            _Collegamenti.Items.Clear()
            For Each c In collegamenti
                _Collegamenti.Items.Add(c)
            Next
            _Collegamenti.Visible = collegamenti.Count > 0
        End Sub

        Private Sub Collegamenti_DoubleClick(sender As Object, e As EventArgs)
            Dim c = TryCast(_Collegamenti.SelectedItem, CoreWebView2.Collegamento)
            If c IsNot Nothing AndAlso _Core IsNot Nothing Then _Core.Segui(c)
        End Sub

        Private Sub Vista_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button = MouseButtons.Right AndAlso _Core IsNot Nothing Then
                _Core.ChiediMenu()
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CoreWebView2CreationProperties
    End Class

End Namespace
