<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEditorCostanti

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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CEditorCostanti))
        Me.CTabella2 = New Zenrerex.CTabella()
        Me.SuspendLayout()
        '
        'CTabella2
        '
        Me.CTabella2.AltezzaControllo = -1
        Me.CTabella2.AnchorC = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CTabella2.BackColor = System.Drawing.Color.White
        Me.CTabella2.Bloccato = False
        Me.CTabella2.Campo = Nothing
        Me.CTabella2.Cella = Nothing
        Me.CTabella2.Chiave = ""
        Me.CTabella2.ChiaviEspressioni = CType(resources.GetObject("CTabella2.ChiaviEspressioni"), System.Collections.Generic.Dictionary(Of String, Object))
        Me.CTabella2.ChiaviTrigger = CType(resources.GetObject("CTabella2.ChiaviTrigger"), System.Collections.Generic.Dictionary(Of String, Object))
        Me.CTabella2.ColonneBloccate = False
        Me.CTabella2.ColoreBordo = System.Drawing.Color.Empty
        Me.CTabella2.ColoreCampo = System.Drawing.Color.Empty
        Me.CTabella2.ColoreEtichetta = System.Drawing.Color.Empty
        Me.CTabella2.ColoreSfondoCampo = System.Drawing.Color.Empty
        Me.CTabella2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTabella2.DockC = System.Windows.Forms.DockStyle.Fill
        Me.CTabella2.Editabile = True
        Me.CTabella2.Etichetta = ""
        Me.CTabella2.EvidenziaSelezione = False
        Me.CTabella2.FontCampo = Nothing
        Me.CTabella2.FontEtichetta = Nothing
        Me.CTabella2.HeightC = 460
        Me.CTabella2.LeftC = 10
        Me.CTabella2.Location = New System.Drawing.Point(10, 10)
        Me.CTabella2.Margin = New System.Windows.Forms.Padding(0)
        Me.CTabella2.Margini = New System.Windows.Forms.Padding(0)
        Me.CTabella2.Name = "CTabella2"
        Me.CTabella2.NomeTabella = ""
        Me.CTabella2.Obbligatorio = False
        Me.CTabella2.SelezioneMultipla = False
        Me.CTabella2.Size = New System.Drawing.Size(801, 460)
        Me.CTabella2.TabellaDati = Nothing
        Me.CTabella2.TabellaDB = Nothing
        Me.CTabella2.TabIndex = 2
        Me.CTabella2.TopC = 10
        Me.CTabella2.VisibleC = True
        Me.CTabella2.Visualizzabile = True
        Me.CTabella2.VisualizzaBottoni = True
        Me.CTabella2.VisualizzaBottoniSettaggi = False
        Me.CTabella2.WidthC = 801
        '
        'CEditorCostanti
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.Controls.Add(Me.CTabella2)
        Me.Name = "CEditorCostanti"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.Size = New System.Drawing.Size(821, 480)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CTabella2 As CTabella

End Class
