''' <summary>
''' Hosts a WebView2 chat page inside the form. At startup it posts session, user and time-zone
''' fields to the page as a form body, and it decides which links stay in the browser and which open
''' a record detail in the host application. The constructor styles the form and then starts
''' InizializzaWeb. That method creates the browser core, attaches the event handlers and calls
''' NavigatePostAsync. All three navigation events (top-level, frame and new-window) go through
''' ControllaLink, and a True result cancels or consumes the navigation. A hung renderer is
''' reloaded, while a crashed or exited process makes RicreaWebView2 rebuild the control, so the
''' handler lists in InizializzaWeb and RicreaWebView2 must match.
''' </summary>
Public Class FGuidaAI
    ''' <summary>
    ''' Field initializers run before the body of New, so MMain.SiglaProgramma and the NT values
    ''' must already be set when the form is built. A Nothing Seme or Lingua would throw during
    ''' construction.
    ''' </summary>
    Private linkhtml As String = "https://assistant.example/chat?system=" & MMain.SiglaProgramma & "&seed=" & NT.Sistema.Seme.ToLower & "&lang=" & NT.Lingua.ToLower & "&ut=" & NT.Sistema.IDUtente.ToString & "&tipologia=tutto"

    Public Sub New()
        InitializeComponent()
        LookAndFeel.SkinName = SkinFinestra
        Icon = My.Resources.AppIcon
        Me.BackColor = NT.ColoreSfondo

        InizializzaWeb()
    End Sub


    ''' <summary>
    ''' Works alongside OnWebViewProcessFailed, which is attached to the same event, so every
    ''' failure also shows its message box. An unresponsive renderer is first reloaded in place, and
    ''' only a failing Reload leads to a full rebuild. Renderer or browser exit always rebuilds the
    ''' control, and any other failure kind gets no action here.
    ''' </summary>
    Private Sub WebView2_ProcessFailed(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2ProcessFailedEventArgs)
        If e.ProcessFailedKind = Microsoft.Web.WebView2.Core.CoreWebView2ProcessFailedKind.RenderProcessUnresponsive Then
            ' Ricarica la pagina
            Try
                WebView21.CoreWebView2.Reload()
            Catch ex As Exception
                RicreaWebView2()
            End Try
        ElseIf e.ProcessFailedKind = Microsoft.Web.WebView2.Core.CoreWebView2ProcessFailedKind.RenderProcessExited OrElse
               e.ProcessFailedKind = Microsoft.Web.WebView2.Core.CoreWebView2ProcessFailedKind.BrowserProcessExited Then
            ' Il processo è crashato: ricarica o ricrea
            RicreaWebView2()
        End If
    End Sub

    ''' <summary>
    ''' The default menu is suppressed only when FM exists and the user is not SuperU. With FM
    ''' Nothing, every user gets the browser's own menu.
    ''' </summary>
    Private Sub WebView_ContextMenuRequested(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2ContextMenuRequestedEventArgs)
        'blocco menu solo se non è superuser
        If Not IsNothing(FM) Then
            If Not NT.SuperU Then
                e.Handled = True
            End If
        End If

    End Sub


    ' Gestione degli eventi del webview
    Private Sub OnWebViewProcessFailed(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2ProcessFailedEventArgs)
        Dim tipo As String = e.ProcessFailedKind.ToString()
        Dim codice As Integer = e.ExitCode
        MessageBox.Show(String.Format("WebView2 Process Failed! Tipo: {0}, Exit Code: {1}", tipo, codice), "Errore WebView2", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub
    Private Sub OnWebViewNavigationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs)
        If Not e.IsSuccess Then
            Dim errore As String = e.WebErrorStatus.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Covers navigations inside frames, so an open_record link in an iframe is caught the same way
    ''' as one in the main page.
    ''' </summary>
    Private Sub Core_FrameNavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs)
        Dim From_link As String = e.Uri
        Dim cancel As Boolean = ControllaLink(From_link)
        e.Cancel = cancel
    End Sub

    ''' <summary>
    ''' A True result marks the popup as handled so no new window opens. A False result leaves
    ''' WebView2's default popup behaviour in place.
    ''' </summary>
    Private Sub Core_NewWindowRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        Dim From_link As String = e.Uri
        e.Handled = ControllaLink(From_link)
    End Sub

    Private Sub WebView_NavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs)
        Dim From_link As String = e.Uri
        Dim cancel As Boolean = ControllaLink(From_link)
        e.Cancel = cancel
    End Sub


    ''' <summary>
    ''' True means the navigation must not go ahead. Only the exact chat address is explicitly
    ''' allowed, so the same address with a query string or a trailing slash goes on to the
    ''' open_record test. Any open_record link is always blocked, whether FM is missing, no detail
    ''' is found, the detail is opened or parsing throws. All other links return False and load
    ''' normally.
    ''' </summary>
    Private Function ControllaLink(ByVal Link As String)
        Try

            If Link = "https://assistant.example/chat" Then
                Return False
            ElseIf Link.Contains("https://assistant.example/chat/open_record") Then
                If IsNothing(FM) Then
                    Return True
                End If
                Dim linkUri As New Uri(Link)
                ' The record id is the last path segment with any trailing slash removed. For
                ' example, a path ending in open_record/42/ gives "42".
                Dim id_record As String = linkUri.Segments(linkUri.Segments.Length - 1).TrimEnd("/"c)

                Dim queryString As String = linkUri.Query.TrimStart("?"c)
                Dim params = queryString.Split("&"c)

                Dim tableName As String = ""

                ' The first tablename pair wins, matched case-insensitively. A pair whose value
                ' itself holds "=" splits into more than two parts and is skipped, and with no
                ' match tableName stays "".
                For Each param In params
                    Dim parts = param.Split("="c)
                    If parts.Length = 2 AndAlso parts(0).Equals("tablename", StringComparison.OrdinalIgnoreCase) Then
                        ' Percent-escapes are decoded, so tablename=Ordini%20Clienti gives "Ordini
                        ' Clienti".
                        tableName = Uri.UnescapeDataString(parts(1))
                        Exit For
                    End If
                Next

                ' A Nothing result still returns True below, so a link to an unknown record is
                ' blocked rather than loaded in the browser.
                Dim Det As IDettaglio = FM.AggiungiDettaglioMobile(tableName, id_record, Errore)
                If IsNothing(Det) Then
                    Return True
                End If
                FM.AggiungiDettaglioMobile(Det, Errore, False)
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try

        Return False
    End Function

    ''' <summary>
    ''' EnsureCoreWebView2Async must finish before any AddHandler, because CoreWebView2 is Nothing
    ''' until the core exists. The handlers are attached before the POST so the first navigation
    ''' already passes through ControllaLink.
    ''' </summary>
    Public Async Sub InizializzaWeb()
        Try
            ' This runs from the constructor without being awaited, so the form shows before the
            ' page loads. Any error is shown in a message box.
            Await WebView21.EnsureCoreWebView2Async(Nothing)
            ' Impostazione del colore di sfondo a bianco
            WebView21.DefaultBackgroundColor = Color.White

            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf WebView2_ProcessFailed


            'aggiunta per apertura dettaglio mobile
            AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            'BLOCCO MENu
            AddHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
            AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
            AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting

            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf OnWebViewProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationCompleted, AddressOf OnWebViewNavigationCompleted
            WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
            WebView21.CoreWebView2.Settings.IsZoomControlEnabled = False

            ' The offset is taken for the current moment, so daylight saving is included. A UTC+1
            ' zone sends 60 in winter and 120 in summer, and UTC+5:30 sends 330. tz.Id is a
            ' Windows zone id, which is why timezone_type is "windows".
            Dim tz As TimeZoneInfo = TimeZoneInfo.Local
            Dim postData As New Dictionary(Of String, String) From {
                                                {"system", MMain.SiglaProgramma},
                                                {"seed", MMain.NT.Sistema.Seme.ToLower},
                                                {"lang", MMain.NT.Lingua.ToLower},
                                                {"ut", MMain.NT.Sistema.IDUtente.ToString},
                                                {"user_id", MMain.NT.Sistema.IDUtente.ToString},
                                                {"tipologia", MMain.NT.TipoDatiChatAI},
                                                {"collection_name", MMain.NT.NomeCollezioneChatAI},
                                                {"database_token", NT.AccountMCP(NT.AccountAttuale).TokenAccount},
                                                {"database_name", MMain.NT.Sistema.NomeSistema},
                                                {"timezone", tz.Id},
                                                {"utc_offset_minutes", CStr(CInt(tz.GetUtcOffset(DateTime.Now).TotalMinutes))},
                                                {"timezone_type", "windows"}
                                                }

            Await NavigatePostAsync(WebView21, "https://assistant.example/chat", postData)
        Catch ex As Exception
            MessageBox.Show("Errore inizializzazione WebView2: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an application/x-www-form-urlencoded body with each key and value percent-escaped.
    ''' For example, {"lang","it"} and {"system","A B"} become lang=it&amp;system=A%20B, encoded as
    ''' UTF-8. The task completes once the navigation is issued; whether the page loaded arrives
    ''' later through NavigationCompleted.
    ''' </summary>
    Private Async Function NavigatePostAsync(webView As Microsoft.Web.WebView2.WinForms.WebView2, url As String, parameters As Dictionary(Of String, String)) As Task
        ' When the core already exists this returns at once, so the method also works when called
        ' outside InizializzaWeb.
        Await webView.EnsureCoreWebView2Async(Nothing)

        Dim formBody = String.Join("&", parameters.Select(Function(p) Uri.EscapeDataString(p.Key) & "=" & Uri.EscapeDataString(p.Value)))
        Dim content = System.Text.Encoding.UTF8.GetBytes(formBody)
        Dim postStream = New System.IO.MemoryStream(content)

        ' The header block is a single string of CRLF-terminated lines, which is why vbCrLf
        ' follows the Content-Type line.
        Dim postRequest = webView.CoreWebView2.Environment.CreateWebResourceRequest(url, "POST", postStream, "Content-Type: application/x-www-form-urlencoded" & vbCrLf)

        webView.CoreWebView2.NavigateWithWebResourceRequest(postRequest)

    End Function

    ''' <summary>
    ''' The address is read before the old control is disposed, because afterwards it is gone. The
    ''' rebuild reloads that address with a plain navigation, so the form fields posted at startup
    ''' are not sent again.
    ''' </summary>
    Private Async Sub RicreaWebView2()
        Try

            Dim fullUrl As String = Nothing
            ' Ottieni l'URL attuale della navigazione in corso
            Try
                If Not IsNothing(WebView21) AndAlso Not IsNothing(WebView21.Source) Then
                    fullUrl = WebView21.Source.ToString() ' URL attuale della navigazione in corso
                End If
            Catch
                ' Ignora errori di accesso alla proprietà
            End Try

            ' Rimuovi vecchio WebView
            If Not IsNothing(WebView21) Then
                ' RemoveHandler reads CoreWebView2, which throws if the core never started. The
                ' empty Catch lets disposal go ahead anyway.
                Try
                    RemoveHandler WebView21.CoreWebView2.ProcessFailed, AddressOf WebView2_ProcessFailed
                    RemoveHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
                    RemoveHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
                    RemoveHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
                    RemoveHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
                    RemoveHandler WebView21.CoreWebView2.ProcessFailed, AddressOf OnWebViewProcessFailed
                    RemoveHandler WebView21.CoreWebView2.NavigationCompleted, AddressOf OnWebViewNavigationCompleted
                Catch
                End Try
                ' The control is taken out of Controls before Dispose, so the form no longer lays
                ' out or paints a disposed control.
                Me.Controls.Remove(WebView21)
                WebView21.Dispose()
                WebView21 = Nothing
            End If

            ' Crea nuovo WebView
            WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
            WebView21.Name = "WebView21"
            WebView21.Dock = DockStyle.Fill
            Me.Controls.Add(WebView21)

            'inizializzazzione WebView con impostazioni
            Await WebView21.EnsureCoreWebView2Async(Nothing)

            ' Ripristina gli handler
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf WebView2_ProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
            AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
            AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf OnWebViewProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationCompleted, AddressOf OnWebViewNavigationCompleted

            ' Se c’era già un URL da caricare, ricaricalo
            If Not String.IsNullOrWhiteSpace(fullUrl) Then
                ' Setting Source starts a navigation that also goes through
                ' WebView_NavigationStarting and ControllaLink.
                WebView21.Source = New Uri(fullUrl)
            End If

        Catch ex As Exception
            MessageBox.Show("Errore ricreazione WebView2: " & ex.Message)
        End Try
    End Sub

End Class
