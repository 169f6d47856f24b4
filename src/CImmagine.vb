''' <summary>
''' An image field of a card: a caption and the picture, loaded from a file or the clipboard.
''' </summary>
Partial Friend Class CImmagine
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
