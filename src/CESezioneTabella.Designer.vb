<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CESezioneTabella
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.SchemaSuperiore = New Zenrerex.CESezioneMobile()
        Me.SchemaInferiore = New Zenrerex.CESezioneMobile()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SchemaSuperiore, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.SchemaInferiore, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(600, 500)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'SchemaSuperiore
        '
        Me.SchemaSuperiore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SchemaSuperiore.Margin = New System.Windows.Forms.Padding(0)
        Me.SchemaSuperiore.Name = "SchemaSuperiore"
        Me.SchemaSuperiore.TabIndex = 0
        '
        'SchemaInferiore
        '
        Me.SchemaInferiore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SchemaInferiore.Margin = New System.Windows.Forms.Padding(0)
        Me.SchemaInferiore.Name = "SchemaInferiore"
        Me.SchemaInferiore.TabIndex = 1
        '
        'CESezioneTabella
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CESezioneTabella"
        Me.Size = New System.Drawing.Size(600, 500)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SchemaSuperiore As Zenrerex.CESezioneMobile
    Friend WithEvents SchemaInferiore As Zenrerex.CESezioneMobile
End Class
