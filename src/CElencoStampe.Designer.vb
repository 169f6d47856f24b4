<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CElencoStampe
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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListaStampe = New System.Windows.Forms.ListBox()
        Me.ContenitoreTAB = New DevExpress.XtraTab.XtraTabControl()
        Me.SuspendLayout()
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.SplitterDistance = 260
        Me.Controls.Add(Me.SplitContainer1)
        Me.ListaStampe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaStampe.IntegralHeight = False
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListaStampe)
        Me.ContenitoreTAB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Panel2.Controls.Add(Me.ContenitoreTAB)
        Me.Name = "CElencoStampe"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaStampe As System.Windows.Forms.ListBox
    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl
End Class
