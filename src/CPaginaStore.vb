Partial Friend Class CPaginaStore
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>Loads the components offered for this database.</summary>
    Friend Function CaricaStore(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
