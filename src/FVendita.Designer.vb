<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FVendita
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
        Me.TextBoxPrezzi = New System.Windows.Forms.TextBox()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Height = 40
        Me.Label1.Font = New System.Drawing.Font("Calibri", 14.0!)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TextBoxPrezzi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxPrezzi.Multiline = True
        Me.TextBoxPrezzi.ReadOnly = True
        Me.TextBoxPrezzi.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 48
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.Controls.Add(Me.TextBoxPrezzi)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(640, 360)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FVendita"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrezzi As System.Windows.Forms.TextBox
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
End Class
