<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FPromemoria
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelData = New System.Windows.Forms.Label()
        Me.DataPromemoria = New System.Windows.Forms.DateTimePicker()
        Me.LabelAvviso = New System.Windows.Forms.Label()
        Me.TipoAvviso = New System.Windows.Forms.ComboBox()
        Me.LabelTitolo = New System.Windows.Forms.Label()
        Me.TestoTitolo = New System.Windows.Forms.TextBox()
        Me.LabelDescrizione = New System.Windows.Forms.Label()
        Me.TestoDescrizione = New System.Windows.Forms.TextBox()
        Me.PannelloBottoni = New System.Windows.Forms.FlowLayoutPanel()
        Me.SimpleButtonOK = New System.Windows.Forms.Button()
        Me.SimpleButtonAnnulla = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelData, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DataPromemoria, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelAvviso, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TipoAvviso, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelTitolo, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TestoTitolo, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelDescrizione, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TestoDescrizione, 1, 3)
        Me.LabelData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataPromemoria.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataPromemoria.Format = System.Windows.Forms.DateTimePickerFormat.Custom

        Me.LabelAvviso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TipoAvviso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TipoAvviso.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LabelTitolo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestoTitolo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDescrizione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestoDescrizione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestoDescrizione.Multiline = True
        Me.PannelloBottoni.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PannelloBottoni.Height = 44
        Me.PannelloBottoni.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonOK)
        Me.PannelloBottoni.Controls.Add(Me.SimpleButtonAnnulla)
        Me.SimpleButtonOK.Size = New System.Drawing.Size(100, 32)
        Me.SimpleButtonAnnulla.Size = New System.Drawing.Size(100, 32)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.PannelloBottoni)
        Me.ClientSize = New System.Drawing.Size(480, 300)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FPromemoria"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelData As System.Windows.Forms.Label
    Friend WithEvents DataPromemoria As System.Windows.Forms.DateTimePicker
    Friend WithEvents LabelAvviso As System.Windows.Forms.Label
    Friend WithEvents TipoAvviso As System.Windows.Forms.ComboBox
    Friend WithEvents LabelTitolo As System.Windows.Forms.Label
    Friend WithEvents TestoTitolo As System.Windows.Forms.TextBox
    Friend WithEvents LabelDescrizione As System.Windows.Forms.Label
    Friend WithEvents TestoDescrizione As System.Windows.Forms.TextBox
    Friend WithEvents PannelloBottoni As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SimpleButtonOK As System.Windows.Forms.Button
    Friend WithEvents SimpleButtonAnnulla As System.Windows.Forms.Button
End Class
