Partial Friend Class FMessaggio
    Public Enum TipoPulsanti
        OK = 0
        OKAnnulla = 1
        SINO = 2
        SINOAnnulla = 3
    End Enum

    Public Enum TipoIcona
        Info = 0
        Domanda = 1
        Errore = 2
        Critico = 3
    End Enum

    Public Enum TipoMessaggio
        Ok = 0
        Si = 1
        No = 2
        Annulla = 3
    End Enum
End Class
