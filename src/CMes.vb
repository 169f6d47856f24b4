''' <summary>
''' Declares one shared string constant whose text is EXITSAVEDATA.
''' </summary>
Friend Module CMes
    Public Const M_EXITSALVADATI As String = "EXITSAVEDATA"
End Module
