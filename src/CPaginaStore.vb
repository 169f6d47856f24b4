Imports Microsoft.Web.WebView2.Core

Partial Friend Class CPaginaStore
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    ''' <summary>The catalogue as the server gave it: url (the page shown) and products[{seed, name, sync_json}].</summary>
    Private Catalogo As Dictionary(Of String, Object) = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>
    ''' Loads the components offered for this database: the server's catalogue (products_template,
    ''' the one FStart offers templates from) shown as its page. A "template://seed" link of the page
    ''' downloads that product's package and installs it with NT.InstallaFilePacchetto, which adds
    ''' it to this database or, for a whole template, offers it as a new one.
    ''' </summary>
    Friend Function CaricaStore(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Catalogo = New CSincro().RecuperaTemplate(errore, "")
            If IsNothing(Catalogo) Then Return False
            WebView21.Source = New Uri(Catalogo("url").ToString)
            InizializzaWeb()
        Catch ex As Exception
            errore.CodiceErrore = "E351"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Async Sub InizializzaWeb()
        Try
            Await WebView21.EnsureCoreWebView2Async(Nothing, Nothing)
            AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
            WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>A product link installs it; a link away from the catalogue opens in the browser.</summary>
    Private Function GestisciLink(Link As String) As Boolean
        If Link.StartsWith("template://") Then
            InstallaProdotto(Link.Substring(11))
            Return True
        End If
        Dim Catal As New Uri(Catalogo("url").ToString)
        Dim Destinazione As Uri = Nothing
        If Uri.TryCreate(Link, UriKind.Absolute, Destinazione) AndAlso Destinazione.Host <> Catal.Host Then
            If Destinazione.Scheme = "http" Or Destinazione.Scheme = "https" Or Destinazione.Scheme = "mailto" Then Process.Start(Link)
            Return True
        End If
        Return False
    End Function

    Private Sub WebView_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        If GestisciLink(e.Uri) Then e.Cancel = True
    End Sub

    Private Sub Core_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        If GestisciLink(e.Uri) Then e.Handled = True
    End Sub

    Private Sub InstallaProdotto(Seme As String)
        Dim Errore As New CPocketSell.CErrore
        For Each J As Newtonsoft.Json.Linq.JObject In Catalogo("products")
            If J("seed").ToString <> Seme Then Continue For
            Dim Percorso As String = MMain.NT.PercorsoTempUpdate & "pack." & MMain.EstensionePacchetto
            Try
                If IO.File.Exists(Percorso) Then IO.File.Delete(Percorso)
                MMain.FM.VisualizzaAttesa(MMain.NT.TR("ADDCOMPONENTS"), MMain.NT.TR("DOWNTEMPLATESEL")) = True
                Using Client As New Net.WebClient
                    Client.DownloadFile(J("sync_json").ToString, Percorso)
                End Using
            Catch ex As Exception
                MMain.FM.VisualizzaAttesa("", "") = False
                MMain.FM.VisualizzaErrore(ex.Message)
                Exit Sub
            End Try
            MMain.FM.VisualizzaAttesa("", "") = False
            If Not MMain.NT.InstallaFilePacchetto(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), MMain.NT.Sistema, Percorso, Errore) Then
                MMain.FM.VisualizzaErrore(Errore.MessaggioErrore)
            End If
            Exit Sub
        Next
    End Sub
End Class
