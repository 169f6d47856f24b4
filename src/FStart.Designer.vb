Partial Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TableLayoutPanel1 As Windows.Forms.TableLayoutPanel
    Friend WithEvents TileNavPane1 As DevExpress.XtraBars.Navigation.TileNavPane
    Friend WithEvents NavTesto As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents NavAvanti As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NavIndietro As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents XtraTabPage5 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage6 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage7 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage8 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RadioGroup2 As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents XtraTabPage9 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CheckEdit1 As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents XtraTabPage10 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SplashScreenManager1 As DevExpress.XtraSplashScreen.SplashScreenManager
    Friend WithEvents PictureBox2 As Windows.Forms.PictureBox
    Friend WithEvents XtraTabPage11 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage12 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage13 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PictureBox12 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox13 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox15 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox16 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox17 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox18 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox19 As Windows.Forms.PictureBox
    Friend WithEvents PictureBox20 As Windows.Forms.PictureBox
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemSpinEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemSpinEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents XtraTabPage14 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage15 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NavChiudi As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Panel2 As Windows.Forms.Panel
    Friend WithEvents PictureBox14 As Windows.Forms.PictureBox
    Friend WithEvents Panel3 As Windows.Forms.Panel
    Friend WithEvents Panel4 As Windows.Forms.Panel
    Friend WithEvents Panel5 As Windows.Forms.Panel
    Friend WithEvents Panel6 As Windows.Forms.Panel
    Friend WithEvents Panel7 As Windows.Forms.Panel
    Friend WithEvents Panel8 As Windows.Forms.Panel
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents Panel9 As Windows.Forms.Panel
    Friend WithEvents Panel10 As Windows.Forms.Panel
    Friend WithEvents CTestone1 As CTestone
    Friend WithEvents CTestone2 As CTestone
    Friend WithEvents CTestone3 As CTestone
    Friend WithEvents HyperlinkLabelControl1 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents CTestone4 As CTestone
    Friend WithEvents CTestone5 As CTestone

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplashScreenManager1 = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(Zenrerex.WaitForm1), True, True)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Label2 = New DevExpress.XtraEditors.LabelControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LinkLabel14 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel15 = New System.Windows.Forms.LinkLabel()
        Me.RadioGroup3 = New DevExpress.XtraEditors.RadioGroup()
        Me.CTestone9 = New Zenrerex.CTestone()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.CTestone10 = New Zenrerex.CTestone()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.MemoEdit1 = New DevExpress.XtraEditors.MemoEdit()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LinkLabel7 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel6 = New System.Windows.Forms.LinkLabel()
        Me.CTestone12 = New Zenrerex.CTestone()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage6 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LinkLabel10 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel11 = New System.Windows.Forms.LinkLabel()
        Me.CTestone1 = New Zenrerex.CTestone()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage7 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LinkLabel8 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel9 = New System.Windows.Forms.LinkLabel()
        Me.CTestone2 = New Zenrerex.CTestone()
        Me.CTestone3 = New Zenrerex.CTestone()
        Me.HyperlinkLabelControl1 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.HyperlinkLabelControl4 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage8 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.LinkLabel16 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel17 = New System.Windows.Forms.LinkLabel()
        Me.RadioGroup2 = New DevExpress.XtraEditors.RadioGroup()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage9 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LinkLabel12 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel13 = New System.Windows.Forms.LinkLabel()
        Me.CTestone5 = New Zenrerex.CTestone()
        Me.CTestone4 = New Zenrerex.CTestone()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel5 = New System.Windows.Forms.LinkLabel()
        Me.TextEdit1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CTestone6 = New Zenrerex.CTestone()
        Me.CheckEdit1 = New DevExpress.XtraEditors.CheckEdit()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.CheckEdit2 = New DevExpress.XtraEditors.CheckEdit()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.CheckEdit4 = New DevExpress.XtraEditors.CheckEdit()
        Me.LinkLabel32 = New System.Windows.Forms.LinkLabel()
        Me.CheckEdit3 = New DevExpress.XtraEditors.CheckEdit()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage10 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.LinkLabel18 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel19 = New System.Windows.Forms.LinkLabel()
        Me.CTestone7 = New Zenrerex.CTestone()
        Me.CTestone8 = New Zenrerex.CTestone()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage11 = New DevExpress.XtraTab.XtraTabPage()
        Me.LinkLabel20 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel21 = New System.Windows.Forms.LinkLabel()
        Me.XtraTabPage12 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.LinkLabel22 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel23 = New System.Windows.Forms.LinkLabel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemSpinEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PictureBox18 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage13 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.LinkLabel24 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel25 = New System.Windows.Forms.LinkLabel()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemSpinEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage14 = New DevExpress.XtraTab.XtraTabPage()
        Me.PictureBox20 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage15 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.PictureBox22 = New System.Windows.Forms.PictureBox()
        Me.LinkLabel28 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel29 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel30 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel31 = New System.Windows.Forms.LinkLabel()
        Me.XtraTabPage16 = New DevExpress.XtraTab.XtraTabPage()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.XtraTabPage17 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.HyperlinkLabelControl2 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.XtraTabPage18 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage19 = New DevExpress.XtraTab.XtraTabPage()
        Me.WebBrowser2 = New System.Windows.Forms.WebBrowser()
        Me.XtraTabPage20 = New DevExpress.XtraTab.XtraTabPage()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.LinkLabel26 = New System.Windows.Forms.LinkLabel()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.LinkLabel27 = New System.Windows.Forms.LinkLabel()
        Me.CTestone11 = New Zenrerex.CTestone()
        Me.HyperlinkLabelControl3 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox21 = New System.Windows.Forms.PictureBox()
        Me.TileNavPane1 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavTesto = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavIndietro = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavAvanti = New DevExpress.XtraBars.Navigation.NavButton()
        Me.NavChiudi = New DevExpress.XtraBars.Navigation.NavButton()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.XtraTabPage4.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.XtraTabPage5.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.XtraTabPage6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.XtraTabPage7.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.XtraTabPage8.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.XtraTabPage9.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.XtraTabPage10.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.XtraTabPage11.SuspendLayout()
        Me.XtraTabPage12.SuspendLayout()
        Me.Panel8.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage13.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage14.SuspendLayout()
        Me.XtraTabPage15.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.XtraTabPage16.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage17.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.XtraTabPage19.SuspendLayout()
        Me.XtraTabPage20.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.XtraTabControl1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TileNavPane1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(900, 560)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[False]
        Me.XtraTabControl1.Size = New System.Drawing.Size(900, 520)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.XtraTabPage3, Me.XtraTabPage4, Me.XtraTabPage5, Me.XtraTabPage6, Me.XtraTabPage7, Me.XtraTabPage8, Me.XtraTabPage9, Me.XtraTabPage10, Me.XtraTabPage11, Me.XtraTabPage12, Me.XtraTabPage13, Me.XtraTabPage14, Me.XtraTabPage15, Me.XtraTabPage16, Me.XtraTabPage17, Me.XtraTabPage18, Me.XtraTabPage19, Me.XtraTabPage20})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.TableLayoutPanel3)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(900, 520)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PictureBox3, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel11, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(900, 520)
        '
        'PictureBox3
        '
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox3.Location = New System.Drawing.Point(20, 20)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(20)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(320, 480)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.Label2)
        Me.Panel11.Controls.Add(Me.Label1)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(360, 0)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Padding = New System.Windows.Forms.Padding(20)
        Me.Panel11.Size = New System.Drawing.Size(540, 520)
        '
        'Label2
        '
        Me.Label2.Appearance.Font = New System.Drawing.Font("Calibri", 16.0!)
        Me.Label2.Appearance.Options.UseFont = True
        Me.Label2.Appearance.Options.UseTextOptions = True
        Me.Label2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.Label2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.Label2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(20, 180)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(500, 320)
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Calibri", 28.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(20, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(500, 160)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.Panel1)
        Me.XtraTabPage2.Controls.Add(Me.PictureBox2)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(900, 520)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LinkLabel14)
        Me.Panel1.Controls.Add(Me.LinkLabel15)
        Me.Panel1.Controls.Add(Me.RadioGroup3)
        Me.Panel1.Controls.Add(Me.CTestone9)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(200, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel14
        '
        Me.LinkLabel14.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel14.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel14.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel14.Name = "LinkLabel14"
        Me.LinkLabel14.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel15
        '
        Me.LinkLabel15.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel15.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel15.Name = "LinkLabel15"
        Me.LinkLabel15.Size = New System.Drawing.Size(640, 40)
        '
        'RadioGroup3
        '
        Me.RadioGroup3.Location = New System.Drawing.Point(30, 140)
        Me.RadioGroup3.Name = "RadioGroup3"
        Me.RadioGroup3.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(3, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(4, "")})
        Me.RadioGroup3.Size = New System.Drawing.Size(640, 170)
        Me.RadioGroup3.TabIndex = 0
        '
        'CTestone9
        '
        Me.CTestone9.Enabled = False
        Me.CTestone9.Location = New System.Drawing.Point(30, 320)
        Me.CTestone9.Name = "CTestone9"
        Me.CTestone9.Size = New System.Drawing.Size(640, 48)
        Me.CTestone9.TabIndex = 1
        Me.CTestone9.UsaPulsante = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox2.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage3
        '
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Size = New System.Drawing.Size(900, 520)
        '
        'XtraTabPage4
        '
        Me.XtraTabPage4.Controls.Add(Me.Panel12)
        Me.XtraTabPage4.Controls.Add(Me.PictureBox1)
        Me.XtraTabPage4.Name = "XtraTabPage4"
        Me.XtraTabPage4.Size = New System.Drawing.Size(900, 520)
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.CTestone10)
        Me.Panel12.Controls.Add(Me.LabelControl3)
        Me.Panel12.Controls.Add(Me.MemoEdit1)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(200, 0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(700, 520)
        '
        'CTestone10
        '
        Me.CTestone10.Location = New System.Drawing.Point(30, 40)
        Me.CTestone10.Name = "CTestone10"
        Me.CTestone10.Size = New System.Drawing.Size(380, 48)
        Me.CTestone10.TabIndex = 0
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(30, 110)
        Me.LabelControl3.Name = "LabelControl3"
        '
        'MemoEdit1
        '
        Me.MemoEdit1.Location = New System.Drawing.Point(30, 135)
        Me.MemoEdit1.Name = "MemoEdit1"
        Me.MemoEdit1.Size = New System.Drawing.Size(640, 200)
        Me.MemoEdit1.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage5
        '
        Me.XtraTabPage5.Controls.Add(Me.Panel2)
        Me.XtraTabPage5.Controls.Add(Me.PictureBox12)
        Me.XtraTabPage5.Name = "XtraTabPage5"
        Me.XtraTabPage5.Size = New System.Drawing.Size(900, 520)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LinkLabel7)
        Me.Panel2.Controls.Add(Me.LinkLabel6)
        Me.Panel2.Controls.Add(Me.CTestone12)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(200, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel7
        '
        Me.LinkLabel7.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel7.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel7.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel7.Name = "LinkLabel7"
        Me.LinkLabel7.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel6
        '
        Me.LinkLabel6.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel6.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel6.Name = "LinkLabel6"
        Me.LinkLabel6.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone12
        '
        Me.CTestone12.Location = New System.Drawing.Point(30, 170)
        Me.CTestone12.Name = "CTestone12"
        Me.CTestone12.Size = New System.Drawing.Size(380, 48)
        Me.CTestone12.TabIndex = 0
        '
        'PictureBox12
        '
        Me.PictureBox12.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox12.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage6
        '
        Me.XtraTabPage6.Controls.Add(Me.Panel3)
        Me.XtraTabPage6.Controls.Add(Me.PictureBox13)
        Me.XtraTabPage6.Name = "XtraTabPage6"
        Me.XtraTabPage6.Size = New System.Drawing.Size(900, 520)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LinkLabel10)
        Me.Panel3.Controls.Add(Me.LinkLabel11)
        Me.Panel3.Controls.Add(Me.CTestone1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(200, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel10
        '
        Me.LinkLabel10.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel10.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel10.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel10.Name = "LinkLabel10"
        Me.LinkLabel10.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel11
        '
        Me.LinkLabel11.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel11.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel11.Name = "LinkLabel11"
        Me.LinkLabel11.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone1
        '
        Me.CTestone1.Location = New System.Drawing.Point(30, 170)
        Me.CTestone1.Name = "CTestone1"
        Me.CTestone1.Size = New System.Drawing.Size(380, 48)
        Me.CTestone1.TabIndex = 0
        Me.CTestone1.UsaCarPassword = True
        '
        'PictureBox13
        '
        Me.PictureBox13.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox13.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage7
        '
        Me.XtraTabPage7.Controls.Add(Me.Panel4)
        Me.XtraTabPage7.Controls.Add(Me.PictureBox14)
        Me.XtraTabPage7.Name = "XtraTabPage7"
        Me.XtraTabPage7.Size = New System.Drawing.Size(900, 520)
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.LinkLabel8)
        Me.Panel4.Controls.Add(Me.LinkLabel9)
        Me.Panel4.Controls.Add(Me.CTestone2)
        Me.Panel4.Controls.Add(Me.CTestone3)
        Me.Panel4.Controls.Add(Me.HyperlinkLabelControl1)
        Me.Panel4.Controls.Add(Me.HyperlinkLabelControl4)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(200, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel8
        '
        Me.LinkLabel8.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel8.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel8.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel8.Name = "LinkLabel8"
        Me.LinkLabel8.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel9
        '
        Me.LinkLabel9.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel9.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel9.Name = "LinkLabel9"
        Me.LinkLabel9.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone2
        '
        Me.CTestone2.Location = New System.Drawing.Point(30, 170)
        Me.CTestone2.Name = "CTestone2"
        Me.CTestone2.Size = New System.Drawing.Size(380, 48)
        Me.CTestone2.TabIndex = 0
        '
        'CTestone3
        '
        Me.CTestone3.Location = New System.Drawing.Point(30, 225)
        Me.CTestone3.Name = "CTestone3"
        Me.CTestone3.Size = New System.Drawing.Size(380, 48)
        Me.CTestone3.TabIndex = 1
        Me.CTestone3.UsaCarPassword = True
        '
        'HyperlinkLabelControl1
        '
        Me.HyperlinkLabelControl1.Location = New System.Drawing.Point(30, 285)
        Me.HyperlinkLabelControl1.Name = "HyperlinkLabelControl1"
        '
        'HyperlinkLabelControl4
        '
        Me.HyperlinkLabelControl4.Location = New System.Drawing.Point(30, 315)
        Me.HyperlinkLabelControl4.Name = "HyperlinkLabelControl4"
        '
        'PictureBox14
        '
        Me.PictureBox14.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox14.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage8
        '
        Me.XtraTabPage8.Controls.Add(Me.Panel5)
        Me.XtraTabPage8.Controls.Add(Me.PictureBox15)
        Me.XtraTabPage8.Name = "XtraTabPage8"
        Me.XtraTabPage8.Size = New System.Drawing.Size(900, 520)
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.LinkLabel16)
        Me.Panel5.Controls.Add(Me.LinkLabel17)
        Me.Panel5.Controls.Add(Me.RadioGroup2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(200, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel16
        '
        Me.LinkLabel16.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel16.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel16.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel16.Name = "LinkLabel16"
        Me.LinkLabel16.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel17
        '
        Me.LinkLabel17.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel17.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel17.Name = "LinkLabel17"
        Me.LinkLabel17.Size = New System.Drawing.Size(640, 40)
        '
        'RadioGroup2
        '
        Me.RadioGroup2.Location = New System.Drawing.Point(30, 170)
        Me.RadioGroup2.Name = "RadioGroup2"
        Me.RadioGroup2.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, ""), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, "")})
        Me.RadioGroup2.Size = New System.Drawing.Size(640, 100)
        Me.RadioGroup2.TabIndex = 0
        '
        'PictureBox15
        '
        Me.PictureBox15.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox15.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage9
        '
        Me.XtraTabPage9.Controls.Add(Me.Panel6)
        Me.XtraTabPage9.Controls.Add(Me.PictureBox16)
        Me.XtraTabPage9.Name = "XtraTabPage9"
        Me.XtraTabPage9.Size = New System.Drawing.Size(900, 520)
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.LinkLabel12)
        Me.Panel6.Controls.Add(Me.LinkLabel13)
        Me.Panel6.Controls.Add(Me.CTestone5)
        Me.Panel6.Controls.Add(Me.CTestone4)
        Me.Panel6.Controls.Add(Me.FlowLayoutPanel1)
        Me.Panel6.Controls.Add(Me.TextEdit1)
        Me.Panel6.Controls.Add(Me.CTestone6)
        Me.Panel6.Controls.Add(Me.CheckEdit1)
        Me.Panel6.Controls.Add(Me.LinkLabel1)
        Me.Panel6.Controls.Add(Me.CheckEdit2)
        Me.Panel6.Controls.Add(Me.LinkLabel2)
        Me.Panel6.Controls.Add(Me.CheckEdit4)
        Me.Panel6.Controls.Add(Me.LinkLabel32)
        Me.Panel6.Controls.Add(Me.CheckEdit3)
        Me.Panel6.Controls.Add(Me.LinkLabel3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(200, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel12
        '
        Me.LinkLabel12.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel12.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel12.Location = New System.Drawing.Point(30, 20)
        Me.LinkLabel12.Name = "LinkLabel12"
        Me.LinkLabel12.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel13
        '
        Me.LinkLabel13.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel13.Location = New System.Drawing.Point(30, 60)
        Me.LinkLabel13.Name = "LinkLabel13"
        Me.LinkLabel13.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone5
        '
        Me.CTestone5.Location = New System.Drawing.Point(30, 105)
        Me.CTestone5.Name = "CTestone5"
        Me.CTestone5.Size = New System.Drawing.Size(380, 48)
        Me.CTestone5.TabIndex = 0
        '
        'CTestone4
        '
        Me.CTestone4.Location = New System.Drawing.Point(30, 158)
        Me.CTestone4.Name = "CTestone4"
        Me.CTestone4.Size = New System.Drawing.Size(380, 48)
        Me.CTestone4.TabIndex = 1
        Me.CTestone4.UsaCarPassword = True
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.LinkLabel4)
        Me.FlowLayoutPanel1.Controls.Add(Me.LinkLabel5)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(30, 206)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(640, 26)
        Me.FlowLayoutPanel1.TabIndex = 2
        '
        'LinkLabel4
        '
        Me.LinkLabel4.AutoSize = True
        Me.LinkLabel4.Location = New System.Drawing.Point(3, 0)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(0, 19)
        Me.LinkLabel4.TabIndex = 0
        '
        'LinkLabel5
        '
        Me.LinkLabel5.AutoSize = True
        Me.LinkLabel5.Location = New System.Drawing.Point(9, 0)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.Size = New System.Drawing.Size(0, 19)
        Me.LinkLabel5.TabIndex = 1
        '
        'TextEdit1
        '
        Me.TextEdit1.Location = New System.Drawing.Point(30, 242)
        Me.TextEdit1.Name = "TextEdit1"
        Me.TextEdit1.Size = New System.Drawing.Size(100, 26)
        Me.TextEdit1.TabIndex = 3
        '
        'CTestone6
        '
        Me.CTestone6.Location = New System.Drawing.Point(140, 237)
        Me.CTestone6.Name = "CTestone6"
        Me.CTestone6.Size = New System.Drawing.Size(270, 48)
        Me.CTestone6.TabIndex = 4
        '
        'CheckEdit1
        '
        Me.CheckEdit1.Location = New System.Drawing.Point(30, 295)
        Me.CheckEdit1.Name = "CheckEdit1"
        Me.CheckEdit1.Size = New System.Drawing.Size(20, 20)
        Me.CheckEdit1.TabIndex = 5
        '
        'LinkLabel1
        '
        Me.LinkLabel1.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel1.Location = New System.Drawing.Point(55, 295)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(383, 20)
        '
        'CheckEdit2
        '
        Me.CheckEdit2.Location = New System.Drawing.Point(30, 320)
        Me.CheckEdit2.Name = "CheckEdit2"
        Me.CheckEdit2.Size = New System.Drawing.Size(20, 20)
        Me.CheckEdit2.TabIndex = 6
        '
        'LinkLabel2
        '
        Me.LinkLabel2.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel2.Location = New System.Drawing.Point(55, 320)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(383, 20)
        '
        'CheckEdit4
        '
        Me.CheckEdit4.Location = New System.Drawing.Point(30, 345)
        Me.CheckEdit4.Name = "CheckEdit4"
        Me.CheckEdit4.Size = New System.Drawing.Size(20, 20)
        Me.CheckEdit4.TabIndex = 7
        '
        'LinkLabel32
        '
        Me.LinkLabel32.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel32.Location = New System.Drawing.Point(55, 345)
        Me.LinkLabel32.Name = "LinkLabel32"
        Me.LinkLabel32.Size = New System.Drawing.Size(383, 20)
        '
        'CheckEdit3
        '
        Me.CheckEdit3.Location = New System.Drawing.Point(30, 370)
        Me.CheckEdit3.Name = "CheckEdit3"
        Me.CheckEdit3.Size = New System.Drawing.Size(20, 20)
        Me.CheckEdit3.TabIndex = 8
        '
        'LinkLabel3
        '
        Me.LinkLabel3.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel3.Location = New System.Drawing.Point(55, 370)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(383, 20)
        '
        'PictureBox16
        '
        Me.PictureBox16.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox16.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage10
        '
        Me.XtraTabPage10.Controls.Add(Me.Panel7)
        Me.XtraTabPage10.Controls.Add(Me.PictureBox17)
        Me.XtraTabPage10.Name = "XtraTabPage10"
        Me.XtraTabPage10.Size = New System.Drawing.Size(900, 520)
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.LinkLabel18)
        Me.Panel7.Controls.Add(Me.LinkLabel19)
        Me.Panel7.Controls.Add(Me.CTestone7)
        Me.Panel7.Controls.Add(Me.CTestone8)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(200, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel18
        '
        Me.LinkLabel18.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel18.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel18.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel18.Name = "LinkLabel18"
        Me.LinkLabel18.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel19
        '
        Me.LinkLabel19.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel19.Location = New System.Drawing.Point(30, 80)
        Me.LinkLabel19.Name = "LinkLabel19"
        Me.LinkLabel19.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone7
        '
        Me.CTestone7.Location = New System.Drawing.Point(30, 130)
        Me.CTestone7.Name = "CTestone7"
        Me.CTestone7.Size = New System.Drawing.Size(380, 48)
        Me.CTestone7.TabIndex = 0
        '
        'CTestone8
        '
        Me.CTestone8.Location = New System.Drawing.Point(30, 190)
        Me.CTestone8.Name = "CTestone8"
        Me.CTestone8.Size = New System.Drawing.Size(640, 48)
        Me.CTestone8.TabIndex = 1
        Me.CTestone8.UsaPulsante = True
        '
        'PictureBox17
        '
        Me.PictureBox17.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox17.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage11
        '
        Me.XtraTabPage11.Controls.Add(Me.LinkLabel20)
        Me.XtraTabPage11.Controls.Add(Me.LinkLabel21)
        Me.XtraTabPage11.Name = "XtraTabPage11"
        Me.XtraTabPage11.Size = New System.Drawing.Size(900, 520)
        '
        'LinkLabel20
        '
        Me.LinkLabel20.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel20.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel20.Location = New System.Drawing.Point(130, 20)
        Me.LinkLabel20.Name = "LinkLabel20"
        Me.LinkLabel20.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel21
        '
        Me.LinkLabel21.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel21.Location = New System.Drawing.Point(130, 60)
        Me.LinkLabel21.Name = "LinkLabel21"
        Me.LinkLabel21.Size = New System.Drawing.Size(640, 40)
        '
        'XtraTabPage12
        '
        Me.XtraTabPage12.Controls.Add(Me.Panel8)
        Me.XtraTabPage12.Controls.Add(Me.PictureBox18)
        Me.XtraTabPage12.Name = "XtraTabPage12"
        Me.XtraTabPage12.Size = New System.Drawing.Size(900, 520)
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.LinkLabel22)
        Me.Panel8.Controls.Add(Me.LinkLabel23)
        Me.Panel8.Controls.Add(Me.GridControl1)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(200, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel22
        '
        Me.LinkLabel22.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel22.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel22.Location = New System.Drawing.Point(30, 20)
        Me.LinkLabel22.Name = "LinkLabel22"
        Me.LinkLabel22.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel23
        '
        Me.LinkLabel23.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel23.Location = New System.Drawing.Point(30, 60)
        Me.LinkLabel23.Name = "LinkLabel23"
        Me.LinkLabel23.Size = New System.Drawing.Size(640, 40)
        '
        'GridControl1
        '
        Me.GridControl1.Location = New System.Drawing.Point(30, 110)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSpinEdit1})
        Me.GridControl1.Size = New System.Drawing.Size(640, 310)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn4, Me.GridColumn5})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'GridColumn1
        '
        Me.GridColumn1.FieldName = "contatore"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.OptionsColumn.AllowEdit = False
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn4
        '
        Me.GridColumn4.ColumnEdit = Me.RepositoryItemSpinEdit1
        Me.GridColumn4.FieldName = "numero"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 1
        '
        'RepositoryItemSpinEdit1
        '
        Me.RepositoryItemSpinEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemSpinEdit1.IsFloatValue = False
        Me.RepositoryItemSpinEdit1.Name = "RepositoryItemSpinEdit1"
        '
        'GridColumn5
        '
        Me.GridColumn5.FieldName = "maschera"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 2
        '
        'PictureBox18
        '
        Me.PictureBox18.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox18.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox18.Name = "PictureBox18"
        Me.PictureBox18.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox18.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage13
        '
        Me.XtraTabPage13.Controls.Add(Me.Panel9)
        Me.XtraTabPage13.Controls.Add(Me.PictureBox19)
        Me.XtraTabPage13.Name = "XtraTabPage13"
        Me.XtraTabPage13.Size = New System.Drawing.Size(900, 520)
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.LinkLabel24)
        Me.Panel9.Controls.Add(Me.LinkLabel25)
        Me.Panel9.Controls.Add(Me.GridControl2)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(200, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel24
        '
        Me.LinkLabel24.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel24.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel24.Location = New System.Drawing.Point(30, 20)
        Me.LinkLabel24.Name = "LinkLabel24"
        Me.LinkLabel24.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel25
        '
        Me.LinkLabel25.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel25.Location = New System.Drawing.Point(30, 60)
        Me.LinkLabel25.Name = "LinkLabel25"
        Me.LinkLabel25.Size = New System.Drawing.Size(640, 40)
        '
        'GridControl2
        '
        Me.GridControl2.Location = New System.Drawing.Point(30, 110)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemSpinEdit2})
        Me.GridControl2.Size = New System.Drawing.Size(640, 310)
        Me.GridControl2.TabIndex = 0
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn3, Me.GridColumn7})
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'GridColumn3
        '
        Me.GridColumn3.FieldName = "descrizione"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.OptionsColumn.AllowEdit = False
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 0
        '
        'GridColumn7
        '
        Me.GridColumn7.Caption = "Valore"
        Me.GridColumn7.ColumnEdit = Me.RepositoryItemSpinEdit2
        Me.GridColumn7.FieldName = "valore"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.Visible = True
        Me.GridColumn7.VisibleIndex = 1
        '
        'RepositoryItemSpinEdit2
        '
        Me.RepositoryItemSpinEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemSpinEdit2.Name = "RepositoryItemSpinEdit2"
        '
        'PictureBox19
        '
        Me.PictureBox19.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox19.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox19.Name = "PictureBox19"
        Me.PictureBox19.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage14
        '
        Me.XtraTabPage14.Controls.Add(Me.PictureBox20)
        Me.XtraTabPage14.Name = "XtraTabPage14"
        Me.XtraTabPage14.Size = New System.Drawing.Size(900, 520)
        '
        'PictureBox20
        '
        Me.PictureBox20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox20.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox20.Name = "PictureBox20"
        Me.PictureBox20.Size = New System.Drawing.Size(900, 520)
        Me.PictureBox20.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage15
        '
        Me.XtraTabPage15.Controls.Add(Me.Panel10)
        Me.XtraTabPage15.Name = "XtraTabPage15"
        Me.XtraTabPage15.Size = New System.Drawing.Size(900, 520)
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.PictureBox22)
        Me.Panel10.Controls.Add(Me.LinkLabel28)
        Me.Panel10.Controls.Add(Me.LinkLabel29)
        Me.Panel10.Controls.Add(Me.LinkLabel30)
        Me.Panel10.Controls.Add(Me.LinkLabel31)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(0, 0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(900, 520)
        '
        'PictureBox22
        '
        Me.PictureBox22.Location = New System.Drawing.Point(130, 20)
        Me.PictureBox22.Name = "PictureBox22"
        Me.PictureBox22.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox22.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'LinkLabel28
        '
        Me.LinkLabel28.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel28.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel28.Location = New System.Drawing.Point(130, 94)
        Me.LinkLabel28.Name = "LinkLabel28"
        Me.LinkLabel28.Size = New System.Drawing.Size(640, 30)
        '
        'LinkLabel29
        '
        Me.LinkLabel29.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel29.Location = New System.Drawing.Point(130, 134)
        Me.LinkLabel29.Name = "LinkLabel29"
        Me.LinkLabel29.Size = New System.Drawing.Size(640, 40)
        '
        'LinkLabel30
        '
        Me.LinkLabel30.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel30.Location = New System.Drawing.Point(130, 184)
        Me.LinkLabel30.Name = "LinkLabel30"
        Me.LinkLabel30.Size = New System.Drawing.Size(640, 40)
        '
        'LinkLabel31
        '
        Me.LinkLabel31.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel31.Location = New System.Drawing.Point(130, 234)
        Me.LinkLabel31.Name = "LinkLabel31"
        Me.LinkLabel31.Size = New System.Drawing.Size(640, 40)
        '
        'XtraTabPage16
        '
        Me.XtraTabPage16.Controls.Add(Me.TableLayoutPanel5)
        Me.XtraTabPage16.Name = "XtraTabPage16"
        Me.XtraTabPage16.Size = New System.Drawing.Size(900, 520)
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.WebView21, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(900, 520)
        '
        'WebView21
        '
        Me.WebView21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebView21.Location = New System.Drawing.Point(0, 0)
        Me.WebView21.Margin = New System.Windows.Forms.Padding(0)
        Me.WebView21.Name = "WebView21"
        Me.WebView21.Size = New System.Drawing.Size(900, 520)
        Me.WebView21.TabIndex = 0
        '
        'XtraTabPage17
        '
        Me.XtraTabPage17.Controls.Add(Me.Panel13)
        Me.XtraTabPage17.Controls.Add(Me.PictureBox7)
        Me.XtraTabPage17.Name = "XtraTabPage17"
        Me.XtraTabPage17.Size = New System.Drawing.Size(900, 520)
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.LabelControl6)
        Me.Panel13.Controls.Add(Me.PictureBox4)
        Me.Panel13.Controls.Add(Me.LabelControl2)
        Me.Panel13.Controls.Add(Me.PictureBox5)
        Me.Panel13.Controls.Add(Me.LabelControl4)
        Me.Panel13.Controls.Add(Me.PictureBox6)
        Me.Panel13.Controls.Add(Me.LabelControl5)
        Me.Panel13.Controls.Add(Me.HyperlinkLabelControl2)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(200, 0)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(700, 520)
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(30, 40)
        Me.LabelControl6.Name = "LabelControl6"
        '
        'PictureBox4
        '
        Me.PictureBox4.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        Me.LabelControl2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.Location = New System.Drawing.Point(75, 100)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(595, 32)
        '
        'PictureBox5
        '
        Me.PictureBox5.Location = New System.Drawing.Point(30, 145)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Options.UseTextOptions = True
        Me.LabelControl4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl4.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl4.Location = New System.Drawing.Point(75, 145)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(595, 32)
        '
        'PictureBox6
        '
        Me.PictureBox6.Location = New System.Drawing.Point(30, 190)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Options.UseTextOptions = True
        Me.LabelControl5.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl5.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl5.Location = New System.Drawing.Point(75, 190)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(595, 32)
        '
        'HyperlinkLabelControl2
        '
        Me.HyperlinkLabelControl2.Location = New System.Drawing.Point(30, 250)
        Me.HyperlinkLabelControl2.Name = "HyperlinkLabelControl2"
        '
        'PictureBox7
        '
        Me.PictureBox7.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox7.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'XtraTabPage18
        '
        Me.XtraTabPage18.Name = "XtraTabPage18"
        Me.XtraTabPage18.Size = New System.Drawing.Size(900, 520)
        '
        'XtraTabPage19
        '
        Me.XtraTabPage19.Controls.Add(Me.WebBrowser2)
        Me.XtraTabPage19.Name = "XtraTabPage19"
        Me.XtraTabPage19.Size = New System.Drawing.Size(900, 520)
        '
        'WebBrowser2
        '
        Me.WebBrowser2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser2.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser2.Name = "WebBrowser2"
        Me.WebBrowser2.Size = New System.Drawing.Size(900, 520)
        Me.WebBrowser2.TabIndex = 0
        '
        'XtraTabPage20
        '
        Me.XtraTabPage20.Controls.Add(Me.Panel19)
        Me.XtraTabPage20.Controls.Add(Me.PictureBox21)
        Me.XtraTabPage20.Name = "XtraTabPage20"
        Me.XtraTabPage20.Size = New System.Drawing.Size(900, 520)
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.LinkLabel26)
        Me.Panel19.Controls.Add(Me.LabelControl19)
        Me.Panel19.Controls.Add(Me.LinkLabel27)
        Me.Panel19.Controls.Add(Me.CTestone11)
        Me.Panel19.Controls.Add(Me.HyperlinkLabelControl3)
        Me.Panel19.Controls.Add(Me.LabelControl21)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel19.Location = New System.Drawing.Point(200, 0)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(700, 520)
        '
        'LinkLabel26
        '
        Me.LinkLabel26.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.LinkLabel26.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel26.Location = New System.Drawing.Point(30, 40)
        Me.LinkLabel26.Name = "LinkLabel26"
        Me.LinkLabel26.Size = New System.Drawing.Size(640, 30)
        '
        'LabelControl19
        '
        Me.LabelControl19.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl19.Appearance.Options.UseFont = True
        Me.LabelControl19.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl19.Location = New System.Drawing.Point(30, 80)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(640, 25)
        '
        'LinkLabel27
        '
        Me.LinkLabel27.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.LinkLabel27.Location = New System.Drawing.Point(30, 115)
        Me.LinkLabel27.Name = "LinkLabel27"
        Me.LinkLabel27.Size = New System.Drawing.Size(640, 40)
        '
        'CTestone11
        '
        Me.CTestone11.Location = New System.Drawing.Point(30, 200)
        Me.CTestone11.Name = "CTestone11"
        Me.CTestone11.PlaceHolder = "Inserisci il codice di conferma"
        Me.CTestone11.Size = New System.Drawing.Size(380, 48)
        Me.CTestone11.TabIndex = 0
        '
        'HyperlinkLabelControl3
        '
        Me.HyperlinkLabelControl3.Enabled = False
        Me.HyperlinkLabelControl3.Location = New System.Drawing.Point(30, 260)
        Me.HyperlinkLabelControl3.Name = "HyperlinkLabelControl3"
        Me.HyperlinkLabelControl3.Text = "Invia nuovamente il codice di conferma"
        '
        'LabelControl21
        '
        Me.LabelControl21.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl21.Appearance.ForeColor = System.Drawing.Color.Gray
        Me.LabelControl21.Appearance.Options.UseFont = True
        Me.LabelControl21.Appearance.Options.UseForeColor = True
        Me.LabelControl21.Location = New System.Drawing.Point(30, 290)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Text = "-02:00"
        '
        'PictureBox21
        '
        Me.PictureBox21.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox21.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox21.Name = "PictureBox21"
        Me.PictureBox21.Size = New System.Drawing.Size(200, 520)
        Me.PictureBox21.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'TileNavPane1
        '
        Me.TileNavPane1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(88, Byte), Integer))
        Me.TileNavPane1.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.TileNavPane1.Appearance.Options.UseBackColor = True
        Me.TileNavPane1.Appearance.Options.UseFont = True
        Me.TileNavPane1.Buttons.Add(Me.NavTesto)
        Me.TileNavPane1.Buttons.Add(Me.NavIndietro)
        Me.TileNavPane1.Buttons.Add(Me.NavAvanti)
        Me.TileNavPane1.Buttons.Add(Me.NavChiudi)
        Me.TileNavPane1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TileNavPane1.Location = New System.Drawing.Point(0, 520)
        Me.TileNavPane1.Margin = New System.Windows.Forms.Padding(0)
        Me.TileNavPane1.Name = "TileNavPane1"
        Me.TileNavPane1.Size = New System.Drawing.Size(900, 40)
        Me.TileNavPane1.TabIndex = 1
        '
        'NavTesto
        '
        Me.NavTesto.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Left
        Me.NavTesto.Enabled = False
        Me.NavTesto.Name = "NavTesto"
        '
        'NavIndietro
        '
        Me.NavIndietro.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavIndietro.Name = "NavIndietro"
        '
        'NavAvanti
        '
        Me.NavAvanti.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavAvanti.Name = "NavAvanti"
        '
        'NavChiudi
        '
        Me.NavChiudi.Alignment = DevExpress.XtraBars.Navigation.NavButtonAlignment.Right
        Me.NavChiudi.Name = "NavChiudi"
        '
        'Timer4
        '
        Me.Timer4.Interval = 1000
        '
        'FStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 560)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.XtraTabPage4.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.XtraTabPage5.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.XtraTabPage6.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.XtraTabPage7.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.XtraTabPage8.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.XtraTabPage9.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.XtraTabPage10.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.XtraTabPage11.ResumeLayout(False)
        Me.XtraTabPage12.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage13.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage14.ResumeLayout(False)
        Me.XtraTabPage15.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.XtraTabPage16.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage17.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.XtraTabPage19.ResumeLayout(False)
        Me.XtraTabPage20.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel19.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
