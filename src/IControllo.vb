''' <summary>
''' What a cell of a card layout needs from any control placed in it: its cell, its height
''' (-1 = share the height left) and the card it belongs to.
''' </summary>
Friend Interface IControllo
    Property Cella As CCella
    Property AltezzaControllo As Integer
    Property Dettaglio As IDettaglio
End Interface
