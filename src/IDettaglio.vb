''' <summary>
''' A record card (CDettaglio, CDettaglioMobile): its table, fields, state and the window it lives in.
''' </summary>
Friend Interface IDettaglio
    Property NomeTabella As String
    Property GGUID As String
    Property ElencoCampi As Dictionary(Of String, CDati.CCampoControllo)
    Property TabellaDB As CDati.CTabellaDB
End Interface
