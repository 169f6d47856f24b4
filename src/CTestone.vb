''' <summary>
''' A large text box with a placeholder caption above the text, an optional button at its right
''' and an optional password mode. Enter raises PremutoInvio, the button raises PremutoBottone.
''' </summary>
Partial Friend Class CTestone
    Inherits UserControl

    Public Event PremutoInvio()
    Public Event PremutoBottone()

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The caption shown above the text.</summary>
    Public Property PlaceHolder As String
        Get
            Return Label1.Text
        End Get
        Set(value As String)
            Label1.Text = value
        End Set
    End Property

    Public Property TestoInserito As String
        Get
            Return TextBox1.Text
        End Get
        Set(value As String)
            TextBox1.Text = value
        End Set
    End Property

    ''' <summary>The font of the text.</summary>
    Public Property Carattere As Font
        Get
            Return TextBox1.Font
        End Get
        Set(value As Font)
            If Not IsNothing(value) Then TextBox1.Font = value
        End Set
    End Property

    Public Property ColoreSfondo As Color
        Get
            Return TextBox1.BackColor
        End Get
        Set(value As Color)
            TextBox1.BackColor = value
            Panel1.BackColor = value
        End Set
    End Property

    Private _UsaCarPassword As Boolean = False
    ''' <summary>True hides the text behind password characters.</summary>
    Public Property UsaCarPassword As Boolean
        Get
            Return _UsaCarPassword
        End Get
        Set(value As Boolean)
            _UsaCarPassword = value
            TextBox1.UseSystemPasswordChar = value
        End Set
    End Property

    ''' <summary>True shows the button at the right of the text.</summary>
    Public Property UsaPulsante As Boolean
        Get
            Return Button1.Visible
        End Get
        Set(value As Boolean)
            Button1.Visible = value
        End Set
    End Property

    ''' <summary>True shows the text of a password box in clear, False hides it again.</summary>
    Public Sub VediPassword(Vedi As Boolean)
        TextBox1.UseSystemPasswordChar = _UsaCarPassword And Not Vedi
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            RaiseEvent PremutoInvio()
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        RaiseEvent PremutoBottone()
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        TextBox1.Focus()
    End Sub

End Class
