''' <summary>
''' The quick-edit drop-down of a placed field in the form layout editor: its caption and its
''' height, applied with OK.
''' </summary>
Partial Friend Class CBoxEditaCampo
    Inherits UserControl

    ''' <summary>The drop-down that hosts this box; closed after OK.</summary>
    Public Contenitore As ToolStripDropDown = Nothing

    Public Sub New()
        InitializeComponent()
        Button1.Text = MMain.NT.TR("OK")
    End Sub

    Private _Campo As CEEtichetta = Nothing
    ''' <summary>The placed field edited here.</summary>
    Public Property Campo As CEEtichetta
        Get
            Return _Campo
        End Get
        Set(value As CEEtichetta)
            _Campo = value
            If IsNothing(value) Then Exit Property
            TextBox1.Text = value.Etichetta
            NumericUpDown1.Value = Math.Max(NumericUpDown1.Minimum, Math.Min(NumericUpDown1.Maximum, value.AltezzaControllo))
        End Set
    End Property

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Not IsNothing(_Campo) Then
            _Campo.Etichetta = TextBox1.Text
            _Campo.AltezzaControllo = CInt(NumericUpDown1.Value)
            If Not IsNothing(_Campo.Cella) Then
                If Not IsNothing(_Campo.Cella.Dettaglio) Then _Campo.Cella.Dettaglio.MODATT = True
                _Campo.Cella.Allinea()
            End If
        End If
        If Not IsNothing(Contenitore) Then Contenitore.Close()
    End Sub

End Class
