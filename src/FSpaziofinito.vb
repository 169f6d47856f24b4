Partial Friend Class FSpaziofinito
    ''' <summary>Which cloud limit was reached.</summary>
    Public Enum TipoFinito
        Utenti = 0
    End Enum

    ''' <summary>
    ''' Tipo is read only in OnLoad, so it must be set before the window is shown; Utenti is the
    ''' default and the only case handled there.
    ''' </summary>
    Public Tipo As TipoFinito = TipoFinito.Utenti

    Public Sub New()
        InitializeComponent()
        Text = MMain.NomeProgramma
        SimpleButtonChiudi.Text = MMain.NT.TR("CLOSE")
        SimpleButtonAcquista.Text = MMain.NT.TR("REQUEST")
        ' Esc acts as the Close button, so it closes the window without offering the upgrade.
        CancelButton = SimpleButtonChiudi
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Select Case Tipo
            Case TipoFinito.Utenti
                Label1.Text = MMain.NT.TR("LIMITNUMBERUSER")
        End Select
    End Sub

    ''' <summary>Offers the plan with more room (the cloud purchase window).</summary>
    Private Sub SimpleButtonAcquista_Click(sender As Object, e As EventArgs) Handles SimpleButtonAcquista.Click
        ' The window is asked to close before UpgradeCloud is called with an empty text.
        Close()
        MMain.FM.UpgradeCloud("")
    End Sub

    Private Sub SimpleButtonChiudi_Click(sender As Object, e As EventArgs) Handles SimpleButtonChiudi.Click
        Close()
    End Sub
End Class
