''' <summary>
''' The quick-edit drop-down of a cell in the form layout editor: its background colour.
''' </summary>
Partial Friend Class CBoxEditaRiga
    Inherits UserControl

    ''' <summary>The drop-down that hosts this box; closed after a choice.</summary>
    Public Contenitore As ToolStripDropDown = Nothing
    ''' <summary>The cell edited here.</summary>
    Public Cella As CECella = Nothing

    Public Sub New()
        InitializeComponent()
        Button1.Text = MMain.NT.TR("BACKCOLORFIELD")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If IsNothing(Cella) Then Exit Sub
        ' The drop-down is closed first, so the colour dialog is not hidden behind it.
        If Not IsNothing(Contenitore) Then Contenitore.Close()
        Dim Dialogo As New ColorDialog With {.Color = Cella.ColoreSfondo}
        If Dialogo.ShowDialog() <> DialogResult.Cancel Then
            Cella.ColoreSfondo = Dialogo.Color
            If Not IsNothing(Cella.Dettaglio) Then Cella.Dettaglio.MODATT = True
        End If
    End Sub

End Class
