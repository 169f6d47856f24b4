<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CEditorModuli
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CTabella1 = New Zenrerex.CTabella()
        Me.SuspendLayout()
        Me.CTabella1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.CTabella1)
        Me.Name = "CEditorModuli"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents CTabella1 As Zenrerex.CTabella
End Class
