' Stand-in for the WebView2 core (Microsoft.Web.WebView2.Core): navigation that raises a browser's events in order, pages shown as text.
Imports System.Text.RegularExpressions

Namespace Microsoft.Web.WebView2.Core

    Public Class CoreWebView2
        Private ReadOnly _Vista As WinForms.WebView2
        Private ReadOnly _Cartelle As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Event NavigationStarting As EventHandler(Of CoreWebView2NavigationStartingEventArgs)
        ''' <summary>
        ''' This stub never raises this event because it has no frames; WebView2 raises it when a
        ''' frame inside the page navigates.
        ''' </summary>
        Public Event FrameNavigationStarting As EventHandler(Of CoreWebView2NavigationStartingEventArgs)
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
        Public Event ContextMenuRequested As EventHandler(Of CoreWebView2ContextMenuRequestedEventArgs)
        Public Event WebMessageReceived As EventHandler(Of CoreWebView2WebMessageReceivedEventArgs)
        Public Event ProcessFailed As EventHandler(Of CoreWebView2ProcessFailedEventArgs)

        Friend Sub New(vista As WinForms.WebView2, ambiente As CoreWebView2Environment)
            _Vista = vista
            Environment = ambiente
        End Sub

        Public ReadOnly Property Settings As New CoreWebView2Settings
        Public ReadOnly Property Environment As CoreWebView2Environment
        Public ReadOnly Property Source As String = "about:blank"

        ''' <summary>
        ''' The whole navigation, NavigationStarting and NavigationCompleted included, finishes
        ''' before this returns, whereas WebView2 navigates asynchronously and raises these events
        ''' later.
        ''' </summary>
        Public Sub Navigate(uri As String)
            Dim u = Normalizza(uri)
            Naviga(u, Function() Contenuto(u))
        End Sub

        ''' <summary>Shows the HTML; the page's address becomes about:blank.</summary>
        Public Sub NavigateToString(htmlContent As String)
            Naviga("about:blank", Function() htmlContent)
        End Sub

        Public Sub NavigateWithWebResourceRequest(request As CoreWebView2WebResourceRequest)
            Dim u = Normalizza(request.Uri)
            ' The request is never sent: the page only shows its method and address, and its body
            ' and headers are ignored, unlike WebView2, which performs the request.
            Naviga(u, Function() System.Net.WebUtility.HtmlEncode(request.Method & " " & u))
        End Sub

        Public Sub Reload()
            Navigate(_Source)
        End Sub

        Public Sub SetVirtualHostNameToFolderMapping(hostName As String, folderPath As String, accessKind As CoreWebView2HostResourceAccessKind)
            If accessKind = CoreWebView2HostResourceAccessKind.Deny Then
                _Cartelle.Remove(hostName)
            Else
                _Cartelle(hostName) = folderPath
            End If
        End Sub

        Private Shared Function Normalizza(indirizzo As String) As String
            Dim u As Uri = Nothing
            ' As a browser does, only web and file addresses are normalised; another scheme (template://SEED) stays as written.
            If System.Uri.TryCreate(indirizzo, UriKind.Absolute, u) AndAlso {"http", "https", "file"}.Contains(u.Scheme) Then Return u.AbsoluteUri
            Return indirizzo
        End Function

        ''' <summary>NavigationStarting, then (unless cancelled) the page, then NavigationCompleted.</summary>
        Private Sub Naviga(uri As String, pagina As Func(Of String))
            Dim avvio As New CoreWebView2NavigationStartingEventArgs(uri)
            RaiseEvent NavigationStarting(Me, avvio)
            If avvio.Cancel Then
                RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(False, CoreWebView2WebErrorStatus.OperationCanceled))
                Return
            End If
            Dim html As String
            Dim riuscita As Boolean = True
            Try
                html = pagina()
            Catch ex As Exception
                html = System.Net.WebUtility.HtmlEncode(uri & " " & ex.Message)
                riuscita = False
            End Try
            _Source = uri
            Dim collegamenti As New List(Of Collegamento)
            For Each m As Match In Regex.Matches(If(html, ""), "<a\s([^>]*)>(.*?)</a>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                Dim href = Regex.Match(m.Groups(1).Value, "href\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
                If href.Success Then
                    collegamenti.Add(New Collegamento With {
                        .Href = System.Net.WebUtility.HtmlDecode(href.Groups(2).Value & href.Groups(3).Value),
                        .Etichetta = TestoDaHtml(m.Groups(2).Value),
                        .NuovaFinestra = Regex.IsMatch(m.Groups(1).Value, "target\s*=\s*[""']?_blank", RegexOptions.IgnoreCase)})
                End If
            Next
            ' The page is shown as plain text, with scripts and styles dropped and no script run,
            ' where WebView2 renders the HTML.
            _Vista.Mostra(TestoDaHtml(html), collegamenti)
            RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(riuscita, If(riuscita, CoreWebView2WebErrorStatus.Unknown, CoreWebView2WebErrorStatus.CannotConnect)))
        End Sub

        ''' <summary>A file, or a page of a host mapped to a folder, gives its HTML; any other address is shown as it is.</summary>
        Private Function Contenuto(indirizzo As String) As String
            Dim u As Uri = Nothing
            If System.Uri.TryCreate(indirizzo, UriKind.Absolute, u) Then
                Dim percorso As String = Nothing
                If u.IsFile Then
                    percorso = u.LocalPath
                ElseIf _Cartelle.ContainsKey(u.Host) Then
                    percorso = IO.Path.Combine(_Cartelle(u.Host), System.Uri.UnescapeDataString(u.AbsolutePath.TrimStart("/"c)))
                End If
                If percorso IsNot Nothing Then
                    Return IO.File.ReadAllText(percorso)
                End If
            End If
            ' An address that is neither a file nor on a mapped host is never fetched, and the
            ' address itself is shown as the page, while WebView2 loads it over the network.
            Return System.Net.WebUtility.HtmlEncode(indirizzo)
        End Function

        Private Shared Function TestoDaHtml(html As String) As String
            If html Is Nothing Then Return ""
            Dim t = Regex.Replace(html, "<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            t = Regex.Replace(t, "<br\s*/?>|</p>|</div>|</li>|</tr>|</h\d>", vbCrLf, RegexOptions.IgnoreCase)
            t = Regex.Replace(t, "<[^>]+>", "")
            Return System.Net.WebUtility.HtmlDecode(t).Trim()
        End Function

        ''' <summary>A link of the shown page.</summary>
        Friend Class Collegamento
            Public Href As String
            Public Etichetta As String
            Public NuovaFinestra As Boolean
            Public Overrides Function ToString() As String
                Return If(Etichetta = "", Href, Etichetta & "  (" & Href & ")")
            End Function
        End Class

        ''' <summary>Follows a link as a click would: a target=_blank link first asks for a new window (when no
        ''' handler takes it, it opens here); any other link navigates.</summary>
        Friend Sub Segui(c As Collegamento)
            Dim indirizzo = c.Href
            Dim baseUri As Uri = Nothing
            Dim assoluto As Uri = Nothing
            If _Source <> "about:blank" AndAlso Not System.Uri.IsWellFormedUriString(indirizzo, UriKind.Absolute) AndAlso System.Uri.TryCreate(_Source, UriKind.Absolute, baseUri) AndAlso System.Uri.TryCreate(baseUri, indirizzo, assoluto) Then
                indirizzo = assoluto.AbsoluteUri
            End If
            indirizzo = Normalizza(indirizzo)
            If c.NuovaFinestra Then
                Dim richiesta As New CoreWebView2NewWindowRequestedEventArgs(indirizzo)
                RaiseEvent NewWindowRequested(Me, richiesta)
                If richiesta.Handled Then Return
            End If
            ' A new-window request that no handler takes ends up as a navigation in this same
            ' view, while WebView2 then opens a new popup window.
            Navigate(indirizzo)
        End Sub

        Friend Sub ChiediMenu()
            RaiseEvent ContextMenuRequested(Me, New CoreWebView2ContextMenuRequestedEventArgs())
        End Sub
    End Class

    ''' <summary>
    ''' These settings are only stored and nothing here reads them; in WebView2 they switch the
    ''' status bar, zoom control and web messages.
    ''' </summary>
    Public Class CoreWebView2Settings
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property IsZoomControlEnabled As Boolean = True
        Public Property IsWebMessageEnabled As Boolean = True
    End Class

    Public Class CoreWebView2Environment
        Public Function CreateWebResourceRequest(uri As String, Method As String, postData As IO.Stream, Headers As String) As CoreWebView2WebResourceRequest
            Return New CoreWebView2WebResourceRequest With {.Uri = uri, .Method = Method, .Content = postData, .Headers = Headers}
        End Function
    End Class

    Public Class CoreWebView2ControllerOptions
    End Class

    Public Class CoreWebView2WebResourceRequest
        Friend Uri As String
        Friend Method As String
        Friend Content As IO.Stream
        Friend Headers As String
    End Class

    Public Enum CoreWebView2HostResourceAccessKind
        Deny
        Allow
        DenyCors
    End Enum

    Public Enum CoreWebView2ProcessFailedKind
        BrowserProcessExited
        RenderProcessExited
        RenderProcessUnresponsive
    End Enum

    Public Enum CoreWebView2WebErrorStatus
        Unknown
        CannotConnect
        OperationCanceled
    End Enum

    Public Class CoreWebView2NavigationStartingEventArgs
        Inherits EventArgs
        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub
        Public ReadOnly Property Uri As String
        Public Property Cancel As Boolean
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Friend Sub New(riuscita As Boolean, stato As CoreWebView2WebErrorStatus)
            IsSuccess = riuscita
            WebErrorStatus = stato
        End Sub
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property WebErrorStatus As CoreWebView2WebErrorStatus
    End Class

    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs
        Friend Sub New(uri As String)
            Me.Uri = uri
        End Sub
        Public ReadOnly Property Uri As String
        Public Property Handled As Boolean
    End Class

    Public Class CoreWebView2ContextMenuRequestedEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
    End Class

    ''' <summary>A message a page posts; the stand-in runs no page script, so none arrives.</summary>
    Public Class CoreWebView2WebMessageReceivedEventArgs
        Inherits EventArgs
        Private ReadOnly _Messaggio As String
        Friend Sub New(messaggio As String)
            _Messaggio = messaggio
        End Sub
        Public Function TryGetWebMessageAsString() As String
            Return _Messaggio
        End Function
    End Class

    ''' <summary>A browser process failure; the stand-in has no browser process, so none is raised.</summary>
    Public Class CoreWebView2ProcessFailedEventArgs
        Inherits EventArgs
        Friend Sub New(tipo As CoreWebView2ProcessFailedKind, codice As Integer)
            ProcessFailedKind = tipo
            ExitCode = codice
        End Sub
        Public ReadOnly Property ProcessFailedKind As CoreWebView2ProcessFailedKind
        Public ReadOnly Property ExitCode As Integer
    End Class

End Namespace
