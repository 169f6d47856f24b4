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
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Equal(MMain.NT.TRI("WELCOME2"), F.Label1.Text)
        Assert.Equal(MMain.SchermataInizialebk2, F.Label1.BackColor)
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Equal(MMain.NT.TRI("WELCOME3"), F.Label1.Text)
        Utente.Clicca(F.TileNavPane1, F.NavAvanti)
        Assert.Same(F.XtraTabPage5, F.XtraTabControl1.SelectedTabPage)
        F.Close()
    End Sub

End Class
