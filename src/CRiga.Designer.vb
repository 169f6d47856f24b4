<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CRiga
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LA = New System.Windows.Forms.TableLayoutPanel()
        Me.SuspendLayout()
        '
        'LA
        '
        Me.LA.ColumnCount = 1
        Me.LA.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LA.Location = New System.Drawing.Point(0, 0)
        Me.LA.Margin = New System.Windows.Forms.Padding(0)
        Me.LA.Name = "LA"
        Me.LA.RowCount = 1
        Me.LA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LA.Size = New System.Drawing.Size(27, 29)
        Me.LA.TabIndex = 0
        '
        'CRiga
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.LA)
        Me.Name = "CRiga"
        Me.Size = New System.Drawing.Size(27, 29)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LA As System.Windows.Forms.TableLayoutPanel
End Class
