<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FCampo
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
        Me.VGridControl1 = New DevExpress.XtraVerticalGrid.VGridControl()
        Me.row = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.rowNome = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.rowEtichetta = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.rowTipo = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row11 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.row12 = New DevExpress.XtraVerticalGrid.Rows.EditorRow()
        Me.ComboTipo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.ComboStile = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.CheckObbligatorio = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.VGridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VGridControl1.Rows.Add(Me.row)
        Me.VGridControl1.Rows.Add(Me.rowNome)
        Me.VGridControl1.Rows.Add(Me.rowEtichetta)
        Me.VGridControl1.Rows.Add(Me.rowTipo)
        Me.VGridControl1.Rows.Add(Me.row11)
        Me.VGridControl1.Rows.Add(Me.row12)
        Me.VGridControl1.RepositoryItems.Add(Me.ComboTipo)
        Me.VGridControl1.RepositoryItems.Add(Me.ComboStile)
        Me.VGridControl1.RepositoryItems.Add(Me.CheckObbligatorio)
        Me.rowTipo.Properties.RowEdit = Me.ComboTipo
        Me.row11.Visible = False
        Me.row11.Properties.RowEdit = Me.ComboStile
        Me.row12.Visible = False
        Me.row12.Properties.RowEdit = Me.CheckObbligatorio
        Me.ComboTipo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboStile.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton2)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButton1)
        Me.SimpleButton1.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButton2.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.VGridControl1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(480, 320)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FCampo"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents VGridControl1 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents row As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents rowNome As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents rowEtichetta As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents rowTipo As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row11 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row12 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents ComboTipo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents ComboStile As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents CheckObbligatorio As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
End Class
