''' <summary>
''' A field of a vertical-grid section of a mobile card: caption and value on one line; an image, signature or file value is kept in Immagine.
''' </summary>
Partial Friend Class CRigaVerticale
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
