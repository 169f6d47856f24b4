Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro

#Region "Crittazione"

    ''' <summary>
    ''' Keeps local user records and document quantities in step with synced data, and calls the
    ''' sync server for files and storage quota. ControllaEsistenzaUtenteLocale inserts or updates a
    ''' so_localusers row from a cloud user JSON object, checking numeric fields with
    ''' ValoreNumericoSQL before placing them in the SQL text. AggiungiARicalcoliInversi snapshots a
    ''' parent row and its child rows into a dictionary keyed by gguid. RicalcolaDocumentoInverso
    ''' later walks that snapshot to build movements and apply them to parent quantities and
    ''' distinta base records. CalcolaDocumento does the same from the live row and then marks each
    ''' processed field as done. ScaricaFile, ConfrontaFile and RecuperaSpazioCloud handle file
    ''' downloads, file comparison and the quota request, and the public methods report failures
    ''' through the shared errore object.
    ''' </summary>
    Private CampiCriptati As New List(Of String)

#End Region

    Private segnainterazioni As Integer = 100
    Private TIDRecord As Double = 0
    Private TIDUltimo As Double = 0
    Private NuoviRecordCloud As Single = 0

    Public TabelleEstratte As New List(Of String)
    Public ListaNuoviDati As New List(Of List(Of String))
    Public ListaEliminatiDati As New List(Of List(Of String))
    Public ListaAggiornamentiDati As New List(Of List(Of String))
    Public NuoviContatori As New List(Of JObject)
    Public NuoviCampiValuta As New List(Of String)
    Public AntiPacchetto As New Dictionary(Of String, Object)
    Public AntiPacchettoCreato As Boolean = False

    Private RigheSYNC As Integer = 1000

    Private ContaSYNC As Single = 0
    Private ContaSYNC_Download As Single = 0
    Private ContaSYNC_DownloadNew As Single = 0
    Private ContaSYNC_Upload As Single = 0
    Private TotaleRigheSYNC As Single = 0

    ''' <summary>
    ''' Sets the process-wide ServicePointManager protocol to TLS 1.2 on every construction, so each
    ''' later WebClient or HttpWebRequest in the process negotiates TLS 1.2, not just those made by
    ''' this class.
    ''' </summary>
    Sub New()
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' Makes sure so_localusers exists, then inserts the cloud user if no row has the same
    ''' username, or otherwise updates the row whose gguid matches. The existence check uses
    ''' username but the UPDATE filters on gguid, so both must point to the same row for the update
    ''' to change anything. Any thrown exception, including a FormatException from
    ''' ValoreNumericoSQL, returns False with code E279. When the username is the logged-in user,
    ''' the admin and base flags are also copied onto Sistema before any database write.
    ''' </summary>
    Public Function ControllaEsistenzaUtenteLocale(Sistema As CSistema, Utente As JObject, TIDUtente As String, ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()
        Try

            If Not MMain.DB.crea_so_localusers(Sistema, errore) Then
                Return False
            End If

            'aggiorno la tabella so_localusers
            Dim Param As Dictionary(Of String, Object) = Nothing
            ' A missing or malformed param value is swallowed here. Param stays Nothing and is
            ' replaced by an empty dictionary just below, so the user is still saved.
            Try
                Param = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Utente.Item("param").ToString)
            Catch ex As Exception
            End Try

            If IsNothing(Param) Then Param = New Dictionary(Of String, Object)
            ' Defaulting both flags to 0 keeps the Item lookups below from throwing
            ' KeyNotFoundException; for example, param "{}" ends up as is_admin=0 and is_user=0.
            If Not Param.ContainsKey("is_admin") Then Param.Add("is_admin", 0)
            If Not Param.ContainsKey("is_user") Then Param.Add("is_user", 0)

            ' Only the current user's flags are applied to Sistema; other synced users are just
            ' stored.
            If Utente.Item("username").ToString = Sistema.NomeUtente Then
                Sistema.OpzioniAdmin = Param.Item("is_admin")
                Sistema.OpzioniBase = Param.Item("is_user")
            End If

            'cerco se l'utente è già presente nel db locale
            Dim Tabella As DataTable = Sistema.Tabella("SELECT gguid FROM so_localusers where [username]='" & MMain.NT.CONVAP(Utente.Item("username").ToString) & "'")
            Dim sql As String = ""
            ' The column list and the value list are built in the same order, with 27 entries
            ' each. A new column needs its value added at the matching position in the VALUES
            ' part.
            If Tabella.Rows.Count = 0 Then
                'non è presente lo aggiungo
                sql = "INSERT INTO so_localusers("
                sql &= "gguid,"
                sql &= "tid,"
                sql &= "eli,"
                sql &= "arc,"
                sql &= "ut,"
                sql &= "uta,"
                sql &= "exp,"
                sql &= "gguidp,"
                sql &= "ind,"
                sql &= "[username],"
                sql &= "optionsbase,"
                sql &= "optionsadmin,"
                sql &= "[param],"
                sql &= "usermail,"
                sql &= "color,"
                sql &= "id,"
                sql &= "tap,"
                sql &= "dsp,"
                sql &= "dsc,"
                sql &= "dsq1,"
                sql &= "dsq2,"
                sql &= "utc,"
                sql &= "tidc,"
                sql &= "password_hash,"
                sql &= "usercloud,"
                sql &= "[admin],"
                sql &= "[categories],"
                ' Every column is appended with a trailing comma, and Mid drops the last character
                ' so the list closes cleanly: "...[categories]," becomes "...[categories])".
                sql = Mid(sql, 1, Len(sql) - 1) & ")"
                ' Values follow the column order above: tid is 0, usermail repeats the username,
                ' color is -1, utc takes the local user name and usercloud is 1.
                sql &= " VALUES('" & MMain.NT.CONVAP(Utente.Item("gguid").ToString) & "',"
                sql &= "0,"
                sql &= "0,"
                sql &= "0,"
                sql &= "'" & MMain.NT.CONVAP(Sistema.NomeUtente) & "',"
                sql &= "'',"
                sql &= "'',"
                sql &= "'',"
                sql &= "0,"
                sql &= "'" & MMain.NT.CONVAP(Utente.Item("username").ToString) & "',"
                ' ValoreNumericoSQL throws on non-numeric text such as "True". That aborts the
                ' whole method through the E279 handler instead of writing a bad literal.
                sql &= ValoreNumericoSQL(Param.Item("is_user").ToString) & ","
                sql &= ValoreNumericoSQL(Param.Item("is_admin").ToString) & ","
                sql &= "'" & MMain.NT.CONVAP(Utente.Item("param").ToString) & "',"
                sql &= "'" & MMain.NT.CONVAP(Utente.Item("username").ToString) & "',"
                sql &= "-1,"
                sql &= ValoreNumericoSQL(Utente.Item("id").ToString) & ","
                sql &= "'',"
                sql &= "'',"
                sql &= "'',"
                sql &= "0,"
                sql &= "0,"
                sql &= "'" & MMain.NT.CONVAP(Sistema.NomeUtente) & "',"
                sql &= CStr(MMain.NT.NTID) & ","
                sql &= "'" & MMain.NT.CONVAP(Utente.Item("password_hash").ToString) & "',"
                sql &= "1,"
                sql &= ValoreNumericoSQL(Utente.Item("admin").ToString) & ","
                sql &= ValoreNumericoSQL(Utente.Item("categories").ToString) & ","
                ' Same trailing-comma trim as the column list, which closes the VALUES
                ' parentheses.
                sql = Mid(sql, 1, Len(sql) - 1) & ")"
                If Not Sistema.EseguiSQL(sql, errore, "185", True) Then
                    Return False
                End If
            Else
                ' Only cloud-driven fields are rewritten. arc, color, usermail and the other
                ' columns set at insert time keep their existing values.
                sql = "UPDATE so_localusers SET TID=" & MMain.NT.NTID.ToString & ","
                ' Here eli comes from the cloud user, whereas the insert always writes 0.
                sql &= "eli=" & ValoreNumericoSQL(Utente.Item("eli").ToString) & ","
                sql &= "id=" & ValoreNumericoSQL(Utente.Item("id").ToString) & ","
                sql &= "ut='" & MMain.NT.CONVAP(Sistema.NomeUtente) & "',"
                sql &= "[username]='" & MMain.NT.CONVAP(Utente.Item("username").ToString) & "',"
                sql &= "password_hash='" & MMain.NT.CONVAP(Utente.Item("password_hash").ToString) & "',"
                sql &= "[param]='" & MMain.NT.CONVAP(Utente.Item("param").ToString) & "',"
                sql &= "[admin]=" & ValoreNumericoSQL(Utente.Item("admin").ToString) & ","
                sql &= "optionsadmin=" & ValoreNumericoSQL(Param.Item("is_admin").ToString) & ","
                sql &= "optionsbase=" & ValoreNumericoSQL(Param.Item("is_user").ToString) & ","
                sql &= "[categories]=" & ValoreNumericoSQL(Utente.Item("categories").ToString) & " WHERE gguid='" & MMain.NT.CONVAP(Utente.Item("gguid").ToString) & "'"
                If Not Sistema.EseguiSQL(sql, errore, "188", True) Then
                    Return False
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E279"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Checks that Valore parses as an invariant-culture floating-point number and returns the
    ''' original text unchanged. "3.5" and "1e3" pass as written, while "3,5" or "abc" throw
    ''' FormatException, which callers leave to their own catch blocks.
    ''' </summary>
    Private Function ValoreNumericoSQL(Valore As String) As String
        Dim Numero As Double
        If Not Double.TryParse(Valore, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Numero) Then
            Throw New FormatException("Valore numerico non valido: " & Valore)
        End If
        Return Valore
    End Function

    ''' <summary>
    ''' Replays snapshots built by AggiungiARicalcoliInversi. For each stored row and each
    ''' recalculation field whose dat_ state has E=1, it extracts the field's movements. Each
    ''' movement with a non-zero MD or M goes through AggiungiMovimenti against the matching
    ''' snapshot child table, with True where CalcolaDocumento passes False. The accumulated parent
    ''' quantities are then added in the database and the distinta base movements saved. Exceptions
    ''' return False with E280.
    ''' </summary>
    Public Function RicalcolaDocumentoInverso(Sistema As CSistema, RicalcoliInversi As Dictionary(Of String, DatRicalcoloInverso), ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()
        Try

            Dim MovimentazioniTestate As New List(Of CDati.DatMovimentazioni)
            Dim ListaMovDistinta As New List(Of CDati.DatMovDistinta)
            Dim ListaRicalcoli As New List(Of String)(RicalcoliInversi.Keys)
            For Each ChiaveRicalcoli As String In ListaRicalcoli
                'spulcio tutti i campi da ricalcolare
                For Each NomeCampo As String In RicalcoliInversi.Item(ChiaveRicalcoli).NomiCampi
                    'se il campo da ricalcolare invertito è nuovo
                    Dim ParamRiga As JObject = JsonConvert.DeserializeObject(Of JObject)(RicalcoliInversi.Item(ChiaveRicalcoli).Riga.Item("dat_" & NomeCampo))
                    If Not IsNothing(ParamRiga) Then

                        ' Only fields flagged E=1 are processed, which is the flag
                        ' CalcolaDocumento writes after applying its updates. A state without an E
                        ' key throws here and is reported as E280.
                        If ParamRiga.Item("E").ToObject(Of Integer) = 1 Then

                            Dim Movimentazioni As JArray = MMain.DB.EstraiMovimentazione(RicalcoliInversi.Item(ChiaveRicalcoli).Parametri, RicalcoliInversi.Item(ChiaveRicalcoli).Riga.Item(NomeCampo))
                            'mi scorro tutte le movimentazioni che ci sono dentro il campo
                            For Each Mov As JObject In Movimentazioni

                                ' A movement counts when either MD or M is non-zero as text; "0"
                                ' for both means it contributes nothing.
                                If Mov.Item("MD").ToString <> "0" Or Mov.Item("M").ToString <> "0" Then

                                    'aggiungo la movimentazione agli array
                                    For Each SottoTabella As DatRicalcoloInverso.DatSottoRicalcoloInverso In RicalcoliInversi.Item(ChiaveRicalcoli).SottoTabelle
                                        ' TA names the movement's table. Only the snapshot child
                                        ' with the same NomeTabella supplies rows, so a movement
                                        ' whose table was not snapshotted adds nothing.
                                        If SottoTabella.NomeTabella = Mov.Item("TA").ToString Then
                                            If Not MMain.DB.AggiungiMovimenti(Sistema, Mov, MovimentazioniTestate, ListaMovDistinta, SottoTabella.Tabella, True, Nothing, RicalcoliInversi.Item(ChiaveRicalcoli).Riga, errore) Then
                                                Return False
                                            End If
                                        End If
                                    Next

                                End If

                            Next

                        End If

                    End If
                Next
            Next
            ' Totals are applied as increments (column = column + value), so their order does not
            ' matter. Running the method twice on the same snapshot applies the change twice.
            If MovimentazioniTestate.Count > 0 Then
                For Each Movimentazione As CDati.DatMovimentazioni In MovimentazioniTestate
                    If Movimentazione.ValoreQta <> 0 Then
                        ' Condizione is appended verbatim after the gguid filter, so it must be
                        ' empty or begin with its own conjunction to keep the WHERE clause valid.
                        If Not Sistema.EseguiSQL("UPDATE " & Movimentazione.NomeTabellaPadre & " SET tid=" & MMain.NT.NTID & ",ut='" & MMain.NT.CONVAP(Sistema.NomeUtente) & "'," & Movimentazione.CampoQtaPadre & "=" & Movimentazione.CampoQtaPadre & "+" & MMain.NT.CONVI(Movimentazione.ValoreQta) & " WHERE gguid='" & Movimentazione.GGUID & "' " & Movimentazione.Condizione, errore, "189", False) Then
                            Return False
                        End If
                    End If
                Next

            End If

            If ListaMovDistinta.Count > 0 Then
                'salvo la nuova distinta base
                For Each MovD As CDati.DatMovDistinta In ListaMovDistinta
                    If MovD.ValoreQta <> 0 Then
                        If Not MMain.DB.MovimentaDistintaBase(Sistema, MovD, errore) Then
                            Return False
                        End If
                    End If
                Next
            End If

            MovimentazioniTestate.Clear()
            ListaMovDistinta.Clear()

        Catch ex As Exception
            errore.CodiceErrore = "E280"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Recomputes movements for one document. It loads the row by gguid and returns True when it
    ''' does not exist, then reads every field of type 21 with eli=0 that so_fields defines for the
    ''' table. For each movement in those fields, it loads the child rows from the movement's TA
    ''' table and passes them to AggiungiMovimenti. The collected quantities and distinta base
    ''' movements are applied. Only if at least one was non-zero are the processed fields' dat_
    ''' columns rewritten with E=1. Exceptions return E281.
    ''' </summary>
    Public Function CalcolaDocumento(Sistema As CSistema, GGUID As String, NomeTabella As String, ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()
        Try

            Dim Tabella As DataTable = Sistema.Tabella("SELECT * FROM " & NomeTabella & " WHERE gguid='" & GGUID & "'")
            If Tabella.Rows.Count = 0 Then Return True

            Dim RigaPadre As DataRow = Tabella.Rows(0)

            Dim MovimentazioniTestate As New List(Of CDati.DatMovimentazioni)
            Dim ListaMovDistinta As New List(Of CDati.DatMovDistinta)
            Dim AlberoRicalcoli As New List(Of Object())
            Dim TabCampiRicalcolo As DataTable = Sistema.Tabella("SELECT fieldname,tablename,param FROM so_fields WHERE fieldtype=21 AND eli=0 AND tablename='" & NomeTabella & "'")
            For Each Riga As DataRow In TabCampiRicalcolo.Rows

                ' param holds the field's settings as JSON and goes to EstraiMovimentazione
                ' together with the field's current value in the parent row.
                Dim Param As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga("param"))
                Dim Movimentazioni As JArray = MMain.DB.EstraiMovimentazione(Param, RigaPadre.Item(Riga("fieldname")))
                'mi scorro tutte le movimentazioni che ci sono dentro il campo

                For Each Mov As JObject In Movimentazioni

                    ' The pair is added once per movement, not once per field. A field with three
                    ' movements appears three times, and a field with no movements is never
                    ' recorded or flagged.
                    AlberoRicalcoli.Add({Riga("fieldname"), Movimentazioni})

                    ' Children are matched by gguidp equal to the parent's gguid, and rows with
                    ' eli other than 0 are left out.
                    Dim Tabellamov As DataTable = Sistema.Tabella("SELECT * FROM " & Mov.Item("TA").ToString & " WHERE gguidp='" & RigaPadre.Item("gguid") & "' AND eli=0")
                    If Not MMain.DB.AggiungiMovimenti(Sistema, Mov, MovimentazioniTestate, ListaMovDistinta, Tabellamov, False, Nothing, RigaPadre, errore) Then
                        Return False
                    End If

                Next

            Next

            ' Stays False when every accumulated quantity is zero, so a document that moves
            ' nothing leaves its dat_ fields untouched.
            Dim Aggiornato As Boolean = False
            If MovimentazioniTestate.Count > 0 Then
                For Each Movimentazione As CDati.DatMovimentazioni In MovimentazioniTestate
                    If Movimentazione.ValoreQta <> 0 Then
                        Aggiornato = True
                        If Not Sistema.EseguiSQL("UPDATE " & Movimentazione.NomeTabellaPadre & " SET tid=" & MMain.NT.NTID & ",ut='" & MMain.NT.CONVAP(Sistema.NomeUtente) & "'," & Movimentazione.CampoQtaPadre & "=" & Movimentazione.CampoQtaPadre & "+" & MMain.NT.CONVI(Movimentazione.ValoreQta) & " WHERE gguid='" & Movimentazione.GGUID & "' " & Movimentazione.Condizione, errore, "190", False) Then
                            Return False
                        End If
                    End If
                Next
            End If

            If ListaMovDistinta.Count > 0 Then
                'salvo la nuova distinta base
                For Each MovD As CDati.DatMovDistinta In ListaMovDistinta
                    If MovD.ValoreQta <> 0 Then
                        Aggiornato = True
                        If Not MMain.DB.MovimentaDistintaBase(Sistema, MovD, errore) Then
                            Return False
                        End If
                    End If
                Next
            End If

            ' Fields are flagged only after all quantity updates succeed. An earlier failure
            ' returns before this point and leaves dat_ unchanged, so RicalcolaDocumentoInverso
            ' will skip those fields.
            If Aggiornato Then

                'salvo anche tutti i campi ricalcolati effettuati
                For Each CampoRicalcolato As Object() In AlberoRicalcoli

                    ' The stored state has the shape {"E":1,"M":[...]}, with M holding the field's
                    ' full movement array. RicalcolaDocumentoInverso reads this E key.
                    Dim ParamRicalcolo As String = JsonConvert.SerializeObject(
                        New Dictionary(Of String, Object) From {
                            {"E", 1},
                            {"M", CampoRicalcolato(1)}
                    })
                    If Not Sistema.EseguiSQL("UPDATE " & NomeTabella & " SET dat_" & CampoRicalcolato(0) &
                                             "='" & MMain.NT.CONVAP(ParamRicalcolo) & "',TID=" & MMain.NT.NTID & ",ut='" & MMain.NT.CONVAP(Sistema.NomeUtente) & "' WHERE gguid='" & GGUID & "'",
                                             errore, "199", False) Then
                        Return False
                    End If
                Next

            End If

        Catch ex As Exception
            errore.CodiceErrore = "E281"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Snapshots a row and its child rows so RicalcolaDocumentoInverso can later work from these
    ''' values. It does nothing if the table is not in TabelleRicalcolo, or if the row is missing or
    ''' has eli other than 0. Children come from each configured SottoTabella by gguidp. Adding the
    ''' same GGUID twice throws ArgumentException from Dictionary.Add, which this method does not
    ''' catch.
    ''' </summary>
    Public Sub AggiungiARicalcoliInversi(ByRef Sistema As CSistema, ByRef RicalcoliInversi As Dictionary(Of String, DatRicalcoloInverso), NomeTabella As String, GGUID As String, TabelleRicalcolo As Dictionary(Of String, DatTabellaRicalcolo))

        'se la tabella è da ricalcolare
        'e la riga ha un dato collegato ad un campo di ricalcolo inverso
        If TabelleRicalcolo.ContainsKey(NomeTabella) Then

            Dim Rec As DataTable = Sistema.Tabella("SELECT * FROM " & NomeTabella & " WHERE gguid='" & GGUID & "' AND eli=0")
            If Rec.Rows.Count > 0 Then

                Dim Ric As New DatRicalcoloInverso
                Ric.SottoTabelle = New List(Of DatRicalcoloInverso.DatSottoRicalcoloInverso)
                Ric.GGUIDSotto = New List(Of String)
                Ric.NomeTabella = NomeTabella
                Ric.NomiCampi = TabelleRicalcolo.Item(NomeTabella).NomiCampi
                ' NewRow plus ItemArray gives a row outside Rec's Rows collection with its own
                ' copy of the values. Later changes to the database row therefore do not reach the
                ' snapshot.
                Ric.Riga = Rec.NewRow : Ric.Riga.ItemArray = Rec.Rows(0).ItemArray
                Ric.Parametri = TabelleRicalcolo.Item(NomeTabella).Parametri

                'cerco le sotto tabelle
                For Each SottoTab As String In TabelleRicalcolo.Item(NomeTabella).SottoTabella

                    Dim RecS As DataTable = Sistema.Tabella("SELECT * FROM " & SottoTab & " WHERE gguidp='" & GGUID & "' AND eli=0")
                    If RecS.Rows.Count > 0 Then

                        Dim Ricalcolo As New DatRicalcoloInverso.DatSottoRicalcoloInverso
                        Ricalcolo.NomeTabella = SottoTab
                        ' Clone copies only the schema. Rows are copied one by one below so the
                        ' snapshot does not share rows with RecS.
                        Ricalcolo.Tabella = RecS.Clone

                        'mi salvo una copia degli elementi delle sottotabelle che possono essere stati modificati
                        For Each Riga As DataRow In RecS.Rows
                            Dim RigaMod As DataRow = Ricalcolo.Tabella.NewRow
                            RigaMod.ItemArray = Riga.ItemArray
                            Ricalcolo.Tabella.Rows.Add(RigaMod)
                            ' Each child is recorded as "table|gguid", for example "righe|1234",
                            ' so the same gguid in two child tables stays distinct.
                            Ric.GGUIDSotto.Add(SottoTab & "|" & Riga("gguid"))
                        Next

                        Ric.SottoTabelle.Add(Ricalcolo)

                    End If
                Next

                RicalcoliInversi.Add(GGUID, Ric)

            End If
            Rec.Dispose() : Rec = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Downloads a row's file, or its thumbnail when ScaricaThumb is True, through the server's
    ''' file_download action, with token, system name and program code in the query string. It
    ''' returns the bytes, or Nothing on an empty body. On failure it returns Nothing with errore
    ''' set: E000 and an empty message when the web error text contains 404, E074W for other web
    ''' errors, and E074 for anything else.
    ''' </summary>
    Public Function ScaricaFile(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, NomeTabella As String, GGUIDRif As String, ScaricaThumb As Boolean, ByRef errore As CPocketSell.CErrore) As Byte()

        errore.Reset()
        Try

            Dim WebClient As New Net.WebClient
            Dim sql As String = My.Settings.IndirizzoServer & "_sync/?action=file_download&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&gguid=" & GGUIDRif & "&tablename=" & NomeTabella & "&system=" & LCase(MMain.SiglaProgramma)
            If ScaricaThumb Then
                sql &= "&thumb=1"
            End If
            Dim FileBytes As Byte() = WebClient.DownloadData(sql)
            ' An empty body is returned as Nothing, and this method sets no error code for it,
            ' unlike the 404 path.
            If FileBytes.Length = 0 Then
                FileBytes = Nothing
            End If

            Return FileBytes

        Catch ex As Net.WebException

            ' The not-found case is detected from the message text, so it depends on the status
            ' code appearing in the exception message.
            If InStr(ex.Message, "404") > 0 Then
                errore.CodiceErrore = "E000"
                errore.MessaggioErrore = ""
            Else
                errore.CodiceErrore = "E074W"
                errore.MessaggioErrore = ex.Message
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E074"
            errore.MessaggioErrore = ex.Message
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Chooses an action for a file field by comparing the incoming value with the stored value of
    ''' row GGUIDRiferimento. An empty incoming value gives EliminaLocale, and GGUIDOld gets the
    ''' stored gguidfile. An equal value gives Nessuna. A different value gives ScaricaFile, and
    ''' GGUIDOld gets the incoming gguidfile. No matching row gives Nessuna. An exception returns
    ''' whatever Esito was already set, for example EliminaLocale with GGUIDOld unchanged when the
    ''' stored JSON fails to parse.
    ''' </summary>
    Private Function ConfrontaFile(Sistema As CSistema, NomeTabella As String, NomeCampo As String, GGUIDRiferimento As String, ValoreConfronto As String, ByRef GGUIDOld As String) As ConfrontoFile

        Dim Esito As ConfrontoFile = ConfrontoFile.Nessuna
        Try
            Dim Tabella As DataTable = Sistema.Tabella("SELECT gguid,[" & NomeCampo & "] FROM " & NomeTabella & " where gguid='" & GGUIDRiferimento & "'")
            For Each Riga As DataRow In Tabella.Rows
                If ValoreConfronto = "" Then
                    'elimino il file localmente della riga in lavorazione
                    Esito = ConfrontoFile.EliminaLocale
                    If Riga(NomeCampo) <> "" Then
                        ' Backslashes are doubled before parsing, so a stored value like
                        ' {"gguidfile":"a\b"} is read with a literal backslash instead of a JSON
                        ' escape.
                        Dim Param As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(Riga(NomeCampo), "\", "\\"))
                        GGUIDOld = Param("gguidfile").ToString
                    End If
                    Exit For
                ElseIf ValoreConfronto = Riga(NomeCampo) Then
                    'non ci sono differenze
                    Esito = ConfrontoFile.Nessuna
                    Exit For
                ElseIf ValoreConfronto <> Riga(NomeCampo) Then
                    Esito = ConfrontoFile.ScaricaFile
                    ' Here GGUIDOld comes from the incoming value, not from the stored column as
                    ' in the empty-value branch.
                    Dim Param As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(ValoreConfronto, "\", "\\"))
                    GGUIDOld = Param("gguidfile").ToString
                    Exit For
                End If
            Next
            Tabella.Dispose()

        Catch ex As Exception

        End Try
        Return Esito

    End Function

    ''' <summary>
    ''' Asks the sync server's quota action about the account's storage and returns the parsed JSON
    ''' object as a dictionary. A result of "KO" copies the server's code and message into errore
    ''' and returns Nothing. Transport or parsing failures return Nothing with E282. In DebugMode
    ''' the same request also carries an XDEBUG_SESSION_START parameter.
    ''' </summary>
    Public Function RecuperaSpazioCloud(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try

            ' Expect100Continue is a process-wide ServicePointManager setting, so turning it off
            ' here affects every later request in the process.
            Net.ServicePointManager.Expect100Continue = False
            Dim richiesta As Net.HttpWebRequest
            If Not MMain.DebugMode Then
                richiesta = MMain.NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_sync/?action=quota" &
                                             "&token=" & Settaggi.TokenAccount &
                                             "&db=" & Sistema.NomeSistema &
                                             "&dos=Windows" &
                                             "&dmodel=desktop" &
                                             "&system=" & LCase(MMain.SiglaProgramma))
            Else
                richiesta = MMain.NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_sync/?action=quota" &
                                             "&XDEBUG_SESSION_START=session_name" &
                                             "&token=" & Settaggi.TokenAccount &
                                             "&db=" & Sistema.NomeSistema &
                                             "&dos=Windows" &
                                             "&dmodel=desktop" &
                                             "&system=" & LCase(MMain.SiglaProgramma))
            End If
            richiesta.ContentType = "application/json"
            Dim risposta As Net.HttpWebResponse = richiesta.GetResponse()
            Dim output As System.IO.StreamReader = New System.IO.StreamReader(risposta.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim Result As Dictionary(Of String, Object)
            ' The Finally closes the reader and the response even when the body is not valid JSON.
            ' The exception still reaches the outer handler as E282.
            Try
                Result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(output.ReadToEnd)
            Finally
                output.Close() : risposta.Close() : output.Dispose() : risposta.Dispose()
            End Try
            risposta = Nothing : richiesta = Nothing

            ' A body without a result key throws KeyNotFoundException, and a body of "null" leaves
            ' Result as Nothing. Both end up as E282.
            If Result.Item("result") = "KO" Then
                errore.CodiceErrore = Result.Item("code")
                errore.MessaggioErrore = Result.Item("message")
                Return Nothing
            End If

            Return Result

        Catch ex As Exception
            errore.CodiceErrore = "E282"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try

    End Function

End Class
