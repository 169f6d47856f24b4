''' <summary>
''' A signature field of a card: a caption and a pad the signature is drawn on with the mouse or pen.
''' </summary>
Partial Friend Class CFirma
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
