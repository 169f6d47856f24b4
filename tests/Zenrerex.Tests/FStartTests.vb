Imports System.IO

''' <summary>The start wizard: its first page as Sub Main opens it, and the databases it makes as the main window's database menu opens it.</summary>
Public Class FStartTests
    Implements IClassFixture(Of ServerAvviato)

    ''' <summary>
    ''' Each test gets its own program folder, made unique by a GUID.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-start-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The class fixture is shared by every test in this class; its Cartella is where the tests
    ''' place catalogue packages, and its UltimoCodice supplies the code sent for an e-mail address.
    ''' </summary>
    Private ReadOnly Servizio As ServerAvviato
    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>
    ''' xUnit passes in the one fixture instance it creates for this class.
    ''' </summary>
    Public Sub New(S As ServerAvviato)
        Servizio = S
    End Sub

    ''' <summary>A program in its own folder (Sub Main's paths) with a new cloud account as the current one.</summary>
    Private Function Account(Email As String) As CPocketSell.CSettaggi
        ' The globals are reset first, because creating the account and opening the wizard read
        ' them through MMain.
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.CE = New CEspressioni
        Programma(Cartella)
        ' The update path also needs its trailing backslash and an existing folder, since later
        ' code appends file names to it.
        MMain.NT.PercorsoTempUpdate = Cartella & "\Update\"
        Directory.CreateDirectory(Path.Combine(Cartella, "Update"))
        ' The mail check is switched off only while the account is created, then switched back on
        ' so the flag does not carry over into the rest of the test.
        MMain.ControllaMail = False
        Dim A As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell(Email, "Strong-Pass-123", "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        ' Registering the account in AccountMCP and making it current is what lets the wizard and
        ' the store find it.
        MMain.NT.AccountMCP(Email) = A
        MMain.NT.AccountAttuale = Email
        Return A
    End Function

    ''' <summary>Opens the wizard modally, as its callers do, and does to it what a user would.</summary>
    Private Shared Sub Guida(F As FStart, Azione As Action)
        ' An exception raised inside the callback would surface within the modal message loop; it
        ' is kept here instead and rethrown once ShowDialog has returned, so the failure is
        ' reported by the test itself.
        Dim Fallito As Exception = Nothing
        QuandoSiApre(Of FStart)(Sub(G)
                                    Try
                                        Azione()
                                    Catch ex As Exception
                                        Fallito = ex
                                    End Try
                                    ' If the actions leave the wizard open, it is closed here so
                                    ' that ShowDialog returns and the test cannot hang.
                                    If G.Visible Then G.Close()
                                End Sub)
        ' ShowDialog blocks until the form closes; QuandoSiApre runs the actions once the form has
        ' opened.
        F.ShowDialog()
        If Not IsNothing(Fallito) Then Throw Fallito
    End Sub

    ''' <summary>A package file of the basic template (the server's), its JSON changed by Cambia.</summary>
    Private Function Pacchetto(Nome As String, Cambia As Func(Of String, String)) As String
        ' The basic template's JSON is read from the output folder, changed as plain text by
        ' Cambia, and only then parsed. Passing Function(J) J gives the template unchanged.
        Dim P As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Cambia(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template", "BASICEN.json"))))
        ' The file takes the program's package extension and is saved in the test's own folder.
        Dim Percorso As String = Cartella & "\" & Nome & "." & MMain.EstensionePacchetto
        Assert.True(MMain.NT.SalvaPacchetto(Percorso, P, Errore), Errore.MessaggioErrore)
        Return Percorso
    End Function

    Private Shared Sub Avanti(F As FStart)
        ' Next is pressed as a click on its button inside the navigation pane, the same way a user
        ' presses it.
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
    End Sub

    ''' <summary>The catalogue page's link to a template, as the browser reports it.</summary>
    Private Shared Sub Scegli(F As FStart, Seme As String)
        Dim Core = F.WebView21.CoreWebView2
        Dim Link As Object = Activator.CreateInstance(GetType(Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {"template://" & Seme}, Nothing)
        CType(Core.GetType().GetField("NavigationStartingEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Core), [Delegate]).DynamicInvoke(Core, Link)
    End Sub

    <Fact>
    Public Sub NuovaInstallazione_ApreLaPrimaPaginaDiBenvenuto()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        Dim F As New FStart
        ' The scenario is set before Show because it decides which page the wizard opens on.
        F.Storia = FStart.TipoStoria.NuovaInstallazione
        F.Show()
        ' DoEvents lets the form finish loading before its pages and labels are checked.
        Application.DoEvents()
        Assert.Same(F.XtraTabPage1, F.XtraTabControl1.SelectedTabPage)
        Assert.Equal("Welcome to Zenrerex", F.Label1.Text)
        ' On the first page there is nothing to go back to, so the Back button is hidden.
        Assert.False(F.NavIndietro.Visible)
        ' The wizard's pages are reached through Next and Back only, not through tab headers.
        Assert.Equal(DevExpress.Utils.DefaultBoolean.False, F.XtraTabControl1.ShowTabHeader)
        F.Close()
    End Sub

    <Fact>
    Public Sub Avanti_ScorreLeSchermateDiBenvenutoFinoAllaMail()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        Dim F As New FStart
        F.Storia = FStart.TipoStoria.NuovaInstallazione
        F.Show()
        Application.DoEvents()
        ' Three presses of Next: the second welcome screen, the third, and then the mail page.
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Equal(MMain.NT.TRI("WELCOME2"), F.Label1.Text)
        ' The second welcome screen also takes its own background color.
        Assert.Equal(MMain.SchermataInizialebk2, F.Label1.BackColor)
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Equal(MMain.NT.TRI("WELCOME3"), F.Label1.Text)
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Same(F.XtraTabPage5, F.XtraTabControl1.SelectedTabPage)
        F.Close()
    End Sub

    <Fact>
    Public Sub NuovoDatabaseLocale_DalTemplateUnicoDelCatalogo()
        Dim A As CPocketSell.CSettaggi = Account("local@mail.example")
        ' Adding a database works on the account passed in SAccount.
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     Avanti(F)
                     ' With one template in the catalogue, a new local database is made from it.
                     Assert.Same(F.XtraTabPage10, F.XtraTabControl1.SelectedTabPage)
                     F.CTestone7.TestoInserito = "Shop"
                     ' Next on the name page creates the database and closes the wizard, which
                     ' ends the modal ShowDialog.
                     Avanti(F)
                     Assert.False(F.Visible)
                 End Sub)
        Assert.False(F.SSistema.Cloud)
        ' Leaving out the program's own so_ tables, the only table left is the one the template
        ' brings.
        Assert.Equal({"contacts"}, F.SSistema.ElencoTabelle().Keys.Where(Function(T) Not T.StartsWith("so_")))
        ' The label is read back from the stored account list, not just from memory.
        Assert.Equal("Shop", MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore)("local@mail.example").Sistemi.Single.Etichetta)
    End Sub

    <Fact>
    Public Sub TemplateOnline_SceltoNellaPaginaDelCatalogo()
        Dim A As CPocketSell.CSettaggi = Account("online@mail.example")
        Dim Catalogo As String = Path.Combine(Servizio.Cartella, "template", "EN")
        Directory.CreateDirectory(Catalogo)
        ' Two catalogue entries made from the same unchanged package, differing only in name, so
        ' the wizard cannot take a single template on its own and shows the catalogue page.
        For Each Seme As String In {"BARSEN", "SHOPEN"}
            ' Overwrite is allowed because the fixture's folder is shared by the tests of the
            ' class.
            File.Copy(Pacchetto("base", Function(J) J), Path.Combine(Catalogo, Seme & ".zenrerex"), True)
        Next
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     Avanti(F)
                     ' This choice on the second page leads to the catalogue page, as the
                     ' assertion below checks.
                     F.RadioGroup3.SelectedIndex = 2
                     Avanti(F)
                     Assert.Same(F.XtraTabPage16, F.XtraTabControl1.SelectedTabPage)
                     Scegli(F, "SHOPEN")
                     ' Picking a template fills the name box with its seed.
                     Assert.Equal("SHOPEN", F.CTestone7.TestoInserito)
                     Avanti(F)
                 End Sub)
        ' The catalogue folder is removed so that later tests see only the catalogue they set up
        ' themselves.
        Directory.Delete(Catalogo, True)
        ' The new database's label is the name left in the box, which here is the template's seed.
        Assert.Equal("SHOPEN", F.SSistema.Etichetta)
        Assert.Equal({"contacts"}, F.SSistema.ElencoTabelle().Keys.Where(Function(T) Not T.StartsWith("so_")))
    End Sub

    ''' <summary>Closing the wizard when the database open before it is no longer the account's keeps the current one.</summary>
    <Fact>
    Public Sub Chiusura_SenzaIlDatabaseDiPrima_TieneQuelloAttuale()
        Dim A As CPocketSell.CSettaggi = Account("before@mail.example")
        ' SistemaConClienti creates a local system in the account with the given password.
        Dim Prima As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        MMain.NT.Sistema = Prima
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        F.Show()
        Application.DoEvents()
        ' The database that was open when the wizard started is taken out of the account while the
        ' wizard is still showing.
        A.Sistemi.Remove(Prima)
        Dim Attuale As New CSistema With {.NomeSistema = "current"}
        MMain.NT.Sistema = Attuale
        F.Close()
        ' Closing does not switch back to the removed system; the one that is current at that
        ' moment stays.
        Assert.Same(Attuale, MMain.NT.Sistema)
    End Sub

    <Fact>
    Public Sub CollegaUnMdbEsistente()
        Dim A As CPocketSell.CSettaggi = Account("linked@mail.example")
        Dim Esistente As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        ' The existing database's connection is closed before the wizard links its file.
        Esistente.CN.Close()
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     ' This choice on the first page leads to the page where a path to an existing
                     ' file is entered.
                     F.RadioGroup2.SelectedIndex = 1
                     Avanti(F)
                     F.CTestone7.TestoInserito = "Linked"
                     ' The path typed in is the existing system's database file.
                     F.CTestone8.TestoInserito = Esistente.PercorsoDataBase
                     Avanti(F)
                 End Sub)
        Assert.True(F.SSistema.DBCollegato)
        ' The linked system takes the same seed as the system that created the file.
        Assert.Equal(Esistente.Seme, F.SSistema.Seme)
        Assert.Contains(F.SSistema, A.Sistemi)
    End Sub

    <Fact>
    Public Sub ConnessioneAvanzata_ConUnTemplateDaFile_PoiIContatori()
        Dim A As CPocketSell.CSettaggi = Account("advanced@mail.example")
        ' A counter record whose value starts at 1; the wizard is expected to ask for its starting
        ' value.
        Dim Contatore As New Newtonsoft.Json.Linq.JObject From {{"gguid", "c1"}, {"tid", 1}, {"ind", 1}, {"eli", 0}, {"counterlabel", "Invoices"}, {"countervalue", 1}, {"countermask", "000"}}
        ' A sync row that inserts the counter into so_counters; its values travel as a JSON string
        ' inside the row.
        Dim Riga As New Newtonsoft.Json.Linq.JObject From {{"gguid", "c1"}, {"tid", 1}, {"arc", 0}, {"ut", 0}, {"uta", 0}, {"client", 0}, {"tablename", "so_counters"}, {"command", "insert"}, {"cvalues", Contatore.ToString}}
        ' The row is spliced in as the first element of the template's sync_box array by a text
        ' replacement, which depends on the exact text "sync_box": [ appearing in the template.
        Dim Modello As String = Pacchetto("counters", Function(J) J.Replace("""sync_box"": [", """sync_box"": [" & Riga.ToString & ","))
        ' Two copies of the empty DUMMY.mdb serve as the targets of the two connections entered
        ' below.
        File.Copy(Path.Combine(Cartella, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "adv.mdb"))
        File.Copy(Path.Combine(Cartella, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "broken.mdb"))
        ' The catalogue offers a template whose install fails: a field without its name.
        Dim Catalogo As String = Path.Combine(Servizio.Cartella, "template", "EN")
        Directory.CreateDirectory(Catalogo)
        ' Renaming the key fieldname to field leaves a field without its name, which makes the
        ' install fail.
        File.Copy(Pacchetto("broken", Function(J) J.Replace("""fieldname"": ""notes""", """field"": ""notes""")), Path.Combine(Catalogo, "BARSEN.zenrerex"), True)
        ' The online template picked in the catalogue: its failed install shows its error and the wizard stays.
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     ' These choices on the first two pages lead to the catalogue, with a
                     ' connection entered by hand.
                     F.RadioGroup2.SelectedIndex = 2
                     Avanti(F)
                     F.RadioGroup3.SelectedIndex = 2
                     Avanti(F)
                     Scegli(F, "BARSEN")
                     F.CTestone10.TestoInserito = "Broken"
                     F.MemoEdit1.Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Cartella, "broken.mdb")
                     Avanti(F)
                     ' After the failure the wizard stays open, back on the connection page, with
                     ' the navigation bar colored IndianRed.
                     Assert.True(F.Visible)
                     Assert.Same(F.XtraTabPage4, F.XtraTabControl1.SelectedTabPage)
                     Assert.Equal(Color.IndianRed, F.TileNavPane1.Appearance.BackColor)
                 End Sub)
        ' Removes this test's catalogue so that the next wizard cannot reach it.
        Directory.Delete(Catalogo, True)
        ' A template from a file.
        F = New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     F.RadioGroup2.SelectedIndex = 2
                     Avanti(F)
                     ' This choice reads the template from the package file whose path is typed
                     ' into CTestone9.
                     F.RadioGroup3.SelectedIndex = 3
                     F.CTestone9.TestoInserito = Modello
                     Avanti(F)
                     F.CTestone10.TestoInserito = "Advanced"
                     F.MemoEdit1.Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Cartella, "adv.mdb")
                     Avanti(F)
                     ' After the template, the wizard asks for the counters' starting values.
                     Assert.True(F.XtraTabControl1.SelectedTabPage Is F.XtraTabPage12, F.NavTesto.Caption)
                     ' Worked example: the counter's starting value becomes 500, and it is stored
                     ' in place of the template's 1.
                     CType(F.GridControl1.DataSource, DataTable).Rows(0)("numero") = 500
                     Avanti(F)
                     Assert.False(F.Visible)
                 End Sub)
        Assert.Equal(500, CInt(F.SSistema.Tabella("SELECT countervalue FROM so_counters").Rows(0)(0)))
        Assert.Equal({"contacts"}, F.SSistema.ElencoTabelle().Keys.Where(Function(T) Not T.StartsWith("so_")))
    End Sub

    <Fact>
    Public Sub DatiDelDatabase_SalvatiAllaChiusura_TornaIlSistemaAperto()
        Dim A As CPocketSell.CSettaggi = Account("info@mail.example")
        Dim Aperto As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        ' In this package the template's table is named info instead of contacts.
        Dim Modello As String = Pacchetto("info", Function(J) J.Replace("""contacts""", """info"""))
        ' A fresh copy of the empty database for this connection.
        File.Copy(Path.Combine(Cartella, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "info.mdb"))
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiungiDataBase, .SAccount = A}
        Guida(F, Sub()
                     F.RadioGroup2.SelectedIndex = 2
                     Avanti(F)
                     F.RadioGroup3.SelectedIndex = 3
                     F.CTestone9.TestoInserito = Modello
                     Avanti(F)
                     F.CTestone10.TestoInserito = "Company"
                     F.MemoEdit1.Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Cartella, "info.mdb")
                     Avanti(F)
                     ' The new database's "info" record, entered on its card; closing saves it.
                     Assert.Same(F.XtraTabPage11, F.XtraTabControl1.SelectedTabPage)
                     Assert.Same(F.SSistema, MMain.NT.Sistema)
                 End Sub)
        ' The single record entered on the card is written when the wizard closes.
        Assert.Equal(1, F.SSistema.Tabella("SELECT * FROM info").Rows.Count)
        ' After the wizard, the system open before it is the current one again and its connection
        ' is still open.
        Assert.Same(Aperto, MMain.NT.Sistema)
        Assert.Equal(ConnectionState.Open, Aperto.CN.State)
        ' SaltaControlloGratis is left False once the wizard is done.
        Assert.False(MMain.SaltaControlloGratis)
    End Sub

    <Fact>
    Public Sub TrasformaInSQLServer_SenzaServer_LErroreNellaBarra()
        Dim A As CPocketSell.CSettaggi = Account("sqlserver@mail.example")
        Dim S As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        ' Converting starts on the connection page for the system passed in SSistema.
        Dim F As New FStart With {.Storia = FStart.TipoStoria.TrasformaInSQLServer, .SAccount = A, .SSistema = S}
        Guida(F, Sub()
                     Assert.Same(F.XtraTabPage4, F.XtraTabControl1.SelectedTabPage)
                     F.MemoEdit1.Text = "Provider=SQLOLEDB;Data Source=127.0.0.1;Initial Catalog=shop;User Id=sa;Password=x"
                     Avanti(F)
                     ' The refusal shows in the status bar, in red, and the wait screen closes.
                     Assert.NotEqual("", F.NavTesto.Caption)
                     Assert.Equal(Color.IndianRed, F.TileNavPane1.Appearance.BackColor)
                     Assert.False(F.SplashScreenManager1.IsSplashFormVisible)
                 End Sub)
        ' Conferma stays False when the conversion did not happen, and the system keeps its Access
        ' type.
        Assert.False(F.Conferma)
        Assert.Equal(CDati.TipoDataBase.Access, S.TipoDB)
    End Sub

    <Fact>
    Public Sub NuovoDatabaseCloud_DalTemplateDelCatalogoInglese_InItaliano()
        Dim A As CPocketSell.CSettaggi = Account("cloudnew@mail.example")
        MMain.NT.Sistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        ' The program runs in Italian, yet the template is taken from the English catalogue
        ' folder.
        MMain.NT.Lingua = "it"
        Dim Catalogo As String = Path.Combine(Servizio.Cartella, "template", "EN")
        Directory.CreateDirectory(Catalogo)
        ' Renaming the table to items lets the check at the end tell this template apart from the
        ' basic one.
        File.Copy(Pacchetto("shop", Function(J) J.Replace("""contacts""", """items""")), Path.Combine(Catalogo, "SHOPEN.zenrerex"), True)
        ' A main window has to exist for the wizard in this scenario.
        MMain.FM = New FMain
        ' Not opened now.
        QuandoSiApre(Of FMessaggio)(Sub(M) M.Button1.PerformClick())
        ' No account is passed; the new database ends up in the current account, A, as checked
        ' below.
        Dim F As New FStart With {.Storia = FStart.TipoStoria.NuovoDataBaseCloud}
        Guida(F, Sub()
                     Assert.Same(F.XtraTabPage10, F.XtraTabControl1.SelectedTabPage)
                     F.CTestone7.TestoInserito = "Stock"
                     Avanti(F)
                 End Sub)
        MMain.FM.Dispose()
        MMain.FM = Nothing
        Directory.Delete(Catalogo, True)
        ' Exactly one of the account's systems carries the new label.
        Dim Nuovo As CSistema = A.Sistemi.Single(Function(S) S.Etichetta = "Stock")
        Assert.True(Nuovo.Cloud)
        ' The template's seed is kept on the new system.
        Assert.Equal("SHOPEN", Nuovo.Seme)
        ' Its first copy on this machine comes with the template's table.
        MMain.NT.AccountDefault = A.NomeAccount
        ' With the defaults pointing at the new database, SistemaDefault builds its local copy,
        ' which holds the template's table.
        MMain.NT.DBDefault = "Stock"
        Assert.Contains("items", MMain.SistemaDefault().ElencoTabelle().Keys)
    End Sub

    <Fact>
    Public Sub UtenteCloudAggiunto_MostraLaMailEIlCollegamento()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        ' The guest's e-mail, the temporary-password flag and the inviter's e-mail are set before
        ' the wizard opens on its page.
        Dim F As New FStart With {.Storia = FStart.TipoStoria.AggiuntoUtenteCloud, .EmailAccount = "guest@mail.example", .PasswordTemporanea = True, .Mail_Invito = "owner@mail.example"}
        Guida(F, Sub()
                     Assert.Same(F.XtraTabPage15, F.XtraTabControl1.SelectedTabPage)
                     Assert.Contains("guest@mail.example", F.LinkLabel29.Text)
                     Assert.Contains("owner@mail.example", F.LinkLabel30.Text)
                     ' LinkLabel31 has one link, and it covers the whole text.
                     Assert.Equal(F.LinkLabel31.Text.Length, F.LinkLabel31.Links.Cast(Of LinkLabel.Link).Single.Length)
                 End Sub)
        ' In the mailto link the address is URL-encoded, so @ appears as %40.
        Assert.StartsWith("mailto:guest%40mail.example?subject=", F.LinkEmailAccount)
    End Sub

    <Fact>
    Public Sub AccountLocale_DiventaCloud()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        Programma(Cartella)
        ' CreaAccountLocale is called on a wizard that is never shown.
        Dim Locale As CPocketSell.CSettaggi = New FStart().CreaAccountLocale(Errore)
        MMain.NT.AccountMCP("LOCAL") = Locale
        MMain.NT.AccountAttuale = "LOCAL"
        ' The local account's system is created with the password "admin".
        SistemaConClienti(Locale, "admin", Errore)
        Dim F As New FStart With {.Storia = FStart.TipoStoria.ConvertiAccountLocale}
        Guida(F, Sub()
                     ' The e-mail that the local account becomes.
                     F.CTestone12.TestoInserito = "convert@mail.example"
                     Avanti(F)
                     F.CTestone4.TestoInserito = "Strong#Pass123"
                     F.CheckEdit1.Checked = True
                     F.CheckEdit2.Checked = True
                     F.CheckEdit4.Checked = True
                     Avanti(F)
                     ' The code the fixture recorded for this e-mail address, typed in as the user
                     ' would.
                     F.CTestone11.TestoInserito = Servizio.UltimoCodice("convert@mail.example")
                     Avanti(F)
                 End Sub)
        Assert.True(F.NuovoUtenteCloud)
        ' After the conversion the "LOCAL" key is gone and only the cloud account remains.
        Assert.Equal({"convert@mail.example"}, MMain.NT.AccountMCP.Keys)
        ' The local account's one system moves over to the cloud account.
        Assert.Equal("Shop", MMain.NT.AccountMCP("convert@mail.example").Sistemi.Single.Etichetta)
    End Sub

    <Fact>
    Public Sub LicenzaDaUnAcquisto_RifiutataDalServer()
        Dim A As CPocketSell.CSettaggi = Account("buyer@mail.example")
        Dim S As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        ' A key file in the test folder stands where the purchase link would be read.
        File.WriteAllText(Path.Combine(Cartella, "key.json"), "{""KEY"":""K-1""}")
        Dim F As New FStart With {.SAccount = A, .SSistema = S, .GGUIDAcquisto = "p1", .LinkAcquisto = Path.Combine(Cartella, "key.json")}
        ' InstallaLicenza is called directly; the server refuses the key with code "E272".
        Assert.False(F.InstallaLicenza(Errore))
        Assert.Equal("E272", Errore.CodiceErrore)
        ' After the refusal no key is stored in the system.
        Assert.Empty(S.PortaChiavi)
    End Sub

    <Fact>
    Public Sub TemplateDaUnFilePacchetto_DiventaUnNuovoDatabase()
        Dim A As CPocketSell.CSettaggi = Account("package@mail.example")
        Dim Aperto As CSistema = SistemaConClienti(A, "Strong-Pass-123", Errore)
        Dim Modello As String = Pacchetto("shop", Function(J) J.Replace("BASICEN", "SHOPEN"))
        ' Installing a package needs a script engine and a main window.
        MMain.LUA = New CLUA
        MMain.FM = New FMain
        ' Registered before the call: the wizard that InstallaFilePacchetto opens is handled as
        ' soon as it shows, and it opens with the package-file choice already selected.
        QuandoSiApre(Of FStart)(Sub(F)
                                    Assert.Equal(3, F.RadioGroup3.SelectedIndex)
                                    F.CTestone7.TestoInserito = "Shop 2"
                                    Avanti(F)
                                    ' Not opened now.
                                    QuandoSiApre(Of FMessaggio)(Sub(M) M.Button1.PerformClick())
                                End Sub)
        ' The install returns True even though the new database is not opened now.
        Assert.True(MMain.NT.InstallaFilePacchetto(A, Aperto, Modello, Errore), Errore.MessaggioErrore)
        ' Opened, but its sign-in closed: the database open before goes on, open.
        QuandoSiApre(Of FStart)(Sub(F)
                                    F.CTestone7.TestoInserito = "Shop 3"
                                    Avanti(F)
                                    ' The message's Button2 opens the sign-in; its handler is
                                    ' registered before the click so that the sign-in is closed as
                                    ' soon as it appears.
                                    QuandoSiApre(Of FMessaggio)(Sub(M)
                                                                    QuandoSiApre(Of FSceltaSuVGriglia)(Sub(G) G.Close())
                                                                    M.Button2.PerformClick()
                                                                End Sub)
                                End Sub)
        Assert.True(MMain.NT.InstallaFilePacchetto(A, Aperto, Modello, Errore), Errore.MessaggioErrore)
        ' The sign-in being closed leaves the database that was open before as the current one,
        ' still open.
        Assert.Same(Aperto, MMain.NT.Sistema)
        Assert.Equal(ConnectionState.Open, Aperto.CN.State)
        MMain.FM.Dispose()
        MMain.FM = Nothing
        ' The first install's database keeps the seed written into the package, SHOPEN.
        Assert.Equal("SHOPEN", A.Sistemi.Single(Function(S) S.Etichetta = "Shop 2").Seme)
    End Sub

End Class
