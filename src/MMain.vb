''' <summary>
''' The program's globals: the core objects, names and codes, links, flags, fonts and colours.
''' </summary>
Friend Module MMain

    Public NT As CPocketSell
    Public FM As FMain
    Public DB As CDati
    Public LUA As CLUA
    Public CE As CEspressioni
    Public Errore As CPocketSell.CErrore

    ' Sub Main (create NT, read settings and accounts, show FStart or FMain) comes with the start-up issue.

End Module
