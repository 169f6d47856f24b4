<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CWebView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CBoxWebView1 = New Zenrerex.CBoxWebView()
        Me.WebView21 = New Microsoft.Web.WebView2.WinForms.WebView2()
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CBoxWebView1
        '
        Me.CBoxWebView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CBoxWebView1.Location = New System.Drawing.Point(0, 0)
        Me.CBoxWebView1.Name = "CBoxWebView1"
        Me.CBoxWebView1.Size = New System.Drawing.Size(994, 585)
        Me.CBoxWebView1.TabIndex = 1
        '
        'WebView21
        '
        Me.WebView21.AllowExternalDrop = True
        Me.WebView21.CreationProperties = Nothing
        Me.WebView21.DefaultBackgroundColor = System.Drawing.Color.White
        Me.WebView21.Location = New System.Drawing.Point(815, 219)
        Me.WebView21.Name = "WebView21"
        Me.WebView21.Size = New System.Drawing.Size(75, 23)
        Me.WebView21.TabIndex = 2
        Me.WebView21.ZoomFactor = 1.0R
        '
        'CWebView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WebView21)
        Me.Controls.Add(Me.CBoxWebView1)
        Me.Name = "CWebView"
        Me.Size = New System.Drawing.Size(994, 585)
        CType(Me.WebView21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CBoxWebView1 As CBoxWebView
    Friend WithEvents WebView21 As Microsoft.Web.WebView2.WinForms.WebView2
End Class
