Imports System.IO

''' <summary>Starts the replacement server once, on the address My.Settings.IndirizzoServer names, with an empty data folder.</summary>
Public Class ServerAvviato
    ''' <summary>
    ''' A new folder under the temp path for each fixture instance; the server gets it as its data
    ''' folder, and UltimoCodice reads the mail log from it.
    ''' </summary>
    Public ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-server-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Cartella)
        ' The port comes from the same settings address the client calls, so both sides agree; a
        ' URI without an explicit port gives its scheme's default port.
        Dim Porta As String = New Uri(Global.Zenrerex.My.MySettings.Default.IndirizzoServer).Port.ToString
        Dim T As New Threading.Thread(Sub() Server.Programma.Main({"--port", Porta, "--data", Cartella}))
        ' A background thread does not keep the test process alive once the tests finish.
        T.IsBackground = True
        T.Start()
        ' The only wait for the server is this fixed half-second pause before the first test runs.
        Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>The code of the last mail the server "sent" to this address.</summary>
    Public Function UltimoCodice(Indirizzo As String) As String
        ' Each log line is tab-separated, with the recipient in field 1 and the code in field 3; a
        ' line with fewer than two fields would throw here.
        Dim Righe = File.ReadAllLines(Path.Combine(Cartella, "posta.txt")).Where(Function(R) R.Split(vbTab)(1) = Indirizzo)
        ' Last picks the newest mail to that address, so a code sent again replaces the earlier
        ' one; if no mail went to that address, this throws.
        Return Righe.Last.Split(vbTab)(3)
    End Function
End Class

''' <summary>The account jobs of the start wizard, through CSincro as FStart calls it, against the replacement server.</summary>
Public Class ServerTests
    Implements IClassFixture(Of ServerAvviato)

    ''' <summary>
    ''' One fixture serves the whole class, so every test shares one server and its accounts; each
    ''' test therefore signs up a different address.
    ''' </summary>
    Private ReadOnly Servizio As ServerAvviato
    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>
    ''' xUnit builds a new instance for each test, so MMain.NT starts empty each time while the
    ''' server keeps its state.
    ''' </summary>
    Public Sub New(S As ServerAvviato)
        Servizio = S
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.FM = Nothing
    End Sub

    ''' <summary>
    ''' Consents with commercial mailings turned off, passed to every account creation.
    ''' </summary>
    Private Shared Function Privacy() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"invio_commerciali", False}}
    End Function

    <Fact>
    Public Sub Registrazione_ConCodiceMail_PoiLogin()
        Dim Sincro As New CSincro
        Dim Email As String = "new@mail.example"
        Assert.False(CBool(Sincro.UserLoginState(Email, Errore)("signup")))
        ' With the mail check on, creation stops short and returns Nothing; the confirm code goes
        ' to the server's mail log.
        Assert.Null(Sincro.CreaAccountPocketSell(Email, "Strong-Pass-123", "+39 055 1234", Privacy(), Errore))
        Assert.Equal("user_requires_confirm_code", Errore.CodiceErrore)

        Assert.Null(Sincro.ControlloCodiceMail(Email, "Strong-Pass-123", "000000x", Errore))
        Assert.Equal("user_invalid_confirm_code", Errore.CodiceErrore)

        ' The account is stored in memory before the local account file (Access, not here) is written.
        Sincro.ControlloCodiceMail(Email, "Strong-Pass-123", Servizio.UltimoCodice(Email), Errore)
        Assert.NotEqual("", MMain.NT.AccountMCP(Email).TokenAccount)
        Assert.Equal(Email, MMain.NT.AccountDefault)
        Assert.True(CBool(Sincro.UserLoginState(Email, Errore)("signup")))

        ' A wrong password returns Nothing and sets not_logged, not an exception.
        Assert.Null(Sincro.LoginServer(Email, "wrong-password", Errore))
        Assert.Equal("not_logged", Errore.CodiceErrore)
        Assert.Equal(Email, Sincro.LoginServer(Email, "Strong-Pass-123", Errore).NomeAccount)
    End Sub

    <Fact>
    Public Sub AccessoConCodiceMonouso()
        Dim Sincro As New CSincro
        Dim Email As String = "otp@mail.example"
        ' Turning the check off lets the account be created without the code step; Finally turns
        ' it back on even if creation throws.
        MMain.ControllaMail = False
        Try
            Sincro.CreaAccountPocketSell(Email, "Strong-Pass-456", "", Privacy(), Errore)
        Finally
            MMain.ControllaMail = True
        End Try
        ' This mail carries the one-time code that UltimoCodice reads further down.
        Assert.True(Sincro.InviaCodiceOTP(Email, Errore))
        Assert.Null(Sincro.ControllaCodiceOTP(Email, "000000x", Errore))
        Assert.Equal("OTPNOTVALID - Access code not valid or expired.", Errore.MessaggioErrore)
        Dim Account As CPocketSell.CSettaggi = Sincro.ControllaCodiceOTP(Email, Servizio.UltimoCodice(Email), Errore)
        Assert.Equal(Email, Account.NomeAccount)
        Assert.NotEqual("", Account.TokenAccount)
    End Sub

    <Fact>
    Public Sub PaginaMail_SceglieLaPaginaSecondoLAccount()
        MMain.ControllaMail = False
        Try
            Call New CSincro().CreaAccountPocketSell("known@mail.example", "Strong-Pass-789", "", Privacy(), Errore)
        Finally
            MMain.ControllaMail = True
        End Try
        MMain.Errore = New CPocketSell.CErrore
        Dim F As New FStart
        F.Storia = FStart.TipoStoria.NuovaInstallazione
        F.Show()
        Application.DoEvents()
        ' The test starts on the mail page; an unknown address leads to page 9 and a known one to
        ' page 7, each with the address copied into that page's field.
        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage5
        F.CTestone12.TestoInserito = "unknown@mail.example"
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Same(F.XtraTabPage9, F.XtraTabControl1.SelectedTabPage)
        Assert.Equal("unknown@mail.example", F.CTestone5.TestoInserito)

        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage5
        F.CTestone12.TestoInserito = "known@mail.example"
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Same(F.XtraTabPage7, F.XtraTabControl1.SelectedTabPage)
        Assert.Equal("known@mail.example", F.CTestone2.TestoInserito)
        F.Close()
    End Sub

    <Fact>
    Public Sub RichiestaAI_LaRispostaVieneDalPromptEDallaDescrizioneDelDataBase()
        Dim Sincro As New CSincro
        Dim Email As String = "ai@mail.example"
        MMain.ControllaMail = False
        Try
            Sincro.CreaAccountPocketSell(Email, "Strong-Pass-789", "", Privacy(), Errore)
        Finally
            MMain.ControllaMail = True
        End Try
        ' The logged-in account is registered under its address and made current before the
        ' request is sent.
        MMain.NT.AccountMCP(Email) = Sincro.LoginServer(Email, "Strong-Pass-789", Errore)
        MMain.NT.AccountAttuale = Email
        MMain.NT.Sistema = New CSistema With {.NomeSistema = "shop", .ModelloAI = "base"}
        MMain.Errore = New CPocketSell.CErrore
        Dim AI As IAIZenrerex = New COpenAIZenrerex
        ' By the expected answer, the reply names the description's words that also appear in the
        ' prompt: customers and email, not name or phone.
        Dim Risposta = AI.sendrequest("chat", "Which customers have an email?", "customers(name, email, phone)")
        Assert.Equal("OK", CStr(Risposta("result")))
        Assert.Equal("The request concerns: customers, email.", CStr(Risposta("answer")))
        Assert.NotNull(Risposta("seconds"))

        ' A token the server rejects gives the result KO, not an exception.
        MMain.NT.AccountMCP(Email).TokenAccount = "expired"
        Assert.Equal("KO", CStr(AI.sendrequest("chat", "Which customers?", "customers(name)")("result")))
    End Sub

End Class
