Imports System.IO

''' <summary>The main window's wait switch, under every name the code calls it by; the databases it makes.</summary>
Public Class FMainTests
    Implements IClassFixture(Of ServerAvviato)

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-fmain-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Servizio As ServerAvviato

    Public Sub New(S As ServerAvviato)
        Servizio = S
    End Sub

    ''' <summary>A local system of the account (by default a new program's anna@mail.example), open in a shown main window.</summary>
    Private Function FinestraConSistema(Optional Account As CPocketSell.CSettaggi = Nothing) As CSistema
        Dim Errore As New CPocketSell.CErrore
        If Account Is Nothing Then
            NuovoProgramma(Cartella)
            Account = New CPocketSell.CSettaggi With {.NomeAccount = "anna@mail.example", .PasswordAccount = "Strong-Pass-123"}
        End If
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

    ''' <summary>Help, "Ask for assistance" sends the server a support request with the user and the program's data.</summary>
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

    ''' <summary>The program-actions button lists this program's action scripts.</summary>
    <Fact>
    Public Sub AzioniProgramma_ElencaGliScriptDelProgramma()
        FinestraConSistema()
        MMain.NT.Sistema.ElencoScript.Add(New Object() {"**" & MMain.NomeProgramma, CPocketSell.TipoScript.AzioneProgramma, "Tidy up", Nothing})
        MMain.FM.VisualizzaPulsanteScript()
        ' A click on the button, where the pointer stands; the window within the virtual screen, so the pointer can stand there.
        MMain.FM.WindowState = FormWindowState.Normal
        MMain.FM.Bounds = New Rectangle(0, 0, 600, 400)
        Application.DoEvents()
        Dim Pannello = MMain.FM.TileNavPane2
        Dim Punto As Point = Enumerable.Range(0, Pannello.Width).Select(Function(X) New Point(X, Pannello.Height \ 2)).First(Function(P) Pannello.ViewInfo.CalcHitInfo(P).InButton AndAlso Pannello.ViewInfo.CalcHitInfo(P).ButtonInfo.Button Is MMain.FM.NavButton6)
        Cursor.Position = Pannello.PointToScreen(Punto)
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pannello, {New MouseEventArgs(MouseButtons.Left, 1, Punto.X, Punto.Y, 0)})
        Assert.Contains("Tidy up", MMain.FM.BottoniMenuPop.Select(Function(B) B.Caption))
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    ''' <summary>Help, "Change user" asks the open database's sign-in: a wrong password (ES06), then closing the box, keep the user; the user who signs in becomes the current one.</summary>
    <Fact>
    Public Sub CambioUtente_ChiEntraDiventaLUtenteAttuale()
        Dim Errore As New CPocketSell.CErrore
        Dim S As CSistema = FinestraConSistema()
        ' A second user, luca, with the first one's password.
        Assert.True(S.EseguiSQL("INSERT INTO so_localusers (gguid,id,eli,username,password_hash,optionsadmin) SELECT 'u2',2,0,'luca',password_hash,0 FROM so_localusers WHERE eli=0", Errore, "", False), Errore.MessaggioErrore)
        Dim Messaggio As String = ""
        Dim Entra = Sub(Password As String)
                        QuandoSiApre(Of FSceltaSuVGriglia)(Sub(F)
                                                              F.Valore("NOME") = "luca"
                                                              F.Valore("PASSWORD") = Password
                                                              F.SimpleButton2.PerformClick()
                                                              Messaggio = MMain.FM.NavButton2.Caption
                                                              If F.Visible Then F.Close()
                                                          End Sub)
                        Premi("CAMBIOUTENTE")
                    End Sub
        Entra("wrong")
        Assert.StartsWith("ES06", Messaggio)
        Assert.Equal("anna@mail.example", MMain.NT.Sistema.NomeUtente)
        Entra("Strong-Pass-123")
        Assert.Equal("luca", MMain.NT.Sistema.NomeUtente)
        Assert.False(MMain.NT.Sistema.OpzioniAdmin)
        Assert.EndsWith(": luca", MMain.FM.NavButton11.Caption)
        ' The database stays open to write.
        SalvaCliente(MMain.NT.Sistema, Nothing, "Rossi", Errore)
        MMain.FM.Close()
        MMain.FM = Nothing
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

    ''' <summary>A new cloud database made from the main window joins the account and its stored list; the user may leave it closed.</summary>
    <Fact>
    Public Sub GeneraCloudZero_IlNuovoDatabaseEntraNellAccount()
        Dim Errore As New CPocketSell.CErrore
        NuovoProgramma(Cartella)
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell("fm13@mail.example", "Strong-Pass-123", "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        Assert.True(Account IsNot Nothing, Errore.MessaggioErrore)
        Dim S As CSistema = FinestraConSistema(Account)
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Close())
        Assert.True(MMain.FM.GeneraCloudZero(S, False, "BASICEN", "Second", Errore), Errore.MessaggioErrore)
        Assert.True(Account.Sistemi.Single(Function(X) X.Etichetta = "Second").Cloud)
        Assert.Same(S, MMain.NT.Sistema)
        Dim Letti = MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore)
        Assert.True(Letti IsNot Nothing, Errore.MessaggioErrore)
        Assert.Contains(Letti(Account.NomeAccount).Sistemi, Function(X) X.Etichetta = "Second")
        ' Opened, but its sign-in closed: the current database goes on, open.
        Dim Risposte As New Timer With {.Interval = 50}
        AddHandler Risposte.Tick, Sub()
                                      For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(X) X.Visible).ToList
                                          If TypeOf F Is FMessaggio Then CType(F, FMessaggio).Button2.PerformClick()
                                          If TypeOf F Is FSceltaSuVGriglia Then F.Close()
                                      Next
                                  End Sub
        Risposte.Start()
        Assert.True(MMain.FM.GeneraCloudZero(S, False, "BASICEN", "Third", Errore), Errore.MessaggioErrore)
        Risposte.Stop()
        Assert.Same(S, MMain.NT.Sistema)
        Assert.Equal(ConnectionState.Open, S.CN.State)
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    ''' <summary>The help menu's "Space used" on a free local database: each limited table's records against its limit.</summary>
    <Fact>
    Public Sub SpazioGratis_IRecordControIlLimite()
        Dim Errore As New CPocketSell.CErrore
        NuovoProgramma(Cartella)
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
        Premi("SPAZIOGRATIS")
        MMain.FM.Dispose()
        MMain.FM = Nothing
        Assert.Contains("clienti: 1 / 100", Messaggio)
    End Sub

End Class
