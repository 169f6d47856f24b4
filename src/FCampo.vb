Partial Friend Class FCampo
    ''' <summary>The table a new field is created in.</summary>
    Public NomeTabella As String = ""
    ''' <summary>The field edited, or the new field once OK is pressed.</summary>
    Public Campo As CDati.CCampo = Nothing
    ''' <summary>True when OK closed the window with a valid field.</summary>
    Public CampoCorretto As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("CREATEFIELD")
        SimpleButton2.Text = MMain.NT.TR("OK")
    End Sub

    ''' <summary>Fills the rows from Campo (name, label, type, style and parameters).</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Checks the rows and writes them into Campo, then closes.</summary>
    Private Sub SimpleButton_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click, SimpleButton2.Click
        Throw New NotImplementedException()
    End Sub
End Class
