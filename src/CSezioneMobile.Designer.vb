<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSezioneMobile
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
        Me.Contenitore = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.PannelloContenitore = New System.Windows.Forms.Panel()
        Me.Contenitore.SuspendLayout()
        Me.SuspendLayout()
        '
        'Contenitore
        '
        Me.Contenitore.AutoScroll = True
        Me.Contenitore.Controls.Add(Me.PannelloContenitore)
        Me.Contenitore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Contenitore.Location = New System.Drawing.Point(0, 0)
        Me.Contenitore.Name = "Contenitore"
        Me.Contenitore.Size = New System.Drawing.Size(400, 200)
        Me.Contenitore.TabIndex = 0
        '
        'PannelloContenitore
        '
        Me.PannelloContenitore.Location = New System.Drawing.Point(0, 0)
        Me.PannelloContenitore.Margin = New System.Windows.Forms.Padding(0)
        Me.PannelloContenitore.Name = "PannelloContenitore"
        Me.PannelloContenitore.Size = New System.Drawing.Size(400, 10)
        Me.PannelloContenitore.TabIndex = 0
        '
        'CSezioneMobile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.Contenitore)
        Me.Name = "CSezioneMobile"
        Me.Size = New System.Drawing.Size(400, 200)
        Me.Contenitore.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Contenitore As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents PannelloContenitore As System.Windows.Forms.Panel
End Class
