Partial Friend Class CImportatoreDati
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>Starts the import of a file into the table NomeTabella, with Descrizione as its title.</summary>
    Friend Sub LanciaImportaTabella(NomeTabella As String, Descrizione As String)
        Throw New NotImplementedException()
    End Sub
End Class
