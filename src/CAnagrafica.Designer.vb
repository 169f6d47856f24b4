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
        Me.MapControl1 = New DevExpress.XtraMap.MapControl()
        Me.FlowLayoutGalleria = New System.Windows.Forms.FlowLayoutPanel()
        Me.MonthCalendarAgenda = New System.Windows.Forms.MonthCalendar()
        Me.ListViewAgenda = New System.Windows.Forms.ListView()
        Me.PannelloArchivi = New System.Windows.Forms.FlowLayoutPanel()
        Me.BottoneArchivi = New DevExpress.XtraEditors.SimpleButton()
        Dim ImageTilesLayer1 As DevExpress.XtraMap.ImageTilesLayer = New DevExpress.XtraMap.ImageTilesLayer()
        Dim BingMapDataProvider1 As DevExpress.XtraMap.BingMapDataProvider = New DevExpress.XtraMap.BingMapDataProvider()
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
        Me.MapControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MapControl1.Name = "MapControl1"
        BingMapDataProvider1.BingKey = "YOUR_BING_MAPS_KEY"
        BingMapDataProvider1.Kind = DevExpress.XtraMap.BingMapKind.Road
        ImageTilesLayer1.DataProvider = BingMapDataProvider1
        Me.MapControl1.Layers.Add(ImageTilesLayer1)
        Me.XtraTabPage3.Controls.Add(Me.MapControl1)
        Me.FlowLayoutGalleria.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutGalleria.AutoScroll = True
        Me.FlowLayoutGalleria.BackColor = System.Drawing.Color.White
        Me.FlowLayoutGalleria.Name = "FlowLayoutGalleria"
        Me.XtraTabPage4.Controls.Add(Me.FlowLayoutGalleria)
        Me.MonthCalendarAgenda.Dock = System.Windows.Forms.DockStyle.Left
        Me.MonthCalendarAgenda.MaxSelectionCount = 31
        Me.MonthCalendarAgenda.Name = "MonthCalendarAgenda"
        Me.ListViewAgenda.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewAgenda.View = System.Windows.Forms.View.Details
        Me.ListViewAgenda.FullRowSelect = True
        Me.ListViewAgenda.HideSelection = False
        Me.ListViewAgenda.Name = "ListViewAgenda"
        Me.XtraTabPage2.Controls.Add(Me.ListViewAgenda)
        Me.XtraTabPage2.Controls.Add(Me.MonthCalendarAgenda)
        Me.LabelTotali.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelTotali.Height = 22
        Me.LabelTotali.Visible = False
        Me.LabelTotali.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BottoneArchivi.Name = "BottoneArchivi"
        Me.BottoneArchivi.AutoSize = True
        Me.BottoneArchivi.MinimumSize = New System.Drawing.Size(180, 0)
        Me.PannelloArchivi.Dock = System.Windows.Forms.DockStyle.Top
        Me.PannelloArchivi.AutoSize = True
        Me.PannelloArchivi.Visible = False
        Me.PannelloArchivi.Controls.Add(Me.BottoneArchivi)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.LabelTotali)
        Me.Controls.Add(Me.PannelloArchivi)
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
    Friend WithEvents MapControl1 As DevExpress.XtraMap.MapControl
    Friend WithEvents FlowLayoutGalleria As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents MonthCalendarAgenda As System.Windows.Forms.MonthCalendar
    Friend WithEvents ListViewAgenda As System.Windows.Forms.ListView
    Friend WithEvents PannelloArchivi As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BottoneArchivi As DevExpress.XtraEditors.SimpleButton
End Class
