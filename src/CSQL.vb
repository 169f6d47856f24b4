''' <summary>
''' Runs SQL typed into ButtonEdit1 and shows the results in Griglia, or exports that grid when the
''' second button is pressed. The Enter key and button 0 both call EseguiSQL. It first checks the
''' text for write or schema keywords, which need SuperU and a confirmation. It then sends
''' update/insert/delete to Sistema.EseguiSQL and loads any other text as a DataTable. Errors go to
''' visualizzaerrore.
''' </summary>
Friend Class CSQL
    ''' <summary>
    ''' When set, error messages are shown through this editor instead of MMain.FM.
    ''' </summary>
    Public Editor As FEditorScriptLUA = Nothing

    Private Sub ButtonEdit1_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ButtonEdit1.ButtonPressed
        ' Button 0 runs the query, and any other button index exports the grid.
        If e.Button.Index = 0 Then
            EseguiSQL()
        Else
            If Not MMain.NT.EsportaGriglia(Griglia, MMain.Errore, "Data") Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Else
                MMain.FM.VisualizzaConferma(MMain.NT.TR("EXPORTDATACOMPLETE"))
            End If
        End If
    End Sub

    Private Sub EseguiSQL()
        Try
            If ButtonEdit1.Text = "" Then Exit Sub

            Dim SQL As String = ButtonEdit1.Text
            ' The \b boundaries mean "SELECT updated FROM t" passes unflagged. The regex does not
            ' skip quoted text, so "WHERE note='drop'" is still flagged.
            If System.Text.RegularExpressions.Regex.IsMatch(SQL, "\b(update|insert|delete|drop|alter|truncate|create|exec|execute|merge|grant|revoke)\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                If Not MMain.NT.SuperU Then
                    visualizzaerrore("NO SQL UPDATE/INSERT/DELETE/DROP!")
                    Exit Sub
                End If
                If MMain.NT.CBOX("SURE?", FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Critico, "OK") = FMessaggio.TipoMessaggio.No Then Exit Sub
            End If

            VistaGriglia.Columns.Clear()

            ' Only these three keywords use the non-query path. Confirmed drop, exec, create and
            ' the rest fall through to Tabella.
            If System.Text.RegularExpressions.Regex.IsMatch(SQL, "\b(update|insert|delete)\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                If Not MMain.NT.Sistema.EseguiSQL(SQL, MMain.Errore, "SQLERR", True) Then
                    visualizzaerrore(MMain.Errore.MessaggioErrore)
                ElseIf Not IsNothing(MMain.FM) Then
                    MMain.FM.VisualizzaConferma("DONE!")
                End If
            Else
                Dim DT As DataTable = MMain.NT.Sistema.Tabella(ButtonEdit1.Text)
                Griglia.DataSource = DT
                ' The grid is bound before this check, so a Nothing result leaves it empty.
                If IsNothing(DT) Then Exit Sub
            End If
        Catch ex As Exception
            visualizzaerrore(ex.Message)
        End Try
    End Sub

    Private Sub TextEdit1_KeyDown(sender As Object, e As KeyEventArgs) Handles ButtonEdit1.KeyDown
        If e.KeyCode = Keys.Enter Then
            EseguiSQL()
        End If
    End Sub

    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle
        Try
            ' Any exception here is discarded, so a styling failure never surfaces.
            If (VistaGriglia.IsFilterRow(e.RowHandle)) Then
                e.Appearance.BackColor = MMain.NT.ColoreFiltro
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub visualizzaerrore(ByVal messaggio As String)
        If Not IsNothing(Editor) Then
            Editor.VisualizzaErrore(messaggio)
        Else
            MMain.FM.VisualizzaErrore(messaggio)
        End If

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
