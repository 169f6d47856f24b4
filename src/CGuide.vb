''' <summary>
''' Holds only GuideType, whose values are File = 0 and Collegamento = 1.
''' </summary>
Friend Class CGuide
    Public Enum GuideType
        File = 0
        Collegamento = 1
    End Enum
End Class
