Partial Friend Class CEditorInfo
    Implements IOpzioni

    Private _MODATT As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            Return _MODATT
        End Get
    End Property

    ''' <summary>Builds one tab per page of the database's info table.</summary>
    Friend Function CaricaInfo(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        Throw New NotImplementedException()
    End Function
End Class
