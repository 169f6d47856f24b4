<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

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

    Friend WithEvents VGridControl2 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents VGridControl1 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents category As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents VGridControl3 As DevExpress.XtraVerticalGrid.VGridControl
    Friend WithEvents RepositoryItemColorEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemColorEdit
    Friend WithEvents category1 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row1 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row2 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category2 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row3 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row4 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row5 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row6 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row7 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row8 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row9 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category3 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row10 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row11 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row12 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row13 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row14 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row15 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row16 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row17 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row18 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category4 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row19 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row20 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row21 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row22 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SimpleButton4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents category5 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row23 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents row24 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents row25 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents row26 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row27 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category6 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row28 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category7 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row29 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row30 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemComboBox2 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents row31 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemHyperLinkEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents RepositoryItemComboBox3 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents row32 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row33 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemHyperLinkEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents row34 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row35 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemCheckEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents row36 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row37 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row38 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemSpinEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents row39 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row40 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row41 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row42 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemHyperLinkEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents category8 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row43 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemCheckedComboBoxEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit
    Friend WithEvents RepositoryItemComboBox4 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents row44 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row45 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row46 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row47 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row48 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents RepositoryItemButtonEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents row49 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row50 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category9 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents category10 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents RepositoryItemButtonEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemButtonEdit4 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents row51 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row52 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category11 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row53 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents row54 As DevExpress.XtraVerticalGrid.Rows.EditorRow
    Friend WithEvents category12 As DevExpress.XtraVerticalGrid.Rows.CategoryRow
    Friend WithEvents row55 As DevExpress.XtraVerticalGrid.Rows.EditorRow
End Class
