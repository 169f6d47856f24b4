' Exchanges synchronization blocks with the remote server over HTTP POST and drives a full
' synchronization run, including a wipe-and-restart path. RiceviBlocco and SpedisciBlocco build a
' sync_all query string from the sync token, system name, TID and paging values, post a JSON body,
' and return the deserialized reply or Nothing with errore filled and MMain.NT.SINCRONIZZO
' cleared. Sincronizza calls an overload that reports through a ByRef flag whether a database
' restore is needed; if so, it empties the local tables and stored files, zeroes the TID counters
' and runs that overload again from TID 0. CalcolaNuoviRecord counts queued records still waiting
' to be uploaded, and RecuperaLinkStore asks the server for a store link when the quota is
' exceeded. These methods share the class-level values RigheSYNC, ContaSYNC_Upload,
' NuoviRecordCloud and CampiCriptati.
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Threading
Imports DevExpress.XtraBars.Navigation
Imports Newtonsoft
Imports Zenrerex.CPocketSell
Imports Newtonsoft.Json
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro

    '   NIOCLOUD 4.0
    Private Function RiceviBlocco(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, TID As Double, ContaRighe As Single, ByRef errore As CErrore) As Dictionary(Of String, Object)

        ' Downloads one page of sync data. The loop makes at most five attempts. A parsed reply is
        ' returned at once. A server "KO" reply is returned as Nothing straight away without
        ' retrying. Any thrown failure is retried until the fifth attempt, which then fills errore
        ' with E076D and returns Nothing.
        Dim ErrMessage As String = ""
        Dim retry As Integer = 1

        While retry < 6
            Dim HTMLPost As HttpWebResponse = Nothing
            Dim requestStream As IO.Stream = Nothing
            Dim responseStream As IO.Stream = Nothing
            Dim Risposta As StreamReader = Nothing
            Dim MessaggioRisposta As String

            Try
                ' This is a process-wide ServicePointManager setting. It turns off the
                ' 100-Continue handshake, so the JSON body is sent together with the headers
                ' instead of waiting for an interim server reply.
                ServicePointManager.Expect100Continue = False

                Dim Utenti As String = "0"
                ' The users flag becomes "1" when admin options are on, when the database is SQL
                ' Server, or when a per-system sync token exists; otherwise it stays "0".
                If Sistema.OpzioniAdmin OrElse Sistema.TipoDB = CDati.TipoDataBase.SQLServer OrElse Sistema.TokenSync <> "" Then
                    Utenti = "1"
                End If

                Dim strPostData As String = ""
                Dim tkn As String = ""

                ' A non-empty system sync token takes priority over the account token from the
                ' settings.
                If Sistema.TokenSync <> "" Then
                    tkn = Sistema.TokenSync
                Else
                    tkn = Settaggi.TokenAccount
                End If

                Dim urlstring As String = ""


                ' Both branches build the same query, and debug mode only adds
                ' XDEBUG_SESSION_START. The partial parameter carries the page size RigheSYNC and
                ' partial_from carries the caller's row offset ContaRighe. For example, with a
                ' page size of 500, an offset of 1000 requests the third page.
                If Not MMain.DebugMode Then
                    urlstring = My.Settings.IndirizzoServer & "_sync/?action=sync_all" &
                                "&token=" & tkn &
                                "&db=" & Sistema.NomeSistema &
                                "&tid_sync=" & TID &
                                "&dos=Windows" &
                                "&dmodel=desktop" &
                                "&partial=" & RigheSYNC.ToString & "&partial_from=" & ContaRighe.ToString() &
                                "&system=" & Strings.LCase(MMain.SiglaProgramma) &
                                "&users=" & Utenti &
                                "&lang=" & Strings.LCase(MMain.NT.Lingua)
                Else
                    urlstring = My.Settings.IndirizzoServer & "_sync/?action=sync_all" & "&XDEBUG_SESSION_START=session_name" &
                                "&token=" & tkn &
                                "&db=" & Sistema.NomeSistema &
                                "&tid_sync=" & TID &
                                "&dos=Windows" &
                                "&dmodel=desktop" &
                                "&partial=" & RigheSYNC.ToString & "&partial_from=" & ContaRighe.ToString() &
                                "&system=" & Strings.LCase(MMain.SiglaProgramma) &
                                "&users=" & Utenti &
                                "&lang=" & Strings.LCase(MMain.NT.Lingua)
                End If

                ' KeepAlive False closes the connection after each attempt, so a retry opens a
                ' fresh one. Both timeouts are 120000 ms, which is two minutes for getting the
                ' response and for each stream read or write.
                Dim request As HttpWebRequest = MMain.NT.CreaConnessioneHTTP(urlstring)
                request.ContentType = "application/json"
                request.Method = "POST"
                request.KeepAlive = False
                request.Timeout = 120000
                request.ReadWriteTimeout = 120000

                ' The body is the fixed JSON object {"XXX":[""]}; every parameter the server needs
                ' travels in the query string.
                Dim SerVal As New Dictionary(Of String, Object)
                Dim Ltp As New List(Of String)
                Ltp.Add("")
                SerVal.Add("XXX", Ltp)

                strPostData = Newtonsoft.Json.JsonConvert.SerializeObject(SerVal)
                ' È fondamentale specificare l'encoding se contiene caratteri accentati
                Dim byteArray() As Byte = Encoding.UTF8.GetBytes(strPostData)
                ' ContentLength must be the UTF-8 byte count, not the character count, because an
                ' accented letter such as "è" takes two bytes.
                request.ContentLength = byteArray.Length

                requestStream = request.GetRequestStream()
                requestStream.Write(byteArray, 0, byteArray.Length)
                ' Closing the stream completes the body before GetResponse is called. Setting the
                ' variable to Nothing keeps the Finally block from disposing it a second time.
                requestStream.Close()
                requestStream.Dispose()
                requestStream = Nothing

                ' GetResponse throws a WebException for HTTP error statuses and for network
                ' failures, and the first Catch handles both.
                HTMLPost = CType(request.GetResponse(), HttpWebResponse)
                responseStream = HTMLPost.GetResponseStream()
                Risposta = New StreamReader(responseStream, Encoding.UTF8)
                MessaggioRisposta = Risposta.ReadToEnd()

                ' Verifica se la risposta è valida prima di deserializzare
                If MessaggioRisposta Is Nothing OrElse MessaggioRisposta.Trim() = "" Then
                    ' Lancia l'eccezione prima della deserializzazione se la risposta non è valida

                    ' L'exception verrà catturata dal Catch e gestita il retry
                    Throw New Exception("Risposta vuota dal server.")
                End If

                ' An empty reply has already been turned into an exception above. Malformed JSON
                ' makes Newtonsoft throw, which falls into the general Catch and is retried. A
                ' literal JSON null deserializes to Nothing and is caught by the next check.
                ' Nested JSON objects and arrays stay as Newtonsoft token objects inside the
                ' dictionary.
                Dim PostResponse As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(MessaggioRisposta)

                If PostResponse Is Nothing Then
                    ' Lancia l'eccezione se la deserializzazione fallisce
                    ' L'exception verrà catturata dal Catch e gestita il retry
                    Throw New Exception("Risposta JSON non valida o non deserializzabile.")
                End If


                ' A "KO" result is a refusal reported by the server rather than a transport
                ' failure. Its code and message are copied into errore and the method returns
                ' without consuming further attempts.
                If PostResponse.ContainsKey("result") AndAlso CStr(PostResponse("result")) = "KO" Then
                    errore.CodiceErrore = CStr(PostResponse("code"))
                    errore.MessaggioErrore = CStr(PostResponse("message"))
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

                Return PostResponse

            Catch ex1 As WebException

                ' An HTTP error status still carries a response body. That body is appended to the
                ' message so the final error text shows what the server said. The inner Try
                ' discards any failure while reading it, so the retry logic below always runs.
                ErrMessage = ex1.Message
                Try
                    If ex1.Response IsNot Nothing Then
                        Using RispostaErrore As HttpWebResponse = CType(ex1.Response, HttpWebResponse)
                            Using LettoreErrore As New StreamReader(RispostaErrore.GetResponseStream(), Encoding.UTF8)
                                Dim MessaggioErrore As String = LettoreErrore.ReadToEnd()
                                If MessaggioErrore <> "" Then
                                    ErrMessage &= " - Risposta server: " & MessaggioErrore
                                End If
                            End Using
                        End Using
                    End If
                Catch
                End Try

                'gestito il Retry
                If retry < 5 Then
                    ' The pause grows linearly: 1, 2, 3 and then 4 seconds after attempts one to
                    ' four, about 10 seconds in total. A failure on attempt five returns E076D
                    ' instead.
                    Thread.Sleep(1000 * retry)
                Else
                    errore.CodiceErrore = "E076D"
                    errore.MessaggioErrore = "Errore ricezione blocco dopo " & 5.ToString & " tentativi. Ultimo errore: " & ErrMessage
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

            Catch exx As Exception
                ' Exceptions thrown above for an empty or null reply, JSON parse errors and any
                ' other failure are handled here, with the same backoff and the same final error
                ' as web failures.
                ErrMessage = exx.Message
                'gestito il Retry
                If retry < 5 Then
                    Thread.Sleep(1000 * retry)
                Else
                    errore.CodiceErrore = "E076D"
                    errore.MessaggioErrore = "Errore ricezione blocco dopo " & 5.ToString & " tentativi. Ultimo errore: " & ErrMessage
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

            Finally

                ' Finally runs on every path, including the Return statements. Each Dispose has
                ' its own Try so that one failing call cannot skip the rest. The reader is
                ' released before the stream it wraps.
                Try
                    If Risposta IsNot Nothing Then
                        Risposta.Dispose()
                    End If
                Catch
                End Try

                Try
                    If responseStream IsNot Nothing Then
                        responseStream.Dispose()
                    End If
                Catch
                End Try

                Try
                    If HTMLPost IsNot Nothing Then
                        HTMLPost.Dispose()
                    End If
                Catch
                End Try

                Try
                    If requestStream IsNot Nothing Then
                        requestStream.Dispose()
                    End If
                Catch
                End Try

            End Try

            ' This is reached only after a failed attempt, because success and "KO" both return
            ' from inside the Try.
            retry += 1
        End While

        ' This is a generic E076D error in case the loop finishes without having returned.
        errore.CodiceErrore = "E076D"
        errore.MessaggioErrore = "Errore ricezione blocco non gestito."
        MMain.NT.SINCRONIZZO = False
        Return Nothing

    End Function

    '   NIOCLOUD 4.0
    Private Function SpedisciBlocco(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema,
                                    Valori As Dictionary(Of String, Object),
                                    TID As Double,
                                    InvioParziale As Boolean,
                                    NuoviRecord As Single,
                                    ByRef errore As CErrore) As Dictionary(Of String, Object)

        ' Uploads the caller's Valori dictionary as the JSON body and returns the parsed server
        ' reply. Attempts, backoff, "KO" handling and cleanup match RiceviBlocco, but the final
        ' error code is E076C.
        Dim ErrMessage As String = ""
        Dim retry As Integer = 1

        While retry < 6
            Dim HTMLPost As HttpWebResponse = Nothing
            Dim requestStream As IO.Stream = Nothing
            Dim responseStream As IO.Stream = Nothing
            Dim Risposta As StreamReader = Nothing
            Dim MessaggioRisposta As String = Nothing

            Try
                ServicePointManager.Expect100Continue = False

                Dim Utenti As String = "0"
                If Sistema.OpzioniAdmin OrElse Sistema.TipoDB = CDati.TipoDataBase.SQLServer OrElse Sistema.TokenSync <> "" Then
                    Utenti = "1"
                End If

                Dim strPostData As String = ""
                Dim tkn As String = ""

                If Sistema.TokenSync <> "" Then
                    tkn = Sistema.TokenSync
                Else
                    tkn = Settaggi.TokenAccount
                End If

                Dim urlstring As String = ""

                ' Unlike the download URL, this one has no debug variant. It always carries
                ' partial_send, the InvioParziale flag converted by MMain.NT.CONVBO.
                urlstring = My.Settings.IndirizzoServer & "_sync/?action=sync_all" &
                            "&token=" & tkn &
                            "&db=" & Sistema.NomeSistema &
                            "&tid_sync=" & TID &
                            "&dos=Windows" &
                            "&dmodel=desktop" &
                            "&partial_send=" & MMain.NT.CONVBO(InvioParziale) &
                            "&system=" & Strings.LCase(MMain.SiglaProgramma) &
                            "&users=" & Utenti &
                            "&lang=" & Strings.LCase(MMain.NT.Lingua)

                ' The new-record total is written into the caller's own dictionary, so the change
                ' is still there after the method returns. Writing it again on each retry sets the
                ' same value.
                If NuoviRecord > 0 Then
                    Valori("sync_box_new_total") = NuoviRecord.ToString
                End If

                ' A non-partial send also attaches the download paging parameters, always starting
                ' from row 0 with page size RigheSYNC.
                If Not InvioParziale Then
                    urlstring &= "&partial=" & RigheSYNC.ToString & "&partial_from=0"
                End If

                Dim request As HttpWebRequest = MMain.NT.CreaConnessioneHTTP(urlstring)
                request.ContentType = "application/json"
                request.Method = "POST"
                request.KeepAlive = False
                request.Timeout = 120000
                request.ReadWriteTimeout = 120000

                ' Valori is serialized on every attempt, so it includes sync_box_new_total when
                ' that was set above.
                strPostData = Newtonsoft.Json.JsonConvert.SerializeObject(Valori)
                Dim byteArray() As Byte = Encoding.UTF8.GetBytes(strPostData)
                request.ContentLength = byteArray.Length

                requestStream = request.GetRequestStream()
                requestStream.Write(byteArray, 0, byteArray.Length)
                requestStream.Close()
                requestStream.Dispose()
                requestStream = Nothing

                HTMLPost = CType(request.GetResponse(), HttpWebResponse)
                responseStream = HTMLPost.GetResponseStream()
                Risposta = New StreamReader(responseStream, Encoding.UTF8)
                MessaggioRisposta = Risposta.ReadToEnd()

                If MessaggioRisposta Is Nothing OrElse MessaggioRisposta.Trim() = "" Then
                    Throw New Exception("Risposta vuota dal server.")
                End If

                Dim PostResponse As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(MessaggioRisposta)

                If PostResponse Is Nothing Then
                    Throw New Exception("Risposta JSON non valida o non deserializzabile.")
                End If

                ' As in RiceviBlocco, a "KO" reply stops the upload at once, with the server's
                ' code and message copied into errore.
                If PostResponse.ContainsKey("result") AndAlso CStr(PostResponse("result")) = "KO" Then
                    errore.CodiceErrore = CStr(PostResponse("code"))
                    errore.MessaggioErrore = CStr(PostResponse("message"))
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

                Return PostResponse

            Catch ex1 As WebException
                ErrMessage = ex1.Message
                Try
                    If ex1.Response IsNot Nothing Then
                        Using RispostaErrore As HttpWebResponse = CType(ex1.Response, HttpWebResponse)
                            Using LettoreErrore As New StreamReader(RispostaErrore.GetResponseStream(), Encoding.UTF8)
                                Dim MessaggioErrore As String = LettoreErrore.ReadToEnd()
                                If MessaggioErrore <> "" Then
                                    ErrMessage &= " - Risposta server: " & MessaggioErrore
                                End If
                            End Using
                        End Using
                    End If
                Catch
                End Try

                ' The same linear backoff of 1 to 4 seconds applies, and the fifth failure returns
                ' E076C.
                If retry < 5 Then
                    Thread.Sleep(1000 * retry)
                Else
                    errore.CodiceErrore = "E076C"
                    errore.MessaggioErrore = "Errore spedizione blocco dopo " & 5.ToString & " tentativi. Ultimo errore: " & ErrMessage
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

            Catch ex As Exception
                ErrMessage = ex.Message
                If retry < 5 Then
                    Thread.Sleep(1000 * retry)
                Else
                    errore.CodiceErrore = "E076C"
                    errore.MessaggioErrore = "Errore spedizione blocco dopo " & 5.ToString & " tentativi. Ultimo errore: " & ErrMessage
                    MMain.NT.SINCRONIZZO = False
                    Return Nothing
                End If

            Finally
                Try
                    If Risposta IsNot Nothing Then Risposta.Dispose()
                Catch
                End Try
                Try
                    If responseStream IsNot Nothing Then responseStream.Dispose()
                Catch
                End Try
                Try
                    If HTMLPost IsNot Nothing Then HTMLPost.Dispose()
                Catch
                End Try
                Try
                    If requestStream IsNot Nothing Then requestStream.Dispose()
                Catch
                End Try
            End Try

            retry += 1
        End While

        ' This is a generic E076C error in case the loop finishes without having returned.
        errore.CodiceErrore = "E076C"
        errore.MessaggioErrore = "Errore spedizione blocco non gestito."
        MMain.NT.SINCRONIZZO = False
        Return Nothing

    End Function

    ''' <summary>
    ''' Each member has an explicit value from 0 to 4, and Nessuna (0) is what an uninitialized
    ''' variable of this type holds.
    ''' </summary>
    Private Enum ConfrontoFile

        Nessuna = 0
        Uguali = 1
        EliminaLocale = 2
        InviaFile = 3
        ScaricaFile = 4

    End Enum

    ''' <summary>
    ''' Requests the quota_exceeded action with a default GET through CreaConnessioneHTTP, using
    ''' only the account token and never the system sync token. It returns the reply's url, or an
    ''' empty string when the server answers "KO", when it reports email_sent, or when anything
    ''' throws (code STORE). Callers therefore tell errors apart through Errore.CodiceErrore, not
    ''' through the return value.
    ''' </summary>
    Public Function RecuperaLinkStore(Settaggi As CPocketSell.CSettaggi,
            Sistema As CSistema, ByRef Errore As CPocketSell.CErrore) As String

        ' The error code is cleared explicitly, so an empty CodiceErrore after the call means no
        ' error occurred.
        Errore.Reset()

        Errore.CodiceErrore = ""

        Try
            'Costruiamo la stringa di connessione al server
            Dim UrlPocketSell As String = ""

            ' Unlike the sync calls, the language code is sent here as it is, without lowercasing,
            ' and embed=1 is added.
            UrlPocketSell = My.Settings.IndirizzoServer & "_sync/?action=quota_exceeded" &
                "&token=" & Settaggi.TokenAccount &
                "&db=" & Sistema.NomeSistema &
                "&dos=Windows" &
                "&dmodel=desktop" &
                "&system=" & Strings.LCase(MMain.SiglaProgramma) &
                "&embed=1" &
                "&lang=" & MMain.NT.Lingua

            ' The count of new records is appended only when it is positive.
            If NuoviRecordCloud > 0 Then
                UrlPocketSell &= "&sync_box_new_total=" & NuoviRecordCloud
            End If

            Dim request As HttpWebRequest = MMain.NT.CreaConnessioneHTTP(UrlPocketSell)

            Dim response As HttpWebResponse
            response = CType(request.GetResponse(), HttpWebResponse)

            Dim reader As New StreamReader(response.GetResponseStream,
                    System.Text.Encoding.UTF8)

            Dim PostResponse As Dictionary(Of String, Object)
            ' The reader and the response are closed even when deserialization throws. That
            ' exception then reaches the outer Catch and becomes a STORE error.
            Try
                PostResponse = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(reader.ReadToEnd())
            Finally
                reader.Close()
                response.Close()

                reader.Dispose()
                response.Dispose()
            End Try

            response = Nothing

            ' The comparisons on Object values are late-bound. A missing key raises
            ' KeyNotFoundException, which the outer Catch turns into a STORE error.
            If PostResponse("result") = "KO" Then
                Errore.CodiceErrore = PostResponse("code").ToString()
                Errore.MessaggioErrore = CStr(PostResponse("message"))
                Return ""
            End If

            ' Newtonsoft turns a JSON true into a Boolean. When the server reports that it emailed
            ' the link, there is no URL to return, so the method returns an empty string.
            If PostResponse("email_sent") = True Then
                Return ""
            End If

            Dim UrlReturn As String = ""
            UrlReturn = CStr(PostResponse("url"))
            Return UrlReturn

        Catch ex As Exception
            Errore.CodiceErrore = "STORE"
            Errore.MessaggioErrore = ex.Message
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Loads the list of encrypted fields and prepares DES through CreateDES only when that list is
    ''' not empty. It then runs the incremental overload, which sets RipristinoDatabase when a full
    ''' restore is needed. Any False from a step returns False at once.
    ''' </summary>
    Public Function Sincronizza(Settaggi As CPocketSell.CSettaggi,
            Sistema As CSistema, ByRef errore As CErrore,
            Optional TID As Double = -1, Optional NavEtichetta As NavButton = Nothing,
            Optional BarraEtichetta As TileNavPane = Nothing, Optional Invisibile As Boolean = False) As Boolean

        CampiCriptati = MMain.DB.RecuperaCampiCriptati(Sistema)

        If CampiCriptati.Count > 0 Then

            CreateDES(Sistema)

        End If

        'SINCRONIZZAZIONE INCREMENTALE
        Dim RipristinoDatabase As Boolean = False

        ' TID defaults to -1 here and is passed on unchanged. The restart below always passes 0.
        If Not Sincronizza(Settaggi, Sistema, errore, RipristinoDatabase, TID, NavEtichetta, BarraEtichetta, Invisibile) Then Return False

        ' RIPRISTINO DATABASE
        If RipristinoDatabase Then

            'SVUOTAMENTO DI TUTTE LE TABELLE
            Dim tabelle As DataTable

            ' Every table listed in so_tables is emptied, followed by users, cleanbox and
            ' cleanfile. If any DELETE fails, the method returns False and leaves the database
            ' partly emptied.
            tabelle = Sistema.Tabella("SELECT * FROM so_tables")

            For Each Riga As DataRow In tabelle.Rows

                If Not Sistema.EseguiSQL("DELETE FROM " & Riga.Item("tablename"), errore, "ALLRES", True) Then Return False

            Next

            'UTENTI
            If Not Sistema.EseguiSQL("DELETE FROM so_users", errore, "ALLRES", True) Then Return False

            'CLEAN BOX
            If Not Sistema.EseguiSQL("DELETE FROM lo_cleanbox", errore, "ALLRES", True) Then Return False

            'CLEAN FILE
            If Not Sistema.EseguiSQL("DELETE FROM lo_cleanfile", errore, "ALLRES", True) Then Return False

            'FILE
            If Sistema.PercorsoSalvataggioFile <> "" Then

                ' Stored files are named after gguidrif with the .filenios4 extension in the save
                ' folder, so a row with gguidrif abc maps to abc.filenios4 there. A file that
                ' cannot be deleted is skipped silently, so the restore is not blocked.
                Dim RsFile As DataTable = Sistema.Tabella("SELECT * FROM lo_file")

                For Each Riga As DataRow In RsFile.Rows

                    Try

                        If File.Exists(Sistema.PercorsoSalvataggioFile & "\" & Riga.Item("gguidrif") & ".filenios4") Then

                            File.Delete(Sistema.PercorsoSalvataggioFile & "\" & Riga.Item("gguidrif") & ".filenios4")

                        End If

                    Catch ex As Exception

                    End Try

                Next

            End If

            ' The lo_file rows are deleted only after the files, because the file names are read
            ' from these rows.
            If Not Sistema.EseguiSQL("DELETE FROM lo_file", errore, "ALLRES", True) Then Return False

            'RESET DELLE VARIABILI CHE GESTISCONO IL TID IN SINCRONIZZAZIONE
            Sistema.TID = 0
            ' Together with Sistema.TID, the record and file counters return to zero, matching the
            ' TID 0 passed to the restart.
            Sistema.TIDRecord = 0
            Sistema.TIDXFile = 0

            'IMPOSTAZIONI DA GESTIRE NEI PROSSIMI INVII SE SI ESEGUONO
            MMain.DB.DASINCRONIZZARE = True

            ' The in-progress flag is cleared and DASINCRONIZZARE is set before the second pass.
            ' That pass gets TID 0 and the same flag variable, so it starts again from an empty
            ' database.
            MMain.NT.SINCRONIZZO = False

            ' RIAVVIA SINCRONIZZAZIONE
            If Not Sincronizza(Settaggi, Sistema, errore, RipristinoDatabase, 0, NavEtichetta, BarraEtichetta, Invisibile) Then Return False

        End If

        ' CHIUSURA
        Return True

    End Function

    ''' <summary>
    ''' Counts records queued for creation (typeoperation 0) in lo_syncbox that belong to
    ''' sync-enabled user tables and whose row still has tid equal to tidc. Tables with the so_ or
    ''' lo_ prefix or the _rows suffix are excluded. The method returns -1 on any exception. It also
    ''' adds the number of distinct queued gguids to the class-level ContaSYNC_Upload without
    ''' resetting it, so repeated calls accumulate.
    ''' </summary>
    Public Function CalcolaNuoviRecord(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, TID As Double,
                                       ByRef errore As CErrore) As Single
        Dim SQL As String = ""

        Try
            ' --- Calcolo record comune a tutti i tipi di invio ---
            Dim ContaSYNC_Upload_Temp As Long = 0

            SQL = "SELECT [syncyes], [syncsel], [tablename] FROM [so_tables] " &
                  "WHERE [eli] = 0 " &
                  "AND LEFT([tablename], 3) <> 'so_' " &
                  "AND LEFT([tablename], 3) <> 'lo_' " &
                  "AND RIGHT([tablename], 5) <> '_rows'"

            Dim RsTable As DataTable = Sistema.Tabella(SQL)
            ' The set ignores case, so the table names in so_tables and in lo_syncbox match
            ' whatever their casing.
            Dim tabelleAbilitate As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            For Each RigaTable As DataRow In RsTable.Rows
                ' A table counts as enabled when MMain.NT.NPER accepts either its syncyes value or
                ' its syncsel value.
                If MMain.NT.NPER(CDbl(RigaTable("syncyes"))) OrElse MMain.NT.NPER(CDbl(RigaTable("syncsel"))) Then
                    Dim nomeTabella As String = RigaTable("tablename").ToString()
                    tabelleAbilitate.Add(nomeTabella)
                End If
            Next

            ' Query lo_syncbox filtrata per tutte le tabelle in una volta sola
            SQL = "SELECT [tablename], [gguid] FROM [lo_syncbox] " &
                  "WHERE [typeoperation] = 0 " &
                  "AND LEFT([tablename], 3) <> 'so_' " &
                  "AND LEFT([tablename], 3) <> 'lo_' " &
                  "AND RIGHT([tablename], 5) <> '_rows'"

            Dim RsSyncBoxAll As DataTable = Sistema.Tabella(SQL)

            ' Raggruppa record per tabella
            Dim recordPerTabella As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

            For Each riga As DataRow In RsSyncBoxAll.Rows
                Dim nomeTab As String = riga("tablename").ToString()
                Dim GGUIDRif As String = riga("gguid").ToString()

                ' Salta tabelle non abilitate per la sincronizzazione
                If Not tabelleAbilitate.Contains(nomeTab) Then Continue For

                ' Table names are put into SQL inside brackets, so any name that is not a plain
                ' identifier aborts the whole count, which the Catch turns into -1.
                If Not System.Text.RegularExpressions.Regex.IsMatch(nomeTab, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                    Throw New Exception("Nome tabella non valido: " & nomeTab)
                End If

                ' Blank gguids are skipped. Because the HashSet drops duplicates, a record queued
                ' twice is counted once.
                If String.IsNullOrWhiteSpace(GGUIDRif) Then Continue For

                If Not recordPerTabella.ContainsKey(nomeTab) Then
                    recordPerTabella.Add(nomeTab, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
                End If
                recordPerTabella(nomeTab).Add(GGUIDRif)
            Next

            ' Query batch per ogni tabella - conta tutti i record abilitati
            For Each kvp As KeyValuePair(Of String, HashSet(Of String)) In recordPerTabella
                Dim nomeTabella As String = kvp.Key
                ' This total counts every distinct queued gguid, while ContaSYNC_Upload_Temp
                ' counts only those that pass the tid = tidc check.
                ContaSYNC_Upload += kvp.Value.Count

                Dim gguids As New List(Of String)(kvp.Value)

                ' The IN lists hold at most 100 values. For example, 250 gguids give i = 0, 100
                ' and 200, and j runs over 0-99, 100-199 and 200-249, which makes three queries.
                For i As Integer = 0 To gguids.Count - 1 Step 100
                    Dim batch As New List(Of String)

                    For j As Integer = i To Math.Min(i + 99, gguids.Count - 1)
                        ' Doubling single quotes keeps a gguid that contains a quote inside its
                        ' SQL string literal.
                        Dim gguidEscaped As String = gguids(j).Replace("'", "''")
                        batch.Add("'" & gguidEscaped & "'")
                    Next

                    SQL = "SELECT COUNT(*) AS conta FROM [" & nomeTabella & "] " &
                          "WHERE [tid] = [tidc] " &
                          "AND [gguid] IN (" & String.Join(",", batch) & ")"

                    Dim RsConta As DataTable = Sistema.Tabella(SQL)

                    ' Missing or null counts add nothing.
                    If RsConta.Rows.Count > 0 AndAlso Not IsDBNull(RsConta.Rows(0)("conta")) Then
                        ContaSYNC_Upload_Temp += Convert.ToInt64(RsConta.Rows(0)("conta"))
                    End If

                Next
            Next

            Return ContaSYNC_Upload_Temp

        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Value type with four public fields. Copying it copies the references to its lists and
    ''' dictionary, so the copies share those collections.
    ''' </summary>
    Public Structure DatTabellaRicalcolo

        Public NomeTabella As String
        Public NomiCampi As List(Of String)
        Public SottoTabella As List(Of String)
        Public Parametri As Dictionary(Of String, Object)

    End Structure

    ''' <summary>
    ''' A copy of this structure shares the same DataRow and collections as the original, because
    ''' only references are copied.
    ''' </summary>
    Public Structure DatRicalcoloInverso

        Public NomeTabella As String
        Public NomiCampi As List(Of String)
        Public Riga As DataRow
        Public Eliminato As Boolean
        Public Parametri As Dictionary(Of String, Object)

        Public SottoTabelle As List(Of DatSottoRicalcoloInverso)
        Public GGUIDSotto As List(Of String)

        ''' <summary>
        ''' Pairs a table name with a DataTable reference. Copies of the structure point to the same
        ''' table.
        ''' </summary>
        Public Structure DatSottoRicalcoloInverso

            Public NomeTabella As String
            Public Tabella As DataTable

        End Structure

    End Structure

End Class
