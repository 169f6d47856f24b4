''' <summary>The start wizard opens on its first page for a new installation, as Sub Main opens it.</summary>
Public Class FStartTests

    <Fact>
    Public Sub NuovaInstallazione_ApreLaPrimaPaginaDiBenvenuto()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        Dim F As New FStart
        F.Storia = FStart.TipoStoria.NuovaInstallazione
        F.Show()
        Application.DoEvents()
        Assert.Same(F.XtraTabPage1, F.XtraTabControl1.SelectedTabPage)
        Assert.Equal("Welcome to Zenrerex", F.Label1.Text)
        Assert.False(F.NavIndietro.Visible)
        F.Close()
    End Sub

End Class
