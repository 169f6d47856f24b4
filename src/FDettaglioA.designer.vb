<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FDettaglioA
    Inherits DevExpress.XtraEditors.XtraForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mai nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FDettaglioA))
        SuspendLayout()
        ' 
        ' FDettaglioA
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(1000, 526)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        LookAndFeel.SkinName = "Sharp Plus"
        LookAndFeel.UseDefaultLookAndFeel = False
        Name = "FDettaglioA"
        StartPosition = FormStartPosition.CenterScreen
        Text = "FDettaglioA"
        ResumeLayout(False)
    End Sub
End Class
