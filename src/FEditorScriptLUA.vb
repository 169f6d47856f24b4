Partial Friend Class FEditorScriptLUA
    Private _Riga As DataRow = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("RUN")
        SimpleButton2.Text = MMain.NT.TR("SAVE")
        NavButton3.Caption = MMain.NT.TR("TABLE")
    End Sub

    ''' <summary>The so_scriptslua row edited; Nothing opens the editor as a free Lua console.</summary>
    Public Property Riga As DataRow
        Get
            Return _Riga
        End Get
        Set(value As DataRow)
            _Riga = value
        End Set
    End Property

    ''' <summary>Shows an error message in the window's status line.</summary>
    Public Sub VisualizzaErrore(Messaggio As String)
        LabelErrore.Text = Messaggio
    End Sub

    ''' <summary>Shows the script of Riga (or the console's text) and clears the status line.</summary>
    Public Sub aggiorna()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Runs the text in the editor with the Lua host.</summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Saves the text into Riga.</summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Throw New NotImplementedException()
    End Sub
End Class
