''' <summary>
''' The web template of the open database: the welcome web view's HTML
''' (CSistema.welcomewebview_html, kept in so_settings param "webview_html").
''' </summary>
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
        TextBox1.Text = MMain.NT.Sistema.welcomewebview_html
    End Sub

    ''' <summary>Saves the web template with the database's other settings and closes.</summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        MMain.NT.Sistema.welcomewebview_html = TextBox1.Text
        If Not MMain.NT.Sistema.SalvaSettaggiSO(MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        Close()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        Close()
    End Sub
End Class
