Partial Friend Class CElencoStampe
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>Loads the print layouts (so_prints), one tab per open layout.</summary>
    Friend Function CaricaStampe(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
