Imports TXTextControl
Imports Microsoft.Office.Interop
Imports System.Media
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTab
Imports DevExpress.XtraTabbedMdi
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports DevExpress.Utils
Imports DevExpress.XtraLayout
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraEditors
Imports DevExpress.LookAndFeel
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPivotGrid
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Printing
Imports DevExpress.Data.PivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports System.Net.Http.Headers
Imports ConfigurationUtils
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.CodeParser
Imports System.Windows
Imports Zenrerex.CGestioneProtocollo
Imports Zenrerex.CLUA.CScriptLUA
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports Zenrerex.CProgrammazione
Imports System.Linq
Imports DevExpress.XtraGrid
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.Map.Native
Imports DevExpress.XtraScheduler.Drawing
Imports DevExpress.XtraScheduler
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports DevExpress.XtraCharts.Native
Imports DevExpress.Spreadsheet
Imports System.Web
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors.Drawing
Imports System.ComponentModel
Imports DevExpress.XtraScheduler.Outlook
Imports DevExpress.Office.PInvoke.Win32
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraLayoutFlow
Imports DevExpress.Xpo.DB
Imports System.Security.Claims
Imports DevExpress.Office.Crypto
Imports DevExpress.XtraCharts
Imports DevExpress.Utils.Behaviors
Imports DevExpress.XtraDiagram

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    'Richiesto da Progettazione Windows Form

