' Builds new local data systems for the start-up wizard and saves the wizard's remaining edits.
' CreaSistemaLocale makes a CSistema from the wizard input. It picks a name not yet in use,
' prepares the file folder and an Access file copied from a template, creates the base tables and
' categories, runs setup scripts and registers the system in the account settings.
' CreaDBDaTemplate unpacks a zip template and edits its JSON payload. It then calls
' CreaSistemaLocale, installs the package into the new database, saves account data and can
' convert the result to cloud. LanciaScriptSetup points NT.Sistema and the Lua database handler at
' a given system while its setup scripts run, then points them back. Errors travel through a ByRef
' CErrore that each function resets first and fills with a code on failure.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Ionic.Zip
Imports MoonSharp.Interpreter
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

#Region "CREAZIONEDBBASE"

    ''' <summary>
    ''' Returns the new CSistema, or Nothing with errore filled. The label comes from the CTestone7
    ''' field, and the internal name is derived from it through NT.CreaNomeSistema.
    ''' </summary>
    Public Function CreaSistemaLocale(Settaggi As CPocketSell.CSettaggi, Parametri As Dictionary(Of String, Object), Cloud As Boolean, ByRef errore As CPocketSell.CErrore, Optional StringaDatabase As String = "", Optional TipoDatabase As CDati.TipoDataBase = CDati.TipoDataBase.Access) As CSistema
        errore.Reset()
        Try


            ' An empty label stops with E112 before any folder or file is created.
            If CTestone7.TestoInserito = "" Then
                errore.CodiceErrore = "E112"
                errore.MessaggioErrore = NT.TR("MISSINGNAMEDB")
                Return Nothing
            End If
            Dim Sistema As New CSistema
            Sistema.Cloud = Cloud

            ' For registered accounts the account name goes into NomeFile. Otherwise it becomes
            ' both the user name and the owner mail.
            If Settaggi.UtenteRegistrato Then
                Sistema.NomeFile = Settaggi.NomeAccount
            Else
                Sistema.NomeUtente = Settaggi.NomeAccount
                Sistema.MailPropietario = Settaggi.NomeAccount
            End If



            Sistema.TID = 0
            Sistema.TIDServer = 0
            Sistema.IDUtente = 0
            Sistema.TipoDB = TipoDatabase
            Sistema.Etichetta = CTestone7.TestoInserito

            Sistema.NomeSistema = NT.CreaNomeSistema(CTestone7.TestoInserito)

            'verificare che il nuovo sistema non esista gia
            Dim VerificaPassata As Boolean = True
            Dim Contatore As Integer = 0
            Dim NomeSistemaProposto As String = Sistema.NomeSistema

            ' Repeats the scan over every known system until the proposed name matches none of
            ' them. Example: if "shop" and "shop_0" exist, the loop tries "shop_0", rescans, then
            ' settles on "shop_1". The suffix is always added to the base name, so names never
            ' grow to "shop_0_1".
            While VerificaPassata
                VerificaPassata = False
                For Each S In Settaggi.Sistemi
                    If S.NomeSistema = NomeSistemaProposto Then
                        NomeSistemaProposto = Sistema.NomeSistema & "_" & Contatore.ToString
                        Contatore = Contatore + 1
                        VerificaPassata = True
                        Exit For
                    End If
                Next
            End While
            Sistema.NomeSistema = NomeSistemaProposto
            Sistema.NomeFile = Sistema.NomeSistema
            Sistema.Settaggi = Settaggi
            ' The seed starts as "BASICIT". For a language other than "it" the code appends the
            ' upper-cased language code further down, so "en" gives "BASICITEN".
            Sistema.Seme = "BASICIT"

            Sistema.SalvaFileInDB = NT.SalvaFileInDB

            'verificare l'esistsenza del percorso
            If NT.PercorsoFileStandard <> "*" Then
                If Not Directory.Exists(NT.PercorsoFileStandard) Then
                    NT.PercorsoFileStandard = "*"
                End If
            End If

            ' Files go either to <standard path>\<name>, with the separator added here, or to
            ' NT.PercorsoDataBase & name joined directly. The second form needs PercorsoDataBase
            ' to end with a separator.
            If NT.PercorsoFileStandard <> "*" Then
                If Not Directory.Exists(NT.PercorsoFileStandard & "\" & Sistema.NomeSistema) Then
                    Directory.CreateDirectory(NT.PercorsoFileStandard & "\" & Sistema.NomeSistema)
                End If
                Sistema.PercorsoSalvataggioFile = NT.PercorsoFileStandard & "\" & Sistema.NomeSistema
            Else
                'creazione directory di salvataggio file
                If Not Directory.Exists(NT.PercorsoDataBase & Sistema.NomeSistema) Then

                    Directory.CreateDirectory(NT.PercorsoDataBase & Sistema.NomeSistema)
                End If
                Sistema.PercorsoSalvataggioFile = NT.PercorsoDataBase & Sistema.NomeSistema
            End If

            If NT.Lingua <> "it" Then
                Sistema.Seme = "BASICIT" & UCase(NT.Lingua)
            End If

            ' With no connection string given, a Jet OLEDB connection to <name>.mdb is built. The
            ' file is copied from Data\DUMMY.mdb only when it is missing, so an existing .mdb of
            ' that name is reused. PercorsoDataBase is set only in this branch.
            If StringaDatabase = "" Then
                Sistema.StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NT.PercorsoDataBase & Sistema.NomeSistema & ".mdb;Persist Security Info=False;Jet OLEDB:Database Password=<DB_PASSWORD>"

                If Not File.Exists(NT.PercorsoDataBase + Sistema.NomeSistema + ".mdb") Then
                    File.Copy(NT.PercorsoProgramma + "Data\DUMMY.mdb", NT.PercorsoDataBase + Sistema.NomeSistema + ".mdb")
                End If
                Sistema.PercorsoDataBase = NT.PercorsoDataBase & Sistema.NomeSistema & ".mdb"
            Else
                Sistema.StringaDataBase = StringaDatabase
            End If

            ' The admin credentials follow a precedence in which the last matching rule wins. The
            ' wizard fields come first: CTestone2/3 for an existing account, CTestone5/4 for a new
            ' one. SAccount fills any that are empty, an open NT.Sistema overrides both and clears
            ' single-user mode, and AggiuntaAccount finally forces the translated ADMINB text for
            ' both.
            Dim adminusername As String = ""
            Dim adminpassword As String = ""

            If NuovoAccount = False Then
                adminusername = CTestone2.TestoInserito
                adminpassword = CTestone3.TestoInserito
            Else
                adminusername = CTestone5.TestoInserito
                adminpassword = CTestone4.TestoInserito
            End If

            If adminusername = "" Then adminusername = SAccount.NomeAccount
            If adminpassword = "" Then adminpassword = SAccount.PasswordAccount

            Dim singleuser As Boolean = True

            If Not IsNothing(NT.Sistema) Then
                adminusername = NT.Sistema.NomeUtente
                adminpassword = NT.Sistema.PassWordUtente
                singleuser = False
            End If
            If AggiuntaAccount Then

                adminusername = NT.TR("ADMINB")
                adminpassword = NT.TR("ADMINB")
            End If
            ' Steps run in order: base database, settings, categories, setup scripts. Each failure
            ' returns Nothing with the callee's error. The system joins Settaggi.Sistemi only
            ' after all of them succeed, but folders and the .mdb created above stay on disk.
            If Not DB.CreaDataBaseBase(Sistema, adminusername, adminpassword, singleuser, errore, False) Then
                Return Nothing
            End If

            If Not Sistema.SalvaSettaggiSO(errore) Then
                Return Nothing
            End If

            If Not DB.CreaCategorie(Sistema, errore) Then
                Return Nothing
            End If

            ' The script run reports its own problems on screen and its result is not checked, so
            ' script errors do not stop creation.
            LanciaScriptSetup(Sistema)

            Settaggi.Sistemi.Add(Sistema)

            Sincro.InformaCreazionedbCloud(Settaggi, Sistema)

            NuovoDatabase = True

            Return Sistema


        Catch ex As Exception
            ' Any unexpected exception is reported as E113 with the exception's message.
            errore.CodiceErrore = "E113"
            errore.MessaggioErrore = ex.Message
        End Try
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Writes the counter and constant grids back to so_counters and so_constant, each only when
    ''' its Esiste flag is set. It stops at the first failing UPDATE, and updates already run stay
    ''' applied.
    ''' </summary>
    Private Function SalvaDati(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim Sql As String = ""
            If EsisteContatori Then
                ' Closing and posting the editor commits a cell still being edited into the
                ' DataTable, otherwise the last typed value would be missed.
                GridView1.CloseEditor()
                GridView1.PostEditor()

                Dim dt As DataTable = GridControl1.DataSource
                For Each row As DataRow In dt.Rows
                    ' Rows marked deleted are skipped, since reading their current values throws.
                    If row.RowState <> DataRowState.Deleted Then
                        ' Rows are matched by gguid and each update stamps a fresh NT.NTID() into
                        ' TID. Single quotes in text values are doubled for the SQL literal.
                        Sql = "UPDATE so_counters SET countervalue=" & row("numero") & ",countermask='" & Replace(row("maschera").ToString, "'", "''") & "',TID=" & NT.NTID() & " WHERE gguid='" & Replace(row("gguid").ToString, "'", "''") & "'"
                        If Not SSistema.EseguiSQL(Sql, errore, "202") Then
                            Return False
                        End If
                    End If
                Next
            End If

            If EsisteCostanti Then

                GridView2.CloseEditor()
                GridView2.PostEditor()
                Dim dt As DataTable = GridControl2.DataSource
                For Each row As DataRow In dt.Rows
                    If row.RowState <> DataRowState.Deleted Then
                        Sql = "UPDATE so_constant SET constantvalue='" & Replace(row("valore").ToString, "'", "''") & "',TID=" & NT.NTID() & " WHERE gguid='" & Replace(row("gguid").ToString, "'", "''") & "'"
                        If Not SSistema.EseguiSQL(Sql, errore, "204") Then
                            Return False
                        End If
                    End If
                Next
            End If


        Catch ex As Exception
            errore.CodiceErrore = "E114"
            errore.MessaggioErrore = ex.Message
            Return False

        End Try
        Return True
    End Function


    ''' <summary>
    ''' Leaves only the close button visible, marks the title as finished and closes the form.
    ''' </summary>
    Private Sub VaiAConferma()
        Dim cloud As Boolean = NuovoAccount And NUOVO
        NavChiudi.Visible = True
        NavAvanti.Visible = False
        NavIndietro.Visible = False

        Titolo = "Finito"
        Close()

    End Sub

    Private Sub NavAvanti_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavAvanti.ElementClick

        Avanti()

    End Sub

    ''' <summary>
    ''' Runs the non-deleted setup scripts of type 50, in ind order, against system s. The function
    ''' has no Return, so callers always get Nothing.
    ''' </summary>
    Public Function LanciaScriptSetup(s As CSistema) As Object
        ' The current system is kept so both the normal path and the outer Catch can restore
        ' NT.Sistema and the Lua handler.
        Dim OLDD As CSistema = NT.Sistema
        Try

            Dim dt As DataTable = s.Tabella("SELECT * FROM so_scriptslua WHERE scripttype=50 and eli=0 order by ind")
            If dt.Rows.Count > 0 Then

                NT.Sistema = s
                LUA.GestoreDataBase.Sistema = NT.Sistema


                For Each r As DataRow In dt.Rows
                    ' Only scripts with bit 0 of scriptclient set run here. Example: 3 And 1 = 1
                    ' runs the script; 2 And 1 = 0 skips it.
                    If CBool(r("scriptclient") And 1) Then

                        ' A row for which GeneraScript returns Nothing is skipped silently.
                        Dim Script As CLUA.CScriptLUA = LUA.GeneraScript(r("gguid"), r("scriptbody"), r("scripttype"), Errore)
                        If Not IsNothing(Script) Then
                            Script.GGUID = r("gguid")
                            Script.Abilitati = r("scriptenable")
                            Script.NomeTabella = r("tablename")
                            Script.NomeScript = r("scriptname")

                            Try
                                ' After each run the Lua error handler is checked. Any code other
                                ' than empty or "E000" is shown both in the error panel and in a
                                ' message box.
                                Script.Script.DoString(LUA.PreparaScript(Script.CorpoScript), Nothing, Nothing)

                                If LUA.GestoreErrore.errorcode <> "" And LUA.GestoreErrore.errorcode <> "E000" Then
                                    VisualizzaErrore(LUA.GestoreErrore.errormessage)
                                    MsgBox(LUA.GestoreErrore.errormessage, vbExclamation, NomeProgramma)
                                End If

                            Catch ex As MoonSharp.Interpreter.DynamicExpressionException
                                VisualizzaWarning(ex.DecoratedMessage)

                            Catch ex As MoonSharp.Interpreter.InternalErrorException
                                VisualizzaWarning(ex.DecoratedMessage)

                            Catch ex As MoonSharp.Interpreter.ScriptRuntimeException
                                VisualizzaWarning(ex.DecoratedMessage)

                            Catch ex As Exception
                                VisualizzaWarning(ex.Message)
                            End Try


                        End If
                    End If
                Next
                NT.Sistema = OLDD
                LUA.GestoreDataBase.Sistema = NT.Sistema

            End If


        Catch ex As Exception
            ' If the query or the loop throws, the previous system is restored as well, and the
            ' error is not reported.
            NT.Sistema = OLDD
            LUA.GestoreDataBase.Sistema = NT.Sistema

        End Try

    End Function

    ''' <summary>
    ''' Creates a system from a zip template and returns False with errore filled on failure. Every
    ''' exit sets the loading overlay off.
    ''' </summary>
    Public Function CreaDBDaTemplate(PercorsoTemplate As String, FaiCloud As Boolean, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            FUnicoLoading.Titolo(NT.TR("CREATEDB"), NT.TR("PROGRAMCREATEDB")) = True
            ' Clears the temp folder so leftovers do not mix with the extracted template.
            NT.SvuotaTEMP()

            Using zip1 As ZipFile = ZipFile.Read(PercorsoTemplate)
                zip1.ExtractAll(NT.PercorsoTemp)
            End Using

            Dim js As String = File.ReadAllText(NT.PercorsoTemp & "estrazione.txt")
            ' Nested JSON objects come back as JObject, which is why "data" is cast below. "users"
            ' is dropped from the payload passed to InstallaPacchetto.
            Dim dati As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(js)
            If dati.ContainsKey("users") Then
                dati.Remove("users")
            End If
            If dati.ContainsKey("data") Then
                Dim D As JObject = CType(dati("data"), JObject)
                ' TryGetValue with Nothing as the out argument serves only as an existence test.
                ' An existing SSEED is replaced with SuperSEME.
                If D.TryGetValue("SSEED", Nothing) Then
                    D("SSEED") = SuperSEME
                End If
            End If

            If Not ParametriDataBase.ContainsKey("DBTYPE") Then
                ParametriDataBase.Add("DBTYPE", "")
            End If


            ' Cloud mode is the opposite of DbLocale. The connection string is empty and the type
            ' is Access, so a fresh .mdb is made from DUMMY.mdb, and its setup scripts already run
            ' once on the empty database.
            Dim S As CSistema = CreaSistemaLocale(SAccount, ParametriDataBase, Not DbLocale, errore, "", CDati.TipoDataBase.Access)
            If IsNothing(S) Then
                FUnicoLoading.Titolo("", "") = False
                Return False
            End If

            ' Settings are cleared before the package is installed. A failure here is not checked.
            S.EseguiSQL("DELETE FROM so_settings", errore, "XXX")


            If Not Sincro.InstallaPacchetto(SAccount, S, False, dati, False, True, False, False, errore, , , True) Then
                FUnicoLoading.Titolo("", "") = False

                Return False
            End If

            If Not Sincro.CambiaCampiValuta(S, errore) Then
                FUnicoLoading.Titolo("", "") = False

                Return False
            End If


            If Not S.EseguiSQL("DELETE FROM so_dbversion", errore, "206") Then
                FUnicoLoading.Titolo("", "") = False
                Return False
            End If


            ' The template's SEED replaces the seed set by CreaSistemaLocale. It decides at the
            ' end whether the form closes or ConfiguraDataBase runs.
            If dati.ContainsKey("data") Then
                Dim D As JObject = CType(dati("data"), JObject)
                If D.TryGetValue("SEED", Nothing) Then
                    S.Seme = CStr(D("SEED"))
                End If
            End If


            'caricamento file
            If dati.ContainsKey("file") Then
                If Not NT.CaricaFileDaPacchetto(SAccount, S, dati("file"), errore) Then
                    FUnicoLoading.Titolo("", "") = False
                    Return False
                End If
            End If


            If Not S.SalvaSettaggiSO(errore) Then
                FUnicoLoading.Titolo("", "") = False
                Return False
            End If



            ' Runs the setup scripts again, now against the installed template content.
            LanciaScriptSetup(S)

            ' SSistema holds the new system for the cloud steps below and for SalvaDati.
            SSistema = S


            NuovoDatabase = True

            ' A license is installed only when a purchase GUID is present.
            If GGUIDAcquisto <> "" Then
                If Not InstallaLicenza(errore) Then
                    FUnicoLoading.Titolo("", "") = False

                    Return False
                End If
            End If

            ' The account is removed here and added back at once, so the Dictionary.Add does not
            ' throw on a duplicate key.
            If NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then NT.AccountMCP.Remove(SAccount.NomeAccount)
            NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)
            If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then
                FUnicoLoading.Titolo("", "") = False

                Return False
            End If

            FUnicoLoading.Titolo("", "") = False

            ' Cloud conversion runs in order: convert to cloud, save system settings, update the
            ' account, make sure a connection is open, then save the account list again.
            If FaiCloud Then
                Dim Si As New CSincro
                FUnicoLoading.Titolo(NT.TR("SYNC"), NT.TR("SYNCPROGRESS")) = True


                If Not Si.TrasformaInCloudZero(NT.AccountMCP(SAccount.NomeAccount), SSistema, errore) Then
                    FUnicoLoading.Titolo("", "") = False

                    VisualizzaErrore(errore.MessaggioErrore)

                    Return False
                End If


                If Not SSistema.SalvaSettaggiSO(errore) Then
                    Cursor = Cursors.Default
                    FUnicoLoading.Titolo("", "") = False

                    VisualizzaErrore(errore.MessaggioErrore)

                    Return False
                End If

                If Not Si.AggiornaAccount(NT.AccountMCP(SAccount.NomeAccount), , errore) Then
                    Cursor = Cursors.Default
                    FUnicoLoading.Titolo("", "") = False

                    VisualizzaErrore(errore.MessaggioErrore)

                    Return False
                End If

                ' Opens an OleDb connection on the connection string when the system has none.
                If IsNothing(SSistema.CN) Then
                    SSistema.CN = New Data.OleDb.OleDbConnection
                    SSistema.CN.ConnectionString = SSistema.StringaDataBase
                    SSistema.CN.Open()
                End If


                If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then
                    Cursor = Cursors.Default
                    FUnicoLoading.Titolo("", "") = False

                    VisualizzaErrore(errore.MessaggioErrore)

                    Return False
                End If


            End If
            Cursor = Cursors.Default
            FUnicoLoading.Titolo("", "") = False

            ' Mid is 1-based. "BASICIT" starts with "BASIC" and closes the form, as does a seed
            ' starting with "DBBASIC"; any other seed goes on to database configuration.
            If Mid(S.Seme, 1, 5) = "BASIC" Or Mid(S.Seme, 1, 7) = "DBBASIC" Then
                Close()
            Else
                ConfiguraDataBase()
            End If
        Catch ex As Exception

            FUnicoLoading.Titolo("", "") = False
            ' Any unexpected exception is reported as E315 and the method returns False.
            errore.CodiceErrore = "E315"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks the emailed code typed in CTestone11 against the values of CTestone5 and CTestone4.
    ''' On success it either converts the current local account or goes on to final user creation.
    ''' </summary>
    Private Sub ControlloCodiceMail()
        Try
            If CTestone11.TestoInserito = "" Then
                VisualizzaErrore(NT.TR("INSERCODEMAIL"))
                Exit Sub
            End If
            FUnicoLoading.Titolo(NT.TR("CREATEACCOUNT"), NT.TR("CHECKMAIL")) = True
            SAccount = Sincro.ControlloCodiceMail(CTestone5.TestoInserito, CTestone4.TestoInserito, CTestone11.TestoInserito, Errore)
            FUnicoLoading.Titolo("", "") = False


            ' Nothing means the check failed. The code "user_invalid_confirm_code" gets a
            ' translated message, and other failures show the service's message.
            If IsNothing(SAccount) Then
                If Errore.CodiceErrore = "user_invalid_confirm_code" Then
                    VisualizzaErrore(NT.TR("ERRORCODEMAIL"))
                Else
                    VisualizzaErrore(Errore.MessaggioErrore)
                End If

                Exit Sub
            End If
            NuovoUtenteCloud = True
            ' In the convert-local-account flow the current account is converted and the form
            ' closes, without creating a new user.
            If Storia = TipoStoria.ConvertiAccountLocale Then
                If Not Sincro.ConvertiAccountinPocketSell(NT.AccountMCP(NT.AccountAttuale), CTestone5.TestoInserito, CTestone4.TestoInserito, Errore) Then
                    VisualizzaErrore(Errore.MessaggioErrore)

                    Exit Sub
                End If
                Close()
                Exit Sub
            End If
            CreazioneFinaleUtente()
        Catch ex As Exception
            ' Hides the overlay too, in case the exception was thrown while it was showing.
            FUnicoLoading.Titolo("", "") = False
            ' VB names are case-insensitive, so errore and Errore are the same member. The error
            ' is stored here and shown.
            errore.CodiceErrore = "E315B"
            errore.MessaggioErrore = ex.Message
            VisualizzaErrore(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Fills the country prefix list. Prefissi is parsed once from the embedded JSON resource and
    ''' cached, and the list is filled only while empty, so repeated calls add no duplicates.
    ''' </summary>
    Private Sub CaricaPrefissi()
        Try
            If IsNothing(Prefissi) Then
                Prefissi = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of JObject))(My.Resources.Resources.prefissi)
            End If
            Dim S As String = ""
            If TextEdit1.Properties.Items.Count = 0 Then
                For Each P In Prefissi
                    ' The entry whose lower-cased code equals NT.Localita is preselected. Each
                    ' item is "<code> <dial_code>", for example "IT +39".
                    If P("code").ToString.ToLower = NT.Localita Then
                        S = P("code").ToString & " " & P("dial_code").ToString
                    End If
                    TextEdit1.Properties.Items.Add(P("code").ToString & " " & P("dial_code").ToString)
                Next
                TextEdit1.Text = S
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
