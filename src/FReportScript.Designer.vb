<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FReportScript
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
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.LabelErrore = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelErrore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelErrore.Height = 24
        Me.LabelErrore.ForeColor = System.Drawing.Color.Red
        Me.LabelErrore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Controls.Add(Me.ContenitoreTAB)
        Me.Controls.Add(Me.LabelErrore)
        Me.ClientSize = New System.Drawing.Size(900, 650)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FReportScript"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents LabelErrore As System.Windows.Forms.Label
End Class
