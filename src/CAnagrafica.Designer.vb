<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CAnagrafica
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
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage()
        Me.CTabella1 = New Zenrerex.CTabella()
        Me.LabelVuoto = New System.Windows.Forms.Label()
        Me.LabelTotali = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage1)
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage2)
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage3)
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage4)
        Me.XtraTabControl1.TabPages.Add(Me.XtraTabPage5)
        Me.XtraTabPage1.Text = "Elenco"
        Me.XtraTabPage2.Text = "Agenda"
        Me.XtraTabPage3.Text = "Mappa"
        Me.XtraTabPage4.Text = "Galleria"
        Me.XtraTabPage5.Text = ""
        Me.CTabella1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabPage1.Controls.Add(Me.CTabella1)
        Me.LabelVuoto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelVuoto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelVuoto.Font = New System.Drawing.Font("Calibri", 14.0!)
        Me.XtraTabPage5.Controls.Add(Me.LabelVuoto)
        Me.LabelTotali.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelTotali.Height = 22
        Me.LabelTotali.Visible = False
        Me.LabelTotali.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.LabelTotali)
        Me.Name = "CAnagrafica"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage5 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CTabella1 As Zenrerex.CTabella
    Friend WithEvents LabelVuoto As System.Windows.Forms.Label
    Friend WithEvents LabelTotali As System.Windows.Forms.Label
End Class
