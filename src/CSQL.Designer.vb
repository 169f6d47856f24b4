<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSQL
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CSQL))
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.Griglia = New DevExpress.XtraGrid.GridControl()
        Me.VistaGriglia = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ButtonEdit1 = New DevExpress.XtraEditors.ButtonEdit()
        Me.TableLayoutPanel7.SuspendLayout()
        CType(Me.Griglia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VistaGriglia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.ButtonEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.BackColor = System.Drawing.Color.White
        Me.TableLayoutPanel7.ColumnCount = 1
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.Griglia, 0, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.Panel3, 0, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 2
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(691, 487)
        Me.TableLayoutPanel7.TabIndex = 1
        '
        'Griglia
        '
        Me.Griglia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Griglia.Location = New System.Drawing.Point(15, 45)
        Me.Griglia.LookAndFeel.SkinName = "Foggy"
        Me.Griglia.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Griglia.MainView = Me.VistaGriglia
        Me.Griglia.Margin = New System.Windows.Forms.Padding(15, 5, 15, 15)
        Me.Griglia.Name = "Griglia"
        Me.Griglia.Size = New System.Drawing.Size(661, 427)
        Me.Griglia.TabIndex = 5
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
        Me.VistaGriglia.OptionsMenu.EnableColumnMenu = False
        Me.VistaGriglia.OptionsMenu.EnableFooterMenu = False
        Me.VistaGriglia.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.VistaGriglia.OptionsView.ColumnAutoWidth = False
        Me.VistaGriglia.OptionsView.RowAutoHeight = True
        Me.VistaGriglia.OptionsView.ShowAutoFilterRow = True
        Me.VistaGriglia.OptionsView.ShowGroupPanel = False
        Me.VistaGriglia.RowHeight = 25
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButtonEdit1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(691, 40)
        Me.Panel3.TabIndex = 6
        '
        'ButtonEdit1
        '
        Me.ButtonEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonEdit1.Location = New System.Drawing.Point(15, 7)
        Me.ButtonEdit1.Name = "ButtonEdit1"
        Me.ButtonEdit1.Properties.Appearance.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.ButtonEdit1.Properties.Appearance.Options.UseFont = True
        Me.ButtonEdit1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, CType(resources.GetObject("ButtonEdit1.Properties.Buttons"), System.Drawing.Image), New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", Nothing, Nothing, True)})
        Me.ButtonEdit1.Properties.LookAndFeel.SkinName = "Foggy"
        Me.ButtonEdit1.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ButtonEdit1.Size = New System.Drawing.Size(661, 26)
        Me.ButtonEdit1.TabIndex = 0
        '
        'CSQL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel7)
        Me.Name = "CSQL"
        Me.Size = New System.Drawing.Size(691, 487)
        Me.TableLayoutPanel7.ResumeLayout(False)
        CType(Me.Griglia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VistaGriglia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.ButtonEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents Griglia As DevExpress.XtraGrid.GridControl
    Friend WithEvents VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Panel3 As Panel
    Friend WithEvents ButtonEdit1 As DevExpress.XtraEditors.ButtonEdit
End Class
