''' <summary>The PC id read through Scripting.FileSystemObject and the edition check that rests on it.</summary>
Public Class LicenzaTests

    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.PercorsoProgramma = AppDomain.CurrentDomain.BaseDirectory
    End Sub

    <Fact>
    Public Sub PercorsoProgramma_LeggeIlSerialeDelDisco()
        ' SerialePC must be neither empty nor "-1", and it must match a fresh LeggiSerialePC read.
        Assert.NotEqual("", MMain.NT.SerialePC)
        Assert.NotEqual("-1", MMain.NT.SerialePC)
        Assert.Equal(MMain.NT.SerialePC, MMain.NT.LeggiSerialePC())
    End Sub

    <Fact>
    Public Sub ControllaChiavi_UnaChiaveDiUnAltroPCNonDaEdizioni()
        Dim Sistema As New CSistema
        Dim Account As New CPocketSell.CSettaggi
        Account.Sistemi.Add(Sistema)
        ' The key's PC value names another machine, and the key string is only data here.
        Sistema.PortaChiavi.Add(Newtonsoft.Json.Linq.JObject.Parse("{""PC"":""another-pc"",""CH"":""0c7aa758-74c8-4aba-8825-a9a4d15e03ed""}"))
        MMain.NT.AccountMCP.Add("user@mail.example", Account)
        ' VersionePRO starts True so the check can be seen clearing it, together with
        ' VersioneStandard, for another PC's key.
        Sistema.VersionePRO = True
        MMain.NT.ControllaChiavi(Sistema)
        Assert.False(Sistema.VersioneStandard)
        Assert.False(Sistema.VersionePRO)
        ' With Cloud set, the same foreign key no longer blocks the edition, and the second check
        ' sets VersionePRO.
        Sistema.Cloud = True
        MMain.NT.ControllaChiavi(Sistema)
        Assert.True(Sistema.VersionePRO)
    End Sub

End Class
