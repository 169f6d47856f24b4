Imports MoonSharp.Interpreter

''' <summary>
''' The Lua host (MMain.LUA, MoonSharp): builds and runs scripts and hands the program's objects to them.
''' </summary>
Friend Class CLUA

    ''' <summary>A Lua script of a table or of the program.</summary>
    Friend Class CScriptLUA
    End Class

    ''' <summary>The record card a script sees as "dataview".</summary>
    Friend Class DataView
    End Class

    ''' <summary>The field a script sees as "datafield".</summary>
    Friend Class DataField
    End Class

    ''' <summary>The table row a script sees as "datarow".</summary>
    Friend Class DataRow
    End Class

    ''' <summary>The table grid a script sees as "tableview".</summary>
    Friend Class TableView
    End Class

    ''' <summary>The user a script sees as "datauser".</summary>
    Friend Class DataUser
    End Class

    ''' <summary>The grid row a report row script sees as "viewrow".</summary>
    Friend Class ViewRow
    End Class

    ''' <summary>The filter grid of a script report.</summary>
    Friend Class FilterTable
    End Class

    ''' <summary>The result grid of a script report.</summary>
    Friend Class ReportTable
    End Class

    ''' <summary>A document a print script builds.</summary>
    Friend Class Document
    End Class

End Class
