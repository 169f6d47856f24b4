' Asks the user for the access code mailed to Username, checks it through Sincro and keeps the
' resulting account in Account before closing. Sincro and Username must be set before the form
' loads, because loading, resending and confirming all use them. Timer2 runs a 120-second
' countdown that keeps the resend link disabled until it ends. Timer1 clears the coloured status
' banner 3 seconds after each message. Account stays Nothing if the form is closed without a valid
' code.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation

Friend Class FAttivazione
  Private Timer1 As New Timer
  Private Timer2 As New Timer
  ''' <summary>
  ''' Seconds left before the resend link is re-enabled; Timer2 lowers it once per second.
  ''' </summary>
  Dim contasecondimail As Integer = 120
  Public Account As CPocketSell.CSettaggi = Nothing
  Public Sincro As CSincro
  Public Username As String = ""
  Sub New()

    ' Chiamata richiesta dalla finestra di progettazione.
    InitializeComponent()

    ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    Timer1.Stop()
    Timer1.Interval = 3000
    AddHandler Timer1.Tick, AddressOf Timer1_Tick

    Timer2.Stop()
    Timer2.Interval = 1000
    AddHandler Timer2.Tick, AddressOf Timer2_Tick
    contasecondimail = 120
    Text = MMain.NT.TR("ACCESSCODE")
    CTestone11.PlaceHolder = MMain.NT.TR("ACCESSCODE")
    HyperlinkLabelControl3.Text = MMain.NT.TR("RESENDNEWACCESCODE")

  End Sub

  Private Sub FAttivazione_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Label1.Text = MMain.NT.TR("INSERTCODEVIAMAIL") + ControlChars.CrLf + " (" + Username + ")"
    Timer2.Enabled = True
  End Sub
  Private Sub FAttivazione_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    Timer1.Stop()
    Timer2.Stop()
  End Sub

  Private Sub NavChiudi_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavChiudi.ElementClick
    Me.Close()
  End Sub

  Private Sub NavIndietro_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavIndietro.ElementClick
    Conferma()
  End Sub

  Private Sub Timer2_Tick(obj As Object, e As EventArgs)
    contasecondimail -= 1
    ' Splits the remaining seconds into minutes and seconds, e.g. 119 gives M≈1.9833, C=1, S≈59.0,
    ' shown as "-01:59".
    Dim M As Single = contasecondimail * 0.0166667
    Dim C As Integer = CInt(Fix(M))
    Dim S As Single = (M - C) * 60.0!
    LabelControl21.Text = "-" + Format(C, "00") + ":" + Format(S, "00")
    If contasecondimail <= 0 Then
      HyperlinkLabelControl3.Enabled = True
      LabelControl21.Text = "00:00"
      Timer2.Enabled = False
    End If
  End Sub

  Private Sub Timer1_Tick(obj As Object, e As EventArgs)
    NavTesto.Caption = ""
    TileNavPane1.Appearance.BackColor = Color.FromArgb(255, 70, 73, 88)
    Timer1.Stop()
  End Sub

  Private Sub VisualizzaErrore(messaggio As String)
    ' Stopping and restarting makes the banner last a full 3 seconds from the latest message, not
    ' the earlier one.
    If Timer1.Enabled Then Timer1.Stop()
    NavTesto.Caption = messaggio
    TileNavPane1.BeginUpdate()
    TileNavPane1.Appearance.BackColor = Color.IndianRed
    TileNavPane1.EndUpdate()
    TileNavPane1.Refresh()
    Timer1.Start()
  End Sub

  Public Sub VisualizzaConferma(Messaggio As String)
    If Timer1.Enabled Then Timer1.Stop()
    NavTesto.Caption = Messaggio
    TileNavPane1.Appearance.BackColor = Color.ForestGreen
    Timer1.Start()
  End Sub

  Private Sub HyperlinkLabelControl3_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl3.Click
    ' The link is disabled and the countdown restarts whether or not the resend succeeded.
    If Sincro.InviaCodiceOTP(Username, MMain.Errore) Then
      VisualizzaConferma(MMain.NT.TR("CONFIRMRESENDCODE"))
    Else
      VisualizzaErrore(MMain.Errore.MessaggioErrore)
    End If
    HyperlinkLabelControl3.Enabled = False
    contasecondimail = 120
    LabelControl21.Text = "-02:00"
    Timer2.Enabled = True
  End Sub

  Private Sub Conferma()
    If CTestone11.TestoInserito = "" Then
      VisualizzaErrore(MMain.NT.TR("INSERTCODEVIAMAIL"))
      Exit Sub
    End If
    ' A Nothing result means the code was rejected and the form stays open.
    Account = Sincro.ControllaCodiceOTP(Username, CTestone11.TestoInserito, MMain.Errore)
    If IsNothing(Account) Then
      VisualizzaErrore(MMain.Errore.MessaggioErrore)
      Exit Sub
    End If
    Me.Close()
  End Sub

  Private Sub CTestone11_PremutoInvio() Handles CTestone11.PremutoInvio
    Conferma()
  End Sub
End Class
