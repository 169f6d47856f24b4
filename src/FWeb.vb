Partial Friend Class FWeb
    Public Sub New()
        InitializeComponent()
        Text = MMain.NT.TR("WEBTEMPLATE")
        SimpleButtonOK.Text = MMain.NT.TR("SAVE")
        SimpleButtonAnnulla.Text = MMain.NT.TR("CANCEL")
        CancelButton = SimpleButtonAnnulla
    End Sub

    ''' <summary>Loads the database's web template.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Saves the web template and closes.</summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Throw New NotImplementedException()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        Close()
    End Sub
End Class
