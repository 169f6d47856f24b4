''' <summary>The language tables read through NT.TR and NT.TRI once NT.Lingua is set.</summary>
Public Class TraduzioniTests

    ''' <summary>
    ''' A fresh CPocketSell per test keeps the Lingua set by one test from carrying over to another.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
    End Sub

    <Fact>
    Public Sub TR_DaIlTestoIngleseEDiceLaChiaveCheManca()
        MMain.NT.Lingua = "en"
        Assert.Equal("Press Next to continue", MMain.NT.TR("PRESSFORWTOGO"))
        ' An unknown key comes back unchanged.
        Assert.Equal("NO_SUCH_KEY", MMain.NT.TR("NO_SUCH_KEY"))
    End Sub

    <Fact>
    Public Sub Lingua_SostituisceISegnapostoDelProgrammaEDelPacchetto()
        MMain.NT.Lingua = "de"
        ' Under "de" the expected texts are English, with the program name filled in.
        Assert.Equal("Welcome to Zenrerex", MMain.NT.TRI("WELCOME1"))
        Assert.Equal("zenrerex package (*.zrx)|*.zrx", MMain.NT.TR("FILETYPE2"))
        ' Entry 1 of ListaTipiScript must carry the same text that TR gives for NEWCARD.
        Assert.Equal(MMain.NT.TR("NEWCARD"), MMain.NT.ListaTipiScript(1)(1))
    End Sub

    <Fact>
    Public Sub Lingua_LeggeLaTabellaDellaLinguaScelta()
        MMain.NT.Lingua = "it"
        Assert.Equal("Salva", MMain.NT.TR("SAVE"))
        Assert.Equal("Benvenuto in Zenrerex", MMain.NT.TRI("WELCOME1"))
        MMain.NT.Lingua = "fr"
        ' A separate instance set to "en" shows that the "fr" table gives a different text.
        Assert.NotEqual(MMain.NT.TR("PRESSFORWTOGO"), New CPocketSell With {.Lingua = "en"}.TR("PRESSFORWTOGO"))
    End Sub

End Class
