''' <summary>The main window's wait switch, under every name the code calls it by.</summary>
Public Class FMainTests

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

End Class
