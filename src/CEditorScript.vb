Partial Friend Class CEditorScript
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>Saves one so_scripts row with a new tid and the current user, and clears its NN flag.</summary>
    Public Function SalvaRiga(Riga As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Riga("tid") = MMain.NT.NTID()
            Riga("ut") = MMain.NT.Sistema.NomeUtente
            If Not MMain.DB.SalvaDatiRiga("so_scripts", Riga, MMain.NT.Sistema, errore, Nothing, False) Then Return False
            Riga("NN") = False
        Catch ex As Exception
            errore.CodiceErrore = "E273"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
End Class
