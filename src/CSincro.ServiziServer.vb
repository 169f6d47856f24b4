' Calls the sync and master web services for a CSincro instance: refreshing an account's list of
' systems, geocoding, GPS track queries, user invitations, counters and product templates. The
' HTTP methods build a URL from My.Settings.IndirizzoServer plus query values such as the account
' token, the system name and the lowercased SiglaProgramma, read a UTF-8 JSON reply into a
' Dictionary(Of String, Object) and copy any server error into the ByRef CErrore. Each method that
' takes errore resets it first and turns exceptions into an error code plus the exception message,
' so callers check the return value (False or Nothing) and then errore. AggiornaAccount is the
' only method that also opens local databases; it merges the server's system list with the local
' one and saves the result through NT.SalvaSettaggiMCP.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro
    ''' <summary>
    ''' Gets fresh settings from LoginServer, then makes four passes: it syncs each local cloud
    ''' system with its server twin, deletes non-admin cloud systems the server no longer lists,
    ''' drops entries the server flags as deleted, and appends local-only systems. Only after all of
    ''' this is Settaggi.Sistemi replaced. Returns True only when every step, including the final
    ''' save, succeeds.
    ''' </summary>
    Public Function AggiornaAccount(ByRef Settaggi As CPocketSell.CSettaggi, Optional Sistema As CSistema = Nothing, Optional ByRef errore As CPocketSell.CErrore = Nothing) As Boolean
        Try
            errore.Reset()
            ' Logs in again with the stored token. A Nothing result returns False before anything
            ' local has been touched.
            Dim SettaggiNuovi As CPocketSell.CSettaggi = LoginServer(Settaggi.TokenAccount, errore)
            If IsNothing(SettaggiNuovi) Then Return False
            ' Pairs server and local systems by NomeSistema. Only local systems that are cloud
            ' systems and have a database string are synced.
            For Each SistemaServer In SettaggiNuovi.Sistemi
                For Each s As CSistema In Settaggi.Sistemi
                    If SistemaServer.NomeSistema = s.NomeSistema And s.StringaDataBase <> "" And s.Cloud = True Then
                        Try
                            ' A closed connection is always rebuilt from StringaDataBase, with the
                            ' **VOLUME** placeholder replaced by NT.VolumeProgramma; for example
                            ' "**VOLUME**\Dati\x.mdb" with volume "D:" becomes "D:\Dati\x.mdb".
                            If IsNothing(s.CN) Then s.CN = New OleDbConnection
                            If s.CN.State = ConnectionState.Closed Then
                                s.CN = New OleDbConnection
                                s.CN.ConnectionString = Replace(s.StringaDataBase, "**VOLUME**", NT.VolumeProgramma)
                                ' In DebugMode, when the stored database file does not exist on
                                ' this machine, the first three characters of its path are swapped
                                ' for the program volume. For example, path "E:\Dati\x.mdb" with
                                ' volume "C:" turns every "E:\" in the connection string into
                                ' "C:\".
                                If DebugMode And s.PercorsoDataBase <> "" Then
                                    If System.IO.File.Exists(s.PercorsoDataBase) = False Then
                                        s.CN.ConnectionString = Replace(s.CN.ConnectionString, Mid(s.PercorsoDataBase, 1, 3), NT.VolumeProgramma & "\")
                                    End If
                                End If
                            End If
                            ' Only an open connection goes on to the settings merge; if Open
                            ' throws, the Catch below ends the whole refresh with E267.
                            If s.CN.State = ConnectionState.Closed Then s.CN.Open()
                            If s.CN.State = ConnectionState.Open Then
                                ' Loads the system's settings from its own database first, so the
                                ' merge below and SalvaSettaggiSO work on current values.
                                s.LeggiSettaggiSO(errore)
                                ' Local-only fields (database type, path, TIDs, default user, backup) are
                                ' copied onto the server copy, because that copy replaces the
                                ' local one at the end. Plan, expiry and owner data flow the other
                                ' way.
                                SistemaServer.TipoDB = s.TipoDB
                                SistemaServer.Settaggi = SettaggiNuovi
                                SistemaServer.StringaDataBase = s.StringaDataBase
                                SistemaServer.PercorsoDataBase = s.PercorsoDataBase
                                SistemaServer.TID = s.TID
                                SistemaServer.TIDServer = s.TIDServer
                                SistemaServer.TIDRecord = s.TIDRecord
                                SistemaServer.TIDXFile = s.TIDXFile
                                SistemaServer.UtenteDefault = s.UtenteDefault
                                SistemaServer.CartellaBackup = s.CartellaBackup
                                SistemaServer.TipoBackup = s.TipoBackup
                                s.TaglioCloud = SistemaServer.TaglioCloud
                                s.ScadenzaTid = SistemaServer.ScadenzaTid
                                s.MailPropietario = SistemaServer.MailPropietario
                                s.IDPropietario = SistemaServer.IDPropietario
                                ' A failed save returns False at once, before Settaggi.Sistemi is
                                ' replaced.
                                If s.SalvaSettaggiSO(errore) = False Then Return False

                                ' Keeps the local login tables in step with the account password.
                                ' Rows whose username equals the account mail get the server's
                                ' password hash, and single quotes are doubled so both values stay
                                ' inside their SQL literals. Each table is checked with
                                ' DB.EsisteTabella first, so a database may have either table,
                                ' both or neither.
                                If DB.EsisteTabella("so_localusers", s) Then
                                    s.EseguiSQL("UPDATE so_localusers SET password_hash='" & Replace(SettaggiNuovi.PasswordAccount, "'", "''") & "' WHERE username='" & Replace(SettaggiNuovi.MailAccount, "'", "''") & "'", errore, "144", False)
                                End If
                                If DB.EsisteTabella("so_users", s) Then
                                    s.EseguiSQL("UPDATE so_users SET password_hash='" & Replace(SettaggiNuovi.PasswordAccount, "'", "''") & "' WHERE username='" & Replace(SettaggiNuovi.MailAccount, "'", "''") & "'", errore, "145", False)
                                End If
                                ' The caller's own system is pointed at the caller's connection.
                                ' Every other system's connection is closed, disposed and set to
                                ' Nothing, so syncing many systems leaves only the caller's open.
                                If IsNothing(Sistema) = False Then
                                    If Sistema.NomeSistema <> s.NomeSistema Then
                                        If IsNothing(s.CN) = False Then
                                            If s.CN.State = ConnectionState.Open Then
                                                s.CN.Close()
                                                s.CN.Dispose()
                                            End If
                                            s.CN = Nothing
                                        End If
                                    Else
                                        s.CN = Sistema.CN
                                    End If
                                Else
                                    If IsNothing(s.CN) = False Then
                                        If s.CN.State = ConnectionState.Open Then
                                            s.CN.Close()
                                            s.CN.Dispose()
                                        End If
                                        s.CN = Nothing
                                    End If
                                End If
                            End If
                            ' The server's deletion flag is acted on after the sync. For a
                            ' non-admin, Access systems are deleted locally; for an admin, the
                            ' system is turned into a local one by TrasformaSistemaInLocale.
                            If SistemaServer.Cloud And SistemaServer.EliminatoCloud = True Then
                                If SistemaServer.Amministratore = False Then
                                    If SistemaServer.TipoDB = CDati.TipoDataBase.Access Then
                                        If EliminaSistema(SistemaServer, errore) = False Then Return False
                                    ElseIf SistemaServer.TipoDB = CDati.TipoDataBase.SQLServer Then
                                    End If
                                Else
                                    If TrasformaSistemaInLocale(Settaggi, SistemaServer, errore, True) = False Then Return False
                                End If
                            End If
                        Catch ex As Exception
                            ' An exception for any one system aborts the whole refresh. Systems
                            ' saved before it keep their merged settings, but the account list is
                            ' left as it was.
                            errore.CodiceErrore = "E267"
                            errore.MessaggioErrore = ex.Message
                            Return False
                        End Try
                    End If
                Next
            Next
            ' Second pass: each local cloud system of a non-admin must still appear on the server.
            ' The match also needs a non-empty local StringaDataBase, so a local entry with an
            ' empty string counts as missing even if the server lists it, and an Access one is
            ' then deleted.
            Dim trovato As Boolean = True
            For Each SistemaProgramma In Settaggi.Sistemi
                If SistemaProgramma.Cloud = True And SistemaProgramma.Amministratore = False Then
                    trovato = False
                    For Each SistemaServer In SettaggiNuovi.Sistemi
                        If SistemaServer.NomeSistema = SistemaProgramma.NomeSistema And SistemaProgramma.StringaDataBase <> "" Then
                            trovato = True
                            Exit For
                        End If
                    Next
                    If trovato = False Then
                        If SistemaProgramma.TipoDB = CDati.TipoDataBase.Access Then
                            If EliminaSistema(SistemaProgramma, errore) = False Then Return False
                        ElseIf SistemaProgramma.TipoDB = CDati.TipoDataBase.SQLServer Then
                        End If
                    End If
                End If
            Next
            ' Third pass. Removing from a List during For Each invalidates the enumerator, so
            ' after each Remove the loop exits and starts over until a full pass removes nothing.
            ' With two flagged entries that is three passes.
            trovato = True
            Do While trovato = True
                trovato = False
                For Each SistemaServer In SettaggiNuovi.Sistemi
                    If SistemaServer.EliminatoCloud = True And SistemaServer.Cloud = True Then
                        SettaggiNuovi.Sistemi.Remove(SistemaServer)
                        trovato = True
                        Exit For
                    End If
                Next
            Loop
            Dim SistemiServer As New List(Of CSistema)
            ' Fourth pass builds the final list. Non-cloud systems are appended unchanged. Admin
            ' cloud systems with a database string that the server no longer lists are flagged as
            ' deleted, turned into local systems and kept. All other cloud systems come only from
            ' the server list.
            For Each s As CSistema In Settaggi.Sistemi
                If s.Cloud = False Then
                    SettaggiNuovi.Sistemi.Add(s)
                Else
                    If s.Amministratore = True And s.StringaDataBase <> "" Then
                        Dim trovatoSistema As Boolean = False
                        For Each SistemaServer In SettaggiNuovi.Sistemi
                            If SistemaServer.NomeSistema = s.NomeSistema Then
                                trovatoSistema = True
                                Exit For
                            End If
                        Next
                        If trovatoSistema = False Then
                            s.EliminatoCloud = True
                            If TrasformaSistemaInLocale(Settaggi, s, errore, True) = False Then Return False
                            SettaggiNuovi.Sistemi.Add(s)
                        End If
                    End If
                End If
            Next
            ' Clear empties the old list object. The non-cloud systems survive it because the pass
            ' above already added them to SettaggiNuovi.Sistemi. Settaggi keeps its identity and
            ' only receives the new list and the account-wide fields.
            Settaggi.Sistemi.Clear()
            Settaggi.Sistemi = SettaggiNuovi.Sistemi
            Settaggi.CustomData = SettaggiNuovi.CustomData
            Settaggi.WhiteLabel = SettaggiNuovi.WhiteLabel
            Settaggi.UtenteInterno = SettaggiNuovi.UtenteInterno
            Settaggi.MinutiAssistenza = SettaggiNuovi.MinutiAssistenza
            ' Saves the whole NT.AccountMCP store through NT.CNMCP; a failed save makes the method
            ' return False even though Settaggi has already been changed in memory.
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "E268"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Queries the server's GPS track for one system with a GET to geo_track_query. On success it
    ''' returns the whole reply dictionary, and the caller picks the track data out of it.
    ''' </summary>
    Public Function RecuperaServerGPS(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, DataInizio As DateTime, Datafine As DateTime, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try
            ' Expect100Continue is a process-wide ServicePointManager setting, so this turns off
            ' the 100-continue handshake for this request and every later one.
            ServicePointManager.Expect100Continue = False

            Dim url As String = My.Settings.IndirizzoServer & "_sync/?action=geo_track_query&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&system=" & LCase(SiglaProgramma)
            ' The time range goes as tid_from and tid_to, each converted with NT.TidToNum.
            If IsNothing(DataInizio) = False And IsNothing(Datafine) = False Then
                url &= "&tid_from=" & NT.TidToNum(DataInizio).ToString & "&tid_to=" & NT.TidToNum(Datafine)
            End If
            Dim wresp As HttpWebResponse = NT.CreaConnessioneHTTP(url).GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            ' Newtonsoft leaves nested JSON objects and arrays in the dictionary as JObject and
            ' JArray values.
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            ' A reply without an "error" key makes the indexer throw KeyNotFoundException, which
            ' ends as E053G.
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("error_code"))
                errore.MessaggioErrore = CStr(objects("error_message"))
                Return Nothing
            Else
                Return objects
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E053G"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reverse geocoding: POSTs {"latlng":"lat,lng"} to the master geocoding action and returns the
    ''' "geocoding" array. It follows the same path as RecuperaGPS but without the DebugMode URL.
    ''' </summary>
    Public Function RecuperaGPSReverse(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, Latitudine As Double, Longitudine As Double, ByRef errore As CPocketSell.CErrore) As JArray
        errore.Reset()
        Try
            ServicePointManager.Expect100Continue = False
            ' f=1 is sent for a non-cloud system that has neither VersioneStandard nor
            ' VersionePRO, or for a cloud system whose TaglioCloud is "0". For example, a cloud
            ' system with TaglioCloud "2" sends f=0. d=1 is sent only when NT.SuperU is set.
            Dim param1 As String = "0"
            If Sistema.Cloud = False Then
                If Sistema.VersioneStandard = False And Sistema.VersionePRO = False Then
                    param1 = "1"
                End If
            Else
                If Sistema.TaglioCloud = "0" Then
                    param1 = "1"
                End If
            End If
            Dim param2 As String = "0"
            If NT.SuperU = True Then
                param2 = "1"
            End If
            ' The idu value is NT.IDAnonimo and the system name joined with no separator.
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=geocoding&f=" & param1 & "&d=" & param2 & "&idu=" & NT.IDAnonimo & Sistema.NomeSistema & "&system=" & LCase(SiglaProgramma))
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim obj As New Dictionary(Of String, String)
            ' Each coordinate is passed through NT.CONVI before being joined with a comma.
            obj.Add("latlng", NT.CONVI(Latitudine) & "," & NT.CONVI(Longitudine))
            Dim postDataBytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(obj))
            ' ContentLength is the byte count of the UTF-8 body, not its character count. It has
            ' to be set before GetRequestStream, because HttpWebRequest rejects the change once
            ' the stream is open.
            request.ContentLength = postDataBytes.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(postDataBytes, 0, postDataBytes.Length)
            dataStream.Close()


            Dim wresp As HttpWebResponse = request.GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            ' The server code "limit" gets the translated NT.TR("LIMITGPS") text; any other code
            ' keeps the server's own message.
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("error_code"))
                If errore.CodiceErrore = "limit" Then
                    errore.MessaggioErrore = NT.TR("LIMITGPS")
                Else
                    errore.MessaggioErrore = CStr(objects("error_message"))
                End If
                Return Nothing
            Else
                ' If "geocoding" is not a JSON array, DirectCast throws InvalidCastException and
                ' the result becomes E053A.
                Return DirectCast(objects("geocoding"), JArray)
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E053A"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forward geocoding of a free-text address, POSTed as {"address": ...}; the result and error
    ''' handling match RecuperaGPSReverse.
    ''' </summary>
    Public Function RecuperaGPS(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, Indirizzo As String, ByRef errore As CPocketSell.CErrore) As JArray
        errore.Reset()
        Try
            ServicePointManager.Expect100Continue = False
            Dim request As HttpWebRequest
            Dim param1 As String = "0"
            If Sistema.Cloud = False Then
                If Sistema.VersioneStandard = False And Sistema.VersionePRO = False Then
                    param1 = "1"
                End If
            Else
                If Sistema.TaglioCloud = "0" Then
                    param1 = "1"
                End If
            End If
            Dim param2 As String = "0"
            If NT.SuperU = True Then
                param2 = "1"
            End If
            ' In DebugMode the URL carries an extra XDEBUG_SESSION_START parameter; otherwise the
            ' two URLs are identical.
            If DebugMode = False Then
                request = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=geocoding&f=" & param1 & "&d=" & param2 & "&idu=" & NT.IDAnonimo & Sistema.NomeSistema & "&system=" & LCase(SiglaProgramma))
            Else
                request = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=geocoding&XDEBUG_SESSION_START=session_name&f=" & param1 & "&d=" & param2 & "&idu=" & NT.IDAnonimo & Sistema.NomeSistema & "&system=" & LCase(SiglaProgramma))
            End If
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim obj As New Dictionary(Of String, String)
            ' The address is not escaped by hand: SerializeObject escapes quotes and control
            ' characters inside the JSON string.
            obj.Add("address", Indirizzo)
            Dim postDataBytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(obj))
            request.ContentLength = postDataBytes.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(postDataBytes, 0, postDataBytes.Length)
            dataStream.Close()

            Dim wresp As HttpWebResponse = request.GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            request = Nothing
            dataStream.Dispose()
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("error_code"))
                If errore.CodiceErrore = "limit" Then
                    errore.MessaggioErrore = NT.TR("LIMITGPS")
                Else
                    errore.MessaggioErrore = CStr(objects("error_message"))
                End If
                Return Nothing
            Else
                Return DirectCast(objects("geocoding"), JArray)
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E053"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the server to resend a user invitation. On success it fills password_temporanea and
    ''' mail_invito from password_temporary and invitation_from; on failure both ByRef values keep
    ''' what the caller passed.
    ''' </summary>
    Public Function InviaInvito(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, NomeUtente As String, ByRef password_temporanea As Boolean, ByRef mail_invito As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Only the email is escaped with Uri.EscapeDataString, so characters such as "+" or
            ' "&" in an address do not split the query string.
            Dim wresp As HttpWebResponse = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=user_resend_invitation&db=" & Sistema.NomeSistema & "&email=" & Uri.EscapeDataString(NomeUtente) & "&token=" & Settaggi.TokenAccount & "&lang=" & NT.Lingua).GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("error_code"))
                errore.MessaggioErrore = CStr(objects("error_message"))
                Return False
            Else
                password_temporanea = CBool(objects("password_temporary"))
                mail_invito = CStr(objects("invitation_from"))
                Return True
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E054B"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' POSTs the serialized counter list to counters_set. This action reports failure differently:
    ''' "result" is "KO", with the code in "error" and the text in "message".
    ''' </summary>
    Public Function InviaContatori(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, Contatori As List(Of Object), ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ServicePointManager.Expect100Continue = False
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_sync/?action=counters_set&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&system=" & LCase(SiglaProgramma))
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim postDataBytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Contatori))
            request.ContentLength = postDataBytes.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(postDataBytes, 0, postDataBytes.Length)
            dataStream.Close()
            Dim wresp As HttpWebResponse = request.GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            ' With Option Strict Off this is a late-bound string comparison. Any "result" other
            ' than "KO" counts as success, and a missing key throws and ends as E054.
            If objects("result") = "KO" Then
                errore.CodiceErrore = objects("error").ToString
                errore.MessaggioErrore = objects("message").ToString
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E054"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Hands LinkLicenza to Process.Start. Any exception is swallowed, so the caller gets no sign
    ''' of failure.
    ''' </summary>
    Public Sub VaiACondizioni()
        Try
            Process.Start(LinkLicenza)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hands LinkResetPW to Process.Start, swallowing any exception in the same way as
    ''' VaiACondizioni.
    ''' </summary>
    Public Sub RecuperaPassword()
        Try
            Process.Start(LinkResetPW)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fetches product templates for the program, with the language defaulting to NT.Lingua and the
    ''' country taken from NT.Localita. The whole reply dictionary is returned on success.
    ''' </summary>
    Public Function RecuperaTemplate(ByRef errore As CPocketSell.CErrore, Optional Lingua As String = "") As Dictionary(Of String, Object)
        errore.Reset()
        Dim ritorno As New Dictionary(Of String, Object)
        Try
            If Lingua = "" Then Lingua = NT.Lingua
            Dim token As String = ""
            ' The token is added only when an account is current. "&all=1" is added for NT.SuperU
            ' even without a token, so with no account and SuperU set the suffix is just "&all=1".
            If NT.AccountAttuale <> "" Then
                token = "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount
            End If
            If NT.SuperU = True Then
                token &= "&all=1"
            End If
            Dim wresp As HttpWebResponse = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=products_template&system=" & LCase(SiglaProgramma) & "&lang=" & Lingua & "&country=" & NT.Localita & token).GetResponse()
            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("error_code"))
                errore.MessaggioErrore = CStr(objects("error_message"))
                Return Nothing
            Else
                Return objects
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E269"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks counter_increment to advance one counter on the server, then returns a dictionary:
    ''' "valore" is the value formatted with the counter mask by DB.FormattaMascheraContatore,
    ''' "numero" is the raw value, "maschera" is the mask and "data" is the counter's tid in local
    ''' time.
    ''' </summary>
    Public Function RecuperaValoreContatore(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, GGUIDContatore As String, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try
            Dim wc As New WebClient
            ' WebClient.DownloadData issues a GET and throws WebException on an HTTP error status,
            ' which lands in the Catch.
            Dim bytes As Byte() = wc.DownloadData(My.Settings.IndirizzoServer & "_sync/?action=counter_increment&token=" & Settaggi.TokenAccount & "&gguid=" & GGUIDContatore & "&db=" & Sistema.NomeSistema & "&dos=Windows&system=" & LCase(SiglaProgramma))
            Dim result As String = Text.Encoding.UTF8.GetString(bytes)
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            ' This action uses "code" and "message" keys, not the error_code and error_message
            ' read elsewhere.
            If CBool(objects("error")) = True Then
                errore.CodiceErrore = CStr(objects("code"))
                errore.MessaggioErrore = CStr(objects("message"))
                Return Nothing
            Else
                Dim counter As JObject = DirectCast(objects("counter"), JObject)
                ' The counter value is converted to Double, which stores integers exactly up to
                ' 2^53, so consecutive values stay distinct in both "valore" and "numero".
                Dim risultato As New Dictionary(Of String, Object) From {{"valore", DB.FormattaMascheraContatore(CDbl(counter("countervalue")), counter("countermask").ToString)}, {"numero", CDbl(counter("countervalue"))}, {"maschera", counter("countermask").ToString}}
                ' The server tid is turned into a DateTime by NT.NumToTid, shifted with
                ' TimeZone.CurrentTimeZone.ToLocalTime and turned back by NT.TidToNum. It is
                ' written into the JObject before being read out as "data".
                counter("tid") = NT.TidToNum(TimeZone.CurrentTimeZone.ToLocalTime(NT.NumToTid(CDbl(counter("tid")), False)))
                risultato.Add("data", CDbl(counter("tid")))
                Return risultato
            End If
        Catch ex As Exception
            ' Here both the code and the message carry the exception text.
            errore.CodiceErrore = ex.Message
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fetches all counters of a system from counters_get and returns the "counters" array, using
    ''' the same result/code/message error shape as InviaContatori.
    ''' </summary>
    Public Function RecuperaContatori(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As JArray
        errore.Reset()
        Try
            ServicePointManager.Expect100Continue = False
            Dim wresp As HttpWebResponse = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_sync/?action=counters_get&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&system=" & LCase(SiglaProgramma)).GetResponse()

            Dim sr As New StreamReader(wresp.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim result As String = sr.ReadToEnd()
            Dim objects As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(result)
            sr.Close()
            wresp.Close()
            sr.Dispose()
            wresp.Dispose()
            wresp = Nothing

            If objects("result") = "KO" Then
                errore.CodiceErrore = objects("code").ToString
                errore.MessaggioErrore = CStr(objects("message"))
                Return Nothing
            End If
            ' A reply without "counters" returns Nothing while errore stays as Reset left it, so
            ' callers must check errore to tell an empty answer from a failure.
            If objects.ContainsKey("counters") = False Then Return Nothing
            Return DirectCast(objects("counters"), JArray)
        Catch ex As Exception
            errore.CodiceErrore = "E055"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

End Class
