''' <summary>
''' A compiled VB script (NT.GeneraScript): program, card, card-field and table-row events.
''' </summary>
Friend Interface IScript
    ''' <summary>
    ''' Each overload takes the main window, core object and data layer, then a card, card and
    ''' field, or table and row; failures come back through errore.
    ''' </summary>
    Function Execute(FM As FMain, NT As CPocketSell, DB As CDati, ByRef errore As CPocketSell.CErrore) As Boolean
    Function Execute(FM As FMain, NT As CPocketSell, DB As CDati, Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
    Function Execute(FM As FMain, NT As CPocketSell, DB As CDati, Dettaglio As IDettaglio, Campo As CDati.CCampoControllo, ByRef errore As CPocketSell.CErrore) As Boolean
    Function Execute(FM As FMain, NT As CPocketSell, DB As CDati, Tabella As CTabella, Riga As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
End Interface
