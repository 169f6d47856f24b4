<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FCampo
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
        Me.VGridControl1 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.row = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row11 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row12 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.VGridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl1.Rows.Add(Me.row)
        Me.VGridControl1.Rows.Add(Me.row11)
        Me.VGridControl1.Rows.Add(Me.row12)
        Me.row11.Visible = False
        Me.row12.Visible = False
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton2)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton1)
        Me.SimpleButton1.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButton2.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.VGridControl1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(480, 520)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FCampo"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents VGridControl1 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents row As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row11 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row12 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
End Class
