Partial Friend Class CMyNios
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        ' Hides the grid's buttons and gives it an empty table, so the grid has a data source
        ' before Aggiorna first loads rows.
        CTabella1.VisualizzaBottoni = False
        CTabella1.TabellaDati = New DataTable
    End Sub

    ''' <summary>
    ''' Reloads the list of the account's packages, as the cloud gave them and so_my keeps them:
    ''' name, type, released, installed, updated and used.
    ''' </summary>
    Friend Sub Aggiorna()
        Try
            ' Columns are built only when the grid has none, so later calls only reload the rows.
            If CTabella1.VistaGriglia.Columns.Count = 0 Then
                ' Each entry holds the field type, the column name, the caption's translation key
                ' and the width.
                For Each Colonna As Object() In {New Object() {CDati.TipoCampo.Testo, "name", "NAME", 250},
                                                 New Object() {CDati.TipoCampo.NumeroIntero, "type", "TYPE", 60},
                                                 New Object() {CDati.TipoCampo.Check, "released", "RELEASED", 80},
                                                 New Object() {CDati.TipoCampo.Check, "installed", "INSTALLED", 80},
                                                 New Object() {CDati.TipoCampo.Check, "updated", "UPDATED", 80},
                                                 New Object() {CDati.TipoCampo.Check, "used", "USED", 80}}
                    Dim Campo As New CDati.CCampo(CType(Colonna(0), CDati.TipoCampo), CStr(Colonna(1)), MMain.NT.TR(CStr(Colonna(2))), CInt(Colonna(3)), MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna)
                    ' Nothing means the column was not added. The error is shown and loading stops
                    ' with no rows. If earlier columns were added, the next call skips building
                    ' the rest.
                    If IsNothing(MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, Campo, False, MMain.Errore, False)) Then
                        MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Exit Sub
                    End If
                Next
            End If
            ' Only rows with eli=0 are loaded, sorted by name, and they replace the previous
            ' table.
            CTabella1.TabellaDati = MMain.NT.Sistema.Tabella("SELECT * FROM so_my WHERE eli=0 ORDER BY [name]")
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
End Class
