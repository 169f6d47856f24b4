' Manages "MyNios" packages and the account password by talking to a remote server over HTTP, and
' keeps the local so_my table in step with uploads. Each server method builds a URL from
' My.Settings.IndirizzoServer with an action, the account token and the lowercased program code.
' It opens the request through NT.CreaConnessioneHTTP, parses the JSON reply into a dictionary and
' checks its "error" key. Failures go back through the ByRef errore object, which each public
' method resets first, together with a False or Nothing return. EstraiAlbero works only on the
' local database, walking so_trees recursively to collect a node and its descendants.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro

    ''' <summary>
    ''' Sends the new password, telephone, privacy flags and a device description as a JSON POST
    ''' body. Returns True when the reply's error is false. A server-side failure sets E272 with the
    ''' server's message, and any exception, including a missing key in the reply, sets PERR.
    ''' </summary>
    Public Function CambiaPassword(Settaggi As CPocketSell.CSettaggi, ByVal NuovaPassword As String, ByVal Telefono As String, ByVal PermessiPrivacy As Dictionary(Of String, Object), ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try
            Dim Url As String
            Url = My.Settings.IndirizzoServer & "_master/?action=user_password_set&token=" + Settaggi.TokenAccount + "&system=" + LCase(SiglaProgramma)
            Dim reqy As HttpWebRequest = NT.CreaConnessioneHTTP(Url)
            reqy.ContentType = "application/json"
            reqy.Method = "POST"
            Dim parameters = New Dictionary(Of String, Object)()
            parameters.Add("password", NuovaPassword)
            parameters.Add("telephone", Telefono)
            ' The privacy flags dictionary is serialized as a nested JSON object inside the body.
            parameters.Add("privacy_flags", PermessiPrivacy)
            parameters.Add("system", LCase(SiglaProgramma))

            ' Device fields are a fixed OS label, the full OS name and the current culture name,
            ' for example "it-IT".
            parameters.Add("dos", "Windows")
            parameters.Add("dmodel", My.Computer.Info.OSFullName)
            parameters.Add("locale", System.Globalization.CultureInfo.CurrentCulture.Name)
            Dim fByte As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(parameters))
            ' ContentLength is the UTF-8 byte count, not the character count, so a password with
            ' accented letters is still sent with the right length.
            reqy.ContentLength = fByte.Length
            ' The whole body is written and the stream closed before GetResponse, which is when
            ' the request is actually completed.
            Dim serviceStream As Stream = reqy.GetRequestStream()
            serviceStream.Write(fByte, 0, fByte.Length)
            serviceStream.Close()
            Dim fResponse As HttpWebResponse = CType(reqy.GetResponse(), HttpWebResponse)
            Dim tResponseReader As StreamReader = New StreamReader(fResponse.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim getArguments As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(tResponseReader.ReadToEnd())
            tResponseReader.Close()
            fResponse.Close()
            tResponseReader.Dispose()
            fResponse.Dispose()
            fResponse = Nothing
            serviceStream.Dispose()
            serviceStream = Nothing
            ' The value is an Object from the JSON reply, so the comparison with False relies on
            ' late-bound conversion; a reply without "error" throws and ends in the PERR branch.
            If getArguments("error") = False Then
                Return True
            Else
                errore.CodiceErrore = "E272"
                errore.MessaggioErrore = CType(getArguments("error_message"), String)
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "PERR"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tells the server that the package with this gguid has been used. No body is sent; the action
    ''' and id travel in the query string. The result convention matches CambiaPassword, except that
    ''' exceptions are reported as E273.
    ''' </summary>
    Public Function MarcaPacchettoMyNiosUsato(Settaggi As CPocketSell.CSettaggi, ByVal GGUIDPacchetto As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try
            Dim Url As String = My.Settings.IndirizzoServer & "_master/?action=mynios_package_use&token=" + Settaggi.TokenAccount + "&gguid=" + GGUIDPacchetto + "&system=" + LCase(SiglaProgramma)
            Dim Result As Dictionary(Of String, Object) = Nothing
            Dim req As HttpWebRequest = NT.CreaConnessioneHTTP(Url)

            Dim response As HttpWebResponse = CType(req.GetResponse, HttpWebResponse)
            Dim reader As New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(reader.ReadToEnd)
            reader.Close()
            response.Close()
            reader.Dispose()
            response.Dispose()
            response = Nothing

            If Result("error") = False Then
                Return True
            Else
                errore.CodiceErrore = "E272"
                errore.MessaggioErrore = CType(Result("error_message"), String)

                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E273"
            errore.MessaggioErrore = ex.Message

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the full reply dictionary for the account's package list, or Nothing on any failure
    ''' with errore filled in.
    ''' </summary>
    Public Function RecuperMyNios(Settaggi As CPocketSell.CSettaggi, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        Dim Result As Dictionary(Of String, Object) = Nothing

        errore.Reset()

        Try
            Dim Url As String = My.Settings.IndirizzoServer & "_master/?action=mynios_package_list&token=" + Settaggi.TokenAccount + "&system=" + LCase(SiglaProgramma) + "&user_mail=" + Settaggi.NomeAccount
            Dim req As HttpWebRequest = NT.CreaConnessioneHTTP(Url)

            Dim response As HttpWebResponse = CType(req.GetResponse, HttpWebResponse)
            Dim reader As New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
            Result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(reader.ReadToEnd)
            reader.Close()
            response.Close()
            reader.Dispose()
            response.Dispose()
            response = Nothing

            ' On a server error, the server's own error_code and error_message are copied into
            ' errore, not a local code.
            If CBool(Result("error")) Then
                errore.CodiceErrore = CStr(Result("error_code"))
                errore.MessaggioErrore = CStr(Result("error_message"))

                ' A not_logged reply triggers AggiornaPasswordAccount to obtain a new login, and
                ' the whole request is then repeated. If the login refresh fails, its errore is
                ' kept and Nothing is returned.
                If errore.CodiceErrore = "not_logged" Then
                    FM("", "") = False

                    If Not AggiornaPasswordAccount(Settaggi, NT.Sistema, errore) Then
                        Return Nothing
                    End If

                    ' The repeated call resets errore again, so a successful retry leaves no trace
                    ' of the not_logged reply.
                    Return RecuperMyNios(Settaggi, errore)
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E064"
            errore.MessaggioErrore = ex.Message

            Return Nothing
        End Try

        ' Reached only when the reply's error is false.
        Return Result
    End Function
    ''' <summary>
    ''' Asks the user for a package name, uploads Dati as JSON and then replaces the local so_my row
    ''' with the package record the server sends back. An empty name counts as a cancel and returns
    ''' True. Declining to overwrite an existing name returns False.
    ''' </summary>
    Public Function InviaPacchettoMyNios(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByVal NomePacchettoDefault As String, ByVal Dati As Dictionary(Of String, Object), ByVal TipoPacchetto As Integer, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim Result As Dictionary(Of String, Object) = Nothing

        errore.Reset()

        Try
            Dim Nomepk As String
            ' The prompt text comes from the TR key, with "*s*" replaced by the program code.
            Nomepk = NT.CINPUT(Replace(NT.TR("INSERTNAMEPKMYNIOS"), "*s*", SiglaProgramma), NomePacchettoDefault, False)
            If Nomepk = "" Then Return True

            ' The database connection is created on first use, with the **VOLUME** placeholder in
            ' the connection string replaced by NT.VolumeProgramma.
            If IsNothing(Sistema.CN) Then
                Sistema.CN = New OleDb.OleDbConnection
                Sistema.CN.ConnectionString = Replace(Sistema.StringaDataBase, "**VOLUME**", NT.VolumeProgramma)
                Sistema.CN.Open()
            End If

            If Sistema.CN.State = ConnectionState.Closed Then Sistema.CN.Open()

            ' The typed name goes through NT.CONVAP before being quoted, as every text value in
            ' this file does.
            Dim Dt As DataTable = Sistema.Tabella("SELECT * FROM so_my WHERE name='" + NT.CONVAP(Nomepk) + "'")
            ' A new name gets a fresh GUID. An existing name reuses its stored gguid, so the
            ' server receives the same id again for that package.
            Dim GGUID As String = Guid.NewGuid.ToString

            If Dt.Rows.Count > 0 Then
                If NT.CBOX(NT.TR("PKMYNIOSEXIST"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then Return False

                GGUID = CType(Dt.Rows(0)("gguid"), String)
            End If

            ' Disabling Expect100Continue makes the POST body go out without waiting for a 100
            ' Continue reply. This ServicePointManager setting is process-wide and also affects
            ' later requests.
            System.Net.ServicePointManager.Expect100Continue = False
            Dim Url As String = ""

            If DebugMode = False Then
                Url = My.Settings.IndirizzoServer & "_master/?action=mynios_package_upload&token=" + Settaggi.TokenAccount + "&system=" + LCase(SiglaProgramma) + "&user_mail=" + Settaggi.NomeAccount + "&gguid=" + GGUID + "&name=" + Nomepk + "&seed=" + Sistema.Seme + "&released=1&type=" + TipoPacchetto.ToString
            Else
                Url = My.Settings.IndirizzoServer & "_master/?action=mynios_package_upload&token=" + Settaggi.TokenAccount + "&system=" + LCase(SiglaProgramma) + "&user_mail=" + Settaggi.NomeAccount + "&gguid=" + GGUID + "&name=" + Nomepk + "&seed=" + Sistema.Seme + "&released=1&type=" + TipoPacchetto.ToString
            End If

            Dim reqz As HttpWebRequest = NT.CreaConnessioneHTTP(Url)
            reqz.ContentType = "application/json"
            reqz.Method = "POST"
            Dim fByte As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(Dati))
            reqz.ContentLength = fByte.Length
            Dim serviceStream As Stream = reqz.GetRequestStream()
            serviceStream.Write(fByte, 0, fByte.Length)
            serviceStream.Close()
            Dim fResponse As HttpWebResponse = CType(reqz.GetResponse(), HttpWebResponse)
            Dim tResponseReader As StreamReader = New StreamReader(fResponse.GetResponseStream(), System.Text.Encoding.UTF8)
            Result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(tResponseReader.ReadToEnd())
            tResponseReader.Close()
            fResponse.Close()
            tResponseReader.Dispose()
            fResponse.Dispose()
            fResponse = Nothing
            serviceStream.Dispose()
            serviceStream = Nothing

            If CBool(Result("error")) Then
                errore.CodiceErrore = CStr(Result("error_code"))
                errore.MessaggioErrore = CStr(Result("error_message"))

                Return False
            End If

            ' Nested JSON objects stay as JObject after deserializing to Dictionary(Of String,
            ' Object), hence the cast. A reply without "package" throws and is reported as E065.
            Dim PKMYNIOS As JObject = CType(Result("package"), JObject)

            ' The installed and updated flags are added locally before storing. JObject.Add throws
            ' if the server already sent a property with either name.
            PKMYNIOS.Add("installed", CBool(False))
            PKMYNIOS.Add("updated", CBool(True))

            ' Deleting by the server's gguid first makes the insert below act as a replace. If the
            ' delete fails, errore comes from EseguiSQL and False is returned.
            If Not Sistema.EseguiSQL("DELETE FROM so_my WHERE gguid='" + NT.CONVAP(PKMYNIOS("gguid").ToString) + "'", errore, "146", False) Then
                Return False
            End If

            Dim IND As Integer = CInt(DB.RecuperaIND("so_my", Sistema))

            ' Columns are appended with a trailing comma each, and the VALUES list below must
            ' follow the same 26-column order exactly.
            Dim SQL As String = "INSERT INTO so_my ("

            SQL += "gguid,"
            SQL += "tid,"
            SQL += "eli,"
            SQL += "arc,"
            SQL += "ut,"
            SQL += "uta,"
            SQL += "exp,"
            SQL += "gguidp,"
            SQL += "ind,"
            SQL += "[url],"
            SQL += "[name],"

            SQL += "[seed],"
            SQL += "[released],"
            SQL += "[system],"
            SQL += "[product_code],"
            SQL += "[installed],"
            SQL += "[updated],"
            SQL += "[type],"
            SQL += "[used],"

            SQL += "tap,"
            SQL += "dsp,"
            SQL += "dsc,"
            SQL += "dsq1,"
            SQL += "dsq2,"
            SQL += "utc,"
            SQL += "tidc,"

            ' Mid drops the final comma, so "...utc,tidc," becomes "...utc,tidc)".
            SQL = Mid(SQL, 1, Len(SQL) - 1) + ")"

            SQL += " VALUES('" + NT.CONVAP(PKMYNIOS("gguid").ToString) + "',"

            ' tid is formatted with the invariant culture so the decimal separator is always a
            ' dot. For example, 1234,5 under it-IT is written as 1234.5.
            SQL += CDec(PKMYNIOS("tid")).ToString(System.Globalization.CultureInfo.InvariantCulture) + ","
            SQL += "0,"
            SQL += "0,"
            SQL += "'" + NT.CONVAP(Sistema.NomeUtente) + "',"
            SQL += "'" + CStr(Sistema.IDUtente) + "',"
            ' exp and gguidp are stored empty, and the IND value goes into ind.
            SQL += "'',"
            SQL += "'',"
            SQL += IND.ToString + ","

            IND += 1

            SQL += "'" + NT.CONVAP(PKMYNIOS("url").ToString) + "',"
            SQL += "'" + NT.CONVAP(PKMYNIOS("name").ToString) + "',"

            SQL += "'" + NT.CONVAP(PKMYNIOS("seed").ToString) + "',"
            ' Booleans from the package are passed through NT.CONVBO and written unquoted.
            SQL += CStr(NT.CONVBO(CBool(PKMYNIOS("released")))) + ","
            SQL += "'" + NT.CONVAP(PKMYNIOS("system").ToString) + "',"
            SQL += "'" + NT.CONVAP(PKMYNIOS("product_code").ToString) + "',"
            SQL += CStr(NT.CONVBO(CBool(PKMYNIOS("installed")))) + ","
            SQL += CStr(NT.CONVBO(CBool(PKMYNIOS("updated")))) + ","
            SQL += CStr(CType(PKMYNIOS("type"), Integer)) + ","
            SQL += CStr(NT.CONVBO(CBool(PKMYNIOS("used")))) + ","

            ' tap, dsp and dsc are stored empty, dsq1 and dsq2 as 0, followed by the current user
            ' name in utc and NT.NTID in tidc.
            SQL += "'',"
            SQL += "'',"
            SQL += "'',"
            SQL += "0,"
            SQL += "0,"

            SQL += "'" + NT.CONVAP(Sistema.NomeUtente) + "',"
            SQL += CStr(NT.NTID) + ","
            SQL = Mid(SQL, 1, Len(SQL) - 1) + ")"

            ' An insert failure is shown to the user but does not change the return value, since
            ' the upload has already succeeded on the server.
            If Not Sistema.EseguiSQL(SQL, errore, "148", False) Then
                FM.VisualizzaErrore(errore.MessaggioErrore)
            End If
        Catch ex As Exception
            ' Any exception, including a failed cast or a missing key in the reply, ends here as
            ' E065.
            errore.CodiceErrore = "E065"
            errore.MessaggioErrore = ex.Message

            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Collects a so_trees node and all its descendants into Lista in depth-first pre-order: the
    ''' node's own rows first, then each child subtree in turn. Children are rows whose gguidp
    ''' equals the current gguid. The recursion ends only if those links never form a cycle. Errors
    ''' from the row extraction go to the class-level Errore, not to a parameter.
    ''' </summary>
    Private Sub EstraiAlbero(Sistema As CSistema, GGUID As String, ByRef Lista As List(Of Object))
        ' Rows matching the gguid are fetched as objects through Estrai_RigheXSynBOX and appended
        ' as they are.
        Dim Alberi As List(Of Object) = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_trees WHERE gguid='" + NT.CONVAP(GGUID) + "'", "so_trees", Errore, Nothing, Nothing)

        For Each rig As Object In Alberi
            Lista.Add(rig)
        Next

        ' Only the gguid column is read for children, since each child is fetched in full by the
        ' recursive call.
        Dim Figli As DataTable = Sistema.Tabella("SELECT gguid FROM so_trees WHERE gguidp='" + NT.CONVAP(GGUID) + "'")

        For Each rig As DataRow In Figli.Rows
            EstraiAlbero(Sistema, CType(rig("gguid"), String), Lista)
        Next
    End Sub

End Class
