<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEDettaglio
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LA.SuspendLayout()
        Me.SuspendLayout()
        '
        'LA
        '
        Me.LA.ColumnCount = 1
        Me.LA.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LA.Controls.Add(Me.Label1, 0, 0)
        Me.LA.Controls.Add(Me.ContenitoreTAB, 0, 1)
        Me.LA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LA.Location = New System.Drawing.Point(0, 0)
        Me.LA.Margin = New System.Windows.Forms.Padding(0)
        Me.LA.Name = "LA"
        Me.LA.RowCount = 2
        Me.LA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.LA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LA.Size = New System.Drawing.Size(800, 500)
        Me.LA.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.Label1.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 1
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ContenitoreTAB
        '
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTAB.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitoreTAB.Name = "ContenitoreTAB"
        Me.ContenitoreTAB.TabIndex = 0
        '
        'CEDettaglio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.LA)
        Me.Name = "CEDettaglio"
        Me.Size = New System.Drawing.Size(800, 500)
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LA.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LA As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl
End Class
