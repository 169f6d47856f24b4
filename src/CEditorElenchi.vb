Partial Friend Class CEditorElenchi
    Implements IOpzioni

    Private _MODATT As Boolean = False

    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            Return _MODATT
        End Get
    End Property

    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        Throw New NotImplementedException()
    End Function
End Class
