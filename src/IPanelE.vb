''' <summary>
''' A panel an external library adds to a record card.
''' </summary>
Friend Interface IPanelE
    Function Delete(errore As CZenrerex.CError) As Boolean
End Interface
