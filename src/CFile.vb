''' <summary>
''' A file field of a card: a caption and the file name, with buttons to attach, open and remove the file.
''' </summary>
Partial Friend Class CFile
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
