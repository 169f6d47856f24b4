Imports System.IO

''' <summary>Packet files: what NT.InstallaFilePacchetto refuses before anything reaches the database, a data packet imported twice, and a database exported and installed again.</summary>
Public Class PacchettiTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own folder
    ''' under the system temp path, named with a fresh GUID.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-packet-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' MMain.NT is shared state, so each test replaces it with a new CPocketSell before running.
    ''' Its temp path is set inside the test folder, ends with a separator, and is created at once.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.PercorsoTemp = Path.Combine(Cartella, "temp") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(MMain.NT.PercorsoTemp)
    End Sub

    ''' <summary>
    ''' Builds a zip with DotNetZip, adding one text entry per dictionary pair, and returns the
    ''' saved path. Entry names are passed as given, so a name such as "../outside.txt" keeps its
    ''' parent-folder segment.
    ''' </summary>
    Private Function Pacchetto(Nome As String, Voci As Dictionary(Of String, String)) As String
        Dim Percorso As String = Path.Combine(Cartella, Nome)
        Using Zip As New Ionic.Zip.ZipFile
            For Each V In Voci
                Zip.AddEntry(V.Key, V.Value)
            Next
            Zip.Save(Percorso)
        End Using
        Return Percorso
    End Function

    <Fact>
    Public Sub InstallaFilePacchetto_RifiutaUnaVoceFuoriDallaCartella()
        Dim Errore As New CPocketSell.CErrore
        ' The packet holds a normal estrazione.txt next to an entry whose name climbs out of the
        ' extraction folder.
        Dim P As String = Pacchetto("evil.zrx", New Dictionary(Of String, String) From {{"estrazione.txt", "{}"}, {"../outside.txt", "x"}})
        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, New CSistema, P, Errore))
        ' Refusal must happen before any entry is written. Neither the escaping file beside the
        ' folder nor the harmless estrazione.txt in the temp path may exist afterwards.
        Assert.Equal("E365D", Errore.CodiceErrore)
        Assert.False(File.Exists(Path.Combine(Cartella, "outside.txt")))
        Assert.False(File.Exists(Path.Combine(MMain.NT.PercorsoTemp, "estrazione.txt")))
    End Sub

    <Fact>
    Public Sub InstallaFilePacchetto_RifiutaDatiDiUnAltroSeme()
        Dim Errore As New CPocketSell.CErrore
        Dim Sistema As New CSistema With {.Seme = "SEED-A"}
        ' The packet's seed is SEED-B while the target system's seed is SEED-A, so the import is
        ' refused with E296.
        Dim P As String = Pacchetto("data.zrx", New Dictionary(Of String, String) From {{"estrazione.txt", "{""import_data"": [], ""seed"": ""SEED-B""}"}})
        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, Sistema, P, Errore))
        Assert.Equal("E296", Errore.CodiceErrore)

        ' The same Errore object is reused. A packet without estrazione.txt must set the code to
        ' E365DA, replacing the earlier E296.
        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, Sistema, Pacchetto("empty.zrx", New Dictionary(Of String, String) From {{"other.txt", "x"}}), Errore))
        Assert.Equal("E365DA", Errore.CodiceErrore)
    End Sub

    <Fact>
    Public Sub PacchettoDati_AggiornaLaRigaConLeStesseChiavi()
        Dim Errore As New CPocketSell.CErrore
        Programma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example"}
        Dim A As CSistema = SistemaConClienti(Account, "Strong-Pass-123", Errore)
        ' The same row is imported twice, first with prezzo 3.5 and then with 4. Because keys_list
        ' names only "nome", the second import matches the existing Rossi row, so one row remains
        ' and it holds 4.0.
        For Each Prezzo As String In {"3.5", "4"}
            ' Prezzo is spliced in without quotes, so it reaches the JSON as a number.
            Dim Dati As String = "{""import_data"": 1, ""seed"": """ & A.Seme & """, ""tablename"": ""clienti"", ""keys_list"": [""nome""], ""values_list"": [{""nome"": ""Rossi"", ""prezzo"": " & Prezzo & "}]}"
            ' Errore.MessaggioErrore is the assertion's failure text, so a failed import shows its
            ' own message.
            Assert.True(MMain.NT.InstallaFilePacchetto(Account, A, Pacchetto("dati" & Prezzo & ".zrx", New Dictionary(Of String, String) From {{"estrazione.txt", Dati}}), Errore), Errore.MessaggioErrore)
        Next
        Dim T As DataTable = A.Tabella("SELECT prezzo FROM clienti WHERE nome='Rossi'")
        Assert.Equal(1, T.Rows.Count)
        Assert.Equal(4.0, CDbl(T.Rows(0)("prezzo")))
        A.CN.Close()
    End Sub

    <Fact>
    Public Sub DataBaseEsportato_SiInstallaInUnNuovoSistemaConRigheFileEValute()
        Dim Errore As New CPocketSell.CErrore
        Programma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example"}
        Dim A As CSistema = SistemaConClienti(Account, "Strong-Pass-123", Errore)
        SalvaCliente(A, Nothing, "Rossi", Errore)
        Assert.True(MMain.DB.InserisciFile(A, "*logo*", "logo1", "logo1.png", New Bitmap(4, 4), CDati.CTEMPFile.TipoFile.Immagine, MMain.NT.NTID, Errore), Errore.MessaggioErrore)
        ' Structure and data, as the menu exports them, with the logo among the packet's files.
        Dim P As String = Path.Combine(Cartella, "shop." & MMain.EstensionePacchetto)
        Dim Logo As New Dictionary(Of String, List(Of Object())) From {{"*logo*", New List(Of Object())}}
        Assert.True(MMain.NT.SalvaPacchetto(P, New CSincro().EstraiDataBase(A, True, Errore), Errore, Logo), Errore.MessaggioErrore)

        ' The start wizard makes a new database from the packet file.
        Dim F As New FStart With {.SAccount = Account}
        ' Gives the wizard "Copy" as input text. The result is checked below to have a system name
        ' different from A's.
        F.CTestone7.TestoInserito = "Copy"
        Assert.True(F.CreaDBDaTemplate(P, False, Errore), Errore.MessaggioErrore)
        Dim B As CSistema = F.SSistema
        Assert.NotEqual(A.NomeSistema, B.NomeSistema)
        Assert.Equal("Rossi", B.Tabella("SELECT nome FROM clienti").Rows(0)("nome"))
        ' The 4x4 bitmap stored under "*logo*"/"logo1" must travel through the packet into the new
        ' system.
        Assert.NotNull(MMain.DB.RecuperaFile(B, "*logo*", "logo1"))
        ' The currency field takes the culture and currency of this machine.
        Assert.Contains("""CU2""", CStr(B.Tabella("SELECT param FROM so_fields WHERE fieldname='prezzo'").Rows(0)("param")))
        ' Both connections are closed before the test ends.
        A.CN.Close()
        B.CN.Close()
    End Sub

End Class
