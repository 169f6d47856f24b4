Friend Class CStampa
    ''' <summary>
    ''' Builds the print DatiStampa (a so_prints layout) of the card Dettaglio into a text control:
    ''' fields and tables of the card, plus the values in Valori. Returns Nothing and fills errore
    ''' on failure.
    ''' </summary>
    Public Function Stampa(Sistema As CSistema, DatiStampa As Object, Dettaglio As IDettaglio, Valori As Dictionary(Of String, Object), Unisci As Boolean, ByRef errore As CPocketSell.CErrore, Visualizza As Boolean) As TXTextControl.TextControl
        Throw New NotImplementedException()
    End Function
End Class
