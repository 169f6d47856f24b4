''' <summary>
''' The program's input box (shown through NT.CINPUT): a question, a text box and OK/Cancel.
''' Valore holds the text confirmed with OK (or Enter); Cancel, Esc or closing the window give "".
''' </summary>
Partial Friend Class FInputBox

    Public Valore As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Imposta(ByVal Messaggio As String, Optional ByVal ValoreDefault As String = "", Optional ByVal Password As Boolean = False)
        Text = MMain.NomeProgramma
        Label1.Text = Messaggio
        TextBox1.Text = ValoreDefault
        TextBox1.UseSystemPasswordChar = Password
        TextBox1.SelectAll()
        Button1.Text = MMain.NT.TR("CANCEL")
        Button2.Text = MMain.NT.TR("OK")
        ActiveControl = TextBox1
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Valore = TextBox1.Text
        Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Valore = ""
        Close()
    End Sub

End Class
