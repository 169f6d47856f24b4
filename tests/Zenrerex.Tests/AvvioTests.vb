Imports System.IO

''' <summary>The start on a second machine: the wizard's logins to an existing account, then the database the start opens; a sign-up.</summary>
Public Class AvvioTests
    Implements IClassFixture(Of ServerAvviato)

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, and the "N" Guid makes the name
    ''' unique, so every test gets its own empty folders for its machines.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-avvio-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Servizio As ServerAvviato
    ''' <summary>
    ''' This is shared by the helpers and the tests; its MessaggioErrore becomes the failure text of
    ''' the asserts.
    ''' </summary>
    Private ReadOnly Errore As New CPocketSell.CErrore
    Private Const Password As String = "Strong-Pass-123"

    ''' <summary>
    ''' MMain is shared by every test, so each one starts with a new error holder and with no main
    ''' window left from an earlier test.
    ''' </summary>
    Public Sub New(S As ServerAvviato)
        Servizio = S
        MMain.Errore = New CPocketSell.CErrore
        MMain.FM = Nothing
    End Sub

    ''' <summary>Program A (its own folder): a new account; with a label, a new cloud database of it on the server.</summary>
    Private Function AccountCloud(Email As String, Optional Etichetta As String = "") As CPocketSell.CSettaggi
        ' This is called only for its side effect of a fresh program in folder A; the wizard it
        ' returns is not used.
        Macchina("A")
        ' The check is off only for the account creation and is set back to True right after, so
        ' the rest of the test runs with it on.
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell(Email, Password, "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        Assert.True(Account IsNot Nothing, Errore.MessaggioErrore)
        ' With the default empty label no cloud database is made, so Sistemi is left as the
        ' account creation returned it.
        If Etichetta <> "" Then Account.Sistemi.Add(New CSincro().CreaNuovoCloudZero(Account, "BASICEN", Etichetta, Errore))
        Return Account
    End Function

    ''' <summary>A fresh program in the folder Nome, with no stored account, and its wizard as Sub Main opens it.</summary>
    Private Function Macchina(Nome As String) As FStart
        ' A new CPocketSell each time drops any account an earlier machine stored; settings meant
        ' for the test must be made after this call.
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        Programma(Path.Combine(Cartella, Nome))
        Dim F As New FStart
        F.Storia = FStart.TipoStoria.NuovaInstallazione
        Return F
    End Function

    <Fact>
    Public Sub LoginConPassword_SuUnaNuovaInstallazione_SiApreIlDatabaseCloudScaricato()
        Dim Email As String = "second@mail.example"
        Dim Account As CPocketSell.CSettaggi = AccountCloud(Email)
        Dim A As CSistema = SistemaConClienti(Account, Password, Errore)
        Assert.True(New CSincro().TrasformaInCloudZero(Account, A, Errore), Errore.MessaggioErrore)
        ' The customer is saved after the database becomes cloud and before the sync, so the
        ' "Rossi" row that machine B reads can only have come through the server.
        SalvaCliente(A, Nothing, "Rossi", Errore)
        Assert.True(New CSincro().Sincronizza(Account, A, Errore), Errore.MessaggioErrore)
        A.CN.Close()

        ' This is a different folder on the same server fixture, so B starts with no local copy of
        ' A's database.
        Dim F As FStart = Macchina("B")
        F.Show()
        ' The test opens the login page directly instead of stepping through the earlier wizard
        ' pages.
        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage7
        F.CTestone2.TestoInserito = Email
        F.CTestone3.TestoInserito = Password
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        ' A hidden wizard means the login went through and the start went on.
        Assert.False(F.Visible)
        ' The start then opens the account's database: with no local copy yet, it is made and downloaded.
        Dim B As CSistema = MMain.SistemaDefault()
        Assert.True(B IsNot Nothing, MMain.Errore.MessaggioErrore)
        Assert.Equal(A.NomeSistema, B.NomeSistema)
        Assert.Equal("Rossi", B.Tabella("SELECT nome FROM clienti").Rows(0)("nome"))
        Assert.True(B.ApriSistema("", "", Errore, True, False), Errore.MessaggioErrore)
        Assert.Equal(Email, B.NomeUtente)
        B.CN.Close()
    End Sub

    <Fact>
    Public Sub LoginConCodiceMonouso_LAccountDiventaQuelloCheLAvvioApre()
        Dim Email As String = "otpstart@mail.example"
        ' The label "Stock" names the cloud database that the final assert expects as DBDefault.
        AccountCloud(Email, "Stock")
        Dim F As FStart = Macchina("C")
        F.Show()
        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage7
        F.CTestone2.TestoInserito = Email
        ' Both handlers are registered before the link is clicked: the message is answered with
        ' its second button, then the activation form gets the code the server fixture last sent
        ' to this address.
        QuandoSiApre(Of FMessaggio)(Sub(M) M.Button2.PerformClick())
        QuandoSiApre(Of FAttivazione)(Sub(C)
                                          C.CTestone11.TestoInserito = Servizio.UltimoCodice(Email)
                                          Utente.Clicca(C.TileNavPane1, C.NavIndietro)
                                      End Sub)
        ' OnClick is protected, so it is called through reflection to click the label without a
        ' real mouse.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.HyperlinkLabelControl4, {EventArgs.Empty})
        Assert.False(F.Visible)
        Assert.Equal(Email, MMain.NT.AccountDefault)
        Assert.Equal("Stock", MMain.NT.DBDefault)
    End Sub

    <Fact>
    Public Sub PasswordTemporanea_LOspiteInvitatoSceglieLaSuaPassword()
        Dim Account As CPocketSell.CSettaggi = AccountCloud("owner@mail.example", "Shared")
        Dim Invito As Dictionary(Of String, Object) = New CSincro().AggiungiAccountOspite(Account, Account.Sistemi.Single, "guest@mail.example", 0, New Dictionary(Of String, Object), Errore)
        Assert.True(Invito IsNot Nothing, Errore.MessaggioErrore)
        ' The temporary password is the last word of the last message the server sent the guest,
        ' split on spaces.
        Dim Temporanea As String = Servizio.UltimoCodice("guest@mail.example").Split(" "c).Last

        Dim F As FStart = Macchina("D")
        F.Show()
        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage5
        F.CTestone12.TestoInserito = "guest@mail.example"
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        ' For an address the server knows, Avanti leads to the password page.
        Assert.Same(F.XtraTabPage6, F.XtraTabControl1.SelectedTabPage)
        F.CTestone1.TestoInserito = Temporanea
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        ' Still temporary: the guest sets its own password on the sign-up page, then is logged in.
        Assert.Same(F.XtraTabPage9, F.XtraTabControl1.SelectedTabPage)
        F.CTestone4.TestoInserito = "Nuova#Password1"
        F.CheckEdit1.Checked = True
        F.CheckEdit2.Checked = True
        F.CheckEdit4.Checked = True
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.False(F.Visible)
        Assert.Equal("guest@mail.example", MMain.NT.AccountDefault)
        Assert.Equal("Shared", MMain.NT.AccountMCP("guest@mail.example").Sistemi.Single.Etichetta)
        ' LoginServer returns Nothing for the old temporary password, so the guest's new password
        ' has replaced it.
        Assert.Null(New CSincro().LoginServer("guest@mail.example", Temporanea, Errore))
    End Sub

    <Fact>
    Public Sub Iscrizione_IndietroDallaPaginaDelCodice_IlPrefissoResta()
        Dim F As FStart = Macchina("E")
        ' This is set after Macchina, which replaces MMain.NT, and before Show, so the form opens
        ' with the Italian locality.
        MMain.NT.Localita = "it"
        F.Show()
        F.XtraTabControl1.SelectedTabPage = F.XtraTabPage5
        F.CTestone12.TestoInserito = "phone@mail.example"
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        F.CTestone4.TestoInserito = "Nuova#Password1"
        ' The number is typed without its prefix; the server must store it as "+39" & "3331234567"
        ' = "+393331234567".
        F.CTestone6.TestoInserito = "3331234567"
        F.CheckEdit1.Checked = True
        F.CheckEdit2.Checked = True
        F.CheckEdit4.Checked = True
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        ' After the sign-up, the wizard waits on the code page.
        Assert.Same(F.XtraTabPage20, F.XtraTabControl1.SelectedTabPage)
        Utente.Clicca(F.TileNavPane1, F.NavIndietro)
        Assert.Equal("IT +39", F.TextEdit1.Text)
        ' Sent again, the sign-up keeps the telephone with its prefix.
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        ' This reads the server fixture's own user file, keyed by email, to see the telephone that
        ' the second sign-up sent.
        Assert.Equal("+393331234567", Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(Servizio.Cartella, "utenti.json")))("phone@mail.example")("telephone").ToString)
        F.Close()
    End Sub

End Class
