Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Friend Class CBoxWebView

    Inherits UserControl


    ''' <summary>
    ''' Set while the asynchronous CoreWebView2 setup runs, so repeated InizializzaWeb calls start
    ''' at most one InizializzaWebAsync. It is cleared in that method's Finally block.
    ''' </summary>
    Dim inizializzazioneWebInCorso As Boolean = False
    ''' <summary>
    ''' True once the CoreWebView2 is ready and its handlers are attached, so InizializzaWeb skips
    ''' setup and refreshes directly. RicreaWebView2Async resets it to False when it throws the
    ''' control away.
    ''' </summary>
    Dim webViewInizializzata As Boolean = False
    ''' <summary>
    ''' Stops RicreaWebView2 from starting a second rebuild while one is still awaiting. Both the
    ''' reload failure and the process-exit branches can request a rebuild.
    ''' </summary>
    Dim ricreazioneWebInCorso As Boolean = False

    ''' <summary>
    ''' AggiornaSulThreadUI checks the sources in this order: a non-empty linkhtml wins over
    ''' corpohtml, which wins over the table/field/record triple, which wins over a script. A
    ''' corpohtml that starts with "*" is read as a file path.
    ''' </summary>
    Public linkhtml As String = ""
    Public corpohtml As String = ""

    ''' <summary>
    ''' nomecampo, nometabellahtml and gguidrecord must all be non-empty for HTML to be loaded from
    ''' the database. gguidrecord may be a "|"-separated list of "record!user" entries, which
    ''' RecuperaHtml resolves.
    ''' </summary>
    Public nomecampo As String = ""
    Public gguidrecord As String = ""
    ''' <summary>
    ''' gguidscript selects a stored script row. When it is empty, scriptwebview supplies the script
    ''' text directly.
    ''' </summary>
    Public gguidscript As String = ""
    Public nometabellahtml As String = ""
    Public scriptwebview As String = ""
    ''' <summary>
    ''' Key under which the executed script is expected to leave its HTML in ParametriLUA. The entry
    ''' is removed once it has been shown.
    ''' </summary>
    Public GGUIDModulo As String = ""

    ''' <summary>
    ''' Unique for each instance. It is used only to name a .html file in the web folder, which the
    ''' Disposed handler deletes.
    ''' </summary>
    Public GGUIDControllo As String = Guid.NewGuid.ToString()

    Public Form As DevExpress.XtraEditors.XtraForm = Nothing

    ''' <summary>
    ''' Links found in the HTML last prepared by PreparaHtml, each carrying its LinkFake URL. The
    ''' navigation handlers compare requested URIs against this list. It is Nothing until the first
    ''' preparation.
    ''' </summary>
    Private LinkPagina As List(Of LinkEstratto)

    ''' <summary>
    ''' Cache of data URIs keyed by physical image path. ImmagineSuDiscoToBase64 fills it, so each
    ''' file is read once per control instance.
    ''' </summary>
    Public elencoimmagini64 As New Dictionary(Of String, String)


    ''' <summary>
    ''' Crea le sottocartelle nella cartella webview sotto il percorso dei programmi
    ''' </summary>
    Private Sub CreaCartelleWeb()
        ' At design time nothing is created, and the same holds when MMain.NT is Nothing.
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then
            If MMain.NT IsNot Nothing Then
                Dim WebViewp = System.IO.Path.Combine(MMain.NT.PercorsoProgramma, "webview")
                ' This per-system subfolder receives the PNG files cached by PreparaHtml. It sits
                ' inside the folder mapped to the risorse.local virtual host.
                Dim NomeSistemap = System.IO.Path.Combine(WebViewp, MMain.NT.Sistema.NomeSistema)
                If System.IO.Directory.Exists(WebViewp) = False Then
                    System.IO.Directory.CreateDirectory(WebViewp)
                End If
                If System.IO.Directory.Exists(NomeSistemap) = False Then
                    System.IO.Directory.CreateDirectory(NomeSistemap)
                End If
            End If
        End If
    End Sub

    Public Sub Aggiorna()
        ' Can be called from any thread. Off the UI thread it queues itself with BeginInvoke, but
        ' only once the window handle exists, so a call made before the handle is created is
        ' dropped.
        If IsDisposed = False AndAlso Disposing = False Then
            If InvokeRequired Then
                If IsHandleCreated Then
                    BeginInvoke(Sub() Aggiorna())
                End If
            Else
                AggiornaSulThreadUI()
            End If
        End If
    End Sub

    Private Sub AggiornaSulThreadUI()
        Try
            'Aggiorna l'url o lo script della WebView2
            If WebView21 Is Nothing OrElse WebView21.IsDisposed Then
                Return
            ElseIf WebView21.CoreWebView2 Is Nothing Then
                ' With no CoreWebView2 yet, initialisation is started instead. InizializzaWebAsync
                ' calls AggiornaSulThreadUI again when ready, so the current fields are loaded at
                ' that point.
                InizializzaWeb()
                Return
            End If

            If linkhtml <> "" Then
                WebView21.CoreWebView2.Navigate(linkhtml)
            ElseIf corpohtml <> "" Then
                Dim corpox As String = corpohtml
                ' For example, corpohtml = "*C:\pagine\a.html" reads that file. If the file is
                ' missing, the string itself, asterisk included, is prepared and shown.
                If Mid(corpox, 1, 1) = "*" Then
                    Dim percorsofile As String = Mid(corpox, 2)
                    If System.IO.File.Exists(percorsofile) Then
                        corpox = File.ReadAllText(percorsofile)
                    End If
                End If
                Dim corpopreparato As String = PreparaHtml(corpox)
                WebView21.NavigateToString(corpopreparato)
            ElseIf nometabellahtml <> "" And gguidrecord <> "" And nomecampo <> "" Then
                Dim corpopreparato As String = RecuperaHtml()
                If corpopreparato <> "" Then
                    WebView21.NavigateToString(corpopreparato)
                End If
            ElseIf scriptwebview <> "" Or gguidscript <> "" Then
                Dim Script As CLUA.CScriptLUA = Nothing
                If gguidscript <> "" Then
                    ' Single quotes are doubled so the value stays inside the SQL string literal.
                    ' When no row matches, Script stays Nothing and the page is left unchanged.
                    Dim DT As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_scriptslua WHERE gguid='" & Replace(gguidscript, "'", "''") & "'")
                    If DT.Rows.Count > 0 Then
                        Script = MMain.LUA.GeneraScript(DT.Rows(0).Item("gguid"), DT.Rows(0).Item("scriptbody"), DT.Rows(0).Item("scripttype"), MMain.Errore)
                    End If
                Else
                    ' Inline script text is compiled with an empty identifier and the
                    ' AzioneProgramma type.
                    Script = MMain.LUA.GeneraScript("", scriptwebview, CPocketSell.TipoScript.AzioneProgramma, MMain.Errore)
                End If
                If IsNothing(Script) = False Then

                    ' A failed run blanks the page and shows the error message through MMain.FM
                    ' when it exists, otherwise through MMain.NT.CBOX.
                    If MMain.LUA.Esegui(Script, MMain.Errore, False) = False Then
                        WebView21.Source = New Uri("about:blank")
                        If IsNothing(MMain.FM) = False Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Else
                            MMain.NT.CBOX(MMain.Errore.MessaggioErrore, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, "OK")
                        End If
                    Else
                        ' The script's output is read from ParametriLUA under GGUIDModulo. The
                        ' entry is removed after navigation, so a later run that does not set it
                        ' again yields a blank page.
                        If MMain.NT.Sistema.ParametriLUA.ContainsKey(GGUIDModulo) And GGUIDModulo <> "" Then

                            Dim CorpoPreparato As String = PreparaHtml(MMain.NT.Sistema.ParametriLUA.Item(GGUIDModulo))
                            WebView21.NavigateToString(CorpoPreparato)
                            MMain.NT.Sistema.ParametriLUA.Remove(GGUIDModulo)
                        Else
                            WebView21.Source = New Uri("about:blank")
                        End If
                    End If
                End If
            Else
                ' No source is configured, so the page is cleared.
                WebView21.Source = New Uri("about:blank")
            End If
        Catch ex As Exception
            If IsNothing(MMain.FM) = False Then
                MMain.FM.VisualizzaErrore(ex.Message)
            Else
                MMain.NT.CBOX(ex.Message, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, "OK")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Folder creation runs after InitializeComponent. The browser itself is not started here but
    ''' on the first InizializzaWeb or Aggiorna call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CreaCartelleWeb()
    End Sub


    Public Sub InizializzaWeb()
        If IsDisposed = False AndAlso Disposing = False Then
            If InvokeRequired Then
                If IsHandleCreated Then
                    BeginInvoke(Sub() InizializzaWeb())
                End If
            Else
                ' Once ready, InizializzaWeb behaves like a refresh. Before that, the in-progress
                ' flag lets only the first call start the asynchronous setup, and later calls
                ' return until it finishes; the setup then shows whatever the fields hold at that
                ' moment.
                If webViewInizializzata Then
                    AggiornaSulThreadUI()
                Else
                    If inizializzazioneWebInCorso = False Then
                        inizializzazioneWebInCorso = True
                        InizializzaWebAsync()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An unresponsive renderer is first reloaded. An exited render or browser process, or a failed
    ''' reload, leads to a full rebuild. OnWebViewProcessFailed is attached to the same event, so a
    ''' message box also appears for each failure.
    ''' </summary>
    Private Sub WebView2_ProcessFailed(sender As Object, e As CoreWebView2ProcessFailedEventArgs)
        If e.ProcessFailedKind = CoreWebView2ProcessFailedKind.RenderProcessUnresponsive Then
            Try
                WebView21.CoreWebView2.Reload()
            Catch
                ' Se il ricaricamento fallisce, dobbiamo distruggere e ricreare il CoreWebView2 e il WebView2 control.
                RicreaWebView2()
            End Try
        ElseIf e.ProcessFailedKind = CoreWebView2ProcessFailedKind.RenderProcessExited OrElse e.ProcessFailedKind = CoreWebView2ProcessFailedKind.BrowserProcessExited Then
            ' Il processo WebView2 e' morto e ne dobbiamo ricreare uno nuovo 
            RicreaWebView2()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same thread marshalling as Aggiorna. The ricreazioneWebInCorso flag allows one
    ''' rebuild at a time, and a request that arrives during a rebuild is dropped.
    ''' </summary>
    Private Sub RicreaWebView2()
        If IsDisposed = False AndAlso Disposing = False Then
            If InvokeRequired Then
                If IsHandleCreated Then
                    BeginInvoke(Sub() RicreaWebView2())
                End If
            Else
                If ricreazioneWebInCorso = False Then
                    ricreazioneWebInCorso = True
                    RicreaWebView2Async()
                End If
            End If
        End If
    End Sub

    Public Class LinkEstratto
        Public Property Href As String
        Public Property Testo As String
        Public Property TagCompleto As String
        Public Property Json As JObject = Nothing
        Public Property LinkFake As String
    End Class

    ''' <summary>
    ''' An Async Sub that nothing awaits, so its exceptions are caught inside. The Finally block
    ''' clears inizializzazioneWebInCorso whether setup succeeds or fails, so a later InizializzaWeb
    ''' can retry.
    ''' </summary>
    Private Async Sub InizializzaWebAsync()
        Try
            Await WebView21.EnsureCoreWebView2Async()

            ' The control may have been disposed or rebuilt during the await, so this check keeps
            ' settings and handlers off a dead instance.
            If Me.IsDisposed = True OrElse Me.Disposing = True OrElse WebView21 Is Nothing OrElse WebView21.IsDisposed = True Then
                Return
            End If

            WebView21.DefaultBackgroundColor = Color.White

            ' This handler list must stay in step with the RemoveHandler and AddHandler lists in
            ' RicreaWebView2Async. Both ProcessFailed handlers are attached.
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf WebView2_ProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
            AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
            AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf OnWebViewProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationCompleted, AddressOf OnWebViewNavigationCompleted
            WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
            WebView21.CoreWebView2.Settings.IsZoomControlEnabled = False


            ' Cartella delle risorse sul disco
            Dim cartellaRisorse As String = ""
            ' The folder mapped below lets pages load files from the webview folder through the
            ' risorse.local host name.
            If IsNothing(MMain.NT) = False Then
                cartellaRisorse = IO.Path.Combine(MMain.NT.PercorsoProgramma, "webview")
            End If

            ' Mappa una finta dominio con una cartella
            ' In html queste saranno visualizzabili con proprio con "http://risorse.local/"
            WebView21.CoreWebView2.SetVirtualHostNameToFolderMapping("risorse.local", cartellaRisorse, CoreWebView2HostResourceAccessKind.Allow)


            ' The flag is set before the first refresh, so AggiornaSulThreadUI and any later
            ' InizializzaWeb call take the ready path.
            webViewInizializzata = True
            AggiornaSulThreadUI()


        Catch ex As Exception
            If IsNothing(MMain.FM) = False Then
                MMain.FM.VisualizzaErrore(ex.Message)
            Else
                MMain.NT.CBOX(ex.Message, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, "OK")
            End If
        Finally
            inizializzazioneWebInCorso = False
        End Try
    End Sub


    ''' <summary>
    ''' Tears down the current WebView2, builds a new one in the same parent, repeats the setup of
    ''' InizializzaWebAsync and then restores the last URL. Reading the source and removing handlers
    ''' are wrapped in Try because the old core may already be unusable after a crash.
    ''' </summary>
    Private Async Sub RicreaWebView2Async()
        Try
            ' 1. Salva lo stato
            Dim urlCorrente As String = Nothing
            ' TableLayoutPanel1 is the fallback parent when there is no old control or it has no
            ' parent.
            Dim contenitore As Control = TableLayoutPanel1
            Try
                If WebView21 IsNot Nothing AndAlso WebView21.Source IsNot Nothing Then
                    urlCorrente = WebView21.Source.ToString()
                End If
            Catch
            End Try
            If WebView21 IsNot Nothing Then
                If WebView21.Parent IsNot Nothing Then contenitore = WebView21.Parent

                ' 2. Scollega handler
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

                ' The old control is removed and disposed before the replacement is created.
                ' webViewInizializzata drops to False, so the dead instance is never treated as
                ' ready.
                contenitore.Controls.Remove(WebView21)
                WebView21.Dispose()
                WebView21 = Nothing
                webViewInizializzata = False
                ' Initialization requests are dropped while the rebuild attaches its own handlers.
                inizializzazioneWebInCorso = True
            End If

            ' 3. Ripristina WebView2
            WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
            WebView21.Name = "WebView21"
            WebView21.Dock = System.Windows.Forms.DockStyle.Fill
            contenitore.Controls.Add(WebView21)

            ' 4. Inizializza in modo asincrono
            Await WebView21.EnsureCoreWebView2Async()

            ' 5. Riassegna handler
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf WebView2_ProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
            AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
            AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
            AddHandler WebView21.CoreWebView2.ProcessFailed, AddressOf OnWebViewProcessFailed
            AddHandler WebView21.CoreWebView2.NavigationCompleted, AddressOf OnWebViewNavigationCompleted

            WebView21.DefaultBackgroundColor = Color.White
            WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
            WebView21.CoreWebView2.Settings.IsZoomControlEnabled = False

            ' Cartelle virtuali come sopra
            If IsNothing(MMain.NT) = False Then
                Dim cartellaRisorse = IO.Path.Combine(MMain.NT.PercorsoProgramma, "webview")
                WebView21.CoreWebView2.SetVirtualHostNameToFolderMapping("risorse.local", cartellaRisorse, CoreWebView2HostResourceAccessKind.Allow)
            End If

            ' The control is marked ready before its source is restored. Both in-progress flags
            ' are cleared only in the Finally block.
            webViewInizializzata = True

            ' Ripristina sorgente
            If String.IsNullOrWhiteSpace(urlCorrente) = False AndAlso urlCorrente <> "about:blank" Then
                ' A real URL is reloaded directly. An empty or about:blank source means there is
                ' no URL to restore, so the page is regenerated from the current fields instead.
                WebView21.Source = New Uri(urlCorrente)
            Else
                AggiornaSulThreadUI()
            End If

        Catch ex As Exception
            ' Rebuild errors are shown with a plain MessageBox, not through MMain.FM.
            MessageBox.Show("Errore ricreazione WebView2: " & ex.Message)
        Finally
            ' inizializzazioneWebInCorso was held True during the rebuild, so InizializzaWeb calls
            ' made during the await could not start a second setup on the new control.
            ricreazioneWebInCorso = False
            inizializzazioneWebInCorso = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs alongside WebView2_ProcessFailed for every failure, including the unresponsive-renderer
    ''' case that is only reloaded.
    ''' </summary>
    Private Sub OnWebViewProcessFailed(sender As Object, e As CoreWebView2ProcessFailedEventArgs)
        ' Codice da eseguire se il processo WebView2 fallisce
        Dim processFailedKindString As String = e.ProcessFailedKind.ToString()
        Dim exitCode As Integer = e.ExitCode
        MessageBox.Show(String.Format("WebView2 Process Failed! Tipo: {0}, Exit Code: {1}", processFailedKindString, exitCode), "Errore WebView2", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub OnWebViewNavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        If e.IsSuccess = False Then
            Dim errorCode As String = e.WebErrorStatus.ToString()
        End If
    End Sub

    Private Sub Core_FrameNavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs)

        Dim Url As String = e.Uri
        If IsNothing(LinkPagina) = False Then
            For Each link In LinkPagina
                If link.LinkFake = Url Then
                    e.Cancel = True
                    If IsNothing(MMain.FM) = False Then
                        Me.BeginInvoke(Sub() MMain.FM.GestisciLinkNios(link, True, True))
                    End If
                    Exit For
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Links opened in a new window, such as target=_blank anchors, are matched the same way.
    ''' Setting Handled without supplying a new window suppresses the popup.
    ''' </summary>
    Private Sub Core_NewWindowRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        Dim Url As String = e.Uri
        If IsNothing(LinkPagina) = False Then
            For Each link In LinkPagina
                If link.LinkFake = Url Then
                    e.Handled = True
                    If IsNothing(MMain.FM) = False Then
                        Me.BeginInvoke(Sub() MMain.FM.GestisciLinkNios(link, True, True))
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A top-level navigation to a fake link is cancelled, so the page stays and only
    ''' GestisciLinkNios reacts. Other URIs navigate normally.
    ''' </summary>
    Private Sub WebView_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)

        Dim Url As String = e.Uri
        If IsNothing(LinkPagina) = False Then
            For Each link In LinkPagina
                If link.LinkFake = Url Then
                    e.Cancel = True
                    If IsNothing(MMain.FM) = False Then
                        Me.BeginInvoke(Sub() MMain.FM.GestisciLinkNios(link, True, True))
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub

    Private Function PreparaHtml(ByVal corpohtml As String) As String

        Try

            ' Only the first such comment is used. For <!--! abc !--> the script with gguid abc
            ' runs, a failure is reported without stopping preparation, and the comment stays in
            ' the HTML.
            Dim pattern As String = "<!--!\s*(.*?)\s*!-->"
            Dim match As Match = Regex.Match(corpohtml, pattern)

            ' Controllo se il match è riuscito ed eseguo lo script indicato
            If match.Success Then
                Dim beforeAfter As String = Trim(match.Groups(1).Value)
                Dim script As CLUA.CScriptLUA = Nothing
                If beforeAfter <> "" Then
                    Dim DT As DataTable = MMain.NT.Sistema.Tabella("SELECT gguid,scriptbody,scripttype FROM so_scriptslua WHERE gguid='" & Replace(beforeAfter, "'", "''") & "'")
                    If DT.Rows.Count > 0 Then
                        script = MMain.LUA.GeneraScript(DT.Rows(0).Item("gguid"), DT.Rows(0).Item("scriptbody"), DT.Rows(0).Item("scripttype"), MMain.Errore)
                    End If
                    If IsNothing(script) = False Then
                        If MMain.LUA.Esegui(script, MMain.Errore, False) = False Then
                            If IsNothing(MMain.FM) = False Then
                                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Else
                                MMain.NT.CBOX(MMain.Errore.MessaggioErrore, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, "OK")
                            End If
                        End If
                    End If
                End If
            End If


            ' Matches anchors with a double-quoted href and plain text content. Each entry is
            ' {Match, first group, JObject, decoded href}, as built by EstraiJson, and slots 2 and
            ' 3 are filled below.
            Dim Json As List(Of Object()) = EstraiJson(corpohtml, "<[ ]*?a\b[^<>]*?\bhref[ ]*?=[ ]*?""([^<>]*?)""[ ]*?>([^<>]*?)<[ ]*?/[ ]*?a[ ]*?>")

            For Each jsonx In Json 'Estrae il JSON contenuto negli href dei link
                Dim JSTR As String = jsonx(0).Groups(1).Value
                JSTR = Trim(WebUtility.HtmlDecode(JSTR))
                ' Only hrefs beginning with "{" count as JSON placeholders. Invalid JSON still
                ' records its text in slot 3 but leaves slot 2 Nothing, so no substitution happens
                ' for it.
                If JSTR <> "" AndAlso JSTR.Substring(0, 1) = "{" Then
                    jsonx(3) = JSTR
                    Dim JO As JObject = Nothing
                    Try
                        JO = JObject.Parse(JSTR)
                    Catch ex As Exception
                    End Try
                    jsonx(2) = JO
                End If
            Next

            ' LinkPagina is replaced on every preparation, so links from the previous page stop
            ' matching.
            LinkPagina = EstraiTagA(corpohtml) ' Lista di link nella pagina

            ' JSON placeholder anchors are removed from LinkPagina, so their href is never
            ' rewritten to a fake host. Exit For directly after Remove leaves the inner loop
            ' before the changed list is enumerated again, and it removes at most one link per
            ' placeholder.
            For Each jsonx In Json 'Rimuove dalla lista dei link quelli che contengono JSON
                For Each link In LinkPagina
                    If Trim(System.Net.WebUtility.HtmlDecode(link.Href)) = jsonx(3) Then
                        LinkPagina.Remove(link)
                        Exit For
                    End If
                Next
            Next

            For Each link In LinkPagina
                ' The scheme check ignores case. The JSON is the text after the seven-character
                ' prefix.
                If Strings.LCase(Mid(link.Href, 1, 7)) = "nios://" Then
                    ' The href can be encoded twice. Turning &amp;quot; into &quot; first lets a
                    ' single HtmlDecode produce plain quotes, so {&amp;quot;a&amp;quot;:1} becomes
                    ' {"a":1}.
                    Dim jsonnios As String = Trim(System.Net.WebUtility.HtmlDecode(Replace(Mid(link.Href, 8), "&amp;quot;", "&quot;")))
                    Try
                        Dim J As JObject = JObject.Parse(jsonnios)
                        link.Json = J
                    Catch ex As Exception
                        Console.WriteLine("Errore parsing JSON: " & ex.Message)
                    End Try
                End If
            Next


            For Each link In LinkPagina ' Rimuove le istruzioni NIOS non displayable dal corpo html
                If IsNothing(link.Json) = False Then
                    ' A "displayable" value must convert with CDbl, and when NPER returns False
                    ' the whole anchor, its text included, is cut from the page. A non-numeric
                    ' value throws and ends preparation in the outer Catch.
                    If link.Json.TryGetValue("displayable", Nothing) = True AndAlso MMain.NT.NPER(CDbl(link.Json("displayable"))) = False Then
                        corpohtml = Regex.Replace(corpohtml, Regex.Escape(link.TagCompleto) & "[^>]*>.*?</a\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    End If
                End If
            Next


            For Each link In LinkPagina
                Dim gguid As String = Guid.NewGuid.ToString()
                ' Only the href inside the link's own tag is rewritten. If two links share one
                ' tag, the first pass rewrites both, and only the first link's LinkFake appears
                ' in the page.
                corpohtml = Replace(corpohtml, link.TagCompleto, Replace(link.TagCompleto, link.Href, "https://" & gguid))
                link.LinkFake = "https://" & gguid & "/"
            Next

            ' When a placeholder's JSON has NC, the whole anchor text is replaced with the column
            ' named by NC, read from the table named by NT in the row with that gguid, or removed
            ' if no row exists. With NP it is replaced by the ParametriLUA value for that key, or
            ' by "?" when the key is absent.
            For Each jsonx In Json '- Gestione di Campi/Parametri di tipo "NC":
                If IsNothing(jsonx(2)) = False Then
                    If jsonx(2).TryGetValue("NC", Nothing) = True Then
                        ' If NC is present but NT or gguid is missing, ToString on the missing
                        ' value throws and preparation stops in the outer Catch.
                        Dim Dt As DataTable = MMain.NT.Sistema.Tabella("SELECT " & QuotaIdentificatore(jsonx(2)("NC").ToString) & " FROM " & QuotaIdentificatore(jsonx(2)("NT").ToString) & " WHERE gguid='" & Replace(jsonx(2)("gguid").ToString, "'", "''") & "'")
                        If Dt.Rows.Count > 0 Then
                            corpohtml = Replace(corpohtml, jsonx(0).value, Dt.Rows(0).Item(jsonx(2)("NC").ToString)) ' Campo
                        Else
                            corpohtml = Replace(corpohtml, jsonx(0).value, "") ' Campo
                        End If
                    End If
                    If jsonx(2).TryGetValue("NP", Nothing) = True Then
                        If MMain.NT.Sistema.ParametriLUA.ContainsKey(jsonx(2)("NP").ToString) Then
                            corpohtml = Replace(corpohtml, jsonx(0).value, MMain.NT.Sistema.ParametriLUA.Item(jsonx(2)("NP").ToString)) ' Parametro
                        Else
                            corpohtml = Replace(corpohtml, jsonx(0).value, "?") ' Parametro
                        End If
                    End If
                End If
            Next

            ' Image placeholders are <img> tags whose field attribute holds double-quoted,
            ' HTML-escaped JSON. It is captured in the named group json, which is also group 1, so
            ' slot 1 holds the raw JSON text as well.
            Dim JsonImmagini As List(Of Object()) = EstraiJson(corpohtml, "<[ ]*?img\b[^<>]*?\bfield[ ]*?=[ ]*?""(?<json>[^""]*?)""[^<>]*?[ ]*?>")
            For Each jsonx In JsonImmagini
                Dim Sorgente As String = jsonx(1)
                Dim JSTR As String = ""
                If IsNothing(jsonx(0)) = False Then
                    Dim matchImg As Match = jsonx(0)
                    If matchImg.Groups("json").Success Then
                        JSTR = matchImg.Groups("json").Value
                    End If
                End If
                JSTR = Trim(WebUtility.HtmlDecode(JSTR))
                jsonx(3) = JSTR
                Dim JO As JObject = Nothing
                If JSTR <> "" AndAlso JSTR.StartsWith("{") = True Then
                    Dim json_cleaned As String = JSTR
                    Try
                        JO = JObject.Parse(json_cleaned)
                    Catch ex As Exception
                        JO = Nothing
                    End Try
                    jsonx(2) = JO
                End If
            Next

            ' Matching uses the decoded JSON text in slot 3. Exit For after Remove ends the inner
            ' loop before the changed list is enumerated again.
            For Each jsonx In JsonImmagini 'Togliamo le immagini dai link perchè sono istruzioni nios invece che un link visibile
                For Each linkx In Json
                    If jsonx(3) = linkx(3) Then
                        Json.Remove(linkx)
                        Exit For
                    End If
                Next
            Next


            For Each jsonx In JsonImmagini 'Togliamo le immagini dalla lista dei link della pagina
                For Each linkx In LinkPagina
                    If Trim(System.Net.WebUtility.HtmlDecode(linkx.Href)) = jsonx(3) Then
                        LinkPagina.Remove(linkx)
                        Exit For
                    End If
                Next
            Next

            ' The per-system folder must exist before images are saved into it.
            CreaCartelleWeb()
            For Each jsonx In JsonImmagini '- Gestione di Immagini NIOS
                If IsNothing(jsonx(2)) = False Then
                    Dim Dt As DataTable = MMain.NT.Sistema.Tabella("SELECT " & QuotaIdentificatore(jsonx(2)("NC").ToString) & " FROM " & QuotaIdentificatore(jsonx(2)("NT").ToString) & " WHERE gguid='" & Replace(jsonx(2)("gguid").ToString, "'", "''") & "'")
                    If Dt.Rows.Count > 0 Then
                        Dim gguidfile As String = CStr(Dt.Rows(0).Item(jsonx(2)("NC").ToString))
                        If gguidfile <> "" Then
                            Try
                                ' The column value is itself JSON, and its gguidfile entry names
                                ' the cached PNG. Backslashes are doubled before deserialising so
                                ' that Windows paths inside it are not read as escape sequences.
                                Dim DatiFile As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(gguidfile, "\", "\\"))
                                'Qui copia il file immagine giusto nel suo posto corretto
                                If System.IO.File.Exists(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & DatiFile("gguidfile") & ".png") = False Then
                                    Dim NuovoBitmap As Bitmap = Nothing
                                    ' The image is fetched only when no cached PNG exists yet,
                                    ' then saved as <gguidfile>.png in the per-system folder. The
                                    ' bitmap is disposed even if saving throws. A Nothing result
                                    ' leaves no file, so the placeholder stays in the page.
                                    NuovoBitmap = MMain.DB.RecuperaEScaricaImmagine(MMain.NT.Sistema, jsonx(2)("NT").ToString, jsonx(2)("NC").ToString, jsonx(2)("gguid").ToString, DatiFile, "")
                                    If IsNothing(NuovoBitmap) = False Then
                                        Try
                                            NuovoBitmap.Save(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & DatiFile("gguidfile") & ".png")
                                        Finally
                                            NuovoBitmap.Dispose()
                                        End Try
                                    End If
                                End If
                                If System.IO.File.Exists(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & DatiFile("gguidfile") & ".png") Then
                                    Dim NomeUnico As String = Mid(jsonx(1), 1, InStr(jsonx(1), "}"))
                                    Dim percorsofisico As String = MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & DatiFile("gguidfile") & ".png"
                                    Dim pathUrlAssoluto As String = New System.Uri(percorsofisico).AbsoluteUri
                                    Dim UrlImmagine As String = "http://risorse.local/" & MMain.NT.Sistema.NomeSistema & "/" & DatiFile("gguidfile") & ".png"
                                    ' The whole img tag is replaced by one whose src is a base64
                                    ' data URI, so the page itself carries the image. Later uses
                                    ' of the same file come from elencoimmagini64.
                                    corpohtml = Replace(corpohtml, CStr(jsonx(0).value), "<img src=""" & Me.ImmagineSuDiscoToBase64(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & DatiFile("gguidfile") & ".png") & """>")

                                End If
                            Catch ex As Exception
                                corpohtml = Replace(corpohtml, CStr(jsonx(1)), "")
                            End Try

                        End If

                    Else
                        corpohtml = Replace(corpohtml, CStr(jsonx(1)), "") ' Campo
                    End If
                End If
            Next


            Dim LinkTMP As List(Of LinkEstratto) = EstraiTagA(corpohtml) ' Lista di link nella pagina
            Dim LinksNios As New List(Of LinkEstratto) ' Lista di link nios nella pagina

            For Each link In LinkTMP
                If Strings.LCase(Mid(link.Href, 1, 7)) = "nios://" Then
                    Dim jsonnios As String = Trim(System.Net.WebUtility.HtmlDecode(Replace(Mid(link.Href, 8), "&amp;quot;", "&quot;")))
                    Try
                        Dim J As JObject = JObject.Parse(jsonnios)
                        link.Json = J
                    Catch ex As Exception
                        Console.WriteLine("Errore parsing JSON: " & ex.Message)
                    End Try
                    ' The link is added even when parsing fails, so it is still rewritten and
                    ' intercepted but carries Json Nothing.
                    LinksNios.Add(link)
                End If
            Next

            For Each link In LinksNios ' Rimuove le istruzioni NIOS non displayable dal corpo html
                If IsNothing(link.Json) = False Then
                    If link.Json.TryGetValue("displayable", Nothing) = True AndAlso MMain.NT.NPER(CDbl(link.Json("displayable"))) = False Then
                        corpohtml = Regex.Replace(corpohtml, Regex.Escape(link.TagCompleto) & "[^>]*>.*?</a\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    End If
                End If
            Next

            For Each link In LinksNios
                Dim gguid As String = Guid.NewGuid.ToString()
                corpohtml = Replace(corpohtml, link.TagCompleto, Replace(link.TagCompleto, link.Href, "https://" & gguid))
                link.LinkFake = "https://" & gguid & "/"
                LinkPagina.Add(link)
            Next

        Catch ex As Exception
            If IsNothing(MMain.FM) = False Then
                MMain.FM.VisualizzaErrore(ex.Message)
            Else
                MMain.NT.CBOX(ex.Message, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, "OK")
            End If
        End Try
        Return corpohtml
    End Function

    ''' <summary>
    ''' Wraps an identifier in square brackets and doubles any closing bracket, so ab]c becomes
    ''' [ab]]c].
    ''' </summary>
    Private Function QuotaIdentificatore(ByVal nome As String) As String
        Return "[" & Replace(nome, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Returns a data URI for a file, or an empty string when the file is missing or reading fails.
    ''' Results are cached by the exact path string, so a cached entry is returned even if the file
    ''' has changed. For C:\x\a.JPG the result starts with data:image/jpeg;base64,.
    ''' </summary>
    Public Function ImmagineSuDiscoToBase64(ByVal percorsoFisico As String) As String

        Try
            ' 1. Cache widget già fatta?
            If elencoimmagini64.ContainsKey(percorsoFisico) = True Then
                Return elencoimmagini64(percorsoFisico)
            End If

            ' 2. Esiste il file?
            If System.IO.File.Exists(percorsoFisico) = True Then
                Dim immagineBase64 As String = Convert.ToBase64String(File.ReadAllBytes(percorsoFisico))
                Dim estensione As String = IO.Path.GetExtension(percorsoFisico).Replace(".", "").ToLower()
                If estensione = "jpg" Then estensione = "jpeg"
                elencoimmagini64.Add(percorsoFisico, $"data:image/{estensione};base64,{immagineBase64}")
                Return $"data:image/{estensione};base64,{immagineBase64}"
            End If
        Catch ex As Exception

        End Try

        ' 3. Se tutto fallisce
        Return ""

    End Function


    ''' <summary>
    ''' Each match runs from "&lt;a" to the closing quote of the first href, whether single or
    ''' double quoted, and group 1 is the href value. TagCompleto is therefore only the start of the
    ''' tag, which is why the removal in PreparaHtml appends [^&gt;]*&gt; to reach the tag's end.
    ''' </summary>
    Private Function EstraiTagA(html As String) As List(Of LinkEstratto)
        Dim lista As New List(Of LinkEstratto)

        ' Regex per catturare i tag <a> e poterli gestire come NIOS e non, verificando jsonpopover e json istruzioni nios
        Dim pattern As String = "<a\s+(?:[^>]*?\s+)?href\s*=\s*[""']([^""']+)[""']"
        Dim regex As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)


        Dim matchs As MatchCollection = regex.Matches(html)

        For Each match As Match In matchs
            Dim href As String = match.Groups(1).Value
            Dim testo As String = match.Groups(2).Value
            Dim tutto As String = match.Value

            lista.Add(New LinkEstratto With {
            .Href = href,
            .Testo = testo,
            .TagCompleto = tutto
        })
        Next

        Return lista
    End Function

    ''' <summary>
    ''' Each entry is a four-slot array: the Match, its group 1 text, and two Nothing slots that
    ''' PreparaHtml fills with the parsed JObject and the decoded JSON text. Matching ignores case,
    ''' and a dot also matches newlines.
    ''' </summary>
    Public Function EstraiJson(html As String, pattern As String) As List(Of Object())
        ' Regex per catturare i tag che corrispondono al pattern, con il primo gruppo catturato

        Dim lista As New List(Of Object())
        Dim regex As New Regex(pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Dim matchs As MatchCollection = regex.Matches(html)

        For Each match As Match In matchs
            ' Estrai il contenuto del primo gruppo
            Dim jsonx As String = match.Groups(1).Value
            lista.Add({match, match.Groups(1).Value, Nothing, Nothing}) ' Ritorno array con il match e il primo gruppo

        Next

        Return lista
    End Function


    ''' <summary>
    ''' Loads the HTML column of the configured record and prepares it. With gguidrecord "a1!7|b2",
    ''' a1 is chosen when the current IDUtente is 7, otherwise b2, the entry without "!". If neither
    ''' applies, the row is missing or anything throws, the result is an empty string.
    ''' </summary>
    Private Function RecuperaHtml() As String

        Try
            If InStr(gguidrecord, "!") > 0 Then
                Dim gguidrecord_simple As String = ""
                Dim gguidrecord_utente As String = ""
                Dim PA As String() = Split(gguidrecord, "|")
                For Each TP As String In PA
                    If InStr(TP, "!") > 0 Then
                        Dim XP As String() = Split(TP, "!")
                        ' The first entry whose user matches wins. With several entries lacking
                        ' "!", the fallback is the last one seen before the loop ends.
                        If XP(1) = MMain.NT.Sistema.IDUtente.ToString Then
                            gguidrecord_utente = XP(0)
                            Exit For
                        End If
                    Else
                        gguidrecord_simple = Trim(TP)
                    End If
                Next
                If gguidrecord_utente = "" And gguidrecord_simple <> "" Then 'Nessun utente corrispondente. Si passa al documento senza utente associato
                    gguidrecord_utente = gguidrecord_simple
                End If
                If gguidrecord_utente <> "" Then

                    Dim DT As DataTable = MMain.NT.Sistema.Tabella("SELECT [" & nomecampo & "] FROM " & nometabellahtml & " WHERE gguid='" & Replace(gguidrecord_utente, "'", "''") & "'")
                    If DT.Rows.Count = 0 Then
                        Return ""
                    End If

                    ' A NULL column value makes the conversion to String throw, and the Catch then
                    ' returns an empty string.
                    Dim HTML As String = PreparaHtml(DT.Rows(0).Item(nomecampo))

                    Return HTML
                Else
                    Return ""
                End If
            Else
                Dim DT As DataTable = MMain.NT.Sistema.Tabella("SELECT [" & nomecampo & "] FROM " & nometabellahtml & " WHERE gguid='" & Replace(gguidrecord, "'", "''") & "'")
                If DT.Rows.Count = 0 Then
                    Return ""
                End If

                Dim HTML As String = PreparaHtml(DT.Rows(0).Item(nomecampo))

                Return HTML
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' The context menu is suppressed only when MMain.FM exists and SuperU is False. In every other
    ''' case the default menu appears.
    ''' </summary>
    Private Sub WebView_ContextMenuRequested(sender As Object, e As CoreWebView2ContextMenuRequestedEventArgs)
        ' Blocca il menu contestuale alla CtrlBoxWEB.
        If IsNothing(MMain.FM) = False AndAlso MMain.NT.SuperU = False Then
            e.Handled = True ' Blocca il menu contestuale
        End If
    End Sub

    ''' <summary>
    ''' Tag is indexed as an array. Element 0 picks the action, and for AZIONEWEB element 1 is
    ''' passed to GestisciLinkNios. Other values do nothing.
    ''' </summary>
    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                Aggiorna()
            Case "AZIONEWEB"
                If IsNothing(MMain.FM) = False Then
                    MMain.FM.GestisciLinkNios(e.Item.Tag(1), True, True)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Deletes the &lt;GGUIDControllo&gt;.html file from the per-system web folder if it exists.
    ''' Any error, including MMain.NT being Nothing, is swallowed so that disposal completes.
    ''' </summary>
    Private Sub CBoxWebView_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        Try
            If System.IO.File.Exists(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & GGUIDControllo & ".html") Then
                System.IO.File.Delete(MMain.NT.PercorsoProgramma & "webview\" & MMain.NT.Sistema.NomeSistema & "\" & GGUIDControllo & ".html")
            End If
        Catch
        End Try

    End Sub


End Class
