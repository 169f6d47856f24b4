Imports System.IO

''' <summary>The local database (Access through OleDb) as the program creates, writes and reads it.</summary>
Public Class DataBaseTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder under the temp
    ''' path, made unique by a GUID without dashes, and no two tests write the same .mdb files.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-db-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' One error object is shared by all calls in a test; each assertion passes its MessaggioErrore
    ''' so that a failed check reports the program's own message.
    ''' </summary>
    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>A program folder as the installation lays it out: Data\ holds DUMMY.mdb and MCP.mdb.</summary>
    Public Sub New()
        ' CreateDirectory also creates the missing parent folder, and Data\ has to exist before
        ' the files are copied into it.
        Directory.CreateDirectory(Path.Combine(Cartella, "Data"))
        For Each Nome As String In {"DUMMY.mdb", "MCP.mdb"}
            ' The databases are copied from the test output folder, so the tests change only these
            ' copies and each run starts from the same files.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", Nome), Path.Combine(Cartella, "Data", Nome))
        Next
        ' MMain holds process-wide globals that other test classes replace too, so each test sets
        ' them again to point at its own folder.
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        ' Paths are joined by plain concatenation, so the trailing backslash matters:
        ' PercorsoDataBase becomes the folder plus "\Data\", and file names are appended to it
        ' directly.
        MMain.NT.PercorsoProgramma = Cartella & "\"
        MMain.NT.PercorsoDataBase = MMain.NT.PercorsoProgramma & "Data\"
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        ' With FM set to Nothing, no main window left by another test can be reached through
        ' MMain.
        MMain.FM = Nothing
    End Sub

    <Fact>
    Public Sub NuovoDataBase_CreaTabellaScriveERilegge()
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        Dim F As New FStart
        ' The wizard's text boxes are filled as a user would fill them, but the form is never
        ' shown; CreaSistemaLocale is called on it directly.
        F.CTestone7.TestoInserito = "My shop"
        F.CTestone2.TestoInserito = Account.NomeAccount
        F.CTestone3.TestoInserito = Account.PasswordAccount
        Dim S As CSistema = F.CreaSistemaLocale(Account, New Dictionary(Of String, Object), False, Errore)
        ' A Nothing result means the creation failed, and Errore then carries the reason that the
        ' assertion shows.
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)
        ' The new database file takes its name from the system's NomeSistema and is placed in
        ' Data\.
        Assert.True(File.Exists(Path.Combine(Cartella, "Data", S.NomeSistema & ".mdb")))
        ' A new database starts with exactly one local user.
        Assert.Equal(1, S.Tabella("SELECT * FROM so_localusers").Rows.Count)

        ' Each column is a pair of a name and a one-letter type code; the values read back below
        ' check what each of these columns stores.
        Assert.True(MMain.DB.CreaTabellaBase(S, "clienti", {({"nome", "T"}), ({"qta", "I"}), ({"prezzo", "D"}), ({"note", "M"})}, Errore), Errore.MessaggioErrore)
        ' The SQL joins 'Rossi' and ' Srl' with Access's & operator, so the stored name is "Rossi
        ' Srl". The third argument is a tag that ends up in the error code (see "ET2" below).
        Assert.True(S.EseguiSQL("INSERT INTO clienti (nome,qta,prezzo,note) VALUES ('Rossi' & ' Srl', 3, 2.5, '007')", Errore, "T1"), Errore.MessaggioErrore)
        ' The ? placeholder is filled from the extra argument, so the lookup matches the joined
        ' value without quoting it.
        Dim T As DataTable = S.Tabella("SELECT * FROM clienti WHERE nome=?", "Rossi Srl")
        ' The returned DataTable is named after the queried table.
        Assert.Equal("clienti", T.TableName)
        Assert.Equal(3, CInt(T.Rows(0)("qta")))
        Assert.Equal(2.5, CDbl(T.Rows(0)("prezzo")))
        ' A memo keeps its text as written.
        Assert.Equal("007", T.Rows(0)("note"))

        ' A column added to an existing table.
        Assert.True(MMain.DB.CreaTabellaBase(S, "clienti", {({"attivo", "B"})}, Errore), Errore.MessaggioErrore)
        ' Calling CreaTabellaBase again on a table that already exists adds the missing column
        ' instead of failing.
        Assert.True(MMain.DB.EsisteCampo("clienti", "attivo", S))
        ' Inserting into a table that does not exist makes EseguiSQL return False rather than
        ' throw.
        Assert.False(S.EseguiSQL("INSERT INTO nessuna (x) VALUES (1)", Errore, "T2", False))
        ' Worked example: the tag "T2" yields the error code "ET2", which is "E" followed by the
        ' tag.
        Assert.Equal("ET2", Errore.CodiceErrore)
        ' Closes the connection that S keeps open on the new .mdb.
        S.CN.Close()
    End Sub

    <Fact>
    Public Sub NuovoDataBaseConUnSistemaAperto_PrendeIlSuoUtenteEDChiedeLaSuaPassword()
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        Dim F As New FStart
        F.CTestone7.TestoInserito = "My shop"
        F.CTestone2.TestoInserito = Account.NomeAccount
        F.CTestone3.TestoInserito = Account.PasswordAccount
        ' The first system is made just as in the previous test, with the wizard's three boxes
        ' filled.
        Dim Primo As CSistema = F.CreaSistemaLocale(Account, New Dictionary(Of String, Object), False, Errore)
        Assert.True(Primo.ApriSistema(Account.NomeAccount, Account.PasswordAccount, Errore, False, True), Errore.MessaggioErrore)
        ' Its creator is the local database's administrator.
        Assert.True(Primo.Amministratore)
        ' Making the first system the open one is what the second creation below takes its user
        ' and password from.
        MMain.NT.Sistema = Primo
        ' Added to the account from the main window (FStart AggiungiDataBase): the open system's user and password.
        Dim G As New FStart With {.SAccount = Account}
        ' Only the name box is filled this time; the credentials checked below can come only from
        ' the open system.
        G.CTestone7.TestoInserito = "Store"
        Dim Secondo As CSistema = G.CreaSistemaLocale(Account, New Dictionary(Of String, Object), False, Errore)
        ' The connection is closed here and again after the checks, so neither step leaves the
        ' file open.
        Secondo.CN.Close()
        ' The switch's login window checks the user before the system opens (FMain.ApriDatabase).
        Assert.True(Secondo.ControllaUtente(Account.NomeAccount, Account.PasswordAccount, Errore), Errore.MessaggioErrore)
        ' The same user with a different password is refused.
        Assert.False(Secondo.ControllaUtente(Account.NomeAccount, "wrong", Errore))
        Secondo.CN.Close()
        Primo.CN.Close()
    End Sub

    <Fact>
    Public Sub ArchivioAccount_SalvaERicarica()
        ' SalvaSettaggiMCP writes through CNMCP, and CNMCP works on the MCP.mdb file at this path.
        MMain.NT.PercorsoMCP = MMain.NT.PercorsoDataBase & "MCP.mdb"
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .MailAccount = "mario@mail.example", .TokenAccount = "t1"}
        ' The connection string points at a file that exists, the copied DUMMY.mdb, because an
        ' account is kept only while its database file is there.
        Account.Sistemi.Add(New CSistema With {.NomeSistema = "shop", .Etichetta = "Shop", .StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Cartella, "Data", "DUMMY.mdb") & ";Persist Security Info=False"})
        MMain.NT.AccountMCP = New Dictionary(Of String, CPocketSell.CSettaggi) From {{Account.NomeAccount, Account}}
        MMain.NT.AccountDefault = Account.NomeAccount
        MMain.NT.DBDefault = "shop"
        Assert.True(MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, Errore), Errore.MessaggioErrore)
        ' The second save overwrites the one row; an account is kept only while its database file is there.
        Account.TokenAccount = "t2"
        ' Worked example: the token goes from "t1" to "t2" between the two saves, and after the
        ' reload "t2" shows that the one row was overwritten.
        Assert.True(MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, Errore), Errore.MessaggioErrore)
        ' Closing the store's connection lets the reload below open the file anew.
        MMain.NT.CNMCP.Close()

        ' A new instance forgets everything held in memory, so every value checked after the
        ' reload must come from MCP.mdb.
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        ' Path.Combine followed by "\MCP.mdb" gives the same string as the path used for the save.
        MMain.NT.PercorsoMCP = Path.Combine(Cartella, "Data") & "\MCP.mdb"
        ' Besides returning the accounts keyed by name, loading also restores AccountDefault and
        ' DBDefault, as the next two assertions show.
        Dim Letti As Dictionary(Of String, CPocketSell.CSettaggi) = MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore)
        MMain.NT.CNMCP.Close()
        Assert.True(Letti IsNot Nothing, Errore.MessaggioErrore)
        Assert.Equal("mario@mail.example", MMain.NT.AccountDefault)
        Assert.Equal("shop", MMain.NT.DBDefault)
        Assert.Equal("t2", Letti("mario@mail.example").TokenAccount)
        ' The system's label survives the save and reload, as the first entry in the account's
        ' Sistemi.
        Assert.Equal("Shop", Letti("mario@mail.example").Sistemi(0).Etichetta)
    End Sub

End Class
