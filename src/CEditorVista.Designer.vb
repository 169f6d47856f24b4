<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CEditorVista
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
        Me.CTabella3 = New Zenrerex.CTabella()
        Me.SuspendLayout()
        Me.CTabella3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.CTabella3)
        Me.Name = "CEditorVista"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents CTabella3 As Zenrerex.CTabella
End Class
