<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FAnteprimaStampa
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
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TextControl1 = New TXTextControl.TextControl()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButtonChiudi = New System.Windows.Forms.Button()
        Me.SimpleButtonPDF = New System.Windows.Forms.Button()
        Me.SimpleButtonMail = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LabelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelControl1.Height = 28
        Me.TextControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonChiudi)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonPDF)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonMail)
        Me.SimpleButtonChiudi.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButtonPDF.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButtonMail.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.TextControl1)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FAnteprimaStampa"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextControl1 As TXTextControl.TextControl
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButtonChiudi As System.Windows.Forms.Button
    Friend WithEvents SimpleButtonPDF As System.Windows.Forms.Button
    Friend WithEvents SimpleButtonMail As System.Windows.Forms.Button
End Class
