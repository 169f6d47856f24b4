' Adds users to the editor's user grid in two ways. The cloud path checks admin rights and
' collects email, category, name, initials and easy flag in a dialog. It registers the account
' through CSincro.AggiungiAccountOspite, then uses the returned grant to fill a grid row and
' rewrite so_localusers and so_users. It then queues a sync entry, reloads the user list, runs the
' matching Lua scripts and shows FStart. The local path only builds a grid row with a hashed
' password and the next free local id, and writes nothing to the database itself. Both return True
' when the dialog is closed with X, and report exceptions through errore codes E332 and E333.
Imports System.ComponentModel
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraGrid.Columns
Imports System.Data
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid.Views.Base


Partial Friend Class CEditorUtenti
    Inherits UserControl
    Implements IOpzioni


#Region "Metodi"

#Region "Modifica"
    ''' <summary>
    ''' Returns False with errore filled on refusal, service failure, SQL failure or exception.
    ''' Returns True on cancel, when the response has no user_grant, when the gguid is already in
    ''' the grid, or after the full sequence.
    ''' </summary>
    Private Function AggiuntiUtenteCLOUD(ByRef errore As CPocketSell.CErrore) As Boolean
        ' Clearing errore first means the "415" check below sees only the code set by this call's
        ' service request.
        errore.Reset()

        Try
            ' Only admins may create cloud users; anyone else gets E331 before any dialog opens.
            If NT.Sistema.OpzioniAdmin = False Then
                errore.CodiceErrore = "E331"
                errore.MessaggioErrore = NT.TR("ONLYADMINADDUSER")
                Return False
            End If

            ' The form stays alive until after FStart, because the Lua step further down still
            ' reads EASY, INIZIALI and NOME2 through f.Valore.
            Using f As New FSceltaSuVGriglia
            f.Text = NT.TR("NEWUSERCLOUD")

            AddHandler f.ControllaValori, AddressOf ControllaNuovoUtenteCloud

            ' The keys given here are how values are read back with f.Valore. NOME holds the email
            ' address and P1 the category selection.
            f.AggiungiRiga(NT.TR("ADDRESSMAIL2"), "NOME", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.AggiungiRiga(NT.TR("CATEGORY"), "P1", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            f.AggiungiRiga(NT.TR("NAME"), "NOME2", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.AggiungiRiga(NT.TR("INITIALS"), "INIZIALI", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.AggiungiRiga(NT.TR("OPTIONEASY"), "EASY", FSceltaSuVGriglia.TipoRiga.Check, Nothing)
            f.Height = 250

            f.ShowDialog()

            ' Closing with X counts as a cancel and returns True, with errore still reset.
            If f.ChiusoConX Then Return True

            ' The same dictionary goes to the service and, serialized to JSON, into the param
            ' column of both tables. is_user and is_admin are always 0.
            Dim parametri As New Dictionary(Of String, Object)
            parametri.Add("is_user", 0)
            parametri.Add("is_admin", 0)
            parametri.Add("easy", CInt(f.Valore("EASY")))
            parametri.Add("display_name", CStr(f.Valore("NOME2")))
            parametri.Add("initials", CStr(f.Valore("INIZIALI")))

            Dim sincro As New CSincro

            ' The email is lowercased before sending, and the category selection is turned into
            ' its bitwise value. A Nothing result means failure, with errore set.
            Dim risultato As Dictionary(Of String, Object) = sincro.AggiungiAccountOspite(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, LCase(f.Valore("NOME")), DB.GeneraBitWiseCategorieUtenti(NT.Sistema, f.Valore("P1")), parametri, errore)

            If IsNothing(risultato) Then
                ' Code "415" is the account's user limit. The user is offered an upgrade, but the
                ' method returns False whether or not they accept.
                If errore.CodiceErrore = "415" Then
                    If NT.CBOX(NT.TR("LIMITNUMBERUSER"), FMessaggio.TipoPulsanti.OKAnnulla, FMessaggio.TipoIcona.Critico, NT.TR("REQUEST")) = FMessaggio.TipoMessaggio.Ok Then
                        FM.UpgradeCloud("")
                    End If
                Else
                    FM.VisualizzaErrore(errore.MessaggioErrore)
                End If
                Return False
            End If

            ' user_grant supplies email, password, id and optionally password_temporary. Without
            ' it, nothing local is created and True is returned.
            Dim Jusergrant As JObject = risultato.Item("user_grant")
            Dim cambiapassword As Boolean = False

            If IsNothing(Jusergrant) Then
                Return True
            End If

            ' cambiapassword stays False unless the grant carries the key; its value is passed to
            ' FStart.
            If Jusergrant.TryGetValue("password_temporary", Nothing) Then cambiapassword = CBool(Jusergrant("password_temporary"))

            ' The JSON is escaped once here because it is embedded directly in quoted SQL literals
            ' below.
            Dim param As String = NT.CONVAP(JsonConvert.SerializeObject(parametri))

            ' If a row with the returned gguid already exists, the method stops with True, so
            ' there is no duplicate row and no table rewrite.
            If CTabella1.TabellaDati.Select("gguid='" & NT.CONVAP(CStr(risultato.Item("gguid"))) & "'").Count > 0 Then
                Return True
            End If

            Dim riga As DataRow
            ' BeginDataUpdate and EndDataUpdate bracket the column assignments so the grid
            ' refreshes once.
            riga = CTabella1.AggiungiRiga(True)
            CTabella1.VistaGriglia.BeginDataUpdate()
            riga("gguid") = CStr(risultato.Item("gguid"))

            ' NN False, unlike the local path's True, because this method writes both tables
            ' itself.
            riga("NN") = False
            riga("CC") = 0
            riga("tid") = risultato.Item("tid_sync")
            riga("eli") = 0
            riga("arc") = 0
            riga("ut") = NT.Sistema.NomeUtente
            ' This ind value is reused in both INSERT statements.
            riga("ind") = DB.RecuperaIND("so_localusers", NT.Sistema)


            riga("opzioni_admin") = 0
            riga("opzioni_base") = 0
            riga("opzioni_easy") = CInt(f.Valore("EASY"))
            riga("iniziali_utente") = f.Valore("INIZIALI") & ""
            riga("nome_utente") = f.Valore("NOME2") & ""
            riga("usermail") = CStr(Jusergrant("email"))
            ' username and email_utente both copy the email returned in the grant.
            riga("username") = riga("usermail")
            riga("colore") = -1
            riga("password_hash") = CStr(Jusergrant("password"))
            ' The id also forms the sync box key "*" & id and the Lua _iduser value.
            riga("id") = CSng(Jusergrant("id"))
            riga("usercloud") = 1
            riga("admin") = 0

            riga("param") = param
            riga("email_utente") = riga("usermail")


            ' categories comes from the service response, and tcategorie is its readable form. The
            ' UPDATE converts tcategorie back to bitwise, while the so_users insert uses
            ' categories directly.
            riga("categories") = risultato("categories")
            riga("tcategorie") = DB.GeneraStringaCategorieUtenti(NT.Sistema, riga("categories"))

            CTabella1.VistaGriglia.EndDataUpdate()

            ' Rows with this gguid are deleted from both tables first, so the inserts below cannot
            ' collide with leftovers. Codes 283 to 287 identify which statement failed.
            If NT.Sistema.EseguiSQL("DELETE FROM so_localusers WHERE gguid='" & NT.CONVAP(riga("gguid")) & "'", errore, "283", False) = False Then
                Return False
            End If

            If NT.Sistema.EseguiSQL("DELETE FROM so_users WHERE gguid='" & NT.CONVAP(riga("gguid")) & "'", errore, "284", False) = False Then
                Return False
            End If

            ' The INSERT sets only identity and audit columns (utc, tidc), and the UPDATE below
            ' fills the rest. The order delete, insert, update must be kept.
            If NT.Sistema.EseguiSQL("INSERT INTO so_localusers(" &
                                    "gguid, " &
                                    "ind," &
                                    "[param]," &
                                    "usercloud," &
                                    "utc," &
                                    "tidc,admin) VALUES (" _
                                    & "'" & NT.CONVAP(CStr(riga("gguid"))) & "'," &
                                    riga("ind") & "," &
                                    "'" & param & "'," &
                                    "1," &
                                    "'" & NT.CONVAP(NT.Sistema.NomeUtente) & "'," &
                                    NT.NTID() & ",0)", errore, "285", False) = False Then
                Return False
            End If

            Dim comando As String

            comando = "UPDATE so_localusers SET tid=" & CStr(riga("tid")) & ","
            comando &= "eli=" & riga("eli").ToString & ","
            comando &= "arc=" & riga("arc").ToString & ","
            ' Unused text fields are blanked and dsq1 and dsq2 are zeroed, so the row carries no
            ' stale values.
            comando &= "uta='',exp='',gguidp='',tap='',dsp='',dsc='',dsq1=0,dsq2=0,"
            comando &= "ut='" & NT.CONVAP(NT.Sistema.NomeUtente) & "',"
            comando &= "username='" & NT.CONVAP(CStr(riga("username"))) & "',"
            comando &= "optionsadmin=" & CStr(riga("opzioni_admin")) & ","
            comando &= "optionsbase=" & CStr(riga("opzioni_base")) & ","

            comando &= "usermail='" & NT.CONVAP(CStr(riga("usermail"))) & "',"
            comando &= "color=" & CStr(riga("colore")) & ","
            comando &= "id=" & riga("id").ToString & ","
            comando &= "password_hash='" & NT.CONVAP(CStr(riga("password_hash"))) & "',"
            comando &= "categories=" & DB.GeneraBitWiseCategorieUtenti(NT.Sistema, riga("tcategorie")) & " WHERE gguid='" & NT.CONVAP(CStr(riga("gguid"))) & "'"

            If NT.Sistema.EseguiSQL(comando, errore, "286", False) = False Then
                Return False
            End If

            ' The so_users row mirrors the account with eli, arc and admin at 0 and an empty ut.
            If NT.Sistema.EseguiSQL("INSERT INTO so_users(gguid,tid, ind,[param],eli,arc,ut,id,admin,categories,[username],[password_hash]) VALUES (" & "'" & NT.CONVAP(CStr(riga("gguid"))) & "'," &
                                    riga("tid") & "," & riga("ind") & "," &
                                    "'" & param & "'," &
                                    "0,0,''," & riga("id") & ",0," & riga("categories") & ",'" & NT.CONVAP(CStr(riga("username"))) & "','" & NT.CONVAP(CStr(riga("password_hash"))) & "')", errore, "287", False) = False Then
                Return False
            End If


            ' Queues so_users in the sync box under the key "*" followed by the cloud id, with
            ' value 0.
            DB.SalvainSyncBOX(NT.Sistema, "so_users", "*" & Jusergrant("id").ToString, 0)


            ' Reloads the system user list so the new user is visible. If this fails the method
            ' returns False, even though the grid row and tables are already written.
            If NT.Sistema.CaricaListaUtenti(errore) = False Then Return False

            ' Each script registered under this key has its datauser global filled with the new
            ' user's data before it runs. A script error is shown but does not stop the loop or
            ' fail the method.
            If NT.Sistema.IndiceScriptLUA.ContainsKey("**" & NomeProgramma & "-" & CStr(46)) Then
                For Each sc As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA("**" & NomeProgramma & "-" & CStr(46))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._iduser = CSng(Jusergrant("id"))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._username = (CStr(riga("username")))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._usercategory = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, riga("tcategorie"))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._usereasy = CInt(f.Valore("EASY"))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._userinitials = CStr(f.Valore("INIZIALI"))
                    DirectCast(sc.Script.Globals("datauser"), CLUA.DataUser)._userdisplayname = CStr(f.Valore("NOME2"))

                    If LUA.Esegui(sc, errore, True) = False Then
                        FM.VisualizzaErrore(errore.MessaggioErrore)
                    End If
                Next
            End If


            ' FStart tells the user about the new account, including whether its password is
            ' temporary.
            Using f2 As New FStart
            f2.EmailAccount = CStr(riga("usermail"))
            f2.PasswordTemporanea = cambiapassword
            f2.Storia = FStart.TipoStoria.AggiuntoUtenteCloud
            f2.ShowDialog()
            End Using
            End Using

        Catch ex As Exception
            ' Any exception is reported as E332 with its message.
            errore.CodiceErrore = "E332"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Only adds a row to the grid. Returns True on cancel or success, and False with E333 on
    ''' exception.
    ''' </summary>
    Private Function AggiungiUtenteLocale(ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()

        Try
            Using f As New FSceltaSuVGriglia

            f.Text = NT.TR("NEWLOCALUSER")

            ' ControllaNuovoUtenteLocale validates the input. P1 and P2 are the password and its
            ' repeat, and P3 is the category selection.
            AddHandler f.ControllaValori, AddressOf ControllaNuovoUtenteLocale

            f.AggiungiRiga(NT.TR("USERNAME"), "NOME", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.AggiungiRiga(NT.TR("PASSWORD"), "P1", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
            f.AggiungiRiga(NT.TR("REPEATPASSWORD"), "P2", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
            f.AggiungiRiga(NT.TR("CATEGORY"), "P3", FSceltaSuVGriglia.TipoRiga.CategorieUtenti, Nothing)
            f.AggiungiRiga(NT.TR("NAME"), "NOME2", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.AggiungiRiga(NT.TR("INITIALS"), "INIZIALI", FSceltaSuVGriglia.TipoRiga.Testo, Nothing)
            f.Height = 280

            f.ShowDialog()

            If f.ChiusoConX Then Return True

            ' Local users always get easy 0 and is_admin 0, both here and in opzioni_easy below.
            Dim parametri As New JObject
            parametri.Add("is_user", CInt(0))
            parametri.Add("is_admin", CInt(0))
            parametri.Add("easy", CInt(0))
            parametri.Add("display_name", CStr(f.Valore("NOME2")))
            parametri.Add("initials", CStr(f.Valore("INIZIALI")))

            Dim param As String = NT.CONVAP(JsonConvert.SerializeObject(parametri))

            ' The selection is converted to a bitwise value, from which the readable tcategorie
            ' string below is derived.
            Dim categories As Double = DB.GeneraBitWiseCategorieUtenti(NT.Sistema, CType(f.Valore("P3"), String))

            Dim riga As DataRow
            riga = CTabella1.AggiungiRiga(True)
            CTabella1.VistaGriglia.BeginDataUpdate()
            ' No gguid yet: Salva inserts the row. The admin flag is read by every row's style.
            riga("gguid") = ""
            riga("admin") = 0
            riga("username") = f.Valore("NOME")
            ' Only the output of NT.ConvertiPassWordPHP is stored; the plain password does not go
            ' into the row.
            riga("password_hash") = NT.ConvertiPassWordPHP(CStr(f.Valore("P1")))
            ' The new row is already in TabellaDati, so id 0 keeps it from raising the maximum in
            ' the loop below.
            riga("id") = 0
            riga("usercloud") = 0
            riga("categories") = categories

            ' NN True marks the row as new, and tid gets a fresh NT.NTID value.
            riga("NN") = True
            riga("CC") = 0
            riga("tid") = NT.NTID()
            riga("eli") = 0
            riga("arc") = 0
            riga("ut") = NT.Sistema.NomeUtente
            riga("ind") = DB.RecuperaIND("so_localusers", NT.Sistema)

            riga("opzioni_admin") = 0
            riga("opzioni_base") = 0
            riga("opzioni_easy") = 0
            riga("iniziali_utente") = f.Valore("INIZIALI") & ""
            riga("nome_utente") = f.Valore("NOME2") & ""
            riga("usermail") = ""
            riga("email_utente") = ""

            riga("colore") = -1

            riga("param") = param
            riga("categories") = 0

            riga("tcategorie") = DB.GeneraStringaCategorieUtenti(NT.Sistema, categories)

            ' The next local id is one more than the highest id among local rows (usercloud 0),
            ' starting from 1. For local ids 1 and 3 plus a cloud id 7, u goes 1→2→4 and the cloud
            ' row is skipped. Because u only grows, row order does not matter.
            Dim u As Integer = 1

            For Each riga2 As DataRow In CTabella1.TabellaDati.Rows
                If riga2("id") >= u And riga2("usercloud") = 0 Then
                    u = riga2("id") + 1
                End If
            Next

            riga("id") = u

            CTabella1.VistaGriglia.EndDataUpdate()
            End Using


        Catch ex As Exception
            ' Any exception is reported as E333 with its message.
            errore.CodiceErrore = "E333"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function


#End Region

#End Region

End Class
