<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FEditorElenco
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
        Me.Griglia = New System.Windows.Forms.DataGridView()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButtonOK = New System.Windows.Forms.Button()
        Me.SimpleButtonAnnulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Griglia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Griglia.AllowUserToAddRows = True
        Me.Griglia.AllowUserToDeleteRows = True
        Me.Griglia.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonOK)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonAnnulla)
        Me.SimpleButtonOK.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButtonAnnulla.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.Griglia)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(480, 420)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FEditorElenco"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Griglia As System.Windows.Forms.DataGridView
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButtonOK As System.Windows.Forms.Button
    Friend WithEvents SimpleButtonAnnulla As System.Windows.Forms.Button
End Class
