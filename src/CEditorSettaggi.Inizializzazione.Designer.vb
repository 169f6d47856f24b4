Partial Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla utilizzando l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject5 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject6 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject7 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject8 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject9 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject10 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject11 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject12 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject13 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject14 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject15 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject16 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject17 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject18 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject19 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject20 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject21 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject22 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject23 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject24 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.VGridControl2 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepositoryItemHyperLinkEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.RepositoryItemSpinEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.RepositoryItemCheckedComboBoxEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit()
        Me.RepositoryItemComboBox4 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.category = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row52 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row28 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row37 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row39 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row40 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category6 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row26 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row27 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category5 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row23 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row24 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category7 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row29 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row30 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row33 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row34 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row54 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row47 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row38 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row35 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row48 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category8 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row43 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row45 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row46 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row44 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.RepositoryItemHyperLinkEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.VGridControl1 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.RepositoryItemColorEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.row25 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category1 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row1 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row2 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category2 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row3 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row4 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row5 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row6 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row7 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row8 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row9 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category3 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row10 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row11 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row12 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row13 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row14 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row15 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row16 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row17 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row18 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category4 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row19 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row20 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row21 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row22 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.VGridControl3 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.RepositoryItemComboBox2 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RepositoryItemHyperLinkEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit()
        Me.RepositoryItemComboBox3 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RepositoryItemCheckEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemButtonEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepositoryItemButtonEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepositoryItemButtonEdit4 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.category10 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row32 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row31 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row36 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row49 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row51 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row50 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category9 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row41 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row42 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.category11 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row53 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.category12 = New DevExpress.XtraVerticalGrid.Rows.CategoryRow()
        Me.row55 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        CType(Me.VGridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemHyperLinkEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemHyperLinkEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.VGridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemColorEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.VGridControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'VGridControl2
        '
        Me.VGridControl2.Appearance.BandBorder.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.BandBorder.Options.UseFont = True
        Me.VGridControl2.Appearance.Category.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.Category.Options.UseFont = True
        Me.VGridControl2.Appearance.CategoryExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.CategoryExpandButton.Options.UseFont = True
        Me.VGridControl2.Appearance.DisabledRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.DisabledRecordValue.Options.UseFont = True
        Me.VGridControl2.Appearance.DisabledRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.DisabledRow.Options.UseFont = True
        Me.VGridControl2.Appearance.Empty.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.Empty.Options.UseFont = True
        Me.VGridControl2.Appearance.ExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.ExpandButton.Options.UseFont = True
        Me.VGridControl2.Appearance.FixedLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.FixedLine.Options.UseFont = True
        Me.VGridControl2.Appearance.FocusedCell.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.FocusedCell.Options.UseFont = True
        Me.VGridControl2.Appearance.FocusedRecord.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.FocusedRecord.Options.UseFont = True
        Me.VGridControl2.Appearance.FocusedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.FocusedRow.Options.UseFont = True
        Me.VGridControl2.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.HideSelectionRow.Options.UseFont = True
        Me.VGridControl2.Appearance.HorzLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.HorzLine.Options.UseFont = True
        Me.VGridControl2.Appearance.ModifiedRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.ModifiedRecordValue.Options.UseFont = True
        Me.VGridControl2.Appearance.ModifiedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.ModifiedRow.Options.UseFont = True
        Me.VGridControl2.Appearance.PressedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.PressedRow.Options.UseFont = True
        Me.VGridControl2.Appearance.ReadOnlyRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.ReadOnlyRecordValue.Options.UseFont = True
        Me.VGridControl2.Appearance.ReadOnlyRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.ReadOnlyRow.Options.UseFont = True
        Me.VGridControl2.Appearance.RecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.RecordValue.Options.UseFont = True
        Me.VGridControl2.Appearance.RowHeaderPanel.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.RowHeaderPanel.Options.UseFont = True
        Me.VGridControl2.Appearance.VertLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl2.Appearance.VertLine.Options.UseFont = True
        Me.VGridControl2.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.VGridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl2.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView
        Me.VGridControl2.Location = New System.Drawing.Point(15, 15)
        Me.VGridControl2.LookAndFeel.SkinName = "Foggy"
        Me.VGridControl2.LookAndFeel.UseDefaultLookAndFeel = False
        Me.VGridControl2.Margin = New System.Windows.Forms.Padding(15, 15, 7, 7)
        Me.VGridControl2.Name = "VGridControl2"
        Me.VGridControl2.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1, Me.RepositoryItemButtonEdit1, Me.RepositoryItemComboBox1, Me.RepositoryItemTextEdit1, Me.RepositoryItemHyperLinkEdit2, Me.RepositoryItemSpinEdit1, Me.RepositoryItemCheckedComboBoxEdit1, Me.RepositoryItemComboBox4})
        Me.VGridControl2.Rows.AddRange(New DevExpress.XtraVerticalGrid.Rows.BaseRow() {Me.category, Me.row52, Me.row, Me.row28, Me.row37, Me.row39, Me.row40, Me.category6, Me.row26, Me.row27, Me.category5, Me.row23, Me.row24, Me.category7, Me.row29, Me.row30, Me.row33, Me.row34, Me.row54, Me.row47, Me.row38, Me.row35, Me.row48, Me.category8, Me.category12})
        Me.VGridControl2.Size = New System.Drawing.Size(331, 422)
        Me.VGridControl2.TabIndex = 11
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = False
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        Me.RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemComboBox1
        '
        Me.RepositoryItemComboBox1.AutoHeight = False
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        Me.RepositoryItemComboBox1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Mask.EditMask = "d"
        Me.RepositoryItemTextEdit1.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'RepositoryItemHyperLinkEdit2
        '
        Me.RepositoryItemHyperLinkEdit2.AutoHeight = False
        Me.RepositoryItemHyperLinkEdit2.Name = "RepositoryItemHyperLinkEdit2"
        '
        'RepositoryItemSpinEdit1
        '
        Me.RepositoryItemSpinEdit1.AutoHeight = False
        Me.RepositoryItemSpinEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemSpinEdit1.IsFloatValue = False
        Me.RepositoryItemSpinEdit1.Mask.EditMask = "N00"
        Me.RepositoryItemSpinEdit1.Name = "RepositoryItemSpinEdit1"
        '
        'RepositoryItemCheckedComboBoxEdit1
        '
        Me.RepositoryItemCheckedComboBoxEdit1.AutoHeight = False
        Me.RepositoryItemCheckedComboBoxEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemCheckedComboBoxEdit1.Name = "RepositoryItemCheckedComboBoxEdit1"
        '
        'RepositoryItemComboBox4
        '
        Me.RepositoryItemComboBox4.AutoHeight = False
        Me.RepositoryItemComboBox4.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox4.Name = "RepositoryItemComboBox4"
        Me.RepositoryItemComboBox4.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'category
        '
        Me.category.Height = 25
        Me.category.Name = "category"
        Me.category.Properties.Caption = "Cloud"
        '
        'row52
        '
        Me.row52.Height = 25
        Me.row52.Name = "row52"
        Me.row52.Properties.Caption = "Token Sync"
        '
        'row
        '
        Me.row.Height = 25
        Me.row.Name = "row"
        Me.row.Properties.Caption = "Rielabora dati ricevuti"
        Me.row.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row28
        '
        Me.row28.Height = 25
        Me.row28.Name = "row28"
        Me.row28.Properties.Caption = "Sincronizza su salvataggi"
        Me.row28.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row37
        '
        Me.row37.Height = 25
        Me.row37.Name = "row37"
        Me.row37.Properties.Caption = "Sincronizza in apertura e chiusura"
        Me.row37.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row39
        '
        Me.row39.Height = 25
        Me.row39.Name = "row39"
        Me.row39.Properties.Caption = "Sincronizza ogni numero di minuti"
        Me.row39.Properties.RowEdit = Me.RepositoryItemSpinEdit1
        '
        'row40
        '
        Me.row40.Height = 25
        Me.row40.Name = "row40"
        Me.row40.Properties.Caption = "Ore compensazione sincronia"
        Me.row40.Properties.RowEdit = Me.RepositoryItemSpinEdit1
        '
        'category6
        '
        Me.category6.Height = 25
        Me.category6.Name = "category6"
        Me.category6.Properties.Caption = "Proxy"
        '
        'row26
        '
        Me.row26.Height = 25
        Me.row26.Name = "row26"
        Me.row26.Properties.Caption = "Proxy"
        '
        'row27
        '
        Me.row27.Height = 25
        Me.row27.Name = "row27"
        Me.row27.Properties.Caption = "Porta proxy"
        Me.row27.Properties.RowEdit = Me.RepositoryItemTextEdit1
        '
        'category5
        '
        Me.category5.Height = 25
        Me.category5.Name = "category5"
        Me.category5.Properties.Caption = "Backup"
        '
        'row23
        '
        Me.row23.Height = 25
        Me.row23.Name = "row23"
        Me.row23.Properties.Caption = "Cartella Backup"
        Me.row23.Properties.ReadOnly = False
        Me.row23.Properties.RowEdit = Me.RepositoryItemButtonEdit1
        '
        'row24
        '
        Me.row24.Height = 25
        Me.row24.Name = "row24"
        Me.row24.Properties.Caption = "Tipo Backup"
        Me.row24.Properties.RowEdit = Me.RepositoryItemComboBox1
        '
        'category7
        '
        Me.category7.Height = 25
        Me.category7.Name = "category7"
        Me.category7.Properties.Caption = "File"
        '
        'row29
        '
        Me.row29.Height = 25
        Me.row29.Name = "row29"
        Me.row29.Properties.Caption = "Salva file dentro db"
        Me.row29.Properties.ReadOnly = False
        Me.row29.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row30
        '
        Me.row30.Height = 25
        Me.row30.Name = "row30"
        Me.row30.Properties.Caption = "Cartella file"
        Me.row30.Properties.ReadOnly = False
        Me.row30.Properties.RowEdit = Me.RepositoryItemButtonEdit1
        '
        'row33
        '
        Me.row33.Height = 25
        Me.row33.Name = "row33"
        Me.row33.Properties.Caption = "Scarica file su Sync"
        Me.row33.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row34
        '
        Me.row34.Height = 25
        Me.row34.Name = "row34"
        Me.row34.Properties.Caption = "Scarica tutti i file"
        Me.row34.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit2
        '
        'row54
        '
        Me.row54.Height = 25
        Me.row54.Name = "row54"
        Me.row54.Properties.Caption = "Ricarica tutti i file"
        Me.row54.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit2
        '
        'row47
        '
        Me.row47.Height = 25
        Me.row47.Name = "row47"
        Me.row47.Properties.Caption = "Crea thumb immagini su sincro"
        Me.row47.Properties.RowEdit = Me.RepositoryItemCheckEdit1
        '
        'row38
        '
        Me.row38.Height = 25
        Me.row38.Name = "row38"
        Me.row38.Properties.Caption = "Ricrea miniature immagini"
        Me.row38.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit2
        '
        'row35
        '
        Me.row35.Height = 25
        Me.row35.Name = "row35"
        Me.row35.Properties.Caption = "Esporta tutti i file"
        Me.row35.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit2
        '
        'row48
        '
        Me.row48.Height = 25
        Me.row48.Name = "row48"
        Me.row48.Properties.Caption = "Dimensione thumb"
        Me.row48.Properties.RowEdit = Me.RepositoryItemSpinEdit1
        '
        'category8
        '
        Me.category8.ChildRows.AddRange(New DevExpress.XtraVerticalGrid.Rows.BaseRow() {Me.row43, Me.row45, Me.row46, Me.row44})
        Me.category8.Height = 25
        Me.category8.Name = "category8"
        Me.category8.Properties.Caption = "Elaborazione AI"
        Me.category8.Visible = False
        '
        'row43
        '
        Me.row43.Height = 25
        Me.row43.Name = "row43"
        Me.row43.Properties.Caption = "Chiave API AI"
        '
        'row45
        '
        Me.row45.Height = 25
        Me.row45.Name = "row45"
        Me.row45.Properties.Caption = "Modello AI"
        '
        'row46
        '
        Me.row46.Height = 25
        Me.row46.Name = "row46"
        Me.row46.Properties.Caption = "Servizi AI"
        '
        'row44
        '
        Me.row44.Height = 25
        Me.row44.Name = "row44"
        Me.row44.Properties.Caption = "Utenti"
        Me.row44.Properties.RowEdit = Me.RepositoryItemCheckedComboBoxEdit1
        '
        'RepositoryItemHyperLinkEdit3
        '
        Me.RepositoryItemHyperLinkEdit3.AutoHeight = False
        Me.RepositoryItemHyperLinkEdit3.Name = "RepositoryItemHyperLinkEdit3"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel6, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1061, 496)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.VGridControl1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel5, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(353, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(353, 496)
        Me.TableLayoutPanel2.TabIndex = 14
        '
        'VGridControl1
        '
        Me.VGridControl1.Appearance.BandBorder.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.BandBorder.Options.UseFont = True
        Me.VGridControl1.Appearance.Category.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.Category.Options.UseFont = True
        Me.VGridControl1.Appearance.CategoryExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.CategoryExpandButton.Options.UseFont = True
        Me.VGridControl1.Appearance.DisabledRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.DisabledRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.DisabledRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.DisabledRow.Options.UseFont = True
        Me.VGridControl1.Appearance.Empty.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.Empty.Options.UseFont = True
        Me.VGridControl1.Appearance.ExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.ExpandButton.Options.UseFont = True
        Me.VGridControl1.Appearance.FixedLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.FixedLine.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedCell.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.FocusedCell.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedRecord.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.FocusedRecord.Options.UseFont = True
        Me.VGridControl1.Appearance.FocusedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.FocusedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.HideSelectionRow.Options.UseFont = True
        Me.VGridControl1.Appearance.HorzLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.HorzLine.Options.UseFont = True
        Me.VGridControl1.Appearance.ModifiedRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.ModifiedRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.ModifiedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.ModifiedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.PressedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.PressedRow.Options.UseFont = True
        Me.VGridControl1.Appearance.ReadOnlyRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.ReadOnlyRecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.ReadOnlyRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.ReadOnlyRow.Options.UseFont = True
        Me.VGridControl1.Appearance.RecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.RecordValue.Options.UseFont = True
        Me.VGridControl1.Appearance.RowHeaderPanel.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.RowHeaderPanel.Options.UseFont = True
        Me.VGridControl1.Appearance.VertLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl1.Appearance.VertLine.Options.UseFont = True
        Me.VGridControl1.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.VGridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl1.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView
        Me.VGridControl1.Location = New System.Drawing.Point(7, 15)
        Me.VGridControl1.LookAndFeel.SkinName = "Foggy"
        Me.VGridControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.VGridControl1.Margin = New System.Windows.Forms.Padding(7, 15, 7, 7)
        Me.VGridControl1.Name = "VGridControl1"
        Me.VGridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemColorEdit1, Me.RepositoryItemCheckEdit2})
        Me.VGridControl1.Rows.AddRange(New DevExpress.XtraVerticalGrid.Rows.BaseRow() {Me.row25, Me.category1, Me.row1, Me.row2, Me.category2, Me.row3, Me.row4, Me.row5, Me.row6, Me.row7, Me.row8, Me.row9, Me.category3, Me.row10, Me.row11, Me.row12, Me.row13, Me.row14, Me.row15, Me.row16, Me.row17, Me.row18, Me.category4, Me.row19, Me.row20, Me.row21, Me.row22})
        Me.VGridControl1.Size = New System.Drawing.Size(339, 422)
        Me.VGridControl1.TabIndex = 12
        '
        'RepositoryItemColorEdit1
        '
        Me.RepositoryItemColorEdit1.AutoHeight = False
        Me.RepositoryItemColorEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemColorEdit1.Name = "RepositoryItemColorEdit1"
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        Me.RepositoryItemCheckEdit2.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'row25
        '
        Me.row25.Height = 25
        Me.row25.Name = "row25"
        Me.row25.Properties.Caption = "Visualizza benvenuto"
        Me.row25.Properties.RowEdit = Me.RepositoryItemCheckEdit2
        '
        'category1
        '
        Me.category1.Height = 25
        Me.category1.Name = "category1"
        Me.category1.Properties.Caption = "Colori"
        '
        'row1
        '
        Me.row1.Height = 25
        Me.row1.Name = "row1"
        Me.row1.Properties.Caption = "Colore Sfondo"
        Me.row1.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row2
        '
        Me.row2.Height = 25
        Me.row2.Name = "row2"
        Me.row2.Properties.Caption = "Colore sfondo finestre"
        Me.row2.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'category2
        '
        Me.category2.Height = 25
        Me.category2.Name = "category2"
        Me.category2.Properties.Caption = "Colori Campi"
        '
        'row3
        '
        Me.row3.Height = 25
        Me.row3.Name = "row3"
        Me.row3.Properties.Caption = "Testo"
        Me.row3.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row4
        '
        Me.row4.Height = 25
        Me.row4.Name = "row4"
        Me.row4.Properties.Caption = "Sfondo"
        Me.row4.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row5
        '
        Me.row5.Height = 25
        Me.row5.Name = "row5"
        Me.row5.Properties.Caption = "Testo su Focus"
        Me.row5.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row6
        '
        Me.row6.Height = 25
        Me.row6.Name = "row6"
        Me.row6.Properties.Caption = "Sfondo su Focus"
        Me.row6.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row7
        '
        Me.row7.Height = 25
        Me.row7.Name = "row7"
        Me.row7.Properties.Caption = "Etichetta"
        Me.row7.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row8
        '
        Me.row8.Height = 25
        Me.row8.Name = "row8"
        Me.row8.Properties.Caption = "Bordo"
        Me.row8.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row9
        '
        Me.row9.Height = 25
        Me.row9.Name = "row9"
        Me.row9.Properties.Caption = "Disattivato"
        Me.row9.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'category3
        '
        Me.category3.Height = 25
        Me.category3.Name = "category3"
        Me.category3.Properties.Caption = "Colori Griglia"
        '
        'row10
        '
        Me.row10.Height = 25
        Me.row10.Name = "row10"
        Me.row10.Properties.Caption = "Testo"
        Me.row10.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row11
        '
        Me.row11.Height = 25
        Me.row11.Name = "row11"
        Me.row11.Properties.Caption = "Sfondo"
        Me.row11.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row12
        '
        Me.row12.Height = 25
        Me.row12.Name = "row12"
        Me.row12.Properties.Caption = "Testo su Focus"
        Me.row12.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row13
        '
        Me.row13.Height = 25
        Me.row13.Name = "row13"
        Me.row13.Properties.Caption = "Sfondo su Focus"
        Me.row13.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row14
        '
        Me.row14.Height = 25
        Me.row14.Name = "row14"
        Me.row14.Properties.Caption = "Testo su Selezione"
        Me.row14.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row15
        '
        Me.row15.Height = 25
        Me.row15.Name = "row15"
        Me.row15.Properties.Caption = "Sfondo su Selezione"
        Me.row15.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row16
        '
        Me.row16.Height = 25
        Me.row16.Name = "row16"
        Me.row16.Properties.Caption = "Testo colonna Indice"
        Me.row16.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row17
        '
        Me.row17.Height = 25
        Me.row17.Name = "row17"
        Me.row17.Properties.Caption = "Sfondo colonna Indice"
        Me.row17.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row18
        '
        Me.row18.Height = 25
        Me.row18.Name = "row18"
        Me.row18.Properties.Caption = "Filtro"
        Me.row18.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'category4
        '
        Me.category4.Height = 25
        Me.category4.Name = "category4"
        Me.category4.Properties.Caption = "Menù di Navigazione"
        '
        'row19
        '
        Me.row19.Height = 25
        Me.row19.Name = "row19"
        Me.row19.Properties.Caption = "Sfondo"
        Me.row19.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row20
        '
        Me.row20.Height = 25
        Me.row20.Name = "row20"
        Me.row20.Properties.Caption = "Raggruppamento"
        Me.row20.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row21
        '
        Me.row21.Height = 25
        Me.row21.Name = "row21"
        Me.row21.Properties.Caption = "su Hover"
        Me.row21.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'row22
        '
        Me.row22.Height = 25
        Me.row22.Name = "row22"
        Me.row22.Properties.Caption = "su Selezione"
        Me.row22.Properties.RowEdit = Me.RepositoryItemColorEdit1
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.SimpleButton4, 1, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 444)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(353, 52)
        Me.TableLayoutPanel5.TabIndex = 13
        '
        'SimpleButton4
        '
        Me.SimpleButton4.AllowFocus = False
        Me.SimpleButton4.Appearance.BackColor = System.Drawing.Color.SteelBlue
        Me.SimpleButton4.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.SimpleButton4.Appearance.ForeColor = System.Drawing.Color.White
        Me.SimpleButton4.Appearance.Options.UseBackColor = True
        Me.SimpleButton4.Appearance.Options.UseFont = True
        Me.SimpleButton4.Appearance.Options.UseForeColor = True
        Me.SimpleButton4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleButton4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButton4.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SimpleButton4.Location = New System.Drawing.Point(183, 7)
        Me.SimpleButton4.LookAndFeel.SkinName = "Foggy"
        Me.SimpleButton4.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.SimpleButton4.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SimpleButton4.Margin = New System.Windows.Forms.Padding(7, 7, 7, 15)
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.Size = New System.Drawing.Size(163, 30)
        Me.SimpleButton4.TabIndex = 13
        Me.SimpleButton4.Text = "OK"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.VGridControl3, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel4, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(706, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(355, 496)
        Me.TableLayoutPanel3.TabIndex = 15
        '
        'VGridControl3
        '
        Me.VGridControl3.Appearance.BandBorder.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.BandBorder.Options.UseFont = True
        Me.VGridControl3.Appearance.Category.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.Category.Options.UseFont = True
        Me.VGridControl3.Appearance.CategoryExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.CategoryExpandButton.Options.UseFont = True
        Me.VGridControl3.Appearance.DisabledRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.DisabledRecordValue.Options.UseFont = True
        Me.VGridControl3.Appearance.DisabledRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.DisabledRow.Options.UseFont = True
        Me.VGridControl3.Appearance.Empty.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.Empty.Options.UseFont = True
        Me.VGridControl3.Appearance.ExpandButton.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.ExpandButton.Options.UseFont = True
        Me.VGridControl3.Appearance.FixedLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.FixedLine.Options.UseFont = True
        Me.VGridControl3.Appearance.FocusedCell.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.FocusedCell.Options.UseFont = True
        Me.VGridControl3.Appearance.FocusedRecord.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.FocusedRecord.Options.UseFont = True
        Me.VGridControl3.Appearance.FocusedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.FocusedRow.Options.UseFont = True
        Me.VGridControl3.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.HideSelectionRow.Options.UseFont = True
        Me.VGridControl3.Appearance.HorzLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.HorzLine.Options.UseFont = True
        Me.VGridControl3.Appearance.ModifiedRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.ModifiedRecordValue.Options.UseFont = True
        Me.VGridControl3.Appearance.ModifiedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.ModifiedRow.Options.UseFont = True
        Me.VGridControl3.Appearance.PressedRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.PressedRow.Options.UseFont = True
        Me.VGridControl3.Appearance.ReadOnlyRecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.ReadOnlyRecordValue.Options.UseFont = True
        Me.VGridControl3.Appearance.ReadOnlyRow.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.ReadOnlyRow.Options.UseFont = True
        Me.VGridControl3.Appearance.RecordValue.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.RecordValue.Options.UseFont = True
        Me.VGridControl3.Appearance.RowHeaderPanel.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.RowHeaderPanel.Options.UseFont = True
        Me.VGridControl3.Appearance.VertLine.Font = New System.Drawing.Font("Calibri", 11!)
        Me.VGridControl3.Appearance.VertLine.Options.UseFont = True
        Me.VGridControl3.Cursor = System.Windows.Forms.Cursors.SizeNS
        Me.VGridControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl3.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView
        Me.VGridControl3.Location = New System.Drawing.Point(7, 15)
        Me.VGridControl3.LookAndFeel.SkinName = "Foggy"
        Me.VGridControl3.LookAndFeel.UseDefaultLookAndFeel = False
        Me.VGridControl3.Margin = New System.Windows.Forms.Padding(7, 15, 15, 7)
        Me.VGridControl3.Name = "VGridControl3"
        Me.VGridControl3.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemComboBox2, Me.RepositoryItemHyperLinkEdit1, Me.RepositoryItemComboBox3, Me.RepositoryItemCheckEdit3, Me.RepositoryItemHyperLinkEdit3, Me.RepositoryItemButtonEdit2, Me.RepositoryItemButtonEdit3, Me.RepositoryItemButtonEdit4})
        Me.VGridControl3.Rows.AddRange(New DevExpress.XtraVerticalGrid.Rows.BaseRow() {Me.category10, Me.row32, Me.row31, Me.row36, Me.row49, Me.row51, Me.row50, Me.category9, Me.row41, Me.row42, Me.category11, Me.row53})
        Me.VGridControl3.Size = New System.Drawing.Size(333, 422)
        Me.VGridControl3.TabIndex = 13
        '
        'RepositoryItemComboBox2
        '
        Me.RepositoryItemComboBox2.AutoHeight = False
        Me.RepositoryItemComboBox2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox2.Name = "RepositoryItemComboBox2"
        Me.RepositoryItemComboBox2.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemHyperLinkEdit1
        '
        Me.RepositoryItemHyperLinkEdit1.AutoHeight = False
        Me.RepositoryItemHyperLinkEdit1.Name = "RepositoryItemHyperLinkEdit1"
        '
        'RepositoryItemComboBox3
        '
        Me.RepositoryItemComboBox3.AutoHeight = False
        Me.RepositoryItemComboBox3.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox3.Name = "RepositoryItemComboBox3"
        Me.RepositoryItemComboBox3.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemCheckEdit3
        '
        Me.RepositoryItemCheckEdit3.AutoHeight = False
        Me.RepositoryItemCheckEdit3.Name = "RepositoryItemCheckEdit3"
        Me.RepositoryItemCheckEdit3.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        Me.RepositoryItemCheckEdit3.ValueChecked = 1
        Me.RepositoryItemCheckEdit3.ValueUnchecked = 0
        '
        'RepositoryItemButtonEdit2
        '
        Me.RepositoryItemButtonEdit2.AutoHeight = False
        Me.RepositoryItemButtonEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", 0, Nothing, True), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, SerializableAppearanceObject6, SerializableAppearanceObject7, SerializableAppearanceObject8, "", 1, Nothing, True)})
        Me.RepositoryItemButtonEdit2.Name = "RepositoryItemButtonEdit2"
        Me.RepositoryItemButtonEdit2.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemButtonEdit3
        '
        Me.RepositoryItemButtonEdit3.AutoHeight = False
        Me.RepositoryItemButtonEdit3.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject9, SerializableAppearanceObject10, SerializableAppearanceObject11, SerializableAppearanceObject12, "", 0, Nothing, True), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject13, SerializableAppearanceObject14, SerializableAppearanceObject15, SerializableAppearanceObject16, "", 1, Nothing, True)})
        Me.RepositoryItemButtonEdit3.Name = "RepositoryItemButtonEdit3"
        Me.RepositoryItemButtonEdit3.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RepositoryItemButtonEdit4
        '
        Me.RepositoryItemButtonEdit4.AutoHeight = False
        Me.RepositoryItemButtonEdit4.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject17, SerializableAppearanceObject18, SerializableAppearanceObject19, SerializableAppearanceObject20, "", 0, Nothing, True), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject21, SerializableAppearanceObject22, SerializableAppearanceObject23, SerializableAppearanceObject24, "", 1, Nothing, True)})
        Me.RepositoryItemButtonEdit4.Name = "RepositoryItemButtonEdit4"
        Me.RepositoryItemButtonEdit4.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'category10
        '
        Me.category10.Height = 25
        Me.category10.Name = "category10"
        '
        'row32
        '
        Me.row32.Height = 25
        Me.row32.Name = "row32"
        Me.row32.Properties.Caption = "Lingua"
        Me.row32.Properties.RowEdit = Me.RepositoryItemComboBox3
        '
        'row31
        '
        Me.row31.Height = 25
        Me.row31.Name = "row31"
        Me.row31.Properties.Caption = "Valuta"
        Me.row31.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit1
        '
        'row36
        '
        Me.row36.Height = 25
        Me.row36.Name = "row36"
        Me.row36.Properties.Caption = "Download Beta"
        Me.row36.Properties.RowEdit = Me.RepositoryItemCheckEdit3
        Me.row36.Visible = False
        '
        'row49
        '
        Me.row49.Height = 25
        Me.row49.Name = "row49"
        Me.row49.Properties.Caption = "Tabella lingua campi"
        Me.row49.Properties.ReadOnly = False
        Me.row49.Properties.RowEdit = Me.RepositoryItemButtonEdit2
        '
        'row51
        '
        Me.row51.Height = 25
        Me.row51.Name = "row51"
        Me.row51.Properties.Caption = "Campo Chiave traduzione"
        Me.row51.Properties.RowEdit = Me.RepositoryItemButtonEdit4
        '
        'row50
        '
        Me.row50.Height = 25
        Me.row50.Name = "row50"
        Me.row50.Properties.Caption = "Sigla lingua speciale campi"
        Me.row50.Properties.RowEdit = Me.RepositoryItemButtonEdit3
        Me.row50.Visible = False
        '
        'category9
        '
        Me.category9.Height = 25
        Me.category9.Name = "category9"
        Me.category9.Properties.Caption = "Update"
        '
        'row41
        '
        Me.row41.Height = 25
        Me.row41.Name = "row41"
        Me.row41.Properties.Caption = "Scarica aggiornamenti"
        Me.row41.Properties.RowEdit = Me.RepositoryItemCheckEdit3
        '
        'row42
        '
        Me.row42.Height = 25
        Me.row42.Name = "row42"
        Me.row42.Properties.Caption = "Scarico manuale"
        Me.row42.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit3
        '
        'category11
        '
        Me.category11.Height = 25
        Me.category11.Name = "category11"
        Me.category11.Properties.Caption = "Editor"
        '
        'row53
        '
        Me.row53.Height = 25
        Me.row53.Name = "row53"
        Me.row53.Properties.Caption = "Template web"
        Me.row53.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit1
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.SimpleButton3, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 444)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(355, 52)
        Me.TableLayoutPanel4.TabIndex = 14
        '
        'SimpleButton3
        '
        Me.SimpleButton3.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.SimpleButton3.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.SimpleButton3.Appearance.ForeColor = System.Drawing.Color.White
        Me.SimpleButton3.Appearance.Options.UseBackColor = True
        Me.SimpleButton3.Appearance.Options.UseFont = True
        Me.SimpleButton3.Appearance.Options.UseForeColor = True
        Me.SimpleButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleButton3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButton3.ImageLocation = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SimpleButton3.Location = New System.Drawing.Point(184, 7)
        Me.SimpleButton3.LookAndFeel.SkinName = "Foggy"
        Me.SimpleButton3.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.SimpleButton3.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SimpleButton3.Margin = New System.Windows.Forms.Padding(7, 7, 15, 15)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(156, 30)
        Me.SimpleButton3.TabIndex = 13
        Me.SimpleButton3.Text = "Guida"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.VGridControl2, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(353, 496)
        Me.TableLayoutPanel6.TabIndex = 16
        '
        'category12
        '
        Me.category12.ChildRows.AddRange(New DevExpress.XtraVerticalGrid.Rows.BaseRow() {Me.row55})
        Me.category12.Height = 25
        Me.category12.Name = "category12"
        Me.category12.Properties.Caption = "Varie"
        '
        'row55
        '
        Me.row55.Height = 25
        Me.row55.Name = "row55"
        Me.row55.Properties.Caption = "Reset griglie"
        Me.row55.Properties.RowEdit = Me.RepositoryItemHyperLinkEdit2
        '
        'CEditorSettaggi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CEditorSettaggi"
        Me.Size = New System.Drawing.Size(1061, 496)
        CType(Me.VGridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemHyperLinkEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemHyperLinkEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.VGridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemColorEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        CType(Me.VGridControl3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemHyperLinkEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
