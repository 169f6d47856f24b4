<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEDettaglioMobile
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.TABPrincipale = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.CeSchemaMobile1 = New Zenrerex.CESezioneMobile()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.CeSchemaMobile2 = New Zenrerex.CESezioneMobile()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.CeSchemaMobile3 = New Zenrerex.CESezioneMobile()
        Me.CeSchemaMobile4 = New Zenrerex.CESezioneMobile()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContenitoreTAB.SuspendLayout()
        Me.TABPrincipale.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.SimpleButton1, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.SimpleButton4, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.SimpleButton2, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ContenitoreTAB, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(900, 650)
        Me.TableLayoutPanel1.TabIndex = 0
        Me.TableLayoutPanel1.SetColumnSpan(Me.ContenitoreTAB, 4)
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.Label1.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButton1.Margin = New System.Windows.Forms.Padding(5)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.TabIndex = 1
        Me.SimpleButton1.Text = "ACTIONS"
        '
        'SimpleButton4
        '
        Me.SimpleButton4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButton4.Margin = New System.Windows.Forms.Padding(5)
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.TabIndex = 2
        Me.SimpleButton4.Text = "SAVE"
        '
        'SimpleButton2
        '
        Me.SimpleButton2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButton2.Margin = New System.Windows.Forms.Padding(5)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.TabIndex = 3
        Me.SimpleButton2.Text = "CLOSE"
        '
        'ContenitoreTAB
        '
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTAB.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitoreTAB.Name = "ContenitoreTAB"
        Me.ContenitoreTAB.SelectedTabPage = Me.TABPrincipale
        Me.ContenitoreTAB.TabIndex = 4
        Me.ContenitoreTAB.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TABPrincipale})
        '
        'TABPrincipale
        '
        Me.TABPrincipale.Controls.Add(Me.TableLayoutPanel2)
        Me.TABPrincipale.Name = "TABPrincipale"
        Me.TABPrincipale.Text = "MAIN"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.CeSchemaMobile1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'CeSchemaMobile1
        '
        Me.CeSchemaMobile1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CeSchemaMobile1.Margin = New System.Windows.Forms.Padding(0)
        Me.CeSchemaMobile1.Name = "CeSchemaMobile1"
        Me.CeSchemaMobile1.TabIndex = 0
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.67!))
        Me.TableLayoutPanel3.Controls.Add(Me.CeSchemaMobile2, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel4, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'CeSchemaMobile2
        '
        Me.CeSchemaMobile2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CeSchemaMobile2.Margin = New System.Windows.Forms.Padding(0)
        Me.CeSchemaMobile2.Name = "CeSchemaMobile2"
        Me.CeSchemaMobile2.TabIndex = 0
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.CeSchemaMobile3, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.CeSchemaMobile4, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.TabIndex = 1
        '
        'CeSchemaMobile3
        '
        Me.CeSchemaMobile3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CeSchemaMobile3.Margin = New System.Windows.Forms.Padding(0)
        Me.CeSchemaMobile3.Name = "CeSchemaMobile3"
        Me.CeSchemaMobile3.TabIndex = 0
        '
        'CeSchemaMobile4
        '
        Me.CeSchemaMobile4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CeSchemaMobile4.Margin = New System.Windows.Forms.Padding(0)
        Me.CeSchemaMobile4.Name = "CeSchemaMobile4"
        Me.CeSchemaMobile4.TabIndex = 1
        '
        'CEDettaglioMobile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CEDettaglioMobile"
        Me.Size = New System.Drawing.Size(900, 650)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TABPrincipale.ResumeLayout(False)
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContenitoreTAB.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
