<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CElencoStampe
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
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.SuspendLayout()
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.ContenitoreTAB)
        Me.Name = "CElencoStampe"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl
End Class
