''' <summary>The wait window of the main form's splash manager: its caption and description are set through SetCaption/SetDescription.</summary>
Partial Friend Class WaitForm1

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
