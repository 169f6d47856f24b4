' Stand-in for DevExpress.XtraBars.Docking2010: the event data of a pressed panel button.
Namespace DevExpress.XtraBars.Docking2010

    Public Class ButtonEventArgs
        Inherits EventArgs

        Public Sub New(button As Object)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As Object
    End Class

End Namespace
