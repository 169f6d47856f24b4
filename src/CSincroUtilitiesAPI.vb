' Handles the cloud-account side of the program through the server's "_master" endpoint. It
' creates cloud databases, checks whether a database label is already taken, checks and confirms
' account sign-up, and reports creation events. Most calls build a URL from
' My.Settings.IndirizzoServer plus an action and query values, POST a UTF-8 JSON body, parse the
' reply into a Dictionary and branch on its "error" key, copying "error_code" and "error_message"
' into the ByRef CErrore. Creation calls build or fill a CSistema from the reply and then call
' InformaCreazionedbCloud, which sends a statistics event without waiting for it.
' TrasformaInCloudZero uses ControllaNomeDatabaseCloud to find a free label before it creates, and
' ControlloCodiceMail logs in with LoginServer and saves the account list once the code is
' accepted.
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net
Imports System.IO


Partial Friend Class CSincro

    ''' <summary>
    ''' Creates a brand-new cloud database from a seed and a label for the logged-in account.
    ''' Returns a CSistema built from the reply's "db" object, or Nothing with errore filled in. A
    ''' server-side failure keeps the server's own code. Any exception becomes E055AA with the
    ''' exception message, and that includes a key missing from the reply.
    ''' </summary>
    Public Function CreaNuovoCloudZero(ByVal Settaggi As CPocketSell.CSettaggi, seme As String, etichetta As String, ByRef errore As CPocketSell.CErrore) As CSistema
        ' Resetting first means errore holds nothing from an earlier call, so after a Nothing
        ' return it describes only this failure.
        errore.Reset()
        Try
            ' TrasformaInCloudZero uses the same action; what tells the two apart is the "upgrade"
            ' flag in the body.
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=db_create_cloud_zero&token=" & Settaggi.TokenAccount & "&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma) & "&dos=windows"
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"

            ' The body is shaped as {"seed":…, "options":{"dblabel":…, "upgrade":false,
            ' "currency":…, "locale":…}}, and locale is the current culture name, such as "it-IT".
            Dim data As New Dictionary(Of String, Object)
            data.Add("seed", seme)
            Dim options As New Dictionary(Of String, Object)
            options.Add("dblabel", etichetta)
            ' False here asks for a fresh database, while TrasformaInCloudZero sends True and
            ' leaves out currency and locale.
            options.Add("upgrade", False)
            options.Add("currency", NT.Valuta)
            options.Add("locale", System.Globalization.CultureInfo.CurrentCulture.Name)
            data.Add("options", options)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            ' ContentLength must be the UTF-8 byte count, not the character count: a label "Caffè"
            ' is 5 characters but 6 bytes, because "è" takes two.
            request.ContentLength = requestContent.Length
            ' The body has to be written and its stream closed before GetResponse, which is what
            ' actually sends the request.
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ' Newtonsoft gives nested objects back as JObject and primitives as Boolean, Long
                ' or String. The later ret("error") in an If therefore depends on late-bound
                ' conversion from Object.
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                ' Closing in Finally releases the connection even when parsing throws; the outer
                ' Catch then reports the parse exception.
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            ' If the reply has no "error" key, a KeyNotFoundException is thrown here and ends up
            ' as E055AA.
            If ret("error") Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return Nothing
            Else
                ' jresp is a JObject, so each jresp("…") below is a JToken, and ToString on a
                ' string token gives its raw text.
                Dim jresp As JObject = ret("db")
                Dim NuovoSistema As New CSistema
                NuovoSistema.Cloud = True
                NuovoSistema.NomeUtente = Settaggi.NomeAccount
                NuovoSistema.Seme = jresp("seed").ToString
                NuovoSistema.PassWordUtente = NT.ConvertiPassWordPHP(Settaggi.PasswordAccount)
                NuovoSistema.Amministratore = True
                NuovoSistema.UtenteDefault = NuovoSistema.NomeUtente
                NuovoSistema.IDUtente = Settaggi.IdAccount
                NuovoSistema.NomeSistema = jresp("name").ToString
                NuovoSistema.Etichetta = jresp("label").ToString
                ' The size is stored lower-case whatever case the server sends it in.
                NuovoSistema.TaglioCloud = LCase(jresp("size").ToString)
                NuovoSistema.TID = 0
                ' The JToken is converted to the property's type; a value that cannot be converted
                ' throws into the Catch.
                NuovoSistema.ScadenzaTid = jresp("scadenza_tid")

                ' "owner" is optional. TryGetValue only tests that it is present, and the out
                ' value is thrown away.
                If jresp.TryGetValue("owner", Nothing) Then
                    NuovoSistema.IDPropietario = jresp("owner")("id")
                    NuovoSistema.MailPropietario = jresp("owner")("email").ToString
                End If
                ' Creation cannot fail here, because InformaCreazionedbCloud swallows its own
                ' exceptions.
                InformaCreazionedbCloud(Settaggi, NuovoSistema)

                Return NuovoSistema
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E055AA"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the server answers with "error" set and "label_duplicate" true. Any
    ''' other reply, and any exception, returns False. errore is reset but never filled, so False
    ''' means "no clash reported" rather than "checked and free".
    ''' </summary>
    Public Function ControllaNomeDatabaseCloud(ByVal Settaggi As CPocketSell.CSettaggi, Seme As String, Etichetta As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Uri.EscapeDataString keeps spaces and "&" in the label from breaking the query;
            ' "Shop 2" is sent as "Shop%202".
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=db_check_label&label=" & Uri.EscapeDataString(Etichetta) & "&seed=" & Seme & "&token=" & Settaggi.TokenAccount & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            ' No method or body is set, so this goes out as a plain GET.
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As Dictionary(Of String, Object)
            Try
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseStream.ReadToEnd())
            Finally
                responseStream.Close()
                response.Close()
            End Try
            ' Because of AndAlso, "label_duplicate" is read only when "error" is true; if that key
            ' is missing the lookup throws, and the Catch turns it into False.
            If ret("error") AndAlso ret("label_duplicate") Then
                Return True
            End If
        Catch ex As Exception
            ' A failed check reads as "label free", so the naming loop in TrasformaInCloudZero
            ' stops instead of retrying.
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Upgrades an existing system to a cloud database. It picks a label the server does not report
    ''' as taken, posts with upgrade True, overwrites the ByRef Sistema's fields from the reply, and
    ''' then calls TrasformaSistemaInCloud. Sistema is already changed if a later step fails.
    ''' </summary>
    Public Function TrasformaInCloudZero(ByVal Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try

            ' The suffix is always added to the original label, never to the last attempt. "Shop"
            ' taken gives "Shop 1"; if that is taken too, "Shop 2", never "Shop 1 2". The loop has
            ' no upper bound and stops at the first False, including a failed check.
            Dim Provare As Boolean = True
            Dim Numero As Integer = 0
            Dim NuovaEtichetta As String = Sistema.Etichetta
            While Provare
                Provare = False
                ' ControllaNomeDatabaseCloud resets errore on each pass, which is harmless because
                ' it was reset just above and nothing has been written to it yet.
                If ControllaNomeDatabaseCloud(Settaggi, Sistema.Seme, NuovaEtichetta, errore) Then
                    Numero += 1
                    NuovaEtichetta = Sistema.Etichetta & " " & Numero.ToString
                    Provare = True
                End If
            End While

            ' The free label is stored before the POST so the body sends it; the server's final
            ' label replaces it again once the reply comes back.
            Sistema.Etichetta = NuovaEtichetta

            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=db_create_cloud_zero&token=" & Settaggi.TokenAccount & "&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma) & "&dos=windows"
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"

            Dim data As New Dictionary(Of String, Object)
            data.Add("seed", Sistema.Seme)
            Dim options As New Dictionary(Of String, Object)
            options.Add("dblabel", Sistema.Etichetta)
            ' Here upgrade is True and no currency or locale is sent, unlike in
            ' CreaNuovoCloudZero.
            options.Add("upgrade", True)
            data.Add("options", options)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()

            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            ' Returning False here leaves Sistema.Etichetta already changed to the probed label.
            If ret("error") Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return False
            Else
                Dim jresp As JObject = ret("db")
                Sistema.Cloud = True
                Sistema.NomeUtente = Settaggi.NomeAccount
                Sistema.PassWordUtente = NT.ConvertiPassWordPHP(Settaggi.PasswordAccount)
                ' Its owner administers it, as a new cloud database's (CreaNuovoCloudZero), from the first sync on.
                Sistema.Amministratore = True
                Sistema.UtenteDefault = Sistema.NomeUtente
                Sistema.IDUtente = Settaggi.IdAccount
                Sistema.NomeSistema = jresp("name").ToString
                Sistema.Etichetta = jresp("label").ToString
                Sistema.TaglioCloud = LCase(jresp("size").ToString)
                Sistema.TID = 0
                Sistema.ScadenzaTid = jresp("scadenza_tid")
                If jresp.TryGetValue("owner", Nothing) Then
                    Sistema.IDPropietario = jresp("owner")("id")
                    Sistema.MailPropietario = jresp("owner")("email").ToString
                End If
                ' The statistics event is sent before TrasformaSistemaInCloud, so it goes out even
                ' if that conversion then fails.
                InformaCreazionedbCloud(Settaggi, Sistema)
                ' On failure, errore holds whatever TrasformaSistemaInCloud put there.
                If Not TrasformaSistemaInCloud(Settaggi, Sistema, errore) Then
                    Return False
                End If
            End If
        Catch ex As Exception
            ' E055AB separates failures here from CreaNuovoCloudZero's E055AA.
            errore.CodiceErrore = "E055AB"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        ' True is reached only once the server reply and TrasformaSistemaInCloud have both
        ' succeeded.
        Return True
    End Function

    ''' <summary>
    ''' Creates a database from a label using the account token. An empty label is rejected locally
    ''' with E057 and no request is sent. In VB, a label of Nothing also compares equal to "", so it
    ''' is rejected the same way.
    ''' </summary>
    Public Function CreaDataBasePocketSell(ByVal Token As String, ByVal Etichetta As String, ByRef errore As CPocketSell.CErrore) As CSistema
        errore.Reset()
        If Etichetta = "" Then
            errore.CodiceErrore = "E057"
            errore.MessaggioErrore = NT.TR("NONAMEDATABASE")
            Return Nothing
        End If
        Try
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=db_create&token=" & Token & "&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim data As New Dictionary(Of String, Object)
            data.Add("label", Etichetta)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            If ret("error") Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return Nothing
            Else
                Dim NuovoSistema As New CSistema
                NuovoSistema.Cloud = True
                ' Unlike the cloud-zero methods, this path sets TipoDB to Nessuno and empties
                ' StringaDataBase.
                NuovoSistema.TipoDB = CDati.TipoDataBase.Nessuno
                ' ret("db") is an Object holding a JObject, so this indexing is late-bound, and
                ' the resulting JToken is converted to the property's type.
                NuovoSistema.NomeSistema = ret("db")("name")
                NuovoSistema.Etichetta = ret("db")("label")
                NuovoSistema.StringaDataBase = ""
                ' Admin rights come from the server here instead of being forced to True.
                NuovoSistema.Amministratore = ret("db")("admin")
                NuovoSistema.IDUtente = 0
                ' The seed depends on the language: "it" keeps "BASICIT", while "en" gives
                ' "BASICITEN".
                NuovoSistema.Seme = "BASICIT"
                If NT.Lingua <> "it" Then
                    NuovoSistema.Seme = "BASICIT" & UCase(NT.Lingua)
                End If
                ' "owner" is looked for at the top level of the reply, not inside "db" as in the
                ' cloud-zero methods.
                If ret.ContainsKey("owner") Then
                    NuovoSistema.IDPropietario = ret("owner")("id")
                    NuovoSistema.MailPropietario = ret("owner")("email").ToString
                End If
                ' Passing Nothing for the settings makes the event's user_mail empty.
                InformaCreazionedbCloud(Nothing, NuovoSistema)
                Return NuovoSistema
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E058"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a db_created statistics event as a GET and never waits for it or reports on it.
    ''' Settaggi may be Nothing, which leaves user_mail empty. The db parameter is added only for
    ''' cloud systems. A Nothing Sistema throws inside the Try and is ignored.
    ''' </summary>
    Public Sub InformaCreazionedbCloud(ByVal Settaggi As CPocketSell.CSettaggi, ByVal Sistema As CSistema)
        Try
            Dim account As String = ""
            If Not IsNothing(Settaggi) Then
                account = Settaggi.NomeAccount
            End If
            Dim db As String = ""
            If Sistema.Cloud = True Then
                db = "&db=" & Sistema.NomeSistema
            End If
            ' The locale is the language plus "_" plus the upper-cased locality, so "it" and "it"
            ' give "it_IT".
            Dim statURL As String = My.Settings.IndirizzoServer & "_master/?action=stat&system=" & LCase(SiglaProgramma) & "&ida=" & NT.IDAnonimo & "&user_mail=" & account & "&event=db_created&lang=" & NT.Lingua & "&seed=" & Sistema.Seme & "&locale=" & NT.Lingua & "_" & UCase(NT.Localita) & "&dos=Windows" & db
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(statURL)
            ' GetResponseAsync starts the request without blocking the creation that called this
            ' method.
            Dim taskResponse As Task(Of WebResponse) = request.GetResponseAsync()
            ' The answer is closed when it comes, so the host's connections (NT.CreaConnessioneHTTP allows 5) are not used up.
            taskResponse.ContinueWith(Sub(Esito) If Esito.Status = TaskStatus.RanToCompletion Then Esito.Result.Close())
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like the token overload, but authenticates with email and password in the query. This
    ''' overload has no empty-label check, sets no Seme, and uses E059 for exceptions.
    ''' </summary>
    Public Function CreaDataBasePocketSell(ByVal Username As String, ByVal Password As String, ByVal Etichetta As String, ByRef errore As CPocketSell.CErrore) As CSistema
        errore.Reset()
        Try
            ' Both credentials are escaped, so a password such as "a&b" arrives as "a%26b" rather
            ' than being cut short at the "&".
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=db_create&email=" & Uri.EscapeDataString(Username) & "&password=" & Uri.EscapeDataString(Password) & "&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim data As New Dictionary(Of String, Object)
            data.Add("label", Etichetta)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            If ret("error") Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return Nothing
            Else
                Dim NuovoSistema As New CSistema
                NuovoSistema.Cloud = True
                NuovoSistema.TipoDB = CDati.TipoDataBase.Nessuno
                NuovoSistema.NomeSistema = ret("db")("name")
                NuovoSistema.Etichetta = ret("db")("label")
                NuovoSistema.StringaDataBase = ""
                NuovoSistema.Amministratore = ret("db")("admin")
                NuovoSistema.IDUtente = 0
                ' As in the token overload, "owner" is read from the top level of the reply.
                If ret.ContainsKey("owner") Then
                    NuovoSistema.IDPropietario = ret("owner")("id")
                    NuovoSistema.MailPropietario = ret("owner")("email").ToString
                End If
                InformaCreazionedbCloud(Nothing, NuovoSistema)
                Return NuovoSistema
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E059"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the server reports the "user_duplicate" error. A reply without an
    ''' error returns False with errore empty, and any other error returns False with errore filled.
    ''' Callers must check errore to tell "address free" from "check failed".
    ''' </summary>
    Public Function ControllaEsistenzaAccount(ByVal Username As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=user_signup_precheck&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim data As New Dictionary(Of String, Object)
            data.Add("email", Username)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            If ret("error") Then
                ' ret("error_code") is an Object, so this comparison to a String is late-bound.
                If ret("error_code") = "user_duplicate" Then
                    Return True
                Else
                    errore.CodiceErrore = ret("error_code")
                    errore.MessaggioErrore = ret("error_message")
                    Return False
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E060A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        ' Reached when the server reports no error, meaning no existing account was found.
        Return False
    End Function

    ''' <summary>
    ''' Confirms a sign-up code and only then logs in with LoginServer. It stores the resulting
    ''' settings in NT.AccountMCP under the email and makes that account the default. The default
    ''' database becomes the first system's label, and everything is saved through
    ''' NT.SalvaSettaggiMCP.
    ''' </summary>
    Public Function ControlloCodiceMail(ByVal Username As String, ByVal Password As String, ByVal Codice As String, ByRef errore As CPocketSell.CErrore) As CPocketSell.CSettaggi
        errore.Reset()
        Try
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=user_signup_confirm&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim data As New Dictionary(Of String, Object)
            data.Add("email", Username)
            data.Add("code", Codice)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            ' The flag is read before anything else so that a reply missing "error" throws at
            ' once, into E060B.
            Dim Errore_Login As Boolean = ret("error")
            If Not IsNothing(FM) Then
                FM.AggiornaValore("", False)
            End If
            If Errore_Login Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return Nothing
            End If
            ' LoginServer fills errore on failure, and that Nothing is passed straight back to the
            ' caller.
            Dim Settaggi As CPocketSell.CSettaggi = LoginServer(Username, Password, errore)
            If IsNothing(Settaggi) Then
                Return Nothing
            End If
            ' Removing any existing entry first means a repeated confirmation of the same address
            ' replaces its settings instead of adding them twice.
            If NT.AccountMCP.ContainsKey(Username) Then
                NT.AccountMCP.Remove(Username)
            End If
            NT.AccountMCP.Add(Username, Settaggi)
            NT.AccountDefault = Username
            ' With no systems on the account, the default database label is set to empty.
            If Settaggi.Sistemi.Count > 0 Then
                NT.DBDefault = Settaggi.Sistemi(0).Etichetta
            Else
                NT.DBDefault = ""
            End If


            ' The account and defaults are already changed in memory at this point, so a failed
            ' save returns Nothing while NT still holds the new account.
            If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then
                Return Nothing
            End If
            Return Settaggi
        Catch ex As Exception
            errore.CodiceErrore = "E060B"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the server to send the sign-up confirmation code again. Returns True when the reply
    ''' carries no error; otherwise it returns False with the server's error, or E060C for an
    ''' exception.
    ''' </summary>
    Public Function RinviaCodiceMail(ByVal Username As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim url As String = My.Settings.IndirizzoServer & "_master/?action=user_signup_resend_confirmation&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(url)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim data As New Dictionary(Of String, Object)
            data.Add("email", Username)
            Dim json As String = JsonConvert.SerializeObject(data)
            Dim requestContent() As Byte = System.Text.Encoding.UTF8.GetBytes(json)
            request.ContentLength = requestContent.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(requestContent, 0, requestContent.Length)
            dataStream.Close()
            Dim response As HttpWebResponse = request.GetResponse()
            Dim responseStream As StreamReader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Dim ret As New Dictionary(Of String, Object)
            Try
                Dim strResponse As String = responseStream.ReadToEnd()
                ret = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strResponse)
            Finally
                responseStream.Close()
                response.Close()
            End Try
            responseStream.Dispose()
            response.Dispose()
            response = Nothing
            dataStream.Dispose()
            dataStream = Nothing
            Dim Errore_Login As Boolean = ret("error")
            If Not IsNothing(FM) Then
                FM.AggiornaValore("", False)
            End If
            If Errore_Login Then
                errore.CodiceErrore = ret("error_code")
                errore.MessaggioErrore = ret("error_message")
                Return False
            End If
            Return True
        Catch ex As Exception
            errore.CodiceErrore = "E060C"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function

End Class
