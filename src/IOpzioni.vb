''' <summary>
''' An options panel: whether it holds unsaved changes, and how it saves them.
''' </summary>
Friend Interface IOpzioni
    ReadOnly Property MODATT As Boolean
    Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
End Interface