#Region "Links"

    Public Sub GestisciLinkNios(ByVal Link As CBoxWebView.LinkEstratto, ByVal FocusFM As Boolean, ControllaPermessi As Boolean)
        Try
            ' A link without JSON opens only its Href, through the scheme check of
            ' ApriCollegamentoWeb. An empty Href does nothing. In both cases the method ends here.
            If IsNothing(Link.Json) Then
                If Link.Href <> "" Then
                    ApriCollegamentoWeb(Link.Href)
                End If

                Exit Sub
            End If

            Dim LinkJson As JObject = Link.Json

            ' The integer "type" chooses the action: 1 note box, 2 pop-up menu, 3 web link, 4
            ' record detail, 5 Lua script, 6 main-menu section, 7 options or other page. Other
            ' values fall through and do nothing. A missing key or a value that cannot be made an
            ' integer raises, and the Catch shows the message.
            Select Case CType(LinkJson("type"), Integer)
                'NOTA
                Case 1
                    MMain.NT.CBOX(LinkJson("note"), FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Info, "OK")

                    'MENU
                Case 2
                    ResettaPopMenu()

                    Dim permesso As Boolean = False

                    ' Each "menu" entry becomes a pop-up item. Clicking it runs PremoBottonePOP,
                    ' which passes the entry back here as a new link. An entry can therefore hold
                    ' any of these types, including another menu.
                    For Each VoceMenu As JObject In LinkJson("menu")
                        permesso = True

                        ' Permissions are checked only when the caller asks for it, and only on
                        ' entries that carry "displayable". An entry without that key is always
                        ' shown. When NPER returns False for the value, the entry is skipped.
                        If ControllaPermessi Then
                            If VoceMenu.TryGetValue("displayable", Nothing) Then
                                permesso = MMain.NT.NPER(VoceMenu("displayable"))

                                If permesso = False Then Continue For
                            End If
                        End If

                        Dim TestoVoce As String = ""

                        ' The caption comes from the entry's own type: 1 uses the translated NOTE
                        ' label, 3 linkweb, 4 descrecord, 5 and 6 description. Any other type,
                        ' such as 2 or 7, gets an empty caption.
                        Select Case CType(VoceMenu("type"), Integer)
                            Case 1
                                TestoVoce = MMain.NT.TR("NOTE")
                            Case 3
                                TestoVoce = VoceMenu("linkweb").ToString
                            Case 4
                                TestoVoce = VoceMenu("descrecord").ToString
                            Case 5
                                TestoVoce = VoceMenu("description").ToString
                            Case 6
                                TestoVoce = VoceMenu("description").ToString
                        End Select

                        ' PremoBottonePOP reads this array by position: Tag(0) selects its
                        ' "AZIONEWEB" case, Tag(1) is the entry JSON and Tag(2) the focus flag.
                        ' The order must stay in step with that method.
                        AddHandler AggiungiVocePopMenu(TestoVoce, New Object() {"AZIONEWEB", VoceMenu, FocusFM}, Nothing, True).ItemClick, AddressOf PremoBottonePOP
                    Next

                    ' If every entry was filtered out by permissions, no pop-up appears. Otherwise
                    ' the form takes focus first when FocusFM is set, and the menu opens at the
                    ' current mouse position.
                    If BottoniMenuPop.Count > 0 Then
                        If FocusFM Then Me.Focus()
                        PM.AddItems(BottoniMenuPop.ToArray)
                        PM.ShowPopup(Control.MousePosition)
                    End If

                    'PDF
                Case 3
                    ' The PDF link also goes through ApriCollegamentoWeb, so only absolute http,
                    ' https or mailto addresses are opened.
                    ApriCollegamentoWeb(CStr(LinkJson("linkweb")))

                    'RECORD
                Case 4
                    'decodo il record e la tabella
                    'mostro il record
                    Dim DettaglioRecord As IDettaglio = AggiungiDettaglioMobile(LinkJson("tablename"), LinkJson("gguidrecord"), MMain.Errore)
                    ' A Nothing result leaves its reason in MMain.Errore. That message is shown
                    ' and no detail is opened.
                    If IsNothing(DettaglioRecord) Then VisualizzaErrore(MMain.Errore.MessaggioErrore) : Exit Sub

                    ' The detail built from tablename and gguidrecord is handed to the other
                    ' AggiungiDettaglioMobile overload.
                    AggiungiDettaglioMobile(DettaglioRecord, MMain.Errore, False)

                    'SCRIPT
                Case 5
                    ' Single quotes in the script id are doubled, so the value stays one SQL
                    ' string literal: ab'c becomes 'ab''c'. When no row matches, nothing runs and
                    ' no error is shown.
                    Dim tab As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_scriptslua WHERE gguid='" & Replace(CStr(LinkJson("gguidscript")), "'", "''") & "'")

                    If tab.Rows.Count > 0 Then
                        ' Each "setparams" property replaces any earlier ParametriLUA entry of the
                        ' same name. The old key is removed first, so Add does not fail on a
                        ' duplicate. String tokens are stored as text and all other tokens are
                        ' converted to Double. The parameters are set before the script is built,
                        ' so the run sees them.
                        If LinkJson.TryGetValue("setparams", Nothing) Then
                            For Each Parametro As JProperty In LinkJson("setparams")
                                If MMain.NT.Sistema.ParametriLUA.ContainsKey(Parametro.Name) Then MMain.NT.Sistema.ParametriLUA.Remove(Parametro.Name)
                                If Parametro.Value.Type = JTokenType.String Then
                                    MMain.NT.Sistema.ParametriLUA.Add(Parametro.Name, Parametro.Value.ToString)
                                Else
                                    MMain.NT.Sistema.ParametriLUA.Add(Parametro.Name, CType(Parametro.Value, Double))
                                End If
                            Next
                        End If

                        ' The script is built from the first matching row's gguid, body and type.
                        ' When Esegui returns False, the message left in MMain.Errore is shown.
                        Dim Script As CLUA.CScriptLUA = MMain.LUA.GeneraScript(tab.Rows(0).Item("gguid"), tab.Rows(0).Item("scriptbody"), tab.Rows(0).Item("scripttype"), MMain.Errore)

                        If MMain.LUA.Esegui(Script, MMain.Errore, False) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        End If
                    End If

                    'MENU PRINCIPALE
                Case 6
                    ' Each menu item is tested against its module's label, then its table name,
                    ' then its GGUID. The first item that matches any of the three is selected and
                    ' the search stops. With no match, nothing changes.
                    Dim section As String = LinkJson("section")

                    For Each vm As CVoceMenu In VociMenu
                        If vm.Modulo.EtichettaModulo = section Then SelezioneVoceMenu(vm) : Exit For
                        If vm.Modulo.NomeTabella = section Then SelezioneVoceMenu(vm) : Exit For
                        If vm.Modulo.GGUIDModulo = section Then SelezioneVoceMenu(vm) : Exit For
                    Next

                    'Ultima pagina
                Case 7
                    ' "import" and "info" are found with InStr, so forms like "import|name" or
                    ' "info|title" also match. The part after the first "|" is valori(1). For
                    ' example, "import|clienti" selects the import tab and calls
                    ' LanciaImportaTabella("clienti", description). "report" and "addon" must
                    ' match exactly.
                    Dim opzione As String = LinkJson("option")

                    'importazione
                    If InStr(opzione, "import") > 0 Then
                        ApriOpzioni()
                        ' PaginaOpzioni is still Nothing when ApriOpzioni did not open it. The
                        ' method then stops without an error.
                        If IsNothing(PaginaOpzioni) Then Exit Sub
                        Me.PaginaOpzioni.ContenitoreTAB.SelectedTabPage = Me.PaginaOpzioni.XtraTabPage21
                        Me.PaginaOpzioni.Refresh()

                        ' An option that contains "import" but is not exactly "import" and has no
                        ' "|" leaves valori with one item. valori(1) then raises, and the Catch
                        ' shows the message.
                        If opzione <> "import" Then
                            Dim valori() As String = Split(opzione, "|")
                            Me.PaginaOpzioni.CImportatoreDati1.LanciaImportaTabella(valori(1), LinkJson("description").ToString)
                        End If
                    End If

                    'info
                    If InStr(opzione, "info") > 0 Then
                        ApriOpzioni()
                        If IsNothing(PaginaOpzioni) Then Exit Sub
                        Me.PaginaOpzioni.ContenitoreTAB.SelectedTabPage = Me.PaginaOpzioni.XtraTabPage15

                        ' For "info|Title", the first tab of the info container whose text, passed
                        ' through TRD, equals Title is selected. If Info is Nothing or no tab
                        ' matches, the general info tab stays selected.
                        If opzione <> "info" Then
                            Dim valori() As String = Split(opzione, "|")
                            'devo capire se c'è già una pagina aperta
                            If Not IsNothing(Me.PaginaOpzioni.Info) Then
                                For Each Tab As XtraTabPage In Me.PaginaOpzioni.Info.ContenitoreTAB.TabPages
                                    If MMain.NT.TRD(Tab.Text) = valori(1) Then
                                        Me.PaginaOpzioni.Info.ContenitoreTAB.SelectedTabPage = Tab
                                        Exit Sub
                                    End If
                                Next
                            End If
                        End If
                    End If

                    'report
                    If opzione = "report" Then
                        ApriReport()
                    End If

                    If opzione = "addon" Then
                        ' The add-on store opens only when OpzioniAdmin is set. Otherwise the
                        ' translated NOPERMADDONS message is shown.
                        If MMain.NT.Sistema.OpzioniAdmin = False Then VisualizzaErrore(MMain.NT.TR("NOPERMADDONS")) : Exit Sub
                        ApriPaginaStore()
                    End If

            End Select
        Catch ex As Exception
            VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only an absolute URI with the http, https or mailto scheme is handed to the shell, as its
    ''' normalised AbsoluteUri. Relative text, a bare host name or any other scheme is ignored
    ''' without a message.
    ''' </summary>
    Private Sub ApriCollegamentoWeb(ByVal Indirizzo As String)
        Dim Destinazione As Uri = Nothing

        If Uri.TryCreate(Indirizzo, UriKind.Absolute, Destinazione) AndAlso
            (Destinazione.Scheme = Uri.UriSchemeHttp OrElse Destinazione.Scheme = Uri.UriSchemeHttps OrElse Destinazione.Scheme = Uri.UriSchemeMailto) Then
            System.Diagnostics.Process.Start(Destinazione.AbsoluteUri)
        End If
    End Sub

#End Region

#Region "Cloud"

    ''' <summary>
    ''' A call from another thread is re-posted to the UI thread with BeginInvoke and the same two
    ''' arguments. The caller does not wait for the alert.
    ''' </summary>
    Public Sub SpazioCloudFinito(ByVal LinkAcquisto As String, ByVal CodiceErrore As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of String, String)(AddressOf SpazioCloudFinito), LinkAcquisto, CodiceErrore)
        Else
            ' Once the user has closed one of these alerts by hand, no later alert appears (see
            ' ALSpazioCloud_FormClosing).
            If NonVisualizzareAlertSpazioCloud Then Return

            InizializzaAlertSpazioCloud()

            Dim TitoloAlert As String = ""
            Dim TestoAlert As String = ""
            Dim TestoAzione As String = ""

            ' "413" is record space and "414" is file space. Literal "\n" sequences in the
            ' translated descriptions become real line breaks. A code not listed leaves title,
            ' text and action empty.
            Select Case CodiceErrore
                Case "413"
                    TitoloAlert = MMain.NT.TR("FINITERECORDSPACE")
                    TestoAlert = Replace(MMain.NT.TR("DESCFINITERECORDSPACE"), "\n", vbCrLf)
                    TestoAzione = MMain.NT.TR("INCREASERECORDSPACE")

                Case "414"
                    TitoloAlert = MMain.NT.TR("FINITEFILESPACE")
                    TestoAlert = Replace(MMain.NT.TR("DESCFINITEFILESPACE"), "\n", vbCrLf)
                    TestoAzione = MMain.NT.TR("INCREASEFILESPACE")

                Case "420"
                    TitoloAlert = MMain.NT.TR("")
                    TestoAlert = Replace(MMain.NT.TR(""), "\n", vbCrLf)
                    TestoAzione = MMain.NT.TR("")
            End Select

            ' This object is the last argument of Show, which travels as the alert's Info.Tag.
            ' ALSpazioCloud_BeforeFormShow reads it back to choose the action link and its click
            ' handler.
            Dim DatiAlert As New CDatiAlertSpazioCloud With {
                    .CodiceErrore = CodiceErrore,
                    .LinkAcquisto = LinkAcquisto,
                    .TestoAzione = TestoAzione
                }
            ALSpazioCloud.Show(Me, TitoloAlert, TestoAlert, "", My.Resources.Resources.diskette_warning64, DatiAlert)
        End If
    End Sub

    ''' <summary>
    ''' The alert control is created on first use and reused afterwards. Assigning the WithEvents
    ''' field is what attaches the Handles clauses of BeforeFormShow and FormClosing.
    ''' </summary>
    Private Sub InizializzaAlertSpazioCloud()
        If ALSpazioCloud Is Nothing Then
            ' The control is registered in components. AutoHeight is off because BeforeFormShow
            ' computes the height. AutoFormDelay 7000 lets an alert close by itself after about
            ' seven seconds unless it is pinned.
            ALSpazioCloud = New DevExpress.XtraBars.Alerter.AlertControl(components) With {
                .AutoHeight = False,
                .AutoFormDelay = 7000,
                .FormMaxCount = 0,
                .FormShowingEffect = DevExpress.XtraBars.Alerter.AlertFormShowingEffect.SlideVertical,
                .AllowHotTrack = False,
                .ShowPinButton = True
            }
            ALSpazioCloud.AppearanceCaption.Font = New Drawing.Font("Calibri", 11, FontStyle.Bold)
            ALSpazioCloud.AppearanceCaption.Options.UseFont = True
            ALSpazioCloud.AppearanceText.Font = New Drawing.Font("Calibri", 11)
            ALSpazioCloud.AppearanceText.Options.UseFont = True
            ALSpazioCloud.LookAndFeel.SkinName = "Foggy"
            ALSpazioCloud.LookAndFeel.UseDefaultLookAndFeel = False
        End If
    End Sub

    ''' <summary>
    ''' The height is set before this and recomputed only when alert data is present. Alerts without
    ''' that data keep 420 by 150.
    ''' </summary>
    Private Sub ALSpazioCloud_BeforeFormShow(ByVal sender As Object, ByVal e As AlertFormEventArgs) Handles ALSpazioCloud.BeforeFormShow
        e.AlertForm.Size = New Drawing.Size(420, 150)
        e.AlertForm.OpacityLevel = 1.0

        Dim DatiAlert As CDatiAlertSpazioCloud = TryCast(e.AlertForm.Info.Tag, CDatiAlertSpazioCloud)

        If DatiAlert IsNot Nothing Then
            Dim Padding As Integer = 305
            Dim SizeTestoTitolo As Size = TextRenderer.MeasureText(e.AlertForm.Info.Caption, ALSpazioCloud.AppearanceCaption.Font, New Size(Padding, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Dim SizeTestoDescrizione As Size = TextRenderer.MeasureText(e.AlertForm.Info.Text, ALSpazioCloud.AppearanceText.Font, New Size(Padding, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Dim FontLink As New Drawing.Font("Calibri", 11, FontStyle.Bold)

            'recupero la dimensione dell'azione
            Dim SizeTestoAzione As Size = TextRenderer.MeasureText(DatiAlert.TestoAzione, FontLink, New Size(Padding, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Dim TitleActionHeight As Integer = SizeTestoAzione.Height + 4

            SizeTestoAzione = TextRenderer.MeasureText(MMain.NT.TR("SELDBLOCAL"), FontLink, New Size(Padding, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Dim SellLocalActionHeight As Integer = SizeTestoAzione.Height + 4

            ' Text is measured in a 305-pixel column with word wrap, and the action link starts no
            ' higher than 88. Example: a 20-pixel caption and 60-pixel text give max(88,
            ' 18+20+60+12) = 110. With 22-pixel links, the second link starts at 110+22+5 = 137
            ' and the form is 137+22+15 = 174 high.
            Dim ActionTop As Integer = Math.Max(88, 18 + SizeTestoTitolo.Height + SizeTestoDescrizione.Height + 12)
            Dim SellLocalActionTop As Integer = ActionTop + TitleActionHeight + 5
            Dim NewHeight As Integer = SellLocalActionTop + SellLocalActionHeight + 15

            e.AlertForm.Size = New Drawing.Size(420, NewHeight)

            Dim azionePianoCloud As New HyperlinkLabelControl With {
                    .Name = "azionePianoCloud",
                    .Text = DatiAlert.TestoAzione,
                    .Cursor = Cursors.Hand
                }
            azionePianoCloud.Appearance.Font = FontLink
            azionePianoCloud.Appearance.LinkColor = Drawing.Color.RoyalBlue
            azionePianoCloud.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
            azionePianoCloud.AutoSizeMode = LabelAutoSizeMode.Horizontal
            azionePianoCloud.Location = New Drawing.Point(90, ActionTop)
            azionePianoCloud.Size = New Drawing.Size(Padding, TitleActionHeight)
            ' The purchase link is kept in Tag. RecuperaLinkAcquisto reads it back when the label
            ' is clicked.
            azionePianoCloud.Tag = DatiAlert.LinkAcquisto
            ' The click handler depends on the code stored when the alert was raised. Any other
            ' code leaves this label with no handler.
            Select Case DatiAlert.CodiceErrore
                Case "413"
                    AddHandler azionePianoCloud.Click, AddressOf AumentaSpazioDatiCloud_Click

                Case "414"
                    AddHandler azionePianoCloud.Click, AddressOf AumentaSpazioFileCloud_Click

                Case "420"
                    AddHandler azionePianoCloud.Click, AddressOf RinnovaAbbonamentoCloud_Click
            End Select
            e.AlertForm.Controls.Add(azionePianoCloud)
            azionePianoCloud.BringToFront()

            Dim FornisciVersioneLocale As New HyperlinkLabelControl With {
                    .Name = "passaAllaVersioneLocale",
                    .Text = MMain.NT.TR("SELDBLOCAL"),
                    .Cursor = Cursors.Hand
                }
            FornisciVersioneLocale.Appearance.Font = FontLink
            FornisciVersioneLocale.Appearance.LinkColor = Drawing.Color.RoyalBlue
            FornisciVersioneLocale.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
            FornisciVersioneLocale.AutoSizeMode = LabelAutoSizeMode.Horizontal
            FornisciVersioneLocale.Location = New Drawing.Point(90, SellLocalActionTop)
            FornisciVersioneLocale.Size = New Drawing.Size(Padding, SellLocalActionHeight)
            AddHandler FornisciVersioneLocale.Click, AddressOf PassaAllaVersioneLocale_Click
            e.AlertForm.Controls.Add(FornisciVersioneLocale)
            FornisciVersioneLocale.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Carries one alert's code, purchase link and action text from SpazioCloudFinito to
    ''' ALSpazioCloud_BeforeFormShow through the alert's Info.Tag.
    ''' </summary>
    Private Class CDatiAlertSpazioCloud
        Public CodiceErrore As String
        Public LinkAcquisto As String
        Public TestoAzione As String
    End Class

    ''' <summary>
    ''' Only a user close that did not come from one of the links stops later alerts. An automatic
    ''' close after the delay, or a close from ChiudiAlertDelCollegamento, keeps them coming.
    ''' </summary>
    Private Sub ALSpazioCloud_FormClosing(ByVal sender As Object, ByVal e As AlertFormClosingEventArgs) Handles ALSpazioCloud.FormClosing
        If e.CloseReason = DevExpress.XtraBars.Alerter.AlertFormCloseReason.UserClosing AndAlso Not ChiusuraAlertSpazioCloudDaAzione Then
            NonVisualizzareAlertSpazioCloud = True
        End If
    End Sub

    ''' <summary>
    ''' Each link handler runs its action first, then closes the alert form that holds the clicked
    ''' label.
    ''' </summary>
    Private Sub PassaAllaVersioneLocale_Click(sender As Object, e As EventArgs)
        PassaAllaVersioneLocale()
        ChiudiAlertDelCollegamento(TryCast(sender, Control))
    End Sub

    Private Sub AumentaSpazioDatiCloud_Click(sender As Object, e As EventArgs)
        Dim Collegamento As Control = TryCast(sender, Control)

        AumentaSpazioDatiCloud(RecuperaLinkAcquisto(Collegamento))
        ChiudiAlertDelCollegamento(Collegamento)
    End Sub

    Private Sub AumentaSpazioFileCloud_Click(sender As Object, e As EventArgs)
        Dim Collegamento As Control = TryCast(sender, Control)

        AumentaSpazioFileCloud(RecuperaLinkAcquisto(Collegamento))
        ChiudiAlertDelCollegamento(Collegamento)
    End Sub

    Private Sub RinnovaAbbonamentoCloud_Click(sender As Object, e As EventArgs)
        Dim Collegamento As Control = TryCast(sender, Control)

        RinnovaPianoCloud()
        ChiudiAlertDelCollegamento(Collegamento)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the sender is not a Control or has no Tag. Otherwise the Tag is
    ''' converted to String.
    ''' </summary>
    Private Function RecuperaLinkAcquisto(Collegamento As Control) As String
        If Collegamento Is Nothing OrElse Collegamento.Tag Is Nothing Then
            Return ""
        Else
            Return Collegamento.Tag
        End If
    End Function

    ''' <summary>
    ''' The flag is raised only for the duration of Close, so FormClosing treats this close as
    ''' coming from an action. Finally lowers the flag even when Close throws.
    ''' </summary>
    Private Sub ChiudiAlertDelCollegamento(Collegamento As Control)
        If Collegamento IsNot Nothing Then
            Dim frm As Form = Collegamento.FindForm

            If frm IsNot Nothing Then
                ChiusuraAlertSpazioCloudDaAzione = True
                Try
                    frm.Close()
                Finally
                    ChiusuraAlertSpazioCloudDaAzione = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Answering No to the confirmation cancels. On success the database is converted to local,
    ''' DBCONVLOCAL is confirmed and this form closes. On failure the message in MMain.Errore is
    ''' shown.
    ''' </summary>
    Private Sub PassaAllaVersioneLocale()
        If MMain.NT.CBOX(MMain.NT.TR(""), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Critico, "OK") = FMessaggio.TipoMessaggio.No Then
            Exit Sub
        End If

        If Not MMain.FM.TrasformaInLocale(MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        Else
            MMain.FM.VisualizzaConferma(MMain.NT.TR("DBCONVLOCAL"))
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Data space and file space both go through UpgradeCloud with the same purchase link. They
    ''' differ only in which alert raised them.
    ''' </summary>
    Private Sub AumentaSpazioDatiCloud(LinkAcquisto As String)
        UpgradeCloud(LinkAcquisto)
    End Sub

    Private Sub AumentaSpazioFileCloud(LinkAcquisto As String)
        UpgradeCloud(LinkAcquisto)
    End Sub

    Private Sub RinnovaPianoCloud()
        RinnovaAbbonamentoCloud()
    End Sub

#End Region

#Region " VOCIMENU "

    ''' <summary>
    ''' One main-menu entry. GestisciLinkNios matches these entries through Modulo. Padre and
    ''' Archivi link an entry to its parent and to child entries keyed by string.
    ''' </summary>
    Friend Class CVoceMenu
        Public Voce As AccordionControlElement = Nothing
        Public Modulo As CDati.CModulo = Nothing
        Public Parametri As New List(Of Object)
        Public StringaSQL As String = ""
        Public Etichetta As String = ""
        Public SottoEtichetta As String = ""
        Public Cestino As Integer = 0
        Public NumeroArchivio As Integer = 0
        Public VisualizzaArchivi As Boolean = False
        Public Padre As CVoceMenu = Nothing
        Public Archivi As New Dictionary(Of String, CVoceMenu)
    End Class

#End Region

#Region "POPMENU"

#End Region

#Region "PAGINA WEB PROMO"

    ''' <summary>
    ''' The caller does not wait for this Async Sub. The settings and handlers below are applied
    ''' only after initialisation finishes.
    ''' </summary>
    Private Async Sub CreaWebPromo()
        WebPromo = New WebView2
        ' CoreWebView2 is Nothing until this await completes, so every access to it must come
        ' after this line.
        Await WebPromo.EnsureCoreWebView2Async(Nothing)

        ' Web messages must be enabled for the WebMessageReceived handler added below to receive
        ' anything.
        WebPromo.CoreWebView2.Settings.IsWebMessageEnabled = True
        WebPromo.AllowExternalDrop = True
        WebPromo.Dock = DockStyle.Fill
        WebPromo.Location = New Point(0, 0)
        WebPromo.Margin = New Padding(0)
        WebPromo.CoreWebView2.Settings.IsStatusBarEnabled = False
        WebPromo.CoreWebView2.Settings.IsZoomControlEnabled = False

        AddHandler WebPromo.CoreWebView2.ContextMenuRequested, AddressOf WebPromo_ContextMenuRequested
        AddHandler WebPromo.CoreWebView2.NavigationStarting, AddressOf WebPromo_NavigationStarting
        AddHandler WebPromo.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
        AddHandler WebPromo.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
        AddHandler WebPromo.CoreWebView2.WebMessageReceived, AddressOf Core_WebMessageReceived
    End Sub

#End Region

#Region "opzioni"

#End Region

End Class
