<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CLRipartitore
    Inherits System.Windows.Forms.UserControl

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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CLRipartitore))
        Me.CTabella1 = New Zenrerex.CTabella()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CTabella1
        '
        Me.CTabella1.AltezzaControllo = -1
        Me.CTabella1.AnchorC = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CTabella1.BackColor = System.Drawing.Color.White
        Me.CTabella1.Bloccato = False
        Me.CTabella1.Campo = Nothing
        Me.CTabella1.Cella = Nothing
        Me.CTabella1.Chiave = ""
        Me.CTabella1.ChiaviEspressioni = CType(resources.GetObject("CTabella1.ChiaviEspressioni"), System.Collections.Generic.Dictionary(Of String, Object))
        Me.CTabella1.ChiaviTrigger = CType(resources.GetObject("CTabella1.ChiaviTrigger"), System.Collections.Generic.Dictionary(Of String, Object))
        Me.CTabella1.ColonneBloccate = False
        Me.CTabella1.ColoreBordo = System.Drawing.Color.Silver
        Me.CTabella1.ColoreCampo = System.Drawing.Color.Empty
        Me.CTabella1.ColoreEtichetta = System.Drawing.Color.Empty
        Me.CTabella1.ColoreSfondoCampo = System.Drawing.Color.Empty
        Me.CTabella1.ContenitoreScroll = Nothing
        Me.CTabella1.DisattivaSelezione = False
        Me.CTabella1.DockC = System.Windows.Forms.DockStyle.None
        Me.CTabella1.Editabile = True
        Me.CTabella1.Etichetta = ""
        Me.CTabella1.EvidenziaSelezione = False
        Me.CTabella1.FontCampo = Nothing
        Me.CTabella1.FontEtichetta = Nothing
        Me.CTabella1.HeightC = 231
        Me.CTabella1.LeftC = 15
        Me.CTabella1.Location = New System.Drawing.Point(15, 15)
        Me.CTabella1.Margini = New System.Windows.Forms.Padding(3)
        Me.CTabella1.MODATT = False
        Me.CTabella1.Name = "CTabella1"
        Me.CTabella1.NomeTabella = ""
        Me.CTabella1.Obbligatorio = False
        Me.CTabella1.SelezioneMultipla = False
        Me.CTabella1.Size = New System.Drawing.Size(275, 231)
        Me.CTabella1.TabellaDati = Nothing
        Me.CTabella1.TabellaDB = Nothing
        Me.CTabella1.TabIndex = 0
        Me.CTabella1.TopC = 15
        Me.CTabella1.VisibleC = True
        Me.CTabella1.Visualizzabile = True
        Me.CTabella1.VisualizzaBottoni = True
        Me.CTabella1.VisualizzaBottoniSettaggi = True
        Me.CTabella1.WidthC = 275
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Calibri", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(404, 109)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 113)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Cerco documenti in sospeso"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CLRipartitore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CTabella1)
        Me.Name = "CLRipartitore"
        Me.Padding = New System.Windows.Forms.Padding(15)
        Me.Size = New System.Drawing.Size(619, 453)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CTabella1 As Zenrerex.CTabella
    Friend WithEvents Label1 As Label
End Class
