<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CReportScript
	Inherits System.Windows.Forms.UserControl

	'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

	'Richiesto da Progettazione Windows Form
	Private components As System.ComponentModel.IContainer

	'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
	'Può essere modificata in Progettazione Windows Form.  
	'Non modificarla nell'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.VGridControl1 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.Griglia = New DevExpress.XtraGrid.GridControl()
        Me.VistaGriglia = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        CType(Me.VGridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Griglia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VistaGriglia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'VGridControl1
        '
        Me.VGridControl1.Appearance.BandBorder.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.BandBorder.Options.UseFont = True
        Me.VGridControl1.Appearance.Category.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.Category.Options.UseFont = True
        Me.VGridControl1.Appearance.CategoryExpandButton.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.CategoryExpandButton.Options.UseFont = True
        Me.VGridControl1.Appearance.DisabledRecordValue.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.DisabledRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.DisabledRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.DisabledRow.Options.UseFont = True
        Me.VGridControl1.Appearance.Empty.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.Empty.Options.UseFont = True
        Me.VGridControl1.Appearance.ExpandButton.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.ExpandButton.Options.UseFont = True
        Me.VGridControl1.Appearance.FixedLine.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.FixedLine.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedCell.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.FocusedCell.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedRecord.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.FocusedRecord.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.FocusedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.HideSelectionRow.Options.UseFont = True
        Me.VGridControl1.Appearance.HorzLine.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.HorzLine.Options.UseFont = True
        Me.VGridControl1.Appearance.ModifiedRecordValue.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.ModifiedRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.ModifiedRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.ModifiedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.PressedRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.PressedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.ReadOnlyRecordValue.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.ReadOnlyRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.ReadOnlyRow.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.ReadOnlyRow.Options.UseFont = True
        Me.VGridControl1.Appearance.RecordValue.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.RecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.RowHeaderPanel.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.RowHeaderPanel.Options.UseFont = True
        Me.VGridControl1.Appearance.VertLine.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VGridControl1.Appearance.VertLine.Options.UseFont = True
        Me.VGridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl1.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView
        Me.VGridControl1.Location = New System.Drawing.Point(10, 10)
        Me.VGridControl1.LookAndFeel.SkinName = "Foggy"
        Me.VGridControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.VGridControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.VGridControl1.Name = "VGridControl1"
        Me.VGridControl1.Size = New System.Drawing.Size(285, 478)
        Me.VGridControl1.TabIndex = 11
        '
        'Griglia
        '
        Me.Griglia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Griglia.Location = New System.Drawing.Point(5, 10)
        Me.Griglia.LookAndFeel.SkinName = "Foggy"
        Me.Griglia.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Griglia.MainView = Me.VistaGriglia
        Me.Griglia.Margin = New System.Windows.Forms.Padding(0)
        Me.Griglia.Name = "Griglia"
        Me.Griglia.Size = New System.Drawing.Size(431, 478)
        Me.Griglia.TabIndex = 12
        Me.Griglia.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.VistaGriglia})
        '
        'VistaGriglia
        '
        Me.VistaGriglia.Appearance.GroupFooter.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold)
        Me.VistaGriglia.Appearance.GroupFooter.Options.UseFont = True
        Me.VistaGriglia.Appearance.HeaderPanel.Font = New System.Drawing.Font("Calibri", 10.0!, System.Drawing.FontStyle.Bold)
        Me.VistaGriglia.Appearance.HeaderPanel.Options.UseFont = True
        Me.VistaGriglia.Appearance.Row.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.VistaGriglia.Appearance.Row.Options.UseFont = True
        Me.VistaGriglia.ColumnPanelRowHeight = 40
        Me.VistaGriglia.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.VistaGriglia.GridControl = Me.Griglia
        Me.VistaGriglia.Name = "VistaGriglia"
        Me.VistaGriglia.OptionsMenu.EnableFooterMenu = False
        Me.VistaGriglia.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.VistaGriglia.OptionsView.ColumnAutoWidth = False
        Me.VistaGriglia.OptionsView.RowAutoHeight = True
        Me.VistaGriglia.OptionsView.ShowAutoFilterRow = True
        Me.VistaGriglia.OptionsView.ShowGroupPanel = False
        Me.VistaGriglia.RowHeight = 25
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.VGridControl1)
        Me.SplitContainer1.Panel1.Padding = New System.Windows.Forms.Padding(10, 10, 5, 10)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Griglia)
        Me.SplitContainer1.Panel2.Padding = New System.Windows.Forms.Padding(5, 10, 10, 10)
        Me.SplitContainer1.Size = New System.Drawing.Size(750, 498)
        Me.SplitContainer1.SplitterDistance = 300
        Me.SplitContainer1.TabIndex = 13
        '
        'CReportScript
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "CReportScript"
        Me.Size = New System.Drawing.Size(750, 498)
        CType(Me.VGridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Griglia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VistaGriglia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VGridControl1 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents Griglia As DevExpress.XtraGrid.GridControl
    Friend WithEvents VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

End Class
