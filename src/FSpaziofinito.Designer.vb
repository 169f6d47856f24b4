<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FSpaziofinito
    Inherits DevExpress.XtraEditors.XtraForm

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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButtonChiudi = New System.Windows.Forms.Button()
        Me.SimpleButtonAcquista = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonChiudi)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonAcquista)
        Me.SimpleButtonChiudi.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButtonAcquista.Size = New System.Drawing.Size(140, 32)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(440, 200)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FSpaziofinito"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButtonChiudi As System.Windows.Forms.Button
    Friend WithEvents SimpleButtonAcquista As System.Windows.Forms.Button
End Class
