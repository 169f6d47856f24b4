' Handles double-clicks on the permissions tree. It finds the node under the pointer and reads the
' node's kind and key from the descriptor array in Tag(7). It then shows a grid dialog where the
' user picks user categories for each permission. The choice is turned back into a bitwise number
' and stored in the node's Tag. That number is written to the matching so_ table, stamped with the
' current tid, and the related editor is reloaded, the permission nodes are rebuilt and a silent
' sync runs. Tables and fields edit several permissions in one dialog. Forms, scripts, prints and
' schemes edit a single one through ImpostaPermessoVisualizzazione, which returns -1 when its
' dialog is closed with X.
Imports DevExpress.XtraTreeList.Nodes

Partial Friend Class CEditorUtenti
    Inherits System.Windows.Forms.UserControl


    Private Sub Albero_DoubleClick(sender As Object, e As EventArgs) Handles Albero.DoubleClick

        ' The event arguments are read as mouse arguments so that CalcHitInfo can map the click
        ' coordinates to the tree element under the pointer.
        Dim MousEvent As MouseEventArgs = e
        Dim hit As DevExpress.XtraTreeList.TreeListHitInfo = DirectCast(sender, DevExpress.XtraTreeList.TreeList).CalcHitInfo(New System.Drawing.Point(MousEvent.X, MousEvent.Y))

        ' A double-click on empty space or on a header has no node, so nothing happens.
        If IsNothing(hit.Node) Then Exit Sub

        Dim nNodo As TreeListNode = hit.Node
        ' Tag is an array. Element 7 is the descriptor: (0) is the kind string, (1) is the key
        ' used in the WHERE clause, and (2) and (3) are names shown in the dialog title. Elements
        ' 2 to 6 hold the numeric permission values.
        Dim NodoTagtipo As Object() = nNodo.Tag(7)


        ' Nodes with an empty kind have no editable permission.
        If NodoTagtipo(0) = "" Then Exit Sub
        If NodoTagtipo(0) = "tabella" Then


            Dim FormScelta As New FSceltaSuVGriglia
            FormScelta.Text = NT.TR("TABLE") & " (" & NodoTagtipo(1) & ")"
            ' Rows P1 to P5 map in order to Tag(2) to Tag(6) and to the five columns in the UPDATE
            ' below, so these three lists must stay aligned.
            FormScelta.AggiungiRiga(NT.TR("DISPLAYABLE"), "P1", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("EDITABLE"), "P2", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("ELIMINATED"), "P3", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("SYNCFORALL"), "P4", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("TABLESYNCSEL"), "P5", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.Height = 250

            ' Each stored bitwise value is turned into the category string that the grid row
            ' edits.
            FormScelta.Valore("P1") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(2)))
            FormScelta.Valore("P2") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(3)))
            FormScelta.Valore("P3") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(4)))
            FormScelta.Valore("P4") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(5)))
            FormScelta.Valore("P5") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(6)))


            FormScelta.ShowDialog()
            ' Closing with X discards the choice: the Tag is not changed and no SQL runs.
            If FormScelta.ChiusoConX Then FormScelta.Dispose() : Exit Sub


            ' The new numbers are written into the Tag before the UPDATE, because the SQL text
            ' reads its values from the Tag.
            nNodo.Tag(2) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P1")))
            nNodo.Tag(3) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P2")))
            nNodo.Tag(4) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P3")))
            nNodo.Tag(5) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P4")))
            nNodo.Tag(6) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P5")))
            FormScelta.Dispose()


            Dim SQL As String
            SQL = "UPDATE so_tables SET "


            SQL = SQL & "displayable=" & nNodo.Tag(2) & ","
            SQL = SQL & "editable=" & nNodo.Tag(3) & ","
            SQL = SQL & "eliminable=" & nNodo.Tag(4) & ","
            SQL = SQL & "syncyes=" & nNodo.Tag(5) & ","
            SQL = SQL & "syncsel=" & nNodo.Tag(6) & ","


            ' Table rows are matched by name. Single quotes are doubled so that an apostrophe in
            ' the name stays inside the literal.
            SQL = SQL & "tid=" & NT.NTID & " WHERE tablename='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            ' On failure Errore carries the message, and the jump skips the sync box, the reloads
            ' and the sync.
            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            ' A table change is logged under its name with a leading asterisk, while fields below
            ' use their gguid as is. Forms, scripts, prints and schemes make no sync box entry.
            DB.SalvainSyncBOX(NT.Sistema, "so_tables", "*" & NodoTagtipo(1), 0)

            ' The owning editor is reloaded first, then the permission nodes are rebuilt, and then
            ' a background sync sends the change.
            FM.PaginaOpzioni.CEditorTabelle1.CaricaTabelle(Errore)
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        If NodoTagtipo(0) = "campo" Then


            Dim FormScelta As New FSceltaSuVGriglia
            ' Fields only have three permissions, so P4 and P5 and Tag(5) and Tag(6) play no part
            ' here.
            FormScelta.Text = NT.TR("FIELD") & " (" & NodoTagtipo(2) & " - " & NodoTagtipo(3) & ")"
            FormScelta.AggiungiRiga(NT.TR("DISPLAYABLE"), "P1", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("EDITABLE"), "P2", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.AggiungiRiga(NT.TR("ELIMINATED"), "P3", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            FormScelta.Height = 250

            FormScelta.Valore("P1") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(2)))
            FormScelta.Valore("P2") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(3)))
            FormScelta.Valore("P3") = DB.GeneraStringaCategorieUtenti(NT.Sistema, CDbl(nNodo.Tag(4)))


            FormScelta.ShowDialog()
            If FormScelta.ChiusoConX Then FormScelta.Dispose() : Exit Sub


            nNodo.Tag(2) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P1")))
            nNodo.Tag(3) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P2")))
            nNodo.Tag(4) = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P3")))
            FormScelta.Dispose()


            Dim SQL As String
            SQL = "UPDATE so_fields SET "


            SQL = SQL & "displayable=" & nNodo.Tag(2) & ","
            SQL = SQL & "editable=" & nNodo.Tag(3) & ","
            SQL = SQL & "eliminable=" & nNodo.Tag(4) & ","


            ' Field rows are matched by their gguid, taken from descriptor element 1.
            SQL = SQL & "tid=" & NT.NTID & " WHERE gguid='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            DB.SalvainSyncBOX(NT.Sistema, "so_fields", CStr(NodoTagtipo(1)), 0)

            FM.PaginaOpzioni.CEditorCampi1.CaricaCampi(Errore)
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        If NodoTagtipo(0) = "sezione" Then
            ' Forms keep a single permission in Tag(2), which is edited in a one-row dialog.
            Dim Permesso As Double = ImpostaPermessoVisualizzazione(CDbl(nNodo.Tag(2)), NT.TR("FORMS") & " (" & NodoTagtipo(2) & ")")
            ' The method stops without writing when the value is unchanged or the dialog was
            ' cancelled. For example, if the stored value is 5 and the user confirms the same
            ' categories, the function returns 5, the values are equal, and no UPDATE or reload
            ' happens.
            If Permesso = nNodo.Tag(2) Or Permesso = -1 Then Exit Sub

            nNodo.Tag(2) = Permesso

            Dim SQL As String
            SQL = "UPDATE so_forms SET "


            SQL = SQL & "displayable=" & nNodo.Tag(2) & ","

            SQL = SQL & "tid=" & NT.NTID & " WHERE gguid='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            FM.PaginaOpzioni.CEditorModuli1.CaricaModuli(Errore)
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        If NodoTagtipo(0) = "script" Then
            Dim Permesso As Double = ImpostaPermessoVisualizzazione(CDbl(nNodo.Tag(2)), NT.TR("SCRIPT") & " (" & NodoTagtipo(2) & ")")
            If Permesso = nNodo.Tag(2) Or Permesso = -1 Then Exit Sub

            nNodo.Tag(2) = Permesso

            Dim SQL As String
            SQL = "UPDATE so_scriptslua SET "


            ' For scripts the single permission is stored in the scriptenable column, not in
            ' displayable.
            SQL = SQL & "scriptenable=" & nNodo.Tag(2) & ","

            SQL = SQL & "tid=" & NT.NTID & " WHERE gguid='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            FM.PaginaOpzioni.CEditorScriptLUA1.PrimoCaricamento = True
            FM.PaginaOpzioni.CEditorScriptLUA1.CaricaScript(Errore)
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        If NodoTagtipo(0) = "stampa" Then
            Dim Permesso As Double = ImpostaPermessoVisualizzazione(CDbl(nNodo.Tag(2)), NT.TR("PRINTER") & " (" & NodoTagtipo(2) & ")")
            If Permesso = nNodo.Tag(2) Or Permesso = -1 Then Exit Sub

            nNodo.Tag(2) = Permesso

            Dim SQL As String
            SQL = "UPDATE so_prints SET "


            SQL = SQL & "displayable=" & nNodo.Tag(2) & ","

            SQL = SQL & "tid=" & NT.NTID & " WHERE gguid='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            ' Prints have no editor to reload, so only the tree is rebuilt and the sync runs.
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        If NodoTagtipo(0) = "schema" Then
            Dim Permesso As Double = ImpostaPermessoVisualizzazione(CDbl(nNodo.Tag(2)), NT.TR("SCHEMES") & " (" & NodoTagtipo(2) & ")")
            If Permesso = nNodo.Tag(2) Or Permesso = -1 Then Exit Sub

            nNodo.Tag(2) = Permesso

            Dim SQL As String
            SQL = "UPDATE so_schemesmo SET "


            SQL = SQL & "displayable=" & nNodo.Tag(2) & ","

            SQL = SQL & "tid=" & NT.NTID & " WHERE gguid='" & Replace(CStr(NodoTagtipo(1)), "'", "''") & "'"

            If Not NT.Sistema.EseguiSQL(SQL, Errore, "SCUT", False) Then GoTo ErroreSql

            ' Schemes follow the same path as prints: no editor reload, only the tree rebuild and
            ' the sync.
            AggiornaNodiPermessi()
            FM.SincronizzaSilenzioso()
        End If

        ' This keeps a successful path from falling through into the error label.
        Exit Sub

