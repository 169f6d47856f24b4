Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>A program installed in a folder of its own, and a system of it as the start wizard makes one.</summary>
Friend Module Installazione

    ''' <summary>Makes the program installed in Cartella (Data\ holding DUMMY.mdb and MCP.mdb, Temp\) the running one, with its paths as Sub Main sets them.</summary>
    Sub Programma(Cartella As String)
        Dim Dati As String = Path.Combine(Cartella, "Data")
        If Not Directory.Exists(Dati) Then
            Directory.CreateDirectory(Dati)
            Directory.CreateDirectory(Path.Combine(Cartella, "Temp"))
            For Each F As String In {"DUMMY.mdb", "MCP.mdb"}
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", F), Path.Combine(Dati, F))
            Next
        End If
        MMain.NT.PercorsoProgramma = Cartella & "\"
        MMain.NT.PercorsoDataBase = MMain.NT.PercorsoProgramma & "Data\"
        MMain.NT.PercorsoTemp = MMain.NT.PercorsoProgramma & "Temp\"
        MMain.NT.PercorsoMCP = MMain.NT.PercorsoDataBase & "MCP.mdb"
        MMain.DB = New CDati
    End Sub

    ''' <summary>A new program, in English, installed in Cartella; a program that starts has no card windows open (other tests' cards may still be listed).</summary>
    Sub NuovoProgramma(Cartella As String)
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.LUA = New CLUA
        MMain.CE = New CEspressioni
        MMain.FormAttivi.Clear()
        Programma(Cartella)
    End Sub

    ''' <summary>A click on a cell of a grid, as the grid raises it.</summary>
    Sub ClicCella(Griglia As DataGridView, Colonna As Integer, Riga As Integer)
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Griglia, {New DataGridViewCellEventArgs(Colonna, Riga)})
    End Sub

    ''' <summary>A key pressed in a control, on the path a key takes before its KeyDown.</summary>
    Sub PremiTasto(Controllo As Control, Tasto As Keys)
        Controllo.PreProcessMessage(Message.Create(Controllo.Handle, &H100, New IntPtr(Tasto), IntPtr.Zero))
    End Sub

    ''' <summary>A new local system (FStart.CreaSistemaLocale) with the table clienti (nome, prezzo in a currency), opened by its user.</summary>
    Function SistemaConClienti(Account As CPocketSell.CSettaggi, Password As String, ByRef Errore As CPocketSell.CErrore) As CSistema
        Dim F As New FStart
        F.CTestone7.TestoInserito = "Shop"
        F.CTestone2.TestoInserito = Account.NomeAccount
        F.CTestone3.TestoInserito = Password
        Dim S As CSistema = F.CreaSistemaLocale(Account, New Dictionary(Of String, Object), False, Errore)
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)
        Dim Campo = Function(Nome As String, Tipo As Integer) New JObject From {{"gguid", Nome}, {"ind", Tipo}, {"eli", 0}, {"tid", 1}, {"tablename", "clienti"}, {"fieldname", Nome}, {"fieldtype", Tipo}, {"param", "{}"}}
        Dim Struttura As New Dictionary(Of String, Object) From {
            {"tables", New JArray(New JObject From {{"gguid", "t1"}, {"ind", 1}, {"eli", 0}, {"tid", 1}, {"tablename", "clienti"}, {"param", "{}"}, {"displayable", -1}, {"syncyes", -1}})},
            {"fields", New JArray(Campo("nome", CDati.TipoCampo.Testo), Campo("prezzo", CDati.TipoCampo.Valuta))}}
        Assert.True(New CSincro().InstallaPacchetto(Account, S, True, Struttura, False, True, False, False, Errore), Errore.MessaggioErrore)
        Assert.True(S.ApriSistema(Account.NomeAccount, Password, Errore, False, True), Errore.MessaggioErrore)
        S.ProcedureInizio(False, Errore)
        MMain.NT.Sistema = S
        Return S
    End Function

    ''' <summary>Once a dialog of the given type opens, does to it what a user would.</summary>
    Sub QuandoSiApre(Of T As Form)(Azione As Action(Of T))
        Dim Attesa As New Timer With {.Interval = 50}
        AddHandler Attesa.Tick, Sub()
                                    Dim F As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                                    If IsNothing(F) OrElse Not F.Visible Then Exit Sub
                                    Attesa.Stop()
                                    Azione(F)
                                End Sub
        Attesa.Start()
    End Sub

    ''' <summary>A record of clienti saved through CDati (queued for the sync on a cloud system).</summary>
    Function SalvaCliente(S As CSistema, Riga As DataRow, Nome As String, ByRef Errore As CPocketSell.CErrore) As DataRow
        If IsNothing(Riga) Then Riga = MMain.DB.AggiungiRigaVuota(S, S.Tabella("SELECT * FROM clienti WHERE 1=0"), Errore)
        Riga("nome") = Nome
        Riga("tid") = MMain.NT.NTID
        Assert.True(MMain.DB.SalvaDatiRiga("clienti", Riga, S, Errore, Nothing, False), Errore.MessaggioErrore)
        Return Riga
    End Function

End Module

''' <summary>The cloud jobs of CSincro, as FMain and FStart call them, against the replacement server.</summary>
Public Class SincroTests
    Implements IClassFixture(Of ServerAvviato)

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-sync-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Servizio As ServerAvviato
    Private ReadOnly Errore As New CPocketSell.CErrore
    Private Const Password As String = "Strong-Pass-123"

    Public Sub New(S As ServerAvviato)
        Servizio = S
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.FM = Nothing
    End Sub

    ''' <summary>A new account and, in program A, its system with clienti moved to the cloud (FMain.GeneraCloudZero).</summary>
    Private Function SistemaCloud(Email As String) As CSistema
        Programma(Path.Combine(Cartella, "A"))
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell(Email, Password, "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        Assert.True(Account IsNot Nothing, Errore.MessaggioErrore)
        Dim A As CSistema = SistemaConClienti(Account, Password, Errore)
        Assert.True(New CSincro().TrasformaInCloudZero(Account, A, Errore), Errore.MessaggioErrore)
        Return A
    End Function

    <Fact>
    Public Sub Sincronizza_UnRecordNuovoModificatoEdEliminatoArrivaSullAltroProgramma()
        Dim Email As String = "sync@mail.example"
        Dim A As CSistema = SistemaCloud(Email)
        Dim AccountA As CPocketSell.CSettaggi = MMain.NT.AccountMCP(Email)
        Dim Riga As DataRow = SalvaCliente(A, Nothing, "Rossi", Errore)
        ' A module of the database (so_forms) goes with it.
        Assert.True(A.EseguiSQL("INSERT INTO so_forms (gguid, ind, tid, eli, arc, tablename, formtype, formlabel, displayable, clienttype) VALUES ('m1', 1, " & MMain.NT.NTID & ", 0, 0, 'clienti', 2, 'Customers', -1, 3)", Errore, "T1"), Errore.MessaggioErrore)
        Assert.True(MMain.DB.InserisciFile(A, "*welcome*", "welcome", "welcome.png", New Bitmap(4, 4), CDati.CTEMPFile.TipoFile.Immagine, MMain.NT.NTID, Errore), Errore.MessaggioErrore)
        Assert.True(New CSincro().Sincronizza(AccountA, A, Errore), Errore.MessaggioErrore)
        ' A guest given basic options only.
        Assert.NotNull(New CSincro().AggiungiAccountOspite(AccountA, A, "basic@mail.example", 0, New Dictionary(Of String, Object) From {{"is_user", 1}}, Errore))

        ' Program B: the same account in another folder opens the cloud database as its login lists it (FMain.ApriDatabase).
        Programma(Path.Combine(Cartella, "B"))
        Dim AccountB As CPocketSell.CSettaggi = New CSincro().LoginServer(Email, Password, Errore)
        Dim B As CSistema = AccountB.Sistemi.Single
        B.StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MMain.NT.PercorsoDataBase & B.NomeSistema & ".mdb"
        File.Copy(Path.Combine(Cartella, "B", "Data", "DUMMY.mdb"), Path.Combine(Cartella, "B", "Data", B.NomeSistema & ".mdb"))
        Assert.True(MMain.DB.CreaDataBaseBase(B, "", "", True, Errore, True), Errore.MessaggioErrore)
        Dim Nome = Function() B.Tabella("SELECT nome FROM clienti WHERE gguid=?", Riga("gguid")).Rows.Cast(Of DataRow).Select(Function(R) R("nome")).SingleOrDefault
        Dim Sincronizza = Sub(S As CSistema, Account As CPocketSell.CSettaggi) Assert.True(New CSincro().Sincronizza(Account, S, Errore), Errore.MessaggioErrore)
        ' The owner's sign-in gives it the admin options, so its first download brings the users too.
        B.OpzioniAdmin = True
        Sincronizza(B, AccountB)
        Assert.Equal("Rossi", Nome())
        ' The guest's rights come down as given.
        Assert.Equal({1, 0}, B.Tabella("SELECT optionsbase, optionsadmin FROM so_localusers WHERE username='basic@mail.example'").Rows(0).ItemArray.Select(Function(V) CInt(V)))
        Assert.Equal(1, B.Tabella("SELECT gguid FROM so_forms WHERE formlabel='Customers'").Rows.Count)
        ' After the first download the welcome images come down too (FMain.ApriDatabase).
        Assert.True(New CSincro().ScaricaWelcome(AccountB, B))
        Assert.NotNull(MMain.DB.RecuperaFile(B, "*welcome*", "welcome"))

        ' On A a file and a package's module, then a restart (its sync stamps as the account file gives them back): the next sync brings both to B.
        Assert.True(MMain.DB.InserisciFile(A, "*welcome*", "welcome1", "welcome1.png", New Bitmap(4, 4), CDati.CTEMPFile.TipoFile.Immagine, MMain.NT.NTID, Errore), Errore.MessaggioErrore)
        Dim Modulo As New Dictionary(Of String, Object) From {{"sync_box", JArray.Parse("[{tablename:'so_forms',gguid:'m2',cvalues:{gguid:'m2',tid:1,eli:0,tablename:'clienti',formtype:2,formlabel:'Clients'}}]")}}
        Assert.True(New CSincro().InstallaPacchetto(AccountA, A, True, Modulo, False, True, False, False, Errore), Errore.MessaggioErrore)
        Assert.True(MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, Errore), Errore.MessaggioErrore)
        Dim Letto As CSistema = MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore)(Email).Sistemi.Single
        A.TIDRecord = Letto.TIDRecord
        A.TIDXFile = Letto.TIDXFile
        Sincronizza(A, AccountA)
        Sincronizza(B, AccountB)
        Assert.Equal(1, B.Tabella("SELECT gguid FROM so_forms WHERE formlabel='Clients'").Rows.Count)
        Assert.True(New CSincro().ScaricaWelcome(AccountB, B))
        Assert.NotNull(MMain.DB.RecuperaFile(B, "*welcome*", "welcome1"))

        ' An edit, then a deletion, made on A.
        SalvaCliente(A, Riga, "Rossi Srl", Errore)
        Sincronizza(A, AccountA)
        Sincronizza(B, AccountB)
        Assert.Equal("Rossi Srl", Nome())
        Assert.True(MMain.DB.EliminaDefinitivamente(A, "clienti", Riga("gguid"), Errore), Errore.MessaggioErrore)
        Sincronizza(A, AccountA)
        Sincronizza(B, AccountB)
        Assert.Null(Nome())
        A.CN.Close()
        B.CN.Close()
    End Sub

    <Fact>
    Public Sub SincronizzaMAIN_OltreLoSpazioGratuito_LOffertaVaPerPosta()
        Dim A As CSistema = SistemaCloud("full@mail.example")
        MMain.NT.AccountAttuale = "full@mail.example"
        ' The owner, as the account refresh after the move marks it (FMain.GeneraCloudZero).
        A.Amministratore = True
        MMain.LUA = New CLUA
        MMain.FM = New FMain
        ' A sync from the sync menu shows its own time in the title, also the third, which has nothing to send (the
        ' second, a second later, sends what the first wrote in its own second).
        Dim Menu = Sub(Voce As String) MMain.FM.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {Voce}}))
        Menu("SINCRONIZZA")
        Threading.Thread.Sleep(1000)
        Menu("SINCRONIZZA")
        Dim Prima As Double = A.TID
        Menu("SINCRONIZZA")
        Assert.True(A.TID > Prima)
        Assert.Contains(MMain.NT.TR("LASTSYNC") & CType(MMain.NT.NumToTid(A.TID, False).ToLocalTime, String), MMain.FM.Text)
        Assert.True(A.EseguiSQL("INSERT INTO clienti (gguid, tid, eli, nome) WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i+1 FROM n WHERE i<=5000) SELECT 'g' || i, " & MMain.NT.NTID & ", 0, 'c' || i FROM n", Errore, "T1"))
        Dim Messaggio As String = ""
        QuandoSiApre(Of FMessaggio)(Sub(F)
                                        Messaggio = F.Label1.Text
                                        F.Close()
                                    End Sub)
        Assert.False(MMain.FM.SincronizzaMAIN(Errore))
        ' The replacement server sells nothing: no store link, the offer goes by mail and the user to the dealer.
        Assert.Equal(Replace(MMain.NT.TR("CONTACTDEALER"), "*D*", MMain.NomeProgramma), Messaggio)
        Assert.Contains(vbTab & "full@mail.example" & vbTab & "cloud space" & vbTab, File.ReadAllText(Path.Combine(Servizio.Cartella, "posta.txt")))
        ' The sync menu's "Space used" shows that the server holds what fitted before the block (1000 rows) that would have gone beyond the limit.
        QuandoSiApre(Of FMessaggio)(Sub(F)
                                        Messaggio = F.Label1.Text
                                        F.Close()
                                    End Sub)
        Menu("SPAZIOCLOUD")
        MMain.FM.Dispose()
        MMain.FM = Nothing
        Dim Numero = Function(Chiave As String) CInt(Text.RegularExpressions.Regex.Match(Messaggio, "(?m)^" & Chiave & ": (\d+)").Groups(1).Value)
        Assert.StartsWith(MMain.NT.TR("SPACEUTILES"), Messaggio)
        Assert.InRange(Numero("records"), Numero("records_limit") - 1000, Numero("records_limit"))
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub SincronizzaSilenzioso_DopoIlSalvataggioIlRecordVaAlServer()
        Dim A As CSistema = SistemaCloud("silent@mail.example")
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("silent@mail.example")
        MMain.NT.AccountAttuale = "silent@mail.example"
        A.SincronizzaSuSalva = True
        SalvaCliente(A, Nothing, "Bianchi", Errore)
        MMain.LUA = New CLUA
        MMain.FM = New FMain
        MMain.FM.SincronizzaSilenzioso()
        ' The sync runs on its own thread: the server is asked until the record is there.
        Dim Fino As Date = Now.AddSeconds(30)
        Do
            Threading.Thread.Sleep(100)
        Loop Until Now > Fino OrElse (CInt(New CSincro().RecuperaSpazioCloud(Account, A, Errore)("records")) = 1 AndAlso Not MMain.NT.SINCRONIZZO)
        Assert.Equal(1, CInt(New CSincro().RecuperaSpazioCloud(Account, A, Errore)("records")))
        MMain.FM.Dispose()
        MMain.FM = Nothing
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub ContatoriGlobali_InviatiIncrementatiERiletti()
        Dim A As CSistema = SistemaCloud("counters@mail.example")
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("counters@mail.example")
        Dim Sincro As New CSincro
        Dim Contatore As New Dictionary(Of String, Object) From {{"gguid", "c1"}, {"tid", 0}, {"countervalue", 41}, {"countermask", "INV-####"}, {"counterlabel", "Invoices"}}
        Assert.True(Sincro.InviaContatori(Account, A, New List(Of Object) From {Contatore}, Errore), Errore.MessaggioErrore)
        Assert.Equal("INV-0042", Sincro.RecuperaValoreContatore(Account, A, "c1", Errore)("valore"))
        Assert.Equal(42, CInt(Sincro.RecuperaContatori(Account, A, Errore).Single()("countervalue")))
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub Geocodifica_DaIndirizzoEDaCoordinate()
        Dim A As CSistema = SistemaCloud("gps@mail.example")
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("gps@mail.example")
        Dim Luogo As JToken = New CSincro().RecuperaGPS(Account, A, "Corso Francia 1, Torino", Errore).Single
        Assert.Equal(45.0703, CDbl(Luogo("location")("lat")))
        Assert.StartsWith("Milano", New CSincro().RecuperaGPSReverse(Account, A, 45.46, 9.19, Errore).Single()("formatted").ToString)
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub CatalogoENegozioPacchetti_CaricaElencaENonVendeNulla()
        Dim A As CSistema = SistemaCloud("store@mail.example")
        MMain.NT.AccountAttuale = "store@mail.example"
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("store@mail.example")
        Dim Sincro As New CSincro
        Assert.Equal("BASICEN", CType(Sincro.RecuperaTemplate(Errore, "EN")("products"), JArray).First()("seed").ToString)
        QuandoSiApre(Of FInputBox)(Sub(F)
                                       F.TextBox1.Text = "Customers"
                                       F.Button2.PerformClick()
                                   End Sub)
        Assert.True(Sincro.InviaPacchettoMyNios(Account, A, "", New CSincro().EstraiTabella(A, "clienti", True, True, Errore), 1, Errore), Errore.MessaggioErrore)
        Dim Pacchetto As JToken = CType(Sincro.RecuperMyNios(Account, Errore)("packages"), JArray).Single
        Assert.Equal("Customers", Pacchetto("name").ToString)
        Assert.Equal(Pacchetto("gguid").ToString, A.Tabella("SELECT gguid FROM so_my WHERE name='Customers'").Rows(0)("gguid"))
        ' Nothing has been bought, so the package cannot be marked as used (the licence install stops there).
        Assert.False(Sincro.MarcaPacchettoMyNiosUsato(Account, Pacchetto("gguid").ToString, Errore))
        Assert.Equal("E272", Errore.CodiceErrore)
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub TokenScaduto_LaPasswordRichiestaDaUnNuovoAccesso()
        Dim A As CSistema = SistemaCloud("expired@mail.example")
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("expired@mail.example")
        MMain.FM = New FMain
        Account.TokenAccount = "expired"
        QuandoSiApre(Of FSceltaSuVGriglia)(Sub(F)
                                              F.Valore("PASSWORD") = Password
                                              F.SimpleButton2.PerformClick()
                                          End Sub)
        Assert.NotNull(New CSincro().RecuperMyNios(Account, Errore))
        Assert.NotEqual("expired", Account.TokenAccount)
        MMain.FM.Dispose()
        MMain.FM = Nothing
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub AggiornaAccount_PrendeIlDatabaseFattoAltrove_RinominaSulServer()
        Dim A As CSistema = SistemaCloud("refresh@mail.example")
        Dim Account As CPocketSell.CSettaggi = MMain.NT.AccountMCP("refresh@mail.example")
        ' A database the account made on another machine.
        Dim Altro As CSistema = New CSincro().CreaNuovoCloudZero(Account, "BASICEN", "Stock", Errore)
        Assert.True(New CSincro().AggiornaAccount(Account, A, Errore), Errore.MessaggioErrore)
        Assert.Equal({"Shop", "Stock"}, Account.Sistemi.Select(Function(S) S.Etichetta).OrderBy(Function(E) E))
        Assert.True(New CSincro().RinominaSistema(Account, Altro, "Warehouse", Errore), Errore.MessaggioErrore)
        Assert.Contains("Warehouse", New CSincro().LoginServer(Account.TokenAccount, Errore).Sistemi.Select(Function(S) S.Etichetta))
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub DatabaseLocale_InCloudEPoiDiNuovoLocale()
        Programma(Path.Combine(Cartella, "A"))
        MMain.ControllaMail = False
        Dim Account As CPocketSell.CSettaggi = New CSincro().CreaAccountPocketSell("move@mail.example", Password, "", New Dictionary(Of String, Object), Errore)
        MMain.ControllaMail = True
        MMain.NT.AccountAttuale = "move@mail.example"
        Dim A As CSistema = SistemaConClienti(Account, Password, Errore)
        SalvaCliente(A, Nothing, "Rossi", Errore)
        MMain.LUA = New CLUA
        MMain.FM = New FMain
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Button1.PerformClick())
        Assert.True(MMain.FM.GeneraCloudZero(A, True, "", "", Errore), Errore.MessaggioErrore)
        Assert.True(A.Cloud)
        ' The server lists it among the account's databases; turned local again, it no longer does and keeps its rows.
        Assert.Contains(A.NomeSistema, New CSincro().LoginServer(Account.TokenAccount, Errore).Sistemi.Select(Function(S) S.NomeSistema))
        Assert.True(MMain.FM.TrasformaInLocale(Errore), Errore.MessaggioErrore)
        Assert.False(A.Cloud)
        Assert.Empty(New CSincro().LoginServer(Account.TokenAccount, Errore).Sistemi)
        Assert.Equal("Rossi", A.Tabella("SELECT nome FROM clienti").Rows(0)("nome"))
        MMain.FM.Dispose()
        MMain.FM = Nothing
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub OspiteRimosso_LaCopiaLocaleSiElimina()
        Dim A As CSistema = SistemaCloud("host@mail.example")
        Dim Proprietario As CPocketSell.CSettaggi = MMain.NT.AccountMCP("host@mail.example")
        Dim Invito As Dictionary(Of String, Object) = New CSincro().AggiungiAccountOspite(Proprietario, A, "visitor@mail.example", 0, New Dictionary(Of String, Object), Errore)
        Dim Temporanea As Boolean
        Dim Mittente As String = ""
        ' The invitation sent again: a new temporary password.
        Assert.True(New CSincro().InviaInvito(Proprietario, A, "visitor@mail.example", Temporanea, Mittente, Errore), Errore.MessaggioErrore)
        Assert.True(Temporanea)
        Assert.Equal("host@mail.example", Mittente)
        ' The guest's program opens the database as the start does.
        Programma(Path.Combine(Cartella, "G"))
        Dim Ospite As CPocketSell.CSettaggi = New CSincro().LoginServer("visitor@mail.example", Servizio.UltimoCodice("visitor@mail.example").Split(" "c).Last, Errore)
        MMain.NT.AccountMCP("visitor@mail.example") = Ospite
        MMain.NT.AccountDefault = "visitor@mail.example"
        Dim Copia As CSistema = MMain.SistemaDefault()
        Copia.CN.Close()
        Assert.True(File.Exists(Copia.PercorsoDataBase))
        Assert.True(New CSincro().RimuoviAccountOspite(Proprietario, A, Invito("gguid").ToString, Errore), Errore.MessaggioErrore)
        ' The guest's next start refreshes its list and finds nothing left to open.
        Assert.Null(MMain.SistemaDefault())
        Assert.Empty(Ospite.Sistemi)
        Assert.False(File.Exists(Copia.PercorsoDataBase))
        A.CN.Close()
    End Sub

End Class
