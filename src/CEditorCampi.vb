Partial Friend Class CEditorCampi
    Implements IOpzioni

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            Return CTabella1.MODATT
        End Get
    End Property

    ''' <summary>Loads the fields (so_fields) into the grid.</summary>
    Friend Function CaricaCampi(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>Writes the changed rows back to the database.</summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        Throw New NotImplementedException()
    End Function
End Class
