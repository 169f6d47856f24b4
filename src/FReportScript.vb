Partial Friend Class FReportScript
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>Shows an error message in the window's status line.</summary>
    Public Sub VisualizzaErrore(Messaggio As String)
        LabelErrore.Text = Messaggio
    End Sub
End Class
