Partial Friend Class WaitForm1
    Public Enum WaitFormCommand
        Nessuno = 0
    End Enum

    Public Sub New()
        InitializeComponent()
        ProgressPanel1.Caption = MMain.NT.TR("WAIT")
    End Sub

    Public Overrides Sub SetCaption(caption As String)
        MyBase.SetCaption(caption)
        ProgressPanel1.Caption = caption
    End Sub

    Public Overrides Sub SetDescription(description As String)
        MyBase.SetDescription(description)
        ProgressPanel1.Description = description
    End Sub
End Class
