''' <summary>CPocketSell.CErrore: the message takes the code in front and queues the error for support.</summary>
Public Class CErroreTests

    ''' <summary>
    ''' The constructor puts a newly made CPocketSell in MMain.NT, with a language, a current
    ''' account and a CSistema, so the queue counts in each test are taken on that new instance.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.AccountAttuale = "user@mail.example"
        MMain.NT.Sistema = New CSistema
    End Sub

    <Fact>
    Public Sub MessaggioErrore_MetteIlCodiceDavantiEAccodaLErrore()
        Dim Errore As New CPocketSell.CErrore
        Errore.CodiceErrore = "E120"
        Errore.MessaggioErrore = "disk full"
        Assert.Equal("E120 - disk full", Errore.MessaggioErrore)
        Assert.Equal(1, MMain.NT.ElencoMessaggiErrori.Count)
        Assert.Equal("E120", MMain.NT.ElencoMessaggiErrori(0)("codice"))

        ' Setting an empty message keeps the earlier text, as the next assertion shows. Reset then
        ' puts the code back to E000 and clears the message.
        Errore.MessaggioErrore = ""
        Assert.Equal("E120 - disk full", Errore.MessaggioErrore)
        Errore.Reset()
        Assert.Equal("E000", Errore.CodiceErrore)
        Assert.Equal("", Errore.MessaggioErrore)
    End Sub

    <Fact>
    Public Sub MessaggioErrore_NonAccodaICodiciInterni()
        Dim Errore As New CPocketSell.CErrore
        ' A code like LIMIT_DEMO still goes in front of the message but adds nothing to
        ' ElencoMessaggiErroRi, as the Empty assertion requires.
        Errore.CodiceErrore = "LIMIT_DEMO"
        Errore.MessaggioErrore = "limit reached"
        Assert.Equal("LIMIT_DEMO - limit reached", Errore.MessaggioErrore)
        Assert.Empty(MMain.NT.ElencoMessaggiErrori)
    End Sub

End Class
