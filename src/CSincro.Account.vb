Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.Text
Imports Zenrerex.CPocketSell

Partial Friend Class CSincro

    Public Function CreaAccountPocketSell(ByVal Username As String, ByVal Password As String,
                                          ByVal Telefono As String,
                                          ByVal PermessiPrivacy As Dictionary(Of String, Object),
                                          ByRef errore As CErrore) As CSettaggi
        ' Reset comes first, so any code left in errore after the call was set by this call or by
        ' the methods it calls.
        errore.Reset()
        Try
            ' The system code is lower-cased and the language is sent in the query string; the
            ' account data itself travels in the JSON body built below.
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_signup&lang=" & NT.Lingua & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            request.ContentType = "xxx"
            request.Method = "POST"
            Dim JSon1 As New Dictionary(Of String, Object)
            JSon1.Add("email", Username)
            JSon1.Add("telephone", Telefono)
            ' The no_email_confirmation key is added only when ControllaMail is False; otherwise
            ' it is absent from the body rather than sent as False.
            If ControllaMail = False Then
                JSon1.Add("no_email_confirmation", True)
            End If
            ' The password goes through NT.ConvertiPassWordPHP and is flagged with
            ' password_is_hash; the plain Password is still what LoginServer receives further
            ' down.
            JSon1.Add("password", NT.ConvertiPassWordPHP(Password))
            JSon1.Add("password_is_hash", True)
            JSon1.Add("privacy_flags", PermessiPrivacy)
            JSon1.Add("system", LCase(SiglaProgramma))
            JSon1.Add("dos", "Windows")
            JSon1.Add("dmodel", My.Computer.Info.OSFullName)
            JSon1.Add("locale", Globalization.CultureInfo.CurrentCulture.Name)
            ' Newtonsoft serialises the nested PermessiPrivacy dictionary as a JSON object under
            ' privacy_flags, and a Nothing value becomes null.
            Dim json As String = JsonConvert.SerializeObject(JSon1)
            Dim data As Byte() = Encoding.UTF8.GetBytes(json)
            ' ContentLength is the UTF-8 byte count, so non-ASCII characters in the email or
            ' locale do not cut the body short.
            request.ContentLength = data.Length
            Dim stream As Stream = request.GetRequestStream
            stream.Write(data, 0, data.Length)
            stream.Close()
            ' An HTTP error status makes GetResponse throw a WebException, which the outer Catch
            ' reports as E060 with the exception text.
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream, Encoding.UTF8)
            Dim valori As Dictionary(Of String, Object)
            ' The Finally disposes the reader and response even when the body is not valid JSON;
            ' that exception then reaches the outer Catch as E060.
            Try
                valori = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            Finally
                streamReader.Dispose()
                response.Dispose()
            End Try
            response = Nothing
            stream.Dispose()
            stream = Nothing
            ' The reply must contain "error"; a missing key throws and ends as E060. The Object
            ' value is converted to Boolean at run time.
            Dim Errore_Account As Boolean = valori("error")
            ' This runs after every parsed reply, before the error check, so it happens whether
            ' the signup succeeded or not.
            If Not IsNothing(FM) Then
                FM("", "") = False
            End If
            If Errore_Account Then
                errore.CodiceErrore = valori("error_code")
                errore.MessaggioErrore = valori("error_message")
                Return Nothing
            End If
            ' The signup reply is not used for settings; they come from a second request, a login
            ' with the same plain username and password. If that login fails, errore holds
            ' LoginServer's code and the signup is not undone.
            Dim res As CSettaggi = LoginServer(Username, Password, errore)

            If IsNothing(res) Then
                Return Nothing
            End If
            ' Removing first makes the Add below replace any existing entry for the same username
            ' instead of meeting a duplicate key.
            If NT.AccountMCP.ContainsKey(Username) Then
                NT.AccountMCP.Remove(Username)
            End If
            NT.AccountMCP.Add(Username, res)
            NT.AccountDefault = Username
            ' The first system in Sistemi becomes the default DB. CreaSettaggiUtente has already
            ' dropped deleted entries, so an account whose systems are all deleted gets an empty
            ' DBDefault.
            If res.Sistemi.Count > 0 Then
                NT.DBDefault = res.Sistemi(0).Etichetta
            Else
                NT.DBDefault = ""
            End If
            ' Settings are written only at the end. A failed save returns Nothing, but AccountMCP,
            ' AccountDefault and DBDefault have already been changed in memory.
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then
                Return Nothing
            End If
            Return res
        Catch ex As Exception
            errore.CodiceErrore = "E060"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a POST to user_remove with the account token and database name in the query string and
    ''' the user GGUID in the body. It returns True unless the server answers result KO (code and
    ''' message copied) or something throws (E060A).
    ''' </summary>
    Public Function RimuoviAccountOspite(ByVal Settaggi As CSettaggi,
                                         ByVal Sistema As CSistema,
                                         ByVal GGUIDUtente As String,
                                         ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            ' This is a process-wide ServicePointManager setting, so it also affects every later
            ' request in the process.
            System.Net.ServicePointManager.Expect100Continue = False
            Dim NomeFunzione = My.Settings.IndirizzoServer & "_sync/?action=user_remove&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim JSON1 As New Dictionary(Of String, Object)

            JSON1.Add("gguid", GGUIDUtente)
            Dim json As String = JsonConvert.SerializeObject(JSON1)
            Dim data As Byte() = Encoding.UTF8.GetBytes(json)
            request.ContentLength = data.Length
            Dim stream As Stream = request.GetRequestStream
            stream.Write(data, 0, data.Length)
            stream.Close()
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream, Encoding.UTF8)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing
            stream.Dispose()
            stream = Nothing
            ' Only "KO" counts as a refusal; any other result value falls through to True. A reply
            ' without "result" throws and becomes E060A.
            If valori("result") = "KO" Then
                errore.CodiceErrore = valori("code")
                errore.MessaggioErrore = valori("message")
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E060A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Posts username, categories and optional param to user_add. It returns the server's reply
    ''' dictionary with "categories" added, or Nothing with errore set from the server's code or
    ''' E061A.
    ''' </summary>
    Public Function AggiungiAccountOspite(ByVal Settaggi As CSettaggi,
                                          ByVal Sistema As CSistema,
                                          ByVal NomeUtente As String,
                                          ByVal Categorie As Double,
                                          ByVal Param As Dictionary(Of String, Object),
                                          ByRef errore As CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try
            System.Net.ServicePointManager.Expect100Continue = False
            Dim NomeFunzione = My.Settings.IndirizzoServer & "_sync/?action=user_add&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&dos=Windows&dmodel=desktop&system=" & LCase(SiglaProgramma) & "&lang=" & NT.Lingua
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim JSON1 As New Dictionary(Of String, Object)
            JSON1.Add("username", NomeUtente)
            ' Categorie is a Double, so it is serialised as a JSON number.
            JSON1.Add("categories", Categorie)
            ' When Param is Nothing the key is left out of the body entirely rather than sent as
            ' null.
            If Not IsNothing(Param) Then
                JSON1.Add("param", Param)
            End If
            Dim json As String = JsonConvert.SerializeObject(JSON1)
            Dim data As Byte() = Encoding.UTF8.GetBytes(json)
            request.ContentLength = data.Length
            Dim stream As Stream = request.GetRequestStream
            stream.Write(data, 0, data.Length)
            stream.Close()
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream, Encoding.UTF8)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing
            stream.Dispose()
            stream = Nothing
            If valori("result") = "KO" Then
                errore.CodiceErrore = valori("code")
                errore.MessaggioErrore = valori("message")
                Return Nothing
            End If

            ' The value that was sent is copied into the reply so callers get it next to the
            ' server's fields. Dictionary.Add throws if the reply already has a "categories" key,
            ' and the Catch reports that as E061A.
            valori.Add("categories", JSON1("categories"))
            Return valori
        Catch ex As Exception
            errore.CodiceErrore = "E061A"
            errore.MessaggioErrore = ex.Message
        End Try
        ' Reached only after the Catch, because every path through the Try returns.
        Return Nothing
    End Function

    ''' <summary>
    ''' Does the same registration steps as the end of CreaAccountPocketSell without the signup
    ''' request: log in, replace the AccountMCP entry, set the default account and DB, then save.
    ''' Exceptions give E061.
    ''' </summary>
    Public Function AggiungiAccountPocketSell(ByVal Username As String, ByVal Password As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            Dim res As CSettaggi = LoginServer(Username, Password, errore)
            If IsNothing(res) Then
                Return False
            End If
            If NT.AccountMCP.ContainsKey(Username) Then
                NT.AccountMCP.Remove(Username)
            End If
            NT.AccountMCP.Add(Username, res)
            NT.AccountDefault = Username
            If res.Sistemi.Count > 0 Then
                NT.DBDefault = res.Sistemi(0).Etichetta
            Else
                NT.DBDefault = ""
            End If
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E061"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Token overload of LoginServer: a GET to user_login with the token instead of email and
    ''' password. Reply handling is the same as the credential overload; exceptions give E062.
    ''' </summary>
    Public Function LoginServer(ByVal Token As String, ByRef errore As CErrore) As CSettaggi
        errore.Reset()
        ' This instance is replaced by CreaSettaggiUtente on success, and every failure returns
        ' Nothing, so callers never receive it empty.
        Dim Settaggi As New CSettaggi
        Try
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_login&token=" & Token & "&system=" & LCase(SiglaProgramma)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing
            ' When "error" is true, the server's error_code and error_message are copied into
            ' errore unchanged.
            Dim Errore_Account As Boolean = valori("error")
            If Errore_Account Then
                errore.CodiceErrore = valori("error_code")
                errore.MessaggioErrore = valori("error_message")
                Return Nothing
            End If
            Settaggi = CreaSettaggiUtente(valori)
        Catch ex As Exception
            errore.CodiceErrore = "E062"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
        Return Settaggi
    End Function

    ''' <summary>
    ''' Merges SettaggiNuovi into SettaggiAttuali in place. Identity fields and token are
    ''' overwritten, the given password is stored, and each new system is added only if no current
    ''' system has the same NomeSistema. The merged object is then saved under its new account name.
    ''' </summary>
    Public Function ConvertiAccountinPocketSell(ByVal SettaggiAttuali As CSettaggi, ByVal SettaggiNuovi As CSettaggi, ByVal Password As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            SettaggiAttuali.IdAccount = SettaggiNuovi.IdAccount
            SettaggiAttuali.UtenteRegistrato = True
            SettaggiAttuali.MailAccount = SettaggiNuovi.MailAccount
            SettaggiAttuali.NomeAccount = SettaggiNuovi.NomeAccount
            SettaggiAttuali.UtenteInterno = SettaggiNuovi.UtenteInterno
            SettaggiAttuali.TokenAccount = SettaggiNuovi.TokenAccount
            SettaggiAttuali.MinutiAssistenza = SettaggiNuovi.MinutiAssistenza
            SettaggiAttuali.PasswordAccount = Password
            Dim trovato As Boolean = False
            ' Example: current systems A and B with new systems B and C leave A, B and C. B keeps
            ' the current object rather than the new one.
            For Each Sistema As CSistema In SettaggiNuovi.Sistemi
                trovato = False
                For Each SistemaAttuale As CSistema In SettaggiAttuali.Sistemi
                    If SistemaAttuale.NomeSistema = Sistema.NomeSistema Then
                        trovato = True
                        Exit For
                    End If
                Next
                If trovato = False Then
                    SettaggiAttuali.Sistemi.Add(Sistema)
                End If
            Next
            ' After this Remove the check on the next line is always False, so the Add always
            ' runs.
            If NT.AccountMCP.ContainsKey(SettaggiAttuali.NomeAccount) Then
                NT.AccountMCP.Remove(SettaggiAttuali.NomeAccount)
            End If
            If NT.AccountMCP.ContainsKey(SettaggiAttuali.NomeAccount) = False Then
                NT.AccountMCP.Add(SettaggiAttuali.NomeAccount, SettaggiAttuali)
            End If
            ' The key of the previous current account is removed after the merged entry is added.
            ' Both the current and the default account then name NomeAccount.
            NT.AccountMCP.Remove(NT.AccountAttuale)
            NT.AccountAttuale = SettaggiAttuali.NomeAccount
            NT.AccountDefault = SettaggiAttuali.NomeAccount

            NT.Sistema.Amministratore = True
            If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) = False Then
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E270B"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Logs in with username and password, then merges through the overload above, which stores
    ''' this password. A failed login leaves LoginServer's error in errore. Exceptions raised inside
    ''' the other overload are caught there as E270B, so E270 covers only this method's own steps.
    ''' </summary>
    Public Function ConvertiAccountinPocketSell(ByVal SettaggiAttuali As CSettaggi, ByVal Username As String, ByVal Password As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            Dim SettaggiNuovi As CSettaggi = LoginServer(Username, Password, errore)
            If IsNothing(SettaggiNuovi) Then
                Return False
            End If

            ' errore is reset again inside the called overload; at this point the login has
            ' succeeded and left no code to lose.
            Return ConvertiAccountinPocketSell(SettaggiAttuali, SettaggiNuovi, Password, errore)

        Catch ex As Exception
            errore.CodiceErrore = "E270"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a GET to user_login_state for the email with no token and returns the whole reply, or
    ''' Nothing with the server's code or E063. The request comes from WebRequest.Create, not
    ''' NT.CreaConnessioneHTTP.
    ''' </summary>
    Public Function UserLoginState(ByVal Username As String, ByRef errore As CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try
            ' EscapeDataString keeps reserved characters of the email from breaking the query; for
            ' example "name+tag@host" becomes "name%2Btag%40host".
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_login_state&email=" & System.Uri.EscapeDataString(Username) & "&system=" & LCase(SiglaProgramma) & "&lang=" & NT.Lingua
            Dim request = DirectCast(WebRequest.Create(NomeFunzione), HttpWebRequest)
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing

            Dim Errore_Account As Boolean = valori("error")
            If Errore_Account Then
                errore.CodiceErrore = valori("error_code")
                errore.MessaggioErrore = valori("error_message")
                Return Nothing
            End If
            Return valori
        Catch ex As Exception
            errore.CodiceErrore = "E063"
            errore.MessaggioErrore = ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks user_otp to send a code to the email and returns True when the reply's error flag is
    ''' false.
    ''' </summary>
    Public Function InviaCodiceOTP(ByVal Username As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_otp&email=" & System.Uri.EscapeDataString(Username) & "&system=" & LCase(SiglaProgramma) & "&lang=" & NT.Lingua
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing

            Dim Errore_Account As Boolean = valori("error")
            If Errore_Account Then
                errore.CodiceErrore = valori("error_code")
                ' The message comes from NT.TR applied to the error code, not from the server's
                ' error_message.
                errore.MessaggioErrore = NT.TR(valori("error_code"))
                Return False
            End If
        Catch ex As Exception
            ' ControllaCodiceOTP reports its exceptions with this same code, E063CO.
            errore.CodiceErrore = "E063CO"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Posts the code as JSON to user_otp_verify. On success the reply is turned into settings
    ''' exactly as a login reply is.
    ''' </summary>
    Public Function ControllaCodiceOTP(ByVal Username As String, ByVal Codice As String, ByRef errore As CErrore) As CSettaggi
        errore.Reset()
        Try
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_otp_verify&system=" & LCase(SiglaProgramma) & "&lang=" & NT.Lingua & "&email=" & System.Uri.EscapeDataString(Username)
            Dim request As HttpWebRequest = NT.CreaConnessioneHTTP(NomeFunzione)
            request.ContentType = "application/json"
            request.Method = "POST"
            Dim JSon1 As New Dictionary(Of String, Object)
            JSon1.Add("otp", Codice)
            Dim json As String = JsonConvert.SerializeObject(JSon1)
            Dim data As Byte() = Encoding.UTF8.GetBytes(json)
            request.ContentLength = data.Length
            Dim stream As Stream = request.GetRequestStream
            stream.Write(data, 0, data.Length)
            stream.Close()
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream, Encoding.UTF8)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())
            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing
            stream.Dispose()
            stream = Nothing
            ' The Object value is compared with True at run time; a reply without "error" throws
            ' and is reported as E063CO.
            If valori("error") = True Then
                errore.CodiceErrore = valori("error_code")
                errore.MessaggioErrore = NT.TR(valori("error_code"))
                Return Nothing
            End If
            Return CreaSettaggiUtente(valori)
        Catch ex As Exception
            errore.CodiceErrore = "E063CO"
            errore.MessaggioErrore = ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends the code, then shows FAttivazione modally with this CSincro and the username. The
    ''' result is whatever the form leaves in Account. If the form closes without one, Nothing is
    ''' returned and this method sets no code of its own.
    ''' </summary>
    Public Function LoginOTP(ByVal Username As String, ByRef errore As CErrore) As CSettaggi
        errore.Reset()
        Try
            ' The dialog opens only after the code has been sent; a failed send returns the error
            ' from InviaCodiceOTP.
            If Not InviaCodiceOTP(Username, errore) Then
                Return Nothing
            End If
            Dim FAtt As New FAttivazione
            FAtt.Sincro = Me
            FAtt.Username = Username
            FAtt.ShowDialog()
            If IsNothing(FAtt.Account) Then
                Return Nothing
            End If
            Return FAtt.Account
        Catch ex As Exception
            errore.CodiceErrore = "E063O"
            errore.MessaggioErrore = ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds CSettaggi from the "user" object and the "db" array of a login reply. The keys su,
    ''' password_temporary, white_label and custom_data are checked with TryGetValue before use; the
    ''' others are read directly.
    ''' </summary>
    Private Function CreaSettaggiUtente(ByVal valori As Dictionary(Of String, Object)) As CSettaggi
        Dim Settaggi As New CSettaggi
        Dim user As JObject = valori("user")
        If user.TryGetValue("su", Nothing) Then
            Settaggi.UtenteInterno = user("su")
        End If
        If user.TryGetValue("password_temporary", Nothing) Then
            Settaggi.PasswordTemporanea = user("password_temporary")
        End If
        If user.TryGetValue("white_label", Nothing) Then
            Settaggi.WhiteLabel = user("white_label")
        End If
        ' custom_data is parsed again from its JSON text. A null result becomes an empty
        ' dictionary, and a parse failure is swallowed, so CustomData keeps whatever CSettaggi
        ' starts with.
        If user.TryGetValue("custom_data", Nothing) Then
            Try
                Settaggi.CustomData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(user("custom_data").ToString)
                If IsNothing(Settaggi.CustomData) Then
                    Settaggi.CustomData = New Dictionary(Of String, Object)
                End If
            Catch ex As Exception

            End Try
        End If
        Settaggi.NomeAccount = user("email")
        Settaggi.PasswordAccount = user("password")
        Settaggi.MailAccount = user("email")
        Settaggi.IdAccount = user("id")
        Settaggi.TokenAccount = user("token")
        Settaggi.UtenteRegistrato = True
        ' Entries keep their order, so Sistemi(0), which callers use for DBDefault, is the first
        ' entry not marked deleted.
        Dim db As JArray = valori("db")
        Dim ok As Boolean = False
        For Each sis As JObject In db
            ' ok is reset for each entry, so one deleted entry does not hide those after it.
            ok = True
            If sis("deleted") Then
                ok = False
            End If
            If ok Then
                Dim Sistema As New CSistema
                Sistema.Cloud = True
                Sistema.TipoDB = CDati.TipoDataBase.Nessuno
                Sistema.NomeSistema = sis("name")
                Sistema.Etichetta = sis("label")
                Sistema.Seme = sis("seed")
                Sistema.StringaDataBase = ""
                ' The size is lower-cased, for example "M" becomes "m".
                Sistema.TaglioCloud = LCase(sis("size").ToString)
                Sistema.Amministratore = sis("admin")
                Sistema.MailPropietario = ""
                Sistema.IDPropietario = 0
                Sistema.IDUtente = Settaggi.IdAccount
                ' owner is optional; without it IDPropietario stays 0 and MailPropietario stays
                ' empty.
                If sis.TryGetValue("owner", Nothing) Then
                    Sistema.IDPropietario = sis("owner")("id")
                    Sistema.MailPropietario = sis("owner")("email").ToString
                End If
                Settaggi.Sistemi.Add(Sistema)
            End If
        Next
        Return Settaggi
    End Function
    ''' <summary>
    ''' Credential login: a GET to user_login with the escaped email and password in the query
    ''' string. Server errors are copied into errore; exceptions give E063, the same code
    ''' UserLoginState uses.
    ''' </summary>
    Public Function LoginServer(ByVal UserName As String, ByVal PassWord As String, ByRef errore As CErrore) As CSettaggi
        errore.Reset()
        Dim Settaggi As New CSettaggi
        Try
            Dim NomeFunzione As String = My.Settings.IndirizzoServer & "_master/?action=user_login&email=" & System.Uri.EscapeDataString(UserName) & "&password=" & System.Uri.EscapeDataString(PassWord) & "&system=" & LCase(SiglaProgramma)
            Dim request = DirectCast(WebRequest.Create(NomeFunzione), HttpWebRequest)
            Dim response = request.GetResponse()
            Dim streamReader = New StreamReader(response.GetResponseStream)
            Dim valori As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(streamReader.ReadToEnd())

            streamReader.Close()
            response.Close()
            streamReader.Dispose()
            response.Dispose()
            response = Nothing
            Dim Errore_Account As Boolean = valori("error")
            If Errore_Account Then
                errore.CodiceErrore = valori("error_code")
                errore.MessaggioErrore = valori("error_message")
                Return Nothing
            End If
            Settaggi = CreaSettaggiUtente(valori)

        Catch ex As Exception
            errore.CodiceErrore = "E063"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
        Return Settaggi
    End Function

    Public Function MarcaPacchettoMyNiosInstallato(ByVal Settaggi As CSettaggi, ByVal GGUIDPacchetto As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Return True
    End Function


End Class
