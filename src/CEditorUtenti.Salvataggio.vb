' Saves the user-editor grid: it validates the rows, applies the admin rules, then writes each new
' or flagged row to so_localusers and so_users. The same flagged rows also update the live session
' and feed the Lua user scripts. The NN column is the dirty flag shared by both functions.
' AggiornaCategorieUtenti rebuilds category masks and texts and sets NN on the rows it changes, so
' a later Salva writes them. Salva closes and posts the grid editor before reading the DataTable,
' so a cell still being edited is included. Any failure returns False with the details in the
' passed error object.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.Utils.Menu
Imports BCrypt.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils

Partial Friend Class CEditorUtenti
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()

        Try

            Dim Riga As DataRow
            Dim SQL As String

            ' Closing and posting the active editor first pushes a pending cell value into the
            ' DataTable, so the checks below see it.
            CTabella1.VistaGriglia.CloseEditor()
            CTabella1.VistaGriglia.PostEditor()

            Dim dt As DataTable = CType(CTabella1.Griglia.DataSource, DataTable)
            ' One shared list holds the usernames as stored and the upper-cased display names and
            ' initials, so a clash is caught across all three kinds. For example, initials "mr" on
            ' row 1 and "MR" on row 2 stop the save with DUPUSER. A display name that upper-cases
            ' to an earlier username or to the row's own username also counts, because the
            ' username is added before the name.
            Dim IndiciUtente As New List(Of String)

            Dim ciAdmin As Boolean = False
            For Each Riga In dt.Rows
                If Riga.RowState <> DataRowState.Deleted Then
                    IndiciUtente.Add(Riga("username"))
                    If Riga("nome_utente") <> "" Then
                        If IndiciUtente.Contains(UCase(Riga("nome_utente"))) Then
                            errore.CodiceErrore = "DUPUSER"
                            errore.MessaggioErrore = MMain.NT.TR("DUPUSER") & " (" & Riga("nome_utente") & ")"
                            Return False
                        Else
                            IndiciUtente.Add(UCase(Riga("nome_utente")))
                        End If
                    End If
                    If Riga("iniziali_utente") <> "" Then
                        If IndiciUtente.Contains(UCase(Riga("iniziali_utente"))) Then
                            errore.CodiceErrore = "DUPUSER"
                            errore.MessaggioErrore = MMain.NT.TR("DUPUSER") & " (" & Riga("iniziali_utente") & ")"
                            Return False
                        Else
                            IndiciUtente.Add(UCase(Riga("iniziali_utente")))
                        End If
                    End If
                    ' ciAdmin records whether at least one remaining row already has both the
                    ' admin and base options.
                    If Riga("opzioni_admin") = 1 And Riga("opzioni_base") = 1 Then
                        ciAdmin = True
                    End If

                End If
            Next Riga

            ' If no row has both options, every row flagged admin=1 is given admin and base, loses
            ' easy, and is marked NN so it gets written.
            If ciAdmin = False Then
                For Each Riga In dt.Rows
                    If Riga.RowState <> DataRowState.Deleted Then
                        If Riga("admin") = 1 Then
                            Riga.Item("NN") = True
                            Riga.Item("opzioni_base") = 1
                            Riga.Item("opzioni_admin") = 1
                            Riga.Item("opzioni_easy") = 0
                        End If
                    End If
                Next Riga
            End If

            For Each Riga In dt.Rows
                If Riga.RowState <> DataRowState.Deleted Then
                    ' The row of the logged-in user is forced to admin, base and not easy whenever
                    ' it is easy or lacks admin. The account doing the save therefore always keeps
                    ' admin rights.
                    If (MMain.NT.Sistema.NomeUtente = Riga("username") And (Riga("opzioni_easy") = 1 Or Riga("opzioni_admin") = 0)) Then
                        Riga.Item("NN") = True
                        Riga.Item("opzioni_base") = 1
                        Riga.Item("opzioni_admin") = 1
                        Riga.Item("opzioni_easy") = 0
                    End If
                End If
            Next Riga



            SQL = ""
            Dim ciLists As Boolean = False
            For Each Riga In dt.Rows

                If Riga.RowState <> DataRowState.Deleted Then
                    ' A row whose gguid is empty or six characters long counts as newly added. It
                    ' gets a fresh index and a new GUID, and a skeleton INSERT holds only the key
                    ' columns. The NN update below then fills in the remaining columns by that
                    ' GUID, so the INSERT must come first.
                    If Riga("gguid") = "" Or Len(Riga("gguid")) = 6 Then      'nuovo utente appena confermato
                        Riga("NN") = True
                        Riga("ind") = MMain.DB.RecuperaIND("so_localusers", MMain.NT.Sistema)
                        Dim ggg As String = Guid.NewGuid.ToString
                        If MMain.NT.Sistema.EseguiSQL("INSERT INTO so_localusers(gguid, ind,[param],usercloud,utc,tidc,[username],admin) VALUES ('" & ggg & "'," & Riga("ind") & ",'',0,'" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "'," & MMain.NT.NTID() & ",'" & MMain.NT.CONVAP(Riga("username")) & "',0)", errore, "295", False) = False Then Return False
                        Riga("gguid") = ggg
                        ' ciLists records that a user was added, so the agenda pages are refreshed
                        ' after the loop.
                        ciLists = True
                    End If
                    If Riga("NN") = True Then
                        Riga("tid") = MMain.NT.NTID()
                        ' The categories bitmask is rebuilt from the row's category text before
                        ' both tables are written.
                        Riga("categories") = MMain.DB.GeneraBitWiseCategorieUtenti(MMain.NT.Sistema, Riga("tcategorie"))
                        SQL = "UPDATE so_localusers SET tid=" & Riga("tid") & ","
                        SQL &= "eli=" & Riga("eli").ToString & ","
                        SQL &= "ind=" & Riga("ind").ToString & ","
                        SQL &= "arc=" & Riga("arc").ToString & ","
                        SQL &= "uta='',exp='',gguidp='',tap='',dsp='',dsc='',dsq1=0,dsq2=0,"
                        SQL &= "ut='" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "',"
                        SQL &= "optionsadmin=" & Riga("opzioni_admin") & ","
                        SQL &= "optionsbase=" & Riga("opzioni_base") & ","
                        SQL &= "usermail='" & MMain.NT.CONVAP(Riga("email_utente")) & "',"
                        SQL &= "color=" & Riga("colore") & ","
                        SQL &= "id=" & Riga("id").ToString & ","
                        SQL &= "password_hash='" & Riga("password_hash") & "',"

                        SQL &= "categories=" & Riga("categories") & ","
                        ' The existing param JSON is kept, and only the five user keys are added
                        ' or overwritten. A param that does not parse starts as an empty object.
                        Try
                            Dim json As JObject = Nothing
                            Try
                                json = JsonConvert.DeserializeObject(Of JObject)(CStr(Riga("param")))
                            Catch ex As Exception
                            End Try
                            If IsNothing(json) Then json = New JObject
                            If json.TryGetValue("is_user", Nothing) Then
                                json("is_user") = CInt(Riga("opzioni_base"))
                            Else
                                json.Add("is_user", CInt(Riga("opzioni_base")))
                            End If
                            If json.TryGetValue("is_admin", Nothing) Then
                                json("is_admin") = CInt(Riga("opzioni_admin"))
                            Else
                                json.Add("is_admin", CInt(Riga("opzioni_admin")))
                            End If
                            If json.TryGetValue("easy", Nothing) Then
                                json("easy") = CInt(Riga("opzioni_easy"))
                            Else
                                json.Add("easy", CInt(Riga("opzioni_easy")))
                            End If

                            If json.TryGetValue("initials", Nothing) Then
                                json("initials") = CStr(Riga("iniziali_utente"))
                            Else
                                json.Add("initials", CStr(Riga("iniziali_utente")))
                            End If

                            If json.TryGetValue("display_name", Nothing) Then
                                json("display_name") = CStr(Riga("nome_utente"))
                            Else
                                json.Add("display_name", CStr(Riga("nome_utente")))
                            End If
                            ' For the logged-in user, the session's parameter object is replaced
                            ' by this JSON.
                            If (MMain.NT.Sistema.NomeUtente = Riga("username")) Then MMain.NT.Sistema.ParametriUtente = json
                            SQL &= "param='" & MMain.NT.CONVAP(JsonConvert.SerializeObject(json)) & "'"
                        Catch ex As Exception
                        End Try
                        SQL &= " WHERE gguid='" & Riga("gguid") & "'"
                        If MMain.NT.Sistema.EseguiSQL(SQL, errore, "293", False) = False Then Return False
                        ' The so_users param is built fresh from only the five user keys. Unlike
                        ' so_localusers, no other keys from the old param are kept.
                        Dim NewRigaJ = JsonConvert.SerializeObject(New Dictionary(Of String, Object) From {
                               {"is_user", Riga("opzioni_base")},
                               {"is_admin", Riga("opzioni_admin")},
                               {"easy", Riga("opzioni_easy")},
                               {"display_name", Riga("nome_utente")},
                               {"initials", Riga("iniziali_utente")}
                           })
                        SQL = "UPDATE so_users SET tid=" & Riga("tid") & ","
                        SQL &= "ut='" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "',"
                        SQL &= "categories=" & Riga("categories") & ",param='" & MMain.NT.CONVAP(NewRigaJ) & "' WHERE gguid='" & Riga("gguid") & "'"

                        If MMain.NT.Sistema.EseguiSQL(SQL, errore, "294", False) = False Then Return False


                        ' The so_users row is passed to SalvainSyncBOX, and NN is cleared, so the
                        ' next save skips this row unless it changes again.
                        MMain.DB.SalvainSyncBOX(MMain.NT.Sistema, "so_users", Riga("gguid"), 0)
                        Riga("NN") = False
                        ' The session's cached identity, category mask, easy flag, initials and
                        ' display name follow the saved row at once when it is the logged-in user.
                        If MMain.NT.Sistema.NomeUtente = Riga("username") Then

                            MMain.NT.Sistema.CategoriaUtente = CDbl(Riga("categories"))
                            MMain.NT.Sistema.IDUtente = CSng(Riga("id"))
                            MMain.NT.Sistema.GGUIDUtente = CStr(Riga("gguid"))
                            MMain.NT.Sistema.UtenteEasy = CBool(Riga("opzioni_easy"))
                            MMain.NT.Sistema.InizialiUtente = CStr(Riga("iniziali_utente"))
                            MMain.NT.Sistema.NomeVisUtente = CStr(Riga("nome_utente"))
                        End If


                        ' Every Lua script registered under this key gets its datauser global
                        ' filled from the saved row and is then run. A script error is shown to
                        ' the user but does not stop the save.
                        If MMain.NT.Sistema.IndiceScriptLUA.ContainsKey("**" & MMain.NomeProgramma & "-" & 46) = True Then
                            For Each Script In MMain.NT.Sistema.IndiceScriptLUA("**" & MMain.NomeProgramma & "-" & 46)
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._iduser = Riga("id")
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._username = Riga("username")
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._usercategory = CDbl(Riga("categories"))
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._usereasy = CBool(Riga("opzioni_easy"))
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._userinitials = CStr(Riga("iniziali_utente"))
                                CType(Script.Script.Globals("datauser"), CLUA.DataUser)._userdisplayname = CStr(Riga("nome_utente"))
                                If MMain.LUA.Esegui(Script, errore, True) = False Then
                                    MMain.FM.VisualizzaErrore(errore.MessaggioErrore)
                                End If
                            Next
                        End If

                    End If

                End If
            Next Riga

            ' The session's user list is reloaded from the database once every row has been
            ' written.
            If MMain.NT.Sistema.CaricaListaUtenti(errore) = False Then Return False

            If ciLists Then
                ' Only open tabs whose first control is a CAnagrafica for an agenda module are set
                ' up and refreshed, so new users appear there.
                For Each Pagina As DevExpress.XtraTab.XtraTabPage In MMain.FM.ContenitoreTAB.TabPages
                    If Pagina.Controls.Count > 0 AndAlso TypeOf (Pagina.Controls(0)) Is IPagina Then
                        Dim tmp As IPagina = Pagina.Controls(0)
                        If TypeOf tmp Is CAnagrafica Then
                            Dim Anag As CAnagrafica = CType(tmp, CAnagrafica)
                            If Anag.VoceMenu.Modulo.TipoModulo = CDati.TipoModulo.Agenda Then
                                Anag.ImpostaAgenda()
                                Anag.AggiornaAgenda()
                            End If
                        End If
                    End If
                Next
            End If
            ' Reached only when every step above succeeded.
            CTabella1.MODATT = False
        Catch ex As Exception
            ' Any unexpected exception ends the save with code E215 and the exception message.
            ' Rows written before the failure stay written.
            errore.CodiceErrore = "E215"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Recomputes user categories after the category list has changed. Each row's category text is
    ''' first turned into a bitmask. Then the grid's category picker is reloaded, and the mask is
    ''' turned back into text. Rows whose text changes are marked NN so Salva writes them.
    ''' </summary>
    Public Function AggiornaCategorieUtenti(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        CTabella1.VistaGriglia.CloseEditor()
        CTabella1.VistaGriglia.PostEditor()
        Try
            ' BeginDataUpdate stops the grid from redrawing on each row change until
            ' EndDataUpdate.
            CTabella1.VistaGriglia.BeginDataUpdate()
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                Riga("categories") = MMain.DB.GeneraBitWiseCategorieUtenti(MMain.NT.Sistema, Riga("tcategorie"))
            Next Riga
            ' Only checked-combo repository items tagged for user categories are cleared and
            ' refilled from the session's current category list.
            For Each Item In CTabella1.VistaGriglia.GridControl.RepositoryItems
                If TypeOf Item Is RepositoryItemCheckedComboBoxEdit Then
                    Dim TipoRepository As RepositoryItemCheckedComboBoxEdit = CType(Item, RepositoryItemCheckedComboBoxEdit)
                    If TipoRepository.Tag = "##categorieutenti##" Then
                        TipoRepository.Items.Clear()
                        For Each Categoria In MMain.NT.Sistema.CategorieUtenti
                            TipoRepository.Items.Add(Categoria.NomeCategoria)
                        Next Categoria
                    End If
                End If
            Next Item
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                Dim TempStringa As String = MMain.DB.GeneraStringaCategorieUtenti(MMain.NT.Sistema, Riga("categories"))
                ' Only rows whose regenerated text differs are updated and flagged, so unchanged
                ' rows are not rewritten on save.
                If TempStringa <> Riga("tcategorie") Then
                    Riga("tcategorie") = TempStringa
                    Riga("NN") = True
                End If
            Next Riga


            CTabella1.VistaGriglia.EndDataUpdate()
        Catch ex As Exception
            ' The grid's update opened above is closed on a failure too.
            CTabella1.VistaGriglia.EndDataUpdate()
            ' Any exception returns False with code E216 and the exception message.
            errore.CodiceErrore = "E216"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The grid's help button opens the redirect for "user". A failure is shown using the shared
    ''' MMain.Errore object rather than a local one.
    ''' </summary>
    Private Sub CTabella1_PremutoGuida(sender As Object) Handles CTabella1.PremutoGuida
        If MMain.NT.LinkRedirect("user", MMain.Errore) = False Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If
    End Sub

End Class
