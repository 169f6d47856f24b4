Partial Friend Class CElencoReport
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("ACTIONS")
    End Sub

    ''' <summary>Loads the script reports the user may run into the list on the left.</summary>
    Friend Function CaricaReport(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
