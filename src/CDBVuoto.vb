Partial Friend Class CDBVuoto
    ''' <summary>Shown instead of the menu when a database has no module yet.</summary>
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        Label1.Text = MMain.NT.TR("NOFORMSET")
    End Sub
End Class
