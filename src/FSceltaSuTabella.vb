Partial Friend Class FSceltaSuTabella
    ''' <summary>True until OK (or a double click in single selection) closes the window.</summary>
    Public ChiusoConX As Boolean = True
    ''' <summary>When True the user picks one row: a double click or OK picks the focused row.</summary>
    Public SelezioneSingola As Boolean = False
    ''' <summary>The row picked in single selection.</summary>
    Public RigaSelezionata As DataRow = Nothing

    Public Sub New()
        InitializeComponent()
        SimpleButtonOK.Text = MMain.NT.TR("OK")
        SimpleButtonAnnulla.Text = MMain.NT.TR("CANCEL")
        CancelButton = SimpleButtonAnnulla
        AddHandler CTabella1.VistaGriglia.DoubleClick, AddressOf VistaGriglia_DoubleClick
    End Sub

    Private Function Conferma() As Boolean
        CTabella1.VistaGriglia.CloseEditor()
        CTabella1.VistaGriglia.PostEditor()
        If SelezioneSingola Then
            RigaSelezionata = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
            If IsNothing(RigaSelezionata) Then Return False
        End If
        ChiusoConX = False
        Close()
        Return True
    End Function

    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Conferma()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        ChiusoConX = True
        Close()
    End Sub

    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        If SelezioneSingola Then Conferma()
    End Sub
End Class
