<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class COpzioni
    Inherits System.Windows.Forms.UserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage6 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage7 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage8 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage12 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage9 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage10 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage11 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage15 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage21 = New DevExpress.XtraTab.XtraTabPage()
        Me.CEditorUtenti1 = New Zenrerex.CEditorUtenti()
        Me.CEditorCategorieUtenti1 = New Zenrerex.CEditorCategorieUtenti()
        Me.CEditorSettaggi1 = New Zenrerex.CEditorSettaggi()
        Me.CEditorCostanti1 = New Zenrerex.CEditorCostanti()
        Me.CEditorTabelle1 = New Zenrerex.CEditorTabelle()
        Me.CEditorCampi1 = New Zenrerex.CEditorCampi()
        Me.CEditorModuli1 = New Zenrerex.CEditorModuli()
        Me.CEditorElenchi1 = New Zenrerex.CEditorElenchi()
        Me.CEditorScript1 = New Zenrerex.CEditorScript()
        Me.CEditorScriptLUA1 = New Zenrerex.CEditorScriptLUA()
        Me.CElencoStampe1 = New Zenrerex.CElencoStampe()
        Me.CEditorDataBase1 = New Zenrerex.CEditorDataBase()
        Me.Info = New Zenrerex.CDettaglioMobile()
        Me.CImportatoreDati1 = New Zenrerex.CImportatoreDati()
        Me.SuspendLayout()
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage5)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage6)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage7)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage8)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage1)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage2)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage3)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage4)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage12)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage9)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage10)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage11)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage15)
        Me.ContenitoreTAB.TabPages.Add(Me.XtraTabPage21)
        Me.XtraTabPage5.Text = "USERS"
        Me.XtraTabPage6.Text = "USERCATEGORIES"
        Me.XtraTabPage7.Text = "SETTINGS"
        Me.XtraTabPage8.Text = "CONSTANTS"
        Me.XtraTabPage1.Text = "TABLES"
        Me.XtraTabPage2.Text = "FIELDS"
        Me.XtraTabPage3.Text = "MODULES"
        Me.XtraTabPage4.Text = "LISTS"
        Me.XtraTabPage12.Text = "SCRIPT"
        Me.XtraTabPage9.Text = "SCRIPTLUA"
        Me.XtraTabPage10.Text = "PRINTS"
        Me.XtraTabPage11.Text = "DATABASE"
        Me.XtraTabPage15.Text = "INFO"
        Me.XtraTabPage21.Text = "IMPORT"
        Me.CEditorUtenti1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage5.Controls.Add(Me.CEditorUtenti1)
        Me.CEditorCategorieUtenti1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage6.Controls.Add(Me.CEditorCategorieUtenti1)
        Me.CEditorSettaggi1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage7.Controls.Add(Me.CEditorSettaggi1)
        Me.CEditorCostanti1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage8.Controls.Add(Me.CEditorCostanti1)
        Me.CEditorTabelle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage1.Controls.Add(Me.CEditorTabelle1)
        Me.CEditorCampi1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage2.Controls.Add(Me.CEditorCampi1)
        Me.CEditorModuli1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage3.Controls.Add(Me.CEditorModuli1)
        Me.CEditorElenchi1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage4.Controls.Add(Me.CEditorElenchi1)
        Me.CEditorScript1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage12.Controls.Add(Me.CEditorScript1)
        Me.CEditorScriptLUA1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage9.Controls.Add(Me.CEditorScriptLUA1)
        Me.CElencoStampe1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage10.Controls.Add(Me.CElencoStampe1)
        Me.CEditorDataBase1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage11.Controls.Add(Me.CEditorDataBase1)
        Me.Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage15.Controls.Add(Me.Info)
        Me.CImportatoreDati1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage21.Controls.Add(Me.CImportatoreDati1)
        Me.Controls.Add(Me.ContenitoreTAB)
        Me.Name = "COpzioni"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage5 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage6 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage7 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage8 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage12 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage9 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage10 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage11 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage15 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage21 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CEditorUtenti1 As Zenrerex.CEditorUtenti
    Friend WithEvents CEditorCategorieUtenti1 As Zenrerex.CEditorCategorieUtenti
    Friend WithEvents CEditorSettaggi1 As Zenrerex.CEditorSettaggi
    Friend WithEvents CEditorCostanti1 As Zenrerex.CEditorCostanti
    Friend WithEvents CEditorTabelle1 As Zenrerex.CEditorTabelle
    Friend WithEvents CEditorCampi1 As Zenrerex.CEditorCampi
    Friend WithEvents CEditorModuli1 As Zenrerex.CEditorModuli
    Friend WithEvents CEditorElenchi1 As Zenrerex.CEditorElenchi
    Friend WithEvents CEditorScript1 As Zenrerex.CEditorScript
    Friend WithEvents CEditorScriptLUA1 As Zenrerex.CEditorScriptLUA
    Friend WithEvents CElencoStampe1 As Zenrerex.CElencoStampe
    Friend WithEvents CEditorDataBase1 As Zenrerex.CEditorDataBase
    Friend WithEvents Info As Zenrerex.CDettaglioMobile
    Friend WithEvents CImportatoreDati1 As Zenrerex.CImportatoreDati
End Class
