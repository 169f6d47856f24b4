Partial Friend Class FSpaziofinito
    Public Enum TipoFinito
        Utenti = 0
    End Enum
End Class
