<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CPaginaStore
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
        Me.WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.SuspendLayout()
        Me.WebView21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebView21.Name = "WebView21"
        Me.Controls.Add(Me.WebView21)
        Me.Name = "CPaginaStore"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents WebView21 As Microsoft.Web.WebView2.WinForms.WebView2
End Class
