Imports Newtonsoft.Json.Linq

''' <summary>
''' The expression and trigger engine of record cards (MMain.CE).
''' </summary>
Friend Class CEspressioni

    Public Enum TipoFunzione
        Nessuna = 0
    End Enum

End Class
