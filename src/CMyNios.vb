Partial Friend Class CMyNios
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        CTabella1.TabellaDati = New DataTable
    End Sub

    ''' <summary>Reloads from the cloud the packages the account has published.</summary>
    Friend Sub Aggiorna()
        Throw New NotImplementedException()
    End Sub
End Class
