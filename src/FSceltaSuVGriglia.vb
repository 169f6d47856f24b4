Partial Friend Class FSceltaSuVGriglia
    Public Enum TipoRiga
        Testo = 0
        Password = 1
        Check = 2
        CategorieUtenti = 3
    End Enum
End Class
