<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FEditorScriptLUA
    Inherits DevExpress.XtraEditors.XtraForm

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
        Me.TileNavPane1 = New DevExpress.XtraBars.Navigation.TileNavPane()
        Me.NavButton3 = New DevExpress.XtraBars.Navigation.NavButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.RC = New FastColoredTextBoxNS.FastColoredTextBox()
        Me.Console = New System.Windows.Forms.TextBox()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.CSQL1 = New Zenrerex.CSQL()
        Me.LabelErrore = New System.Windows.Forms.Label()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.TileNavPane1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TileNavPane1.Buttons.Add(Me.NavButton3)
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Height = 26
        Me.Label1.Font = New System.Drawing.Font("Calibri", 12.0!)
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.SplitterDistance = 420
        Me.SplitContainer1.Panel1.Controls.Add(Me.RC)
        Me.SplitContainer1.Panel2.Controls.Add(Me.XtraTabControl1)
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage1)
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage2)
        Me.XtraTabPage1.Controls.Add(Me.Console)
        Me.XtraTabPage2.Controls.Add(Me.CSQL1)
        Me.CSQL1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Console.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Console.Multiline = True
        Me.Console.ReadOnly = True
        Me.Console.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Console.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.LabelErrore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelErrore.Height = 24
        Me.LabelErrore.ForeColor = System.Drawing.Color.Red
        Me.LabelErrore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton2)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton1)
        Me.SimpleButton1.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButton2.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TileNavPane1)
        Me.Controls.Add(Me.LabelErrore)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(900, 650)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FEditorScriptLUA"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents TileNavPane1 As DevExpress.XtraBars.Navigation.TileNavPane
    Friend WithEvents NavButton3 As DevExpress.XtraBars.Navigation.NavButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents RC As FastColoredTextBoxNS.FastColoredTextBox
    Friend WithEvents Console As System.Windows.Forms.TextBox
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CSQL1 As Zenrerex.CSQL
    Friend WithEvents LabelErrore As System.Windows.Forms.Label
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
End Class
