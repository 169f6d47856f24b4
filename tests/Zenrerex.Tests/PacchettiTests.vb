Imports System.IO

''' <summary>NT.InstallaFilePacchetto: what it refuses before anything reaches the database.</summary>
Public Class PacchettiTests

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-packet-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.PercorsoTemp = Path.Combine(Cartella, "temp") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(MMain.NT.PercorsoTemp)
    End Sub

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
        Dim P As String = Pacchetto("evil.zrx", New Dictionary(Of String, String) From {{"estrazione.txt", "{}"}, {"../outside.txt", "x"}})
        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, New CSistema, P, Errore))
        Assert.Equal("E365D", Errore.CodiceErrore)
        Assert.False(File.Exists(Path.Combine(Cartella, "outside.txt")))
        Assert.False(File.Exists(Path.Combine(MMain.NT.PercorsoTemp, "estrazione.txt")))
    End Sub

    <Fact>
    Public Sub InstallaFilePacchetto_RifiutaDatiDiUnAltroSeme()
        Dim Errore As New CPocketSell.CErrore
        Dim Sistema As New CSistema With {.Seme = "SEED-A"}
        Dim P As String = Pacchetto("data.zrx", New Dictionary(Of String, String) From {{"estrazione.txt", "{""import_data"": [], ""seed"": ""SEED-B""}"}})
        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, Sistema, P, Errore))
        Assert.Equal("E296", Errore.CodiceErrore)

        Assert.False(MMain.NT.InstallaFilePacchetto(New CPocketSell.CSettaggi, Sistema, Pacchetto("empty.zrx", New Dictionary(Of String, String) From {{"other.txt", "x"}}), Errore))
        Assert.Equal("E365DA", Errore.CodiceErrore)
    End Sub

End Class
