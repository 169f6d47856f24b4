''' <summary>
''' A field placed in a cell of the card layout editor.
''' </summary>
Friend Interface IECampo
    Property AltezzaControllo As Integer
    Property Cella As CECella
    Property Margini As Padding
    Property DockC As DockStyle
    Sub Ridimensiona()
End Interface