ErroreSql:
        ' Every failed UPDATE in the branches above ends here, and the message that EseguiSQL left
        ' in Errore is shown.
        FM.VisualizzaErrore(Errore.MessaggioErrore)
    End Sub

    ''' <summary>
    ''' Shows a one-row category dialog seeded from Permesso and returns the bitwise value the user
    ''' picked. It returns -1 when the dialog is closed with X, and callers treat that value as a
    ''' cancel.
    ''' </summary>
    Private Function ImpostaPermessoVisualizzazione(ByVal Permesso As Double, ByVal Titolo As String) As Double
        Dim FormScelta As New FSceltaSuVGriglia
        FormScelta.Text = Titolo
        FormScelta.AggiungiRiga(NT.TR("DISPLAYABLE"), "P1", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
        FormScelta.Height = 250

        FormScelta.Valore("P1") = DB.GeneraStringaCategorieUtenti(NT.Sistema, Permesso)

        FormScelta.ShowDialog()
        If FormScelta.ChiusoConX Then FormScelta.Dispose() : Return -1
        ' The chosen category string is converted back to a number before the form is disposed,
        ' because the value is read from the form.
        Dim Risultato As Double = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CStr(FormScelta.Valore("P1")))
        FormScelta.Dispose()
        Return Risultato

    End Function

End Class
