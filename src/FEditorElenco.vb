Partial Friend Class FEditorElenco
    ''' <summary>The list field whose value list (parameter glist) is edited.</summary>
    Public Campo As CDati.CCampoControllo = Nothing
    ''' <summary>True when OK saved the list.</summary>
    Public ElencoSalvato As Boolean = False

    Public Sub New()
        InitializeComponent()
        SimpleButtonOK.Text = MMain.NT.TR("SAVE")
        SimpleButtonAnnulla.Text = MMain.NT.TR("CANCEL")
        CancelButton = SimpleButtonAnnulla
    End Sub

    ''' <summary>Loads the values of the field's list (so_lists) into the grid.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Saves the changed values to so_lists and closes.</summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Throw New NotImplementedException()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        ElencoSalvato = False
        Close()
    End Sub
End Class
