Partial Friend Class CEditorScriptLUA
    Implements IOpzioni

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            Return CTabella1.MODATT
        End Get
    End Property

    ''' <summary>When True the next load also rebuilds the grid's columns.</summary>
    Friend Property PrimoCaricamento As Boolean = True

    ''' <summary>Loads the Lua scripts (so_scriptslua) into the grid.</summary>
    Friend Function CaricaScript(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>Writes the changed rows back to the database.</summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        Throw New NotImplementedException()
    End Function
End Class
