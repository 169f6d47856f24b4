''' <summary>
''' A tool an external library adds: for the program, a table row or a record card.
''' </summary>
Friend Interface IToolE
    Enum ToolType
        Program = 0
        TableRow = 1
        FormDetail = 2
    End Enum
    ReadOnly Property Type As ToolType
    ReadOnly Property TableName As String
    ReadOnly Property ToolName As String
    Function ExecuteTableRow(Tabella As CZenrerex.CTableView, Riga As Object, errore As CZenrerex.CError) As Boolean
    Function ExecuteDetail(Dettaglio As CZenrerex.CDetail, errore As CZenrerex.CError) As Boolean
End Interface
