' Loads the user list into the editor's grid and prepares that grid on its first use. On the first
' call it sets up the grid options, the toolbar buttons and the columns. On every call it reads
' so_localusers, adds computed columns and fills them for each row. Values come from the row's
' JSON param, then from the so_users param, then from the row's own option columns. The table is
' then bound to the grid, StileRiga is attached to colour admin rows, and CaricaNodiPermessi and
' AggiornaNodiPermessi run in that order.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CEditorUtenti
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    ''' <summary>
    ''' Returns True when the grid has been built and bound. Returns False when a column cannot be
    ''' added or when any exception is raised. errore is cleared first, so a caller can read it
    ''' after either result.
    ''' </summary>
    Public Function CaricaUtenti(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try

            ' The grid setup runs only while the view has no columns. Later calls reload the data
            ' without adding the columns or the custom buttons a second time.
            If CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowFilter = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowSort = False

                ' Add and Delete are shown only to sessions with admin options. Both are still
                ' marked as enabled below, so only their visibility depends on this flag.
                If Not NT.Sistema.OpzioniAdmin Then
                    CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
                    CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
                Else
                    CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = True
                    CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = True
                End If

                CTabella1.Modificabile(CTabella.TipoBottone.Aggiungi) = True
                CTabella1.Modificabile(CTabella.TipoBottone.Elimina) = True
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Su) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Giu) = False

                CTabella1.SelezioneMultipla = False

                ' Each custom button gets a key ("PASSWORD", "INVITO", "ESPORTATABELLA") as well
                ' as its translated caption. The invitation button is added only in cloud mode.
                CTabella1.AggiungiBottone(NT.TR("CHANGEPASSWORD"), "PASSWORD", My.Resources.Resources.chiave16)
                If NT.Sistema.Cloud Then
                    CTabella1.AggiungiBottone(NT.TR("POSTINVITATION"), "INVITO", My.Resources.Resources.mail10)
                End If
                CTabella1.AggiungiBottone(NT.TR("EXPORTTABLE"), "ESPORTATABELLA", My.Resources.Resources.esporta16)

                CTabella1.VisualizzaBottoniSettaggi = True
                CTabella1.VisualizzaBottoneTabella = False
                CTabella1.VisualizzaBottoneGuida = True

                Dim c As GridColumn = Nothing

                ' Every column is bound by a field name that must match a column of the DataTable
                ' built below. username, id and usercloud pass False for the flag before errore,
                ' while the other columns pass True.
                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "username", NT.TR("USERNAME"), 250, NT.ColoreTestoColonna, NT.ColoreDisattivatoCampo), False, errore, False)
                ' A Nothing result ends the load at once with False, and no data is bound.
                If IsNothing(c) Then Return False
                c.OptionsColumn.FixedWidth = True
                c.ToolTip = ""

                ' The category and option columns exist only for admin-option sessions. The admin
                ' and easy option columns are also hidden unless OpzioniTotali is set.
                If NT.Sistema.OpzioniAdmin Then
                    c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.CategorieUtenti, "tcategorie", NT.TR("CATEGORY"), 100, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                    If IsNothing(c) Then Return False
                    c.ToolTip = ""
                    c.OptionsColumn.FixedWidth = True

                    c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Check, "opzioni_base", NT.TR("OPTIONBASE"), 70, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                    If IsNothing(c) Then Return False
                    c.OptionsColumn.FixedWidth = True
                    c.ToolTip = ""

                    c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Check, "opzioni_admin", NT.TR("OPTIONADMIN"), 70, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                    If IsNothing(c) Then Return False
                    c.OptionsColumn.FixedWidth = True
                    c.Visible = OpzioniTotali
                    c.ToolTip = ""

                    c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Check, "opzioni_easy", NT.TR("OPTIONEASY"), 100, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                    If IsNothing(c) Then Return False
                    c.OptionsColumn.FixedWidth = True
                    c.Visible = OpzioniTotali
                    c.ToolTip = ""
                End If

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.NumeroIntero, "id", "ID", 50, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), False, errore, False)
                If IsNothing(c) Then Return False
                c.OptionsColumn.FixedWidth = True
                c.ToolTip = ""

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "email_utente", NT.TR("MAIL"), 250, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(c) Then Return False
                c.ToolTip = ""

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "nome_utente", NT.TR("PERSONNAME"), 250, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(c) Then Return False
                c.ToolTip = ""

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "iniziali_utente", NT.TR("INITIALS"), 100, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(c) Then Return False
                c.ToolTip = ""

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Colore, "colore", NT.TR("USERCOLOR"), 150, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(c) Then Return False
                c.OptionsColumn.FixedWidth = True
                c.ToolTip = ""

                c = DB.AggiungiColonnaGriglia(NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Check, "usercloud", NT.TR("CLOUD"), 50, NT.ColoreTestoColonna, NT.ColoreDisattivatoCampo), False, errore, False)
                If IsNothing(c) Then Return False
                c.OptionsColumn.FixedWidth = True
                c.ToolTip = ""

                ' The option flags are the integers 1/0 of the rows, not Booleans.
                For Each cc As GridColumn In CTabella1.VistaGriglia.Columns
                    ' The mapping applies to every check column in the view, usercloud included. A
                    ' check box reads 1 as checked and 0 as unchecked.
                    If TypeOf cc.ColumnEdit Is DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit Then
                        CType(cc.ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit).ValueChecked = 1
                        CType(cc.ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit).ValueUnchecked = 0
                    End If
                Next
            End If

            Dim t As DataTable

            ' An admin-option session reads every row that is not marked eli. Any other session
            ' reads only its own id.
            If NT.Sistema.OpzioniAdmin Then
                t = NT.Sistema.Tabella("SELECT * FROM so_localusers WHERE eli=0 ORDER BY ind")
            Else
                t = NT.Sistema.Tabella("SELECT * FROM so_localusers WHERE eli=0 and id=" & NT.Sistema.IDUtente & " ORDER BY ind")
            End If

            ' These columns are not read from the database; they are filled per row below. The
            ' option flags and colore are Int32, so they match the 1/0 values of the check
            ' editors.
            Dim cl As New DataColumn
            cl.ColumnName = "tcategorie"
            cl.DataType = Type.GetType("System.String")
            t.Columns.Add(cl)
            cl = New DataColumn
            cl.ColumnName = "email_utente"
            cl.DataType = Type.GetType("System.String")
            t.Columns.Add(cl)
            cl = New DataColumn
            cl.ColumnName = "nome_utente"
            cl.DataType = Type.GetType("System.String")
            t.Columns.Add(cl)
            cl = New DataColumn
            cl.ColumnName = "iniziali_utente"
            cl.DataType = Type.GetType("System.String")
            t.Columns.Add(cl)

            cl = New DataColumn
            cl.ColumnName = "opzioni_base"
            cl.DataType = Type.GetType("System.Int32")
            t.Columns.Add(cl)
            cl = New DataColumn
            cl.ColumnName = "opzioni_admin"
            cl.DataType = Type.GetType("System.Int32")
            t.Columns.Add(cl)
            cl = New DataColumn
            cl.ColumnName = "opzioni_easy"
            cl.DataType = Type.GetType("System.Int32")
            t.Columns.Add(cl)

            cl = New DataColumn
            cl.ColumnName = "colore"
            cl.DataType = Type.GetType("System.Int32")
            t.Columns.Add(cl)

            ' Removes every row whose id differs from the current user. The scan restarts after
            ' each Delete and stops after a full pass that deletes nothing. For example, with ids
            ' 3, 5 and 7 and user 5, pass one deletes 3, pass two skips 3 and deletes 7, and pass
            ' three finds nothing.
            If Not NT.Sistema.OpzioniAdmin Then
                Dim j As Boolean = True
                While j
                    j = False
                    For Each r As DataRow In t.Rows
                        If r.RowState <> DataRowState.Deleted Then
                            If r("id") <> NT.Sistema.IDUtente Then
                                r.Delete()
                                j = True
                                Exit For
                            End If
                        End If
                    Next
                End While
            End If

            For Each r As DataRow In t.Rows
                If r.RowState <> DataRowState.Deleted Then
                    ' An empty username is shown as "*****". The so_users lookup below then uses
                    ' that text.
                    If r("username") = "" Then
                        r("username") = "*****"
                    End If

                    If NT.SuperU Then
                        r("username") = r("username")
                    End If

                    ' The defaults are set before the parsing, so a key missing from the JSON
                    ' leaves 0 or an empty string.
                    r("opzioni_easy") = 0
                    r("iniziali_utente") = ""
                    r("nome_utente") = ""
                    r("opzioni_base") = 0
                    r("opzioni_admin") = 0
                    Dim trovato As Boolean = False
                    ' Any failure in this block is swallowed. The row keeps the values set so far
                    ' and processing continues with the categories.
                    Try
                        Dim jop As JObject = Nothing
                        Try
                            ' If param is not valid JSON, jop stays Nothing and the local lookup
                            ' is skipped, so trovato stays False.
                            jop = JsonConvert.DeserializeObject(Of JObject)(r("param"))

                        Catch ex As Exception

                        End Try
                        If IsNothing(jop) = False Then
                            Dim jt As JToken
                            ' Each key that is present overwrites its column and sets trovato. A
                            ' value that CInt or CStr cannot convert jumps to the outer Catch.
                            If jop.TryGetValue("easy", jt) Then
                                r("opzioni_easy") = CInt(jop("easy"))
                                trovato = True
                            End If

                            If jop.TryGetValue("display_name", jt) Then
                                r("nome_utente") = CStr(jop("display_name"))
                                trovato = True
                            End If

                            If jop.TryGetValue("initials", jt) Then
                                r("iniziali_utente") = CStr(jop("initials"))
                                trovato = True
                            End If

                            If jop.TryGetValue("is_user", jt) Then
                                r("opzioni_base") = CInt(jop("is_user"))
                                trovato = True
                            End If

                            If jop.TryGetValue("is_admin", jt) Then
                                r("opzioni_admin") = CInt(jop("is_admin"))
                                trovato = True
                            End If
                        End If

                        ' This fallback runs only when the local param gave none of the keys. It
                        ' looks up so_users by username, with single quotes doubled inside the SQL
                        ' literal.
                        If trovato = False Then
                            Dim tt As DataTable = NT.Sistema.Tabella("SELECT [param] FROM so_users WHERE username='" & r("username").ToString().Replace("'", "''") & "'")
                            If tt.Rows.Count > 0 Then

                                Dim je As JObject = JsonConvert.DeserializeObject(Of JObject)(tt.Rows(0)("param"))
                                Dim jt As JToken
                                ' Here "easy" alone does not set trovato. For example, a local
                                ' "{}" together with a global {"easy":1} gives opzioni_easy = 1,
                                ' but the base and admin flags are still taken from optionsbase
                                ' and optionsadmin.
                                If je.TryGetValue("easy", jt) Then
                                    r("opzioni_easy") = CInt(je("easy"))
                                End If

                                If je.TryGetValue("is_user", jt) Then
                                    r("opzioni_base") = CInt(je("is_user"))
                                    trovato = True
                                End If

                                If je.TryGetValue("is_admin", jt) Then
                                    r("opzioni_admin") = CInt(je("is_admin"))
                                    trovato = True
                                End If


                                If je.TryGetValue("display_name", jt) Then
                                    r("nome_utente") = CStr(je("display_name"))
                                    trovato = True
                                End If

                                If je.TryGetValue("initials", jt) Then
                                    r("iniziali_utente") = CStr(je("initials"))
                                    trovato = True
                                End If

                            End If

                        End If

                    Catch ex As Exception

                    End Try


                    ' The category text comes from the row's categories column.
                    r("tcategorie") = DB.GeneraStringaCategorieUtenti(NT.Sistema, r("categories"))

                    r("gguidp") = ""

                    ' trovato is still False only when neither JSON source supplied any of the
                    ' keys. The flags then come from the row's stored option columns.
                    If trovato = False Then
                        r("opzioni_base") = r("optionsbase")
                        r("opzioni_admin") = r("optionsadmin")
                    End If

                    ' The email and colour are reset and then copied straight from usermail and
                    ' color.
                    r("email_utente") = ""
                    r("colore") = -1
                    r("email_utente") = r("usermail")
                    r("colore") = r("color")

                    ' A row with admin = 1 always shows both flags as 1, whatever the JSON says.
                    If r("admin") = 1 Then
                        r("opzioni_base") = 1
                        r("opzioni_admin") = 1
                    End If
                End If

            Next


            ' Outside administrator sessions, the first row with admin = 1 is taken out of the
            ' table. Exit For is needed because Remove changes the Rows collection during the For
            ' Each, and so at most one such row is removed.
            If Not NT.Sistema.Amministratore Then
                For Each r As DataRow In t.Rows
                    If r("admin") = 1 Then
                        t.Rows.Remove(r)
                        Exit For
                    End If
                Next
            End If

            ' StileRiga colours the rows while the grid draws them.
            AddHandler CTabella1.StileRiga, AddressOf StileRiga

            ' The grid is bound only after all the computed columns are filled.
            CTabella1.TabellaDati = t

            ' Non-admin sessions collapse layout rows 1 and 2 to height 0. Admin sessions give
            ' them heights of 70 and 50.
            If Not NT.Sistema.OpzioniAdmin Then
                TableLayoutPanel1.RowStyles(1).Height = 0
                TableLayoutPanel1.RowStyles(2).Height = 0
            Else
                TableLayoutPanel1.RowStyles(1).Height = 70
                TableLayoutPanel1.RowStyles(2).Height = 50
            End If

            ' The permission nodes are loaded first and then updated, after the user table has
            ' been bound.
            CaricaNodiPermessi()
            AggiornaNodiPermessi()

        Catch ex As Exception
            ' Any exception, including one from the bind or the permission nodes, is reported as
            ' E214 with its message.
            errore.CodiceErrore = "E214"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Looks up the data row behind each drawn cell through CTabella1 rather than the Tabella
    ''' parameter. GetDataRow gives Nothing for handles with no data row, so those rows are skipped.
    ''' Rows with admin = 1 get an aquamarine background.
    ''' </summary>
    Public Sub StileRiga(Tabella As CTabella, ByVal e As RowCellStyleEventArgs)
        Dim riga As DataRow = CTabella1.VistaGriglia.GetDataRow(e.RowHandle)
        If IsNothing(riga) = False Then
            If riga("admin") = 1 Then
                e.Appearance.BackColor = Color.Aquamarine
            End If
        End If
    End Sub

End Class
