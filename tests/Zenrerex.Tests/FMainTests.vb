Imports System.IO

''' <summary>The main window's wait switch, under every name the code calls it by; the databases it makes.</summary>
Public Class FMainTests
    Implements IClassFixture(Of ServerAvviato)

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-fmain-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Servizio As ServerAvviato

    Public Sub New(S As ServerAvviato)
        Servizio = S
    End Sub

    ''' <summary>A local system of the account anna@mail.example, open in a shown main window.</summary>
    Private Function FinestraConSistema() As CSistema
        Dim Errore As New CPocketSell.CErrore
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.LUA = New CLUA
        MMain.CE = New CEspressioni
        Programma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "anna@mail.example", .PasswordAccount = "Strong-Pass-123"}
        MMain.NT.AccountMCP = New Dictionary(Of String, CPocketSell.CSettaggi) From {{Account.NomeAccount, Account}}
        MMain.NT.AccountAttuale = Account.NomeAccount
        Dim S As CSistema = SistemaConClienti(Account, "Strong-Pass-123", Errore)
        Account.Sistemi.Add(S)
        MMain.FM = New FMain
        MMain.FM.Show()
        Return S
    End Function

    Private Shared Sub Premi(Comando As String)
        MMain.FM.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {Comando}}))
    End Sub

    ''' <summary>FM-14: Help, "Ask for assistance" sends the server a support request with the user and the program's data.</summary>
    <Fact>
    Public Sub RichiediAssistenza_LaRichiestaArrivaAlServer()
        FinestraConSistema()
        Premi("RICHIEDIASSISTENZA")
        MMain.FM.Close()
        MMain.FM = Nothing
        Dim Richiesta As String = File.ReadAllText(Path.Combine(Servizio.Cartella, "assistenza.json"))
        Assert.Contains("""email"": ""anna@mail.example""", Richiesta)
        Assert.Contains(""": ""Versione""", Richiesta)
    End Sub

    <Fact>
    Public Sub VisualizzaAttesa_MostraEChiudeLaFinestraDiAttesa()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.FM = New FMain
        MMain.FM("Sync", "In progress") = True
        Assert.True(MMain.FM.SplashScreenManager1.IsSplashFormVisible)
        MMain.FM.AggiornaValore("", False)
        Assert.False(MMain.FM.SplashScreenManager1.IsSplashFormVisible)
        MMain.FM.MessaggioSotto("Sync", "In progress") = True
        Assert.True(MMain.FM.SplashScreenManager1.IsSplashFormVisible)
        MMain.FM("", "") = False
        Assert.False(MMain.FM.SplashScreenManager1.IsSplashFormVisible)
        MMain.FM.Dispose()
        MMain.FM = Nothing
    End Sub

    ''' <summary>FM-13: a new cloud database made from the main window joins the account and its stored list; the user may leave it closed.</summary>
    <Fact>
    Public Sub GeneraCloudZero_IlNuovoDatabaseEntraNellAccount()
        Dim Errore As New CPocketSell.CErrore
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.LUA = New CLUA
        MMain.CE = New CEspressioni
        Programma(Cartella)
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell("fm13@mail.example", "Strong-Pass-123", "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        Assert.True(Account IsNot Nothing, Errore.MessaggioErrore)
        MMain.NT.AccountMCP = New Dictionary(Of String, CPocketSell.CSettaggi) From {{Account.NomeAccount, Account}}
        MMain.NT.AccountAttuale = Account.NomeAccount
        Dim S As CSistema = SistemaConClienti(Account, "Strong-Pass-123", Errore)
        Account.Sistemi.Add(S)
        MMain.FM = New FMain
        MMain.FM.Show()
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Close())
        Assert.True(MMain.FM.GeneraCloudZero(S, False, "BASICEN", "Second", Errore), Errore.MessaggioErrore)
        Assert.True(Account.Sistemi.Single(Function(X) X.Etichetta = "Second").Cloud)
        Assert.Same(S, MMain.NT.Sistema)
        Dim Letti = MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore)
        Assert.True(Letti IsNot Nothing, Errore.MessaggioErrore)
        Assert.Contains(Letti(Account.NomeAccount).Sistemi, Function(X) X.Etichetta = "Second")
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    ''' <summary>The help menu's "Space used" on a free local database: each limited table's records against its limit.</summary>
    <Fact>
    Public Sub SpazioGratis_IRecordControIlLimite()
        Dim Errore As New CPocketSell.CErrore
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.LUA = New CLUA
        Programma(Cartella)
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell("spazio@mail.example", "Strong-Pass-123", "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        Dim S As CSistema = SistemaConClienti(Account, "Strong-Pass-123", Errore)
        SalvaCliente(S, Nothing, "Rossi", Errore)
        S.LimitiDati = New Newtonsoft.Json.Linq.JObject From {{"clienti", 100}}
        MMain.FM = New FMain
        Dim Messaggio As String = ""
        QuandoSiApre(Of FMessaggio)(Sub(F)
                                        Messaggio = F.Label1.Text
                                        F.Close()
                                    End Sub)
        MMain.FM.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"SPAZIOGRATIS"}}))
        MMain.FM.Dispose()
        MMain.FM = Nothing
        Assert.Contains("clienti: 1 / 100", Messaggio)
    End Sub

End Class
