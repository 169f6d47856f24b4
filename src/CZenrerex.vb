''' <summary>
''' What the program hands to external libraries (sections, tools, panels): the error object, and
''' wrappers of a table grid and of a record card.
''' </summary>
Friend Class CZenrerex

    ''' <summary>The error an external library reports.</summary>
    Friend Class CError
        Public Property Message As String = ""
    End Class

    ''' <summary>A table grid handed to an external tool.</summary>
    Friend Class CTableView
        Public Property Tabella As CTabella
    End Class

    ''' <summary>A record card handed to an external tool.</summary>
    Friend Class CDetail
        Public Property Dettaglio As IDettaglio
    End Class

End Class
