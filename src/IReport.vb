''' <summary>
''' A script report page: filter grid, processing and row scripts.
''' </summary>
Friend Interface IReport
    Sub Aggiorna()
    Sub ControllaValori(F As FSceltaSuVGriglia)
    Sub AzioneScript(TestoScript As String)
    Sub Process()
    Function Impostazioni(StringaImpostazioni As String, ByRef errore As CPocketSell.CErrore) As String
End Interface
