' Sets up the main form's startup state and runs a periodic tick that polls a server, triggers
' automatic cloud sync and refreshes account data. The constructor covers the window with a
' loading label while the real layout stays hidden, styles the navigation panes, sets tooltips and
' prepares the sync icon timer. ScattoOrologio moves itself onto the UI thread, then uses the
' counters ContaSinc and ContaOrologio to space sync and login polling across ticks. The reply to
' the one-shot message request arrives in RicevutoMessaggio, which shows it as an alert.
' AggiornaTitoloForm builds the window title and status captions from edition flags, account and
' last sync time.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraTab
Imports System.Net
Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json
Imports System.Threading
Imports DevExpress.XtraPivotGrid.PivotGridSerializationOptions
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports Microsoft.Web.WebView2.WinForms

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ' --------------------------------------------------------------------------------
    ' Generici
    ' --------------------------------------------------------------------------------
    Private WithEvents ALSpazioCloud As DevExpress.XtraBars.Alerter.AlertControl
    Private NonVisualizzareAlertSpazioCloud As Boolean = False
    Private ChiusuraAlertSpazioCloudDaAzione As Boolean = False
    Private AltezzaChiamami As Int32 = 30

    Public ElencoImmagini As New ImageCollection
    Public ElencoIcone As New ImageCollection
    Public BottoniMenuPop As New List(Of BarItem)
    Public LinkStore As String = ""

    Public Sub DeselezionaVoce()
        Me.AccordionControl1.SelectedElement = Nothing
    End Sub

    ''' <summary>
    ''' Returns True if any one of three independent conditions holds: the welcome page is enabled
    ''' with a title, any web view source is set, or all three table/field/record values are set.
    ''' Because VB treats a Nothing string as equal to "", unset values count as empty.
    ''' </summary>
    Public Function IsBenvenutoCompilato() As Boolean
        Dim i As Boolean = False

        If NT.Sistema.VediBenvenuto = True And NT.Sistema.TitoloBenvenuto <> "" Then
            i = True
        End If

        If NT.Sistema.welcomewebview_linkweb <> "" Or NT.Sistema.welcomewebview_html <> "" Or NT.Sistema.welcomewebview_gguidscript <> "" Then
            i = True
        End If


        If NT.Sistema.welcomewebview_tabellahtml <> "" And NT.Sistema.welcomewebview_campohtml <> "" And NT.Sistema.welcomewebview_gguidrecord <> "" Then
            i = True
        End If

        Return i

    End Function

    ' --------------------------------------------------------------------------------
    ' MCP
    ' --------------------------------------------------------------------------------
    Private WithEvents w As New WebClient

    ''' <summary>
    ''' Decodes the UTF-8 JSON reply and reads its "message" object, whose "type" picks a popup
    ''' (star icon, tag 0) or a web view message (message icon, tag 1). The link travels in the
    ''' alert's tag array. Any failure, such as a failed download making e.Result throw or a missing
    ''' key, is silently ignored.
    ''' </summary>
    Private Sub RicevutoMessaggio(sender As Object, e As DownloadDataCompletedEventArgs)
        Try
            Dim json As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Encoding.UTF8.GetString(e.Result))

            ' A JSON null under "message" ends the handler without showing an alert.
            If IsNothing(json("message")) Then Exit Sub

            Dim jrisp As Newtonsoft.Json.Linq.JObject = json("message")

            If jrisp("type").ToString = "popup" Then
                ' Button 0 is hidden only around this Show call and made visible again right
                ' after, so later alerts from AL still get it.
                Me.AL.Buttons(0).Visible = False
                Me.AL.Show(FM, NT.TR("INFO"), jrisp("message").ToString, "", My.Resources.star64, {"MESSAGGIO", 0, jrisp("link").ToString})
                Me.AL.Buttons(0).Visible = True
            End If

            If jrisp("type").ToString = "webview" Then
                Me.AL.Buttons(0).Visible = False
                Me.AL.Show(FM, NT.TR("MESSAGE"), jrisp("message").ToString, "", My.Resources.message64, {"MESSAGGIO", 1, jrisp("link").ToString})
                Me.AL.Buttons(0).Visible = True
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts at 10 so the very first tick already polls the login endpoint.
    ''' </summary>
    Private ContaOrologio As Int32 = 10
    Private ContaSinc As Integer = 1

    ''' <summary>
    ''' The Object parameter fits a threading timer callback. Off the UI thread the method calls
    ''' itself again through Invoke and waits for it, so the real work always runs on the form's
    ''' thread.
    ''' </summary>
    Public Sub ScattoOrologio(ByVal state As Object)
        Try
            If Me.InvokeRequired Then
                Dim x As New CallBackScattaOrologio(AddressOf ScattoOrologio)
                Me.Invoke(x, New Object() {state})
            Else

                ' guardo se devo mostrare un messaggio
                If CercoMessaggio = True Then
                    ' A new local WebClient is used, so this one-shot request has its own
                    ' completion handler.
                    Dim w As New WebClient()
                    AddHandler w.DownloadDataCompleted, AddressOf RicevutoMessaggio
                    w.DownloadDataAsync(New Uri(My.Settings.IndirizzoServer & "_master/?action=client_message&ida=" & NT.IDAnonimo & "&seed=" & NT.Sistema.Seme & "&system=" & LCase(SiglaProgramma)))
                    CercoMessaggio = False
                End If

                ' Sincronizzazione automatica
                If NT.Sistema.SincronizzazioneAutomatica > 0 And ContaSinc >= NT.Sistema.SincronizzazioneAutomatica And NT.Sistema.Cloud = True Then
                    ' With SincronizzazioneAutomatica = 3, ContaSinc goes 1, 2, 3, syncs on the
                    ' third tick and resets to 1, giving one sync every three ticks. A value of 0
                    ' or a non-cloud system only keeps the counter climbing, so sync fires on the
                    ' first tick after it is enabled.
                    DB.DASINCRONIZZARE = True
                    SincronizzaSilenzioso()
                    ContaSinc = 1
                Else
                    ContaSinc = ContaSinc + 1
                End If

                ' Trace: 10 polls and resets to 0, and the next ticks count 1 through 10, so
                ' polling happens on every 11th tick.
                If ContaOrologio >= 10 Then
                    ' leggo aggiornamenti dal server
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount <> "" Then
                        ' A new client is assigned to the WithEvents field on each poll. Without
                        ' an account token no login request is made, but the counter still resets.
                        w = New WebClient()
                        w.DownloadDataAsync(New Uri(My.Settings.IndirizzoServer & "_master/?action=user_login&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&system=" & LCase(SiglaProgramma)))
                    End If
                    ContaOrologio = 0
                Else
                    ContaOrologio = ContaOrologio + 1
                End If
            End If
        Catch ex As Exception
            ' Any failure in the tick is reported to the user under code E257.
            Errore.CodiceErrore = "E257"
            Errore.MessaggioErrore = ex.Message
            VisualizzaErrore(Errore.MessaggioErrore)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot flag: once set, the next tick sends a single message request and clears it.
    ''' </summary>
    Private CercoMessaggio As Boolean = False

    Public Moduli As New List(Of CDati.CModulo)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.Icon = My.Resources.AppIcon

        Me.ContenitoreTAB.ShowTabHeader = DefaultBoolean.False
        Me.TableLayoutPanel1.Dock = DockStyle.Fill

        ' The label is added after InitializeComponent and brought to front with Fill docking, so
        ' it covers the whole form while TableLayoutPanel1 is hidden.
        EtichettaPartenza = New Label
        EtichettaPartenza.TextAlign = ContentAlignment.MiddleCenter
        EtichettaPartenza.Font = New Drawing.Font("Calibri", 24)
        Me.Controls.Add(EtichettaPartenza)
        EtichettaPartenza.BringToFront()
        EtichettaPartenza.Dock = DockStyle.Fill
        EtichettaPartenza.Text = NT.TRI("LOADPROGRAM")
        EtichettaPartenza.ForeColor = Drawing.Color.White
        EtichettaPartenza.BackColor = Drawing.Color.SteelBlue

        Me.TableLayoutPanel1.Visible = False

        Me.EtichettaPartenza.Visible = True


        ' The same dark colour (30, 39, 48) is applied to the side navigation panes and their
        ' layout panels.
        Me.TileNavPane3.Appearance.BackColor = Color.FromArgb(255, 30, 39, 48)
        Me.TileNavPane4.Appearance.BackColor = Color.FromArgb(255, 30, 39, 48)
        TableLayoutPanel2.BackColor = Color.FromArgb(255, 30, 39, 48)
        TableLayoutPanel3.BackColor = Color.FromArgb(255, 30, 39, 48)
        TableLayoutPanel4.BackColor = Color.FromArgb(255, 30, 39, 48)


        Me.TileNavPane1.Appearance.BackColor = NT.ColoreSfondoMenu
        Me.AccordionControl1.Appearance.AccordionControl.BackColor = NT.ColoreSfondoMenu


        ' pannello notifiche laterale
        Me.SplitContainer1.Panel2Collapsed = True
        ' Collapsing Panel2 and zeroing row 1 together keep the notification side panel hidden at
        ' start.
        Me.TableLayoutPanel4.RowStyles(1).Height = 0


        Me.NavButton2.Caption = NT.TR("READY")

        CreaSuperTip(Me.NavButton12, NT.TR("OPTIONS"))
        CreaSuperTip(Me.NavButton13, NT.TR("REPORTS"))

        ' Capitalises only the first letter of the program name, e.g. "ACME" gives "My Acme".
        CreaSuperTip(Me.NavButton14, "My " & UCase(Mid(NomeProgramma, 1, 1)) & LCase(Mid(NomeProgramma, 2)))

        CreaSuperTip(Me.NavButton15, NT.TR("ADDCOMPONENTS"))
        CreaSuperTip(Me.NavButton4, NT.TR("NOTIFY"))
        CreaSuperTip(Me.NavButton10, NT.TR("HELP"))
        CreaSuperTip(Me.NavButton3, NT.TR("SYNC"))
        CreaSuperTip(Me.NavButton7, NT.TR("ADD"))
        CreaSuperTip(Me.NavButton6, NT.TR("ACTIONS"))
        CreaSuperTip(Me.NavButton9, NT.TR("TOOLS"))

        Messaggio.Messaggio = ""

        ' A 50 ms timer drives AnimazioneIconaSinc. It is only created here, not started. A
        ' Timers.Timer raises Elapsed on a thread-pool thread.
        tricona = New Timers.Timer
        tricona.Interval = 50
        AddHandler tricona.Elapsed, AddressOf AnimazioneIconaSinc


        Me.NavButton19.Glyph = My.Resources.robot32
        Me.NavButton19.Caption = ""
        Me.NavButton19.Visible = False

    End Sub

    ''' <summary>
    ''' Later checks override earlier ones, so Cloud beats PRO, which beats STANDARD and then FREE.
    ''' Example: PRO and Cloud both true, SuperU true and SuperW false give "[CLOUD][SU.VENDOR]".
    ''' </summary>
    Public Sub AggiornaTitoloForm()

        If Me.InvokeRequired Then
            Dim d As New CallBackTitoloForm(AddressOf AggiornaTitoloForm)
            Me.Invoke(d)
        Else
            Dim v As String = "[FREE]"

            If NT.Sistema.VersioneStandard = True Then
                v = "[STANDARD]"
            End If

            If NT.Sistema.VersionePRO = True Then
                v = "[PRO]"
            End If

            If NT.Sistema.Cloud = True Then
                v = "[CLOUD]"
            End If

            If NT.SuperU = True And NT.SuperW = True Then
                v = v & "[SU]"
            End If

            If NT.SuperU = True And NT.SuperW = False Then
                v = v & "[SU.VENDOR]"
            End If

            Dim statoDb As String = ""

            If NT.Sistema.Cloud = True Then
                ' A TID of 0 means the system has never synced. Any other value is converted to a
                ' date and shown in local time.
                If NT.Sistema.TID = 0 Then
                    statoDb = " - " & NT.TR("NEVERSYNC")
                Else
                    statoDb = " - " & NT.TR("LASTSYNC") & CType(NT.NumToTid(NT.Sistema.TID, False).ToLocalTime, String)
                End If
            End If

            ' When an account name exists, it is put before the edition tag with "  -  "
            ' separators.
            If NT.AccountMCP(NT.AccountAttuale).NomeAccount <> "" Then
                v = "  -  " & NT.AccountMCP(NT.AccountAttuale).NomeAccount & "  -  " & v
            End If

            Me.Text = NomeProgramma & "   " & v & statoDb & "   (" & Application.ProductVersion & ")"

            Dim t As String = NT.TR("TIMEASSIST") & ": " & NT.AccountMCP(NT.AccountAttuale).MinutiAssistenza.ToString & " " & NT.TR("MINUASS")

            Me.NavButton11.Caption = NT.Sistema.NomeSistema & "  -  " & NT.TR("SEED") & ": " & NT.Sistema.Seme & "    " & NT.TR("USER") & ": " & NT.Sistema.NomeUtente
            Me.NavButton17.Caption = t

        End If
    End Sub

    ''' <summary>
    ''' Reuses the loading label as an error banner by turning it red, so it only matters while that
    ''' label is still shown.
    ''' </summary>
    Private Sub VisualizzaErroreIniziale(ByVal messaggio As String)
        EtichettaPartenza.BackColor = System.Drawing.Color.IndianRed
        EtichettaPartenza.Text = messaggio
    End Sub

    Public VociMenu As New List(Of CVoceMenu)

    Private GiraIcona As Boolean = False
    Private ContaIcona As Integer = 1

End Class
