''' <summary>
''' A check field of a card: a caption and a check box.
''' </summary>
Partial Friend Class CCheck
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
