Partial Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMain))
        Dim AlertButton1 As DevExpress.XtraBars.Alerter.AlertButton = New DevExpress.XtraBars.Alerter.AlertButton()
        Me.SplashScreenManager1 = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(Zenrerex.WaitForm1), True, True)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TileNavPane2 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavButton8 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton9 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton6 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton7 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton3 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton10 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton4 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton19 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.TileNavPane1 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavButton2 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton11 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton17 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton16 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.AccordionControl1 = New DevExpress.XtraBars.Navigation.AccordionControl()
        Me.TileNavPane3 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavButton12 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton13 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton14 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavButton15 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextControl1 = New TXTextControl.TextControl()
        Me.TestoCopia = New TXTextControl.TextControl()
        Me.TFineReportC = New TXTextControl.TextControl()
        Me.TFinale = New TXTextControl.TextControl()
        Me.TRigaVuota2 = New TXTextControl.TextControl()
        Me.TRigaVuota = New TXTextControl.TextControl()
        Me.TFinePaginaC = New TXTextControl.TextControl()
        Me.TFineReport = New TXTextControl.TextControl()
        Me.TDettaglioC = New TXTextControl.TextControl()
        Me.TestoMisura = New TXTextControl.TextControl()
        Me.TInizioPaginaC = New TXTextControl.TextControl()
        Me.TFinePagina = New TXTextControl.TextControl()
        Me.TInizioReportC = New TXTextControl.TextControl()
        Me.TInizioReport = New TXTextControl.TextControl()
        Me.TDettaglio = New TXTextControl.TextControl()
        Me.TInizioPagina = New TXTextControl.TextControl()
        Me.TileNavPane4 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavButton5 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.BM = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.PM = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.AdornerUIManager1 = New DevExpress.Utils.VisualEffects.AdornerUIManager(Me.components)
        Me.AL = New DevExpress.XtraBars.Alerter.AlertControl(Me.components)
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.AccordionControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.BM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdornerUIManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplashScreenManager1
        '
        Me.SplashScreenManager1.ClosingDelay = 500
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TileNavPane2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TileNavPane1, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 3)
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Calibri", 13.0!)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(961, 483)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'TileNavPane2
        '
        Me.TileNavPane2.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.TileNavPane2.Appearance.Options.UseBackColor = True
        Me.TileNavPane2.ButtonPadding = New System.Windows.Forms.Padding(12)
        Me.TileNavPane2.Buttons.Add(Me.NavButton8)
        Me.TileNavPane2.Buttons.Add(Me.NavButton9)
        Me.TileNavPane2.Buttons.Add(Me.NavButton6)
        Me.TileNavPane2.Buttons.Add(Me.NavButton7)
        Me.TileNavPane2.Buttons.Add(Me.NavButton3)
        Me.TileNavPane2.Buttons.Add(Me.NavButton10)
        Me.TileNavPane2.Buttons.Add(Me.NavButton4)
        Me.TileNavPane2.Buttons.Add(Me.NavButton19)
        Me.TileNavPane2.DefaultCategory.Name = "TileNavCategory2"
        Me.TileNavPane2.DefaultCategory.OptionsDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane2.DefaultCategory.OwnerCollection = Nothing
        Me.TileNavPane2.DefaultCategory.Tile.DropDownOptions.BeakColor = System.Drawing.Color.Empty
        Me.TileNavPane2.DefaultCategory.Tile.ItemSize = DevExpress.XtraBars.Navigation.TileBarItemSize.Default
        Me.TileNavPane2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileNavPane2.Location = New System.Drawing.Point(0, 30)
        Me.TileNavPane2.Margin = New System.Windows.Forms.Padding(0)
        Me.TileNavPane2.Name = "TileNavPane2"
        Me.TileNavPane2.OptionsPrimaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane2.OptionsSecondaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane2.Size = New System.Drawing.Size(961, 50)
        Me.TileNavPane2.TabIndex = 4
        Me.TileNavPane2.Text = "TileNavPane2"
        '
        'NavButton8
        '
        Me.NavButton8.Caption = ""
        Me.NavButton8.Enabled = False
        Me.NavButton8.Glyph = My.Resources.Resources.logonios4
        Me.NavButton8.GlyphAlignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton8.Name = "NavButton8"
        '
        'NavButton9
        '
        Me.NavButton9.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton9.Caption = ""
        Me.NavButton9.Glyph = CType(resources.GetObject("NavButton9.Glyph"), System.Drawing.Image)
        Me.NavButton9.Name = "NavButton9"
        Me.NavButton9.Visible = False
        '
        'NavButton6
        '
        Me.NavButton6.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton6.Caption = ""
        Me.NavButton6.Glyph = CType(resources.GetObject("NavButton6.Glyph"), System.Drawing.Image)
        Me.NavButton6.Name = "NavButton6"
        Me.NavButton6.Visible = False
        '
        'NavButton7
        '
        Me.NavButton7.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton7.Caption = ""
        Me.NavButton7.Glyph = CType(resources.GetObject("NavButton7.Glyph"), System.Drawing.Image)
        Me.NavButton7.Name = "NavButton7"
        '
        'NavButton3
        '
        Me.NavButton3.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton3.Caption = ""
        Me.NavButton3.Glyph = CType(resources.GetObject("NavButton3.Glyph"), System.Drawing.Image)
        Me.NavButton3.Name = "NavButton3"
        '
        'NavButton10
        '
        Me.NavButton10.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton10.Caption = ""
        Me.NavButton10.Glyph = CType(resources.GetObject("NavButton10.Glyph"), System.Drawing.Image)
        Me.NavButton10.Name = "NavButton10"
        '
        'NavButton4
        '
        Me.NavButton4.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton4.Caption = ""
        Me.NavButton4.Glyph = CType(resources.GetObject("NavButton4.Glyph"), System.Drawing.Image)
        Me.NavButton4.Name = "NavButton4"
        '
        'NavButton19
        '
        Me.NavButton19.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton19.Caption = "AI"
        Me.NavButton19.Name = "NavButton19"
        '
        'TileNavPane1
        '
        Me.TileNavPane1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.TileNavPane1.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.TileNavPane1.Appearance.Options.UseBackColor = True
        Me.TileNavPane1.Appearance.Options.UseFont = True
        Me.TileNavPane1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TileNavPane1.ButtonPadding = New System.Windows.Forms.Padding(12)
        Me.TileNavPane1.Buttons.Add(Me.NavButton2)
        Me.TileNavPane1.Buttons.Add(Me.NavButton11)
        Me.TileNavPane1.Buttons.Add(Me.NavButton17)
        Me.TileNavPane1.Buttons.Add(Me.NavButton16)
        Me.TileNavPane1.DefaultCategory.Name = "TileNavCategory1"
        Me.TileNavPane1.DefaultCategory.OptionsDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane1.DefaultCategory.OwnerCollection = Nothing
        Me.TileNavPane1.DefaultCategory.Tile.DropDownOptions.BeakColor = System.Drawing.Color.Empty
        Me.TileNavPane1.DefaultCategory.Tile.ItemSize = DevExpress.XtraBars.Navigation.TileBarItemSize.Default
        Me.TileNavPane1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileNavPane1.Location = New System.Drawing.Point(0, 453)
        Me.TileNavPane1.Margin = New System.Windows.Forms.Padding(0)
        Me.TileNavPane1.Name = "TileNavPane1"
        Me.TileNavPane1.OptionsPrimaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane1.OptionsSecondaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane1.Size = New System.Drawing.Size(961, 30)
        Me.TileNavPane1.TabIndex = 3
        Me.TileNavPane1.Text = "TileNavPane1"
        '
        'NavButton2
        '
        Me.NavButton2.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton2.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.NavButton2.Appearance.Options.UseFont = True
        Me.NavButton2.Caption = "Pronto"
        Me.NavButton2.Enabled = False
        Me.NavButton2.Name = "NavButton2"
        '
        'NavButton11
        '
        Me.NavButton11.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton11.Caption = "NavButton11"
        Me.NavButton11.Enabled = False
        Me.NavButton11.Name = "NavButton11"
        '
        'NavButton17
        '
        Me.NavButton17.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton17.AppearanceHovered.ForeColor = System.Drawing.Color.White
        Me.NavButton17.AppearanceHovered.Options.UseForeColor = True
        Me.NavButton17.Caption = "NavButton17"
        Me.NavButton17.Name = "NavButton17"
        '
        'NavButton16
        '
        Me.NavButton16.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton16.Appearance.BackColor = System.Drawing.Color.Red
        Me.NavButton16.Appearance.Options.UseBackColor = True
        Me.NavButton16.Caption = "LUA"
        Me.NavButton16.Name = "NavButton16"
        Me.NavButton16.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 120)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(961, 333)
        Me.Panel2.TabIndex = 5
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.Black
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 248.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel4, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(961, 333)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.AccordionControl1, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TileNavPane3, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(248, 333)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'AccordionControl1
        '
        Me.AccordionControl1.AllowItemSelection = True
        Me.AccordionControl1.Appearance.AccordionControl.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.AccordionControl.Options.UseFont = True
        Me.AccordionControl1.Appearance.Group.Disabled.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Group.Disabled.Options.UseFont = True
        Me.AccordionControl1.Appearance.Group.Hovered.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.AccordionControl1.Appearance.Group.Hovered.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Group.Hovered.Options.UseBackColor = True
        Me.AccordionControl1.Appearance.Group.Hovered.Options.UseFont = True
        Me.AccordionControl1.Appearance.Group.Normal.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Group.Normal.Options.UseFont = True
        Me.AccordionControl1.Appearance.Group.Pressed.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Group.Pressed.Options.UseFont = True
        Me.AccordionControl1.Appearance.Hint.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Hint.Options.UseFont = True
        Me.AccordionControl1.Appearance.Item.Disabled.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Item.Disabled.Options.UseFont = True
        Me.AccordionControl1.Appearance.Item.Hovered.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Item.Hovered.Options.UseFont = True
        Me.AccordionControl1.Appearance.Item.Normal.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Item.Normal.Options.UseFont = True
        Me.AccordionControl1.Appearance.Item.Pressed.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.Item.Pressed.Options.UseFont = True
        Me.AccordionControl1.Appearance.ItemWithContainer.Disabled.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.ItemWithContainer.Disabled.Options.UseFont = True
        Me.AccordionControl1.Appearance.ItemWithContainer.Hovered.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.ItemWithContainer.Hovered.Options.UseFont = True
        Me.AccordionControl1.Appearance.ItemWithContainer.Normal.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.ItemWithContainer.Normal.Options.UseFont = True
        Me.AccordionControl1.Appearance.ItemWithContainer.Pressed.Font = New System.Drawing.Font("Calibri", 10.0!)
        Me.AccordionControl1.Appearance.ItemWithContainer.Pressed.Options.UseFont = True
        Me.AccordionControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccordionControl1.GroupHeight = 36
        Me.AccordionControl1.ItemHeight = 36
        Me.AccordionControl1.Location = New System.Drawing.Point(0, 0)
        Me.AccordionControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.AccordionControl1.Name = "AccordionControl1"
        Me.AccordionControl1.ScrollBarMode = DevExpress.XtraBars.Navigation.ScrollBarMode.Default
        Me.AccordionControl1.Size = New System.Drawing.Size(248, 293)
        Me.AccordionControl1.TabIndex = 0
        Me.AccordionControl1.Text = "AccordionControl1"
        '
        'TileNavPane3
        '
        Me.TileNavPane3.ButtonPadding = New System.Windows.Forms.Padding(20, 12, 15, 12)
        Me.TileNavPane3.Buttons.Add(Me.NavButton12)
        Me.TileNavPane3.Buttons.Add(Me.NavButton13)
        Me.TileNavPane3.Buttons.Add(Me.NavButton14)
        Me.TileNavPane3.Buttons.Add(Me.NavButton15)
        Me.TileNavPane3.DefaultCategory.Name = "TileNavCategory3"
        Me.TileNavPane3.DefaultCategory.OptionsDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane3.DefaultCategory.OwnerCollection = Nothing
        Me.TileNavPane3.DefaultCategory.Tile.DropDownOptions.BeakColor = System.Drawing.Color.Empty
        Me.TileNavPane3.DefaultCategory.Tile.ItemSize = DevExpress.XtraBars.Navigation.TileBarItemSize.Default
        Me.TileNavPane3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileNavPane3.Location = New System.Drawing.Point(0, 293)
        Me.TileNavPane3.Margin = New System.Windows.Forms.Padding(0)
        Me.TileNavPane3.Name = "TileNavPane3"
        Me.TileNavPane3.OptionsPrimaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane3.OptionsSecondaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane3.Size = New System.Drawing.Size(248, 40)
        Me.TileNavPane3.TabIndex = 1
        Me.TileNavPane3.Text = "TileNavPane3"
        '
        'NavButton12
        '
        Me.NavButton12.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton12.Caption = ""
        Me.NavButton12.Glyph = CType(resources.GetObject("NavButton12.Glyph"), System.Drawing.Image)
        Me.NavButton12.Name = "NavButton12"
        '
        'NavButton13
        '
        Me.NavButton13.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton13.Caption = ""
        Me.NavButton13.Glyph = CType(resources.GetObject("NavButton13.Glyph"), System.Drawing.Image)
        Me.NavButton13.Name = "NavButton13"
        '
        'NavButton14
        '
        Me.NavButton14.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton14.Caption = ""
        Me.NavButton14.Glyph = CType(resources.GetObject("NavButton14.Glyph"), System.Drawing.Image)
        Me.NavButton14.Name = "NavButton14"
        '
        'NavButton15
        '
        Me.NavButton15.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavButton15.Caption = ""
        Me.NavButton15.Glyph = CType(resources.GetObject("NavButton15.Glyph"), System.Drawing.Image)
        Me.NavButton15.Name = "NavButton15"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(78, Byte), Integer))
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel6, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.TileNavPane4, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(248, 0)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(713, 333)
        Me.TableLayoutPanel4.TabIndex = 1
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ContenitoreTAB)
        Me.SplitContainer1.Size = New System.Drawing.Size(713, 193)
        Me.SplitContainer1.SplitterDistance = 497
        Me.SplitContainer1.TabIndex = 15
        '
        'ContenitoreTAB
        '
        Me.ContenitoreTAB.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ContenitoreTAB.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTAB.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreTAB.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.ContenitoreTAB.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ContenitoreTAB.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitoreTAB.Name = "ContenitoreTAB"
        Me.ContenitoreTAB.Size = New System.Drawing.Size(497, 193)
        Me.ContenitoreTAB.TabIndex = 1
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 8
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.TableLayoutPanel6.Controls.Add(Me.TextControl1, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TestoCopia, 7, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TFineReportC, 6, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TFinale, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TRigaVuota2, 5, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TRigaVuota, 6, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TFinePaginaC, 4, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TFineReport, 5, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TDettaglioC, 3, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TestoMisura, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TInizioPaginaC, 2, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TFinePagina, 4, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TInizioReportC, 1, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.TInizioReport, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TDettaglio, 3, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TInizioPagina, 2, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 196)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(707, 94)
        Me.TableLayoutPanel6.TabIndex = 6
        '
        'TextControl1
        '
        Me.TextControl1.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TextControl1.Location = New System.Drawing.Point(91, 50)
        Me.TextControl1.Name = "TextControl1"
        Me.TextControl1.Size = New System.Drawing.Size(79, 41)
        Me.TextControl1.TabIndex = 32
        Me.TextControl1.Text = "TextControl5"
        Me.TextControl1.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TestoCopia
        '
        Me.TestoCopia.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TestoCopia.Location = New System.Drawing.Point(619, 3)
        Me.TestoCopia.Name = "TestoCopia"
        Me.TestoCopia.Size = New System.Drawing.Size(82, 41)
        Me.TestoCopia.TabIndex = 25
        Me.TestoCopia.Text = "TextControl5"
        Me.TestoCopia.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TFineReportC
        '
        Me.TFineReportC.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TFineReportC.Location = New System.Drawing.Point(619, 50)
        Me.TFineReportC.Name = "TFineReportC"
        Me.TFineReportC.Size = New System.Drawing.Size(79, 41)
        Me.TFineReportC.TabIndex = 31
        Me.TFineReportC.Text = "TextControl5"
        Me.TFineReportC.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TFinale
        '
        Me.TFinale.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TFinale.Location = New System.Drawing.Point(3, 50)
        Me.TFinale.Name = "TFinale"
        Me.TFinale.Size = New System.Drawing.Size(79, 41)
        Me.TFinale.TabIndex = 25
        Me.TFinale.Text = "TextControl5"
        Me.TFinale.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TRigaVuota2
        '
        Me.TRigaVuota2.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TRigaVuota2.Location = New System.Drawing.Point(531, 50)
        Me.TRigaVuota2.Name = "TRigaVuota2"
        Me.TRigaVuota2.Size = New System.Drawing.Size(79, 41)
        Me.TRigaVuota2.TabIndex = 30
        Me.TRigaVuota2.Text = "TRigaVuota2"
        Me.TRigaVuota2.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TRigaVuota
        '
        Me.TRigaVuota.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TRigaVuota.Location = New System.Drawing.Point(531, 3)
        Me.TRigaVuota.Name = "TRigaVuota"
        Me.TRigaVuota.Size = New System.Drawing.Size(79, 41)
        Me.TRigaVuota.TabIndex = 24
        Me.TRigaVuota.Text = "TextControl5"
        Me.TRigaVuota.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TFinePaginaC
        '
        Me.TFinePaginaC.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TFinePaginaC.Location = New System.Drawing.Point(443, 50)
        Me.TFinePaginaC.Name = "TFinePaginaC"
        Me.TFinePaginaC.Size = New System.Drawing.Size(79, 41)
        Me.TFinePaginaC.TabIndex = 29
        Me.TFinePaginaC.Text = "TextControl5"
        Me.TFinePaginaC.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TFineReport
        '
        Me.TFineReport.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TFineReport.Location = New System.Drawing.Point(443, 3)
        Me.TFineReport.Name = "TFineReport"
        Me.TFineReport.Size = New System.Drawing.Size(79, 41)
        Me.TFineReport.TabIndex = 23
        Me.TFineReport.Text = "TextControl5"
        Me.TFineReport.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TDettaglioC
        '
        Me.TDettaglioC.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TDettaglioC.Location = New System.Drawing.Point(355, 50)
        Me.TDettaglioC.Name = "TDettaglioC"
        Me.TDettaglioC.Size = New System.Drawing.Size(79, 41)
        Me.TDettaglioC.TabIndex = 28
        Me.TDettaglioC.Text = "TextControl5"
        Me.TDettaglioC.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TestoMisura
        '
        Me.TestoMisura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestoMisura.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TestoMisura.Location = New System.Drawing.Point(3, 3)
        Me.TestoMisura.Name = "TestoMisura"
        Me.TestoMisura.Size = New System.Drawing.Size(82, 41)
        Me.TestoMisura.TabIndex = 4
        Me.TestoMisura.Text = "TextControl1"
        Me.TestoMisura.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TInizioPaginaC
        '
        Me.TInizioPaginaC.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TInizioPaginaC.Location = New System.Drawing.Point(267, 50)
        Me.TInizioPaginaC.Name = "TInizioPaginaC"
        Me.TInizioPaginaC.Size = New System.Drawing.Size(79, 41)
        Me.TInizioPaginaC.TabIndex = 27
        Me.TInizioPaginaC.Text = "TextControl5"
        Me.TInizioPaginaC.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TFinePagina
        '
        Me.TFinePagina.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TFinePagina.Location = New System.Drawing.Point(355, 3)
        Me.TFinePagina.Name = "TFinePagina"
        Me.TFinePagina.Size = New System.Drawing.Size(79, 41)
        Me.TFinePagina.TabIndex = 22
        Me.TFinePagina.Text = "TextControl4"
        Me.TFinePagina.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TInizioReportC
        '
        Me.TInizioReportC.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TInizioReportC.Location = New System.Drawing.Point(179, 50)
        Me.TInizioReportC.Name = "TInizioReportC"
        Me.TInizioReportC.Size = New System.Drawing.Size(79, 41)
        Me.TInizioReportC.TabIndex = 26
        Me.TInizioReportC.Text = "TextControl5"
        Me.TInizioReportC.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TInizioReport
        '
        Me.TInizioReport.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TInizioReport.Location = New System.Drawing.Point(91, 3)
        Me.TInizioReport.Name = "TInizioReport"
        Me.TInizioReport.Size = New System.Drawing.Size(79, 41)
        Me.TInizioReport.TabIndex = 15
        Me.TInizioReport.Text = "TextControl1"
        Me.TInizioReport.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TDettaglio
        '
        Me.TDettaglio.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TDettaglio.Location = New System.Drawing.Point(267, 3)
        Me.TDettaglio.Name = "TDettaglio"
        Me.TDettaglio.Size = New System.Drawing.Size(79, 41)
        Me.TDettaglio.TabIndex = 21
        Me.TDettaglio.Text = "TextControl3"
        Me.TDettaglio.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TInizioPagina
        '
        Me.TInizioPagina.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TInizioPagina.Location = New System.Drawing.Point(179, 3)
        Me.TInizioPagina.Name = "TInizioPagina"
        Me.TInizioPagina.Size = New System.Drawing.Size(79, 41)
        Me.TInizioPagina.TabIndex = 20
        Me.TInizioPagina.Text = "TextControl2"
        Me.TInizioPagina.ViewMode = TXTextControl.ViewMode.PageView
        '
        'TileNavPane4
        '
        Me.TileNavPane4.ButtonPadding = New System.Windows.Forms.Padding(12)
        Me.TileNavPane4.Buttons.Add(Me.NavButton5)
        Me.TileNavPane4.DefaultCategory.Name = "TileNavCategory4"
        Me.TileNavPane4.DefaultCategory.OptionsDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane4.DefaultCategory.OwnerCollection = Nothing
        Me.TileNavPane4.DefaultCategory.Tile.DropDownOptions.BeakColor = System.Drawing.Color.Empty
        Me.TileNavPane4.DefaultCategory.Tile.ItemSize = DevExpress.XtraBars.Navigation.TileBarItemSize.Default
        Me.TileNavPane4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileNavPane4.Location = New System.Drawing.Point(0, 293)
        Me.TileNavPane4.Margin = New System.Windows.Forms.Padding(0)
        Me.TileNavPane4.Name = "TileNavPane4"
        Me.TileNavPane4.OptionsPrimaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane4.OptionsSecondaryDropDown.BackColor = System.Drawing.Color.Empty
        Me.TileNavPane4.Size = New System.Drawing.Size(713, 40)
        Me.TileNavPane4.TabIndex = 7
        Me.TileNavPane4.Text = "TileNavPane4"
        '
        'NavButton5
        '
        Me.NavButton5.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavButton5.Caption = "NavButton5"
        Me.NavButton5.Name = "NavButton5"
        '
        'BM
        '
        Me.BM.Controller = Me.BarAndDockingController1
        Me.BM.DockControls.Add(Me.barDockControlTop)
        Me.BM.DockControls.Add(Me.barDockControlBottom)
        Me.BM.DockControls.Add(Me.barDockControlLeft)
        Me.BM.DockControls.Add(Me.barDockControlRight)
        Me.BM.Form = Me
        Me.BM.MaxItemId = 0
        '
        'BarAndDockingController1
        '
        Me.BarAndDockingController1.LookAndFeel.SkinName = "Foggy"
        Me.BarAndDockingController1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.BarAndDockingController1.PropertiesBar.AllowLinkLighting = False
        Me.BarAndDockingController1.PropertiesBar.DefaultGlyphSize = New System.Drawing.Size(16, 16)
        Me.BarAndDockingController1.PropertiesBar.DefaultLargeGlyphSize = New System.Drawing.Size(32, 32)
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(1092, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 699)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1092, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 699)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1092, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 699)
        '
        'PM
        '
        Me.PM.Manager = Me.BM
        Me.PM.Name = "PM"
        '
        'AdornerUIManager1
        '
        Me.AdornerUIManager1.Owner = Me
        '
        'AL
        '
        Me.AL.AppearanceCaption.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Bold)
        Me.AL.AppearanceCaption.Options.UseFont = True
        Me.AL.AppearanceHotTrackedText.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.AL.AppearanceHotTrackedText.Options.UseFont = True
        Me.AL.AppearanceText.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.AL.AppearanceText.Options.UseFont = True
        Me.AL.AutoHeight = True
        AlertButton1.Hint = "Posponi"
        AlertButton1.Image = CType(resources.GetObject("AlertButton1.Image"), System.Drawing.Image)
        AlertButton1.Name = "alertButton1"
        Me.AL.Buttons.Add(AlertButton1)
        Me.AL.FormShowingEffect = DevExpress.XtraBars.Alerter.AlertFormShowingEffect.SlideHorizontal
        Me.AL.LookAndFeel.SkinMaskColor = System.Drawing.Color.White
        Me.AL.LookAndFeel.SkinMaskColor2 = System.Drawing.Color.White
        Me.AL.LookAndFeel.SkinName = "Foggy"
        Me.AL.LookAndFeel.UseDefaultLookAndFeel = False
        '
        'FMain
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1092, 699)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Sharp Plus"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "FMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zenrerex"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        CType(Me.AccordionControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.ContenitoreTAB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel6.ResumeLayout(False)
        CType(Me.BM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdornerUIManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
