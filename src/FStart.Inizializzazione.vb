Imports DevExpress.LookAndFeel
Imports DevExpress.XtraScheduler.Outlook.Export
Imports System.IO
Imports System.IO.Compression

Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Customization
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraReports.Parameters
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Camera
Imports System.Threading

Partial Friend Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Sets the wizard's state fields to their starting values before InitializeComponent builds
    ''' the controls. Later steps rely on these defaults, for example Storia starting as Nessuna, an
    ''' empty ListaLinkTemplate history and an empty purchase link and GUID, which makes
    ''' InstallaLicenza return success without doing anything.
    ''' </summary>
    Public Sub New()
        ContaSlide = 0
        Timer1 = New System.Windows.Forms.Timer
        Prefissi = Nothing
        EsisteInfo = False
        EsisteContatori = False
        EsisteCostanti = False
        GGUIDAcquisto = ""
        LinkAcquisto = ""
        NuovoDatabase = False
        NuovoUtenteCloud = False
        EmailAccount = ""
        PasswordTemporanea = False
        LinkEmailAccount = ""
        Mail_Invito = "noreply@mailservice.example"
        ' The e-mail countdown starts at 120 seconds. Back navigation from XtraTabPage20 resets it
        ' to the same value and sets the matching "-02:00" label.
        contasecondimail = 120
        Conferma = False
        Sincro = New CSincro
        Storia = TipoStoria.Nessuna
        NUOVO = False
        AggiuntaAccount = False
        rng = System.Security.Cryptography.RandomNumberGenerator.Create()
        SAccount = Nothing
        SSistema = Nothing
        NuovoAccount = False
        DbLocale = True
        PerUtente = False
        ' Starts as an empty dictionary rather than Nothing, so code can add entries without
        ' checking for a missing dictionary.
        ParametriDataBase = New Dictionary(Of String, Object)
        _Titolo = ""
        LinkInizialeSceltaTemplate = ""
        SemeSceltaTemplate = ""
        NomeSceltaTemplate = ""
        LinkSceltaTemplate = ""
        ListaLinkTemplate = New List(Of String)
        Info = Nothing
        VecchioSistema = ""
        UserVecchioSistema = ""
        PasswordVecchioSistema = ""
        PremutoMouse = False

        InitializeComponent()

        ' Applied after InitializeComponent, so the skin and icon set by the designer are replaced
        ' by these values.
        LookAndFeel.SkinName = SkinFinestra
        Icon = My.Resources.AppIcon

        ' Both status timers are stopped and set to 3000 ms. Their Tick handlers are attached with
        ' AddHandler here, and Timer1 is the object created in code above.
        Timer1.Stop()
        Timer1.Interval = 3000
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
        Timer3.Stop()
        Timer3.Interval = 3000
        AddHandler Timer3.Tick, AddressOf Timer3_Tick

        ' A MaximumSize of 640 wide and 0 high makes each label wrap at 640 px and grow in height
        ' without limit. PreferredHeight then returns the wrapped height, which is used to stack
        ' the label below it.
        Dim LarghezzaMax As Integer = 640

        LinkLabel7.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel6.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel7.Text = NT.TR("EMAIL_AUTO_PANEL_TTL")
        LinkLabel6.Text = NT.TR("DESC_CHECKUSERMAIL")
        LinkLabel7.Height = LinkLabel7.PreferredHeight
        LinkLabel6.Height = LinkLabel6.PreferredHeight
        ' Stacks the description 10 px under the title. For example, a title at Top 20 with a
        ' wrapped height of 38 puts the description at 20 + 38 + 10 = 68.
        LinkLabel6.Top = LinkLabel7.Top + LinkLabel7.Height + 10

        LinkLabel8.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel9.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel8.Text = NT.TR("WELCOMEBACK")
        LinkLabel9.Text = NT.TR("INSERT_PASS_ORCHECK")
        LinkLabel8.Height = LinkLabel8.PreferredHeight
        LinkLabel9.Height = LinkLabel9.PreferredHeight
        LinkLabel9.Top = LinkLabel8.Top + LinkLabel8.Height + 10

        LinkLabel10.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel11.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel10.Text = NT.TR("INSERT_TEMPORARYPASSWORD")
        LinkLabel11.Text = NT.TR("LOGIN_TEMPORARY_PASSWORD_WHAT_IS")
        LinkLabel10.Height = LinkLabel10.PreferredHeight
        LinkLabel11.Height = LinkLabel11.PreferredHeight
        LinkLabel11.Top = LinkLabel10.Top + LinkLabel10.Height + 10

        LinkLabel12.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel13.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel12.Text = NT.TR("PASSWORD_SET_TEMPORARY_TTL")
        LinkLabel13.Text = NT.TR("PASSWORD_SET_TEMPORARY_TEXT")
        LinkLabel12.Height = LinkLabel12.PreferredHeight
        LinkLabel13.Height = LinkLabel13.PreferredHeight
        LinkLabel13.Top = LinkLabel12.Top + LinkLabel12.Height + 10

        FlowLayoutPanel1.FlowDirection = FlowDirection.LeftToRight
        LinkLabel4.Text = NT.TR("GENERATE_PASSWORD")
        LinkLabel5.Text = NT.TR("COPY_PASSWORD")

        ' The new-account fields are chained with 5 px gaps under the password text. TextEdit1 is
        ' placed 5 px below the top of CTestone6, so the two overlap.
        CTestone5.Top = LinkLabel13.Top + LinkLabel13.Height + 5
        CTestone4.Top = CTestone5.Top + CTestone5.Height + 5
        FlowLayoutPanel1.Top = CTestone4.Top + CTestone4.Height
        CTestone6.Top = FlowLayoutPanel1.Top + FlowLayoutPanel1.Height + 5
        TextEdit1.Top = CTestone6.Top + 5

        LinkLabel14.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel15.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel14.Text = NT.TR("SELECTMODELDB")
        LinkLabel15.Text = NT.TR("SELECTTEMPLATE")
        LinkLabel14.Height = LinkLabel14.PreferredHeight
        LinkLabel15.Height = LinkLabel15.PreferredHeight
        LinkLabel15.Top = LinkLabel14.Top + LinkLabel14.Height + 10

        LinkLabel16.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel17.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel16.Text = NT.TR("SELECTTYPEDB")
        LinkLabel17.Text = NT.TR("DESCLOCALDB")
        LinkLabel16.Height = LinkLabel16.PreferredHeight
        LinkLabel17.Height = LinkLabel17.PreferredHeight
        LinkLabel17.Top = LinkLabel16.Top + LinkLabel16.Height + 10

        LinkLabel18.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel19.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel18.Text = NT.TR("")
        LinkLabel19.Text = NT.TR("")
        LinkLabel18.Height = LinkLabel18.PreferredHeight
        LinkLabel19.Height = LinkLabel19.PreferredHeight
        LinkLabel19.Top = LinkLabel18.Top + LinkLabel18.Height + 10

        LinkLabel20.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel21.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel20.Text = NT.TR("INSERTYOURDATA")
        LinkLabel21.Text = NT.TR("INSERTYOURDATA2")
        LinkLabel20.Height = LinkLabel20.PreferredHeight
        LinkLabel21.Height = LinkLabel21.PreferredHeight
        LinkLabel21.Top = LinkLabel20.Top + LinkLabel20.Height + 10

        LinkLabel22.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel23.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel22.Text = NT.TR("INSERTVALUECOUNTER")
        LinkLabel23.Text = NT.TR("DESCCOUNT")
        LinkLabel22.Height = LinkLabel22.PreferredHeight
        LinkLabel23.Height = LinkLabel23.PreferredHeight
        LinkLabel23.Top = LinkLabel22.Top + LinkLabel22.Height + 10
        GridControl1.Left = LinkLabel23.Left
        GridControl1.Width = LinkLabel23.Width
        GridControl1.Top = LinkLabel23.Top + LinkLabel23.Height + 10
        ' The grid fills the space down to y = 420. For example, a grid whose Top is 150 gets a
        ' Height of 270.
        GridControl1.Height = 420 - GridControl1.Top

        LinkLabel24.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel25.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel24.Text = NT.TR("CHECKVALUECOUNTER")
        LinkLabel25.Text = NT.TR("DESCCOSTANT")
        LinkLabel24.Height = LinkLabel24.PreferredHeight
        LinkLabel25.Height = LinkLabel25.PreferredHeight
        LinkLabel25.Top = LinkLabel24.Top + LinkLabel24.Height + 10
        GridControl2.Left = LinkLabel25.Left
        GridControl2.Width = LinkLabel25.Width
        GridControl2.Top = LinkLabel25.Top + LinkLabel25.Height + 10
        GridControl2.Height = 420 - GridControl2.Top

        LinkLabel26.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel27.MaximumSize = New Size(LarghezzaMax, 0)
        LinkLabel26.Text = NT.TR("SENDCHECKMAIL")
        LinkLabel27.Text = NT.TR("SENDCHECKMAIL2")
        LinkLabel26.Height = LinkLabel26.PreferredHeight
        LinkLabel27.Height = LinkLabel27.PreferredHeight
        ' LabelControl19 is placed between the two labels, and LinkLabel27 is positioned after it,
        ' so the second label's Top depends on LabelControl19's height.
        LabelControl19.Left = LinkLabel26.Left
        LabelControl19.Width = LinkLabel26.Width
        LabelControl19.Top = LinkLabel26.Top + LinkLabel26.Height + 10
        LinkLabel27.Top = LabelControl19.Top + LabelControl19.Height + 10

        LabelControl6.Text = NT.TR("ENDCONFIGURATION")
        LabelControl2.Text = NT.TR("INFOINFO")
        LabelControl4.Text = NT.TR("INFOCOUNT")
        LabelControl5.Text = NT.TR("INFOCONST")
        HyperlinkLabelControl2.Text = NT.TR("INFODATAAFTER")
        RadioGroup2.SelectedIndex = 0
        LabelControl3.Text = NT.TR("CONSTR")

        NavChiudi.Visible = False
        NavTesto.Caption = NT.TR("READY")
        NavIndietro.Caption = NT.TR("BACK")
        NavAvanti.Caption = NT.TR("FORWARD")
        NavChiudi.Caption = NT.TR("CLOSE")

        Label1.Text = NT.TRI("WELCOME1")
        Label2.Text = NT.TRI("WELCOMEDESC1")
        ' Each "*A*" marker in the translated welcome text becomes a line break.
        Label2.Text = Replace(Label2.Text, "*A*", vbCrLf)

        PictureBox3.Image = My.Resources.start1
        PictureBox21.Image = My.Resources.Resources.checkmail256

        GridColumn1.Caption = NT.TR("COUNTER")
        GridColumn4.Caption = NT.TR("NUMBER")
        GridColumn5.Caption = NT.TR("MASK")
        GridColumn3.Caption = NT.TR("CONSTANTDESC")

        HyperlinkLabelControl1.Text = NT.TR("LOSTPASSWORD?")
        HyperlinkLabelControl4.Text = NT.TR("REQUESTACCESCODE")

        Dim Inizio As Integer = 0
        Dim Fine As Integer = 0
        Dim Testo As String = ""

        ' The consent labels use a narrower 383 px column so they fit beside their check boxes.
        LinkLabel1.Top = CTestone6.Top + CTestone6.Height + 10
        LinkLabel1.MaximumSize = New Size(383, 0)
        LinkLabel2.MaximumSize = New Size(383, 0)
        LinkLabel32.MaximumSize = New Size(383, 0)
        LinkLabel3.MaximumSize = New Size(383, 0)

        ' The translated text marks the clickable words with a pair of asterisks. Inizio is the
        ' index just after the first asterisk and Fine is the index of the last one. Once the
        ' asterisks are removed, the link starts at Inizio - 1 and spans Fine - Inizio characters.
        ' For "Read *terms* now", Inizio = 6 and Fine = 11, giving a link at 5 of length 5, which
        ' is "terms" in "Read terms now".
        Dim TestoPrivacy As String = NT.TR("LICPRIVACY2")
        Inizio = TestoPrivacy.IndexOf("*") + 1
        Fine = TestoPrivacy.LastIndexOf("*")
        Testo = TestoPrivacy.Replace("*", "")
        LinkLabel1.Text = Testo
        LinkLabel1.Links.Add(Inizio - 1, Fine - Inizio, "https://www.google.com")

        Dim TestoContratto As String = NT.TR("LICCONTRACT")
        Inizio = TestoContratto.IndexOf("*") + 1
        Fine = TestoContratto.LastIndexOf("*")
        Testo = TestoContratto.Replace("*", "")
        LinkLabel2.Text = Testo
        LinkLabel2.Links.Add(Inizio - 1, Fine - Inizio, "https://www.google.com")

        Dim TestoInfoUso As String = NT.TR("RECEIVENFOUSESOFTWARE")
        Inizio = TestoInfoUso.IndexOf("*") + 1
        Fine = TestoInfoUso.LastIndexOf("*")
        Testo = TestoInfoUso.Replace("*", "")
        ' Unlike the other three consent labels, no link area is added here, so the starred words
        ' appear as plain text.
        LinkLabel32.Text = Testo

        Dim TestoMarketing As String = NT.TR("LICMARKETING")
        Inizio = TestoMarketing.IndexOf("*") + 1
        Fine = TestoMarketing.LastIndexOf("*")
        Testo = TestoMarketing.Replace("*", "")
        LinkLabel3.Text = Testo
        LinkLabel3.Links.Add(Inizio - 1, Fine - Inizio, "https://www.google.com")

        LinkLabel1.Height = LinkLabel1.PreferredHeight
        LinkLabel2.Height = LinkLabel2.PreferredHeight
        LinkLabel32.Height = LinkLabel32.PreferredHeight
        LinkLabel3.Height = LinkLabel3.PreferredHeight
        ' The labels are stacked 5 px apart only after their text is set, because PreferredHeight
        ' depends on the wrapped text.
        LinkLabel2.Top = LinkLabel1.Top + LinkLabel1.Height + 5
        LinkLabel32.Top = LinkLabel2.Top + LinkLabel2.Height + 5
        LinkLabel3.Top = LinkLabel32.Top + LinkLabel32.Height + 5

        ' Each check box is aligned with its label. CheckEdit4 pairs with LinkLabel32, and
        ' CheckEdit3 pairs with LinkLabel3.
        CheckEdit1.Top = LinkLabel1.Top
        CheckEdit2.Top = LinkLabel2.Top
        CheckEdit3.Top = LinkLabel3.Top
        CheckEdit4.Top = LinkLabel32.Top
        CheckEdit2.Left = CheckEdit1.Left
        CheckEdit3.Left = CheckEdit1.Left
        CheckEdit4.Left = CheckEdit1.Left

        CTestone1.PlaceHolder = NT.TR("TEMPORARYPASSWORD")
        CTestone3.PlaceHolder = NT.TR("PASSWORD")
        CTestone2.PlaceHolder = NT.TR("EMAIL_AUTO_PANEL_TTL")
        CTestone12.PlaceHolder = NT.TR("EMAIL_AUTO_PANEL_TTL")
        ' The new-account fields reuse the password and e-mail placeholders. CreazioneFinaleUtente
        ' reads CTestone5 as the new username and CTestone4 as the new password.
        CTestone4.PlaceHolder = CTestone3.PlaceHolder
        CTestone5.PlaceHolder = CTestone2.PlaceHolder
        CTestone6.PlaceHolder = NT.TR("TELOPTIONAL")
        CTestone8.PlaceHolder = NT.TR("DBPATH")
        CTestone7.PlaceHolder = NT.TR("DBNAME")
        CTestone10.PlaceHolder = NT.TR("DBNAME")
        CTestone9.PlaceHolder = NT.TR("PATHTEMPLATE")
        CTestone11.PlaceHolder = NT.TR("INSERCODEMAIL")
        HyperlinkLabelControl3.Text = NT.TR("RESENDNEWACCESCODE")

        ' The descriptions are set by position. Back navigation depends on these positions,
        ' treating RadioGroup2 index 0 as the local-database choice and RadioGroup3 index 2 as the
        ' online template option.
        RadioGroup2.Properties.Items(0).Description = NT.TR("CREATELOCALDB")
        RadioGroup2.Properties.Items(1).Description = NT.TR("CONNECTDBEXIST")
        RadioGroup2.Properties.Items(2).Description = NT.TR("ADVANCEDCONNECTION")

        RadioGroup3.Properties.Items(0).Description = NT.TR("DBEMPTY")
        RadioGroup3.Properties.Items(1).Description = NT.TR("ACTUALDB")
        RadioGroup3.Properties.Items(2).Description = NT.TR("LOADTEMPLATEONLINE")
        RadioGroup3.Properties.Items(3).Description = NT.TR("LOADTEMPLATEDB")
        RadioGroup3.Properties.Items(4).Description = NT.TR("DBEXISTING")

        Text = SiglaProgramma

        ' The lost-password link is shown only when a reset link is configured.
        If LinkResetPW = "" Then
            HyperlinkLabelControl1.Visible = False
        End If

        ' RadioGroup3 item 4 is always disabled. Item 0 stays enabled only when the program code
        ' equals "zenrerex", and LCase makes that comparison ignore case.
        RadioGroup3.Properties.Items(4).Enabled = False
        If LCase(SiglaProgramma) <> "zenrerex" Then
            RadioGroup3.Properties.Items(0).Enabled = False
        End If

        InizializzaWeb()
    End Sub

    ''' <summary>
    ''' Marking the event handled suppresses the browser's default context menu inside the template
    ''' pages.
    ''' </summary>
    Private Sub WebView_ContextMenuRequested(sender As Object, e As CoreWebView2ContextMenuRequestedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only absolute http, https or mailto URIs are handed to the shell, which opens them with the
    ''' system's default handler. Anything else, such as a relative or file link, is silently
    ''' ignored.
    ''' </summary>
    Private Sub ApriLinkEsterno(link As String)
        Dim U As Uri = Nothing
        If Uri.TryCreate(link, UriKind.Absolute, U) AndAlso (U.Scheme = Uri.UriSchemeHttp OrElse U.Scheme = Uri.UriSchemeHttps OrElse U.Scheme = Uri.UriSchemeMailto) Then
            System.Diagnostics.Process.Start(U.AbsoluteUri)
        End If
    End Sub

    ''' <summary>
    ''' Navigation links that are neither on the template site nor template links are cancelled and
    ''' opened outside, so the embedded browser stays on template pages. Links that stay inside are
    ''' recorded in ListaLinkTemplate, which back navigation on XtraTabPage16 walks in reverse.
    ''' </summary>
    Private Sub WebView_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        Dim link As String = e.Uri
        If link.Contains("https://templates.example/templates") = False And link.Substring(0, 11) <> "template://" Then
            ApriLinkEsterno(link)
            e.Cancel = True
        Else
            ' Only the part before "?" is compared with the last history entry. A change of query
            ' alone, such as going from ".../list?page=1" to ".../list?page=2", adds no back step.
            ' The first page, and any template link, is appended without this comparison.
            If ListaLinkTemplate.Count > 0 And link.Substring(0, 11) <> "template://" Then
                Dim txt() As String = Split(link, "?")
                Dim prec() As String = Split(ListaLinkTemplate(ListaLinkTemplate.Count - 1), "?")
                If txt(0) <> prec(0) Then
                    ListaLinkTemplate.Add(link)
                End If
                ' Outside the add-database flow, back is hidden while the browser shows the first
                ' recorded page, because ListaLinkTemplate(0) is the page the chooser was opened
                ' on.
                If Storia <> TipoStoria.AggiungiDataBase Then
                    If ListaLinkTemplate(0) = e.Uri Then
                        NavIndietro.Visible = False
                    Else
                        NavIndietro.Visible = True
                    End If
                End If
            Else
                ListaLinkTemplate.Add(link)
            End If
            If link.Substring(0, 11) = "template://" Then
                SemeSceltaTemplate = link.Substring(11)
                e.Cancel = True
                InstallaTemplateDaScelta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same routing to requests for a new window. Setting Handled on external or
    ''' template links stops a separate window from opening. Unlike NavigationStarting, this handler
    ''' does not change the visibility of back.
    ''' </summary>
    Private Sub Core_NewWindowRequested(ByVal sender As Object, ByVal e As CoreWebView2NewWindowRequestedEventArgs)
        Dim link As String = e.Uri
        If link.Contains("https://templates.example/templates") = False And link.Substring(0, 11) <> "template://" Then
            ApriLinkEsterno(link)
            e.Handled = True
        Else
            If ListaLinkTemplate.Count > 0 And link.Substring(0, 11) <> "template://" Then
                Dim txt() As String = Split(link, "?")
                Dim prec() As String = Split(ListaLinkTemplate(ListaLinkTemplate.Count - 1), "?")
                If txt(0) <> prec(0) Then
                    ListaLinkTemplate.Add(link)
                End If
            Else
                ListaLinkTemplate.Add(link)
            End If
            If link.Substring(0, 11) = "template://" Then
                SemeSceltaTemplate = link.Substring(11)
                e.Handled = True
                InstallaTemplateDaScelta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks up the chosen seed in the "products" list that CaricaTemplateOnLine fetched. It stores
    ''' the template's name and sync_json link, then advances the wizard once for each product with
    ''' that seed. An unknown seed does nothing. NomeSceltaTemplate later fills the database name
    ''' fields when going back from XtraTabPage18.
    ''' </summary>
    Private Sub InstallaTemplateDaScelta()
        For Each J As JObject In ListaTemplate("products")
            If J("seed").ToString = SemeSceltaTemplate Then
                NomeSceltaTemplate = J("name").ToString
                LinkSceltaTemplate = J("sync_json").ToString
                Avanti()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only template links are caught inside frames. Other frame navigations go ahead and are not
    ''' added to the history.
    ''' </summary>
    Private Sub Core_FrameNavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        Dim link As String = e.Uri
        If link.Substring(0, 11) = "template://" Then
            SemeSceltaTemplate = link.Substring(11)
            InstallaTemplateDaScelta()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Stores the page title and clears the caption. The title appears in the bar only when
    ''' Timer1_Tick restores it after a status message.
    ''' </summary>
    Private WriteOnly Property Titolo As String
        Set(ByVal value As String)
            _Titolo = value
            NavTesto.Caption = ""
        End Set
    End Property

#Region "Messaggi Barra Status"
    ''' <summary>
    ''' Stopping Timer1 before restarting it resets the 3-second countdown. A second message
    ''' therefore stays up for the full 3 seconds instead of disappearing when the first one's time
    ''' runs out. The other two methods differ only in color: green for confirmation, red for error
    ''' and orange for warning.
    ''' </summary>
    Public Sub VisualizzaConferma(Messaggio As String)
        If Timer1.Enabled Then
            Timer1.Stop()
        End If
        NavTesto.Caption = Messaggio
        TileNavPane1.Appearance.BackColor = Color.ForestGreen
        Timer1.Start()
    End Sub
    Public Sub VisualizzaErrore(Messaggio As String)
        If Timer1.Enabled Then
            Timer1.Stop()
        End If
        NavTesto.Caption = Messaggio
        TileNavPane1.Appearance.BackColor = Color.IndianRed
        Timer1.Start()
    End Sub
    Public Sub VisualizzaWarning(Messaggio As String)
        If Timer1.Enabled Then
            Timer1.Stop()
        End If
        NavTesto.Caption = Messaggio
        TileNavPane1.Appearance.BackColor = Color.DarkOrange
        Timer1.Start()
    End Sub
    ''' <summary>
    ''' Puts back the stored title and the default dark bar color, the same ARGB 255,70,73,88 that
    ''' back navigation sets. Stopping the timer here makes it fire once per message.
    ''' </summary>
    Private Sub Timer1_Tick(obj As Object, e As EventArgs)
        NavTesto.Caption = _Titolo
        TileNavPane1.Appearance.BackColor = Color.FromArgb(255, 70, 73, 88)
        Timer1.Stop()
    End Sub
#End Region
#Region "Costruzione Database"
    ''' <summary>
    ''' Reads the selected database's metadata to decide which setup pages to show. Fields defined
    ''' for the "info" table build the Info editor on XtraTabPage11, and rows in so_counters fill
    ''' the counters grid on XtraTabPage12. The first available page is then chosen in the order
    ''' info, counters, constants, and the form closes when none applies.
    ''' </summary>
    Private Sub ConfiguraDataBase()
        Try
            Dim TDB As DataTable
            TDB = SSistema.Tabella("SELECT * FROM so_fields WHERE tablename='info'")
            If TDB.Rows.Count > 0 Then
                EsisteInfo = True
                ' CategoriaUtente is set to 1 only when the database defines info fields.
                SSistema.CategoriaUtente = 1
                ' Creating Info only when it is Nothing stops a repeated call from adding a second
                ' editor to XtraTabPage11.
                If IsNothing(Info) Then
                    Info = New CDettaglioMobile
                    NT.Sistema = SSistema
                    Info.SistemaSalva = SSistema
                    Info.SistemaCarica = SSistema
                    ' Rows 0 and 3 of the editor layout and its tab header are hidden, which
                    ' leaves only the field area on the wizard page.
                    Info.LA.RowStyles(0).Height = 0
                    Info.ContenitoreTAB.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
                    Info.NomeTabella = "info"
                    Info.LA.RowStyles(3).Height = 0
                    XtraTabPage11.Controls.Add(Info)
                    ' The editor extends 20 px beyond each side of LinkLabel21, so Width is 40 px
                    ' wider, and it stops 80 px above the bottom of the page.
                    Info.Left = LinkLabel21.Left - 20
                    Info.Width = LinkLabel21.Width + 40
                    Info.Top = LinkLabel21.Top + LinkLabel21.Height + 5
                    Info.Height = XtraTabPage11.Height - Info.Top - 80
                    ' The keys are copied into a list before the loop, and every info field is set
                    ' to full width.
                    Dim ChiaviC As New List(Of String)(Info.ElencoCampi.Keys)
                    For Each K As String In ChiaviC
                        Info.ElencoCampi(K).Larghezza = CDati.CCampo.TipLarghezza.Totale
                    Next
                    ' The newest info row, ordered by TID descending, provides the GGUID, so the
                    ' editor shows that record. With no rows, GGUID is left as it was.
                    Dim tbInfo As DataTable = SSistema.Tabella("SELECT * FROM info ORDER by TID desc")
                    If tbInfo.Rows.Count > 0 Then
                        Info.GGUID = CStr(tbInfo.Rows(0).Item("gguid"))
                    End If
                    Info.RiallineaCampi()
                End If
            End If
            TDB = SSistema.Tabella("SELECT * FROM so_counters")
            If TDB.Rows.Count > 0 Then
                EsisteContatori = True
                ' The grid is bound to a separate table built here, not to so_counters itself. Its
                ' columns contatore, gguid, numero (Int32) and maschera are copied from
                ' counterlabel, gguid, countervalue and countermask.
                Dim DT As New DataTable
                Dim DC As DataColumn
                DC = New DataColumn
                DC.ColumnName = "contatore"
                DC.DataType = System.Type.GetType("System.String")
                DT.Columns.Add(DC)
                DC = New DataColumn
                DC.ColumnName = "gguid"
                DC.DataType = System.Type.GetType("System.String")
                DT.Columns.Add(DC)
                DC = New DataColumn
                DC.ColumnName = "numero"
                DC.DataType = System.Type.GetType("System.Int32")
                DT.Columns.Add(DC)
                DC = New DataColumn
                DC.ColumnName = "maschera"
                DC.DataType = System.Type.GetType("System.String")
                DT.Columns.Add(DC)
                For Each DR As DataRow In TDB.Rows
                    ' Rows in the Deleted state are skipped, because reading items from a deleted
                    ' DataRow throws.
                    If DR.RowState <> DataRowState.Deleted Then
                        Dim nR As DataRow = DT.NewRow
                        nR.Item("gguid") = DR.Item("gguid")
                        nR.Item("contatore") = DR.Item("counterlabel")
                        nR.Item("numero") = DR.Item("countervalue")
                        nR.Item("maschera") = DR.Item("countermask")
                        DT.Rows.Add(nR)
                    End If
                Next
                GridControl1.DataSource = DT
            End If
            ' EsisteCostanti is reset to False just before the page choice below. From this method
            ' the constants page is therefore not chosen, and with neither info nor counters the
            ' form closes.
            EsisteCostanti = False
            If EsisteInfo Then
                Titolo = NT.TR("INSERTYOURDATA")
                NavIndietro.Visible = False
                XtraTabControl1.SelectedTabPage = XtraTabPage11
                DataBaseSelezionato("", "") = False
                NavAvanti.Caption = NT.TR("FORWARD")
            Else
                If EsisteContatori Then
                    Titolo = ""
                    NavIndietro.Visible = False
                    XtraTabControl1.SelectedTabPage = XtraTabPage12
                    DataBaseSelezionato("", "") = False
                    NavAvanti.Caption = NT.TR("FORWARD")
                Else
                    If EsisteCostanti Then
                        Titolo = ""
                        NavIndietro.Visible = False
                        XtraTabControl1.SelectedTabPage = XtraTabPage13
                        DataBaseSelezionato("", "") = False
                        NavAvanti.Caption = NT.TR("FORWARD")
                    Else
                        Close()
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure while reading the metadata is shown in the red status bar for 3 seconds,
            ' and the wizard stays on its current page.
            VisualizzaErrore(ex.Message)
            DataBaseSelezionato("", "") = False
        End Try
    End Sub
#End Region

End Class
