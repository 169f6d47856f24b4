Imports System.IO
Imports DevExpress.XtraBars.Navigation
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Class CSincro
    ''' <summary>
    ''' DES and its two transforms are created together by CreateDES and then shared by Cripta and
    ''' DECripta; while DES is Nothing both functions return values unchanged.
    ''' </summary>
    Dim DES As Security.Cryptography.TripleDESCryptoServiceProvider
    Dim DESEncrypt As Security.Cryptography.ICryptoTransform
    Dim DESDecrypt As Security.Cryptography.ICryptoTransform

    Private TabelleRicalcolo As Dictionary(Of String, DatTabellaRicalcolo)
    Private SottoTabelleRicalcolo As Dictionary(Of String, String)
    Private CampiSottoRicalcolo As List(Of String)
    Private RicalcoliInversi As Dictionary(Of String, DatRicalcoloInverso)

    Private DocumentiDaRicalcolare As Dictionary(Of String, String)

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of valore with the shared encryptor and returns them as Base64, so
    ''' the result is plain ASCII text that fits a string column.
    ''' </summary>
    Private Function Cripta(ByVal valore As String) As String
        If IsNothing(DES) Then Return valore
        Try
            Dim ByteDaTrattare() = System.Text.Encoding.UTF8.GetBytes(valore)
            Return Convert.ToBase64String(DESEncrypt.TransformFinalBlock(ByteDaTrattare, 0, ByteDaTrattare.Length))
        Catch ex As Exception
            ' Any failure in encoding or transforming returns the input unchanged, so the return
            ' value does not show whether encryption happened.
            Return valore
        End Try
    End Function
    ''' <summary>
    ''' Inverse of Cripta: the Base64 text is decoded, decrypted and read back as UTF-8.
    ''' </summary>
    Private Function DECripta(ByVal valore As String) As String
        If IsNothing(DES) Then Return valore
        Try
            Dim ByteDaTrattare() = Convert.FromBase64String(valore)
            Return System.Text.Encoding.UTF8.GetString(DESDecrypt.TransformFinalBlock(ByteDaTrattare, 0, ByteDaTrattare.Length))
        Catch ex As Exception
            ' Input that makes FromBase64String or TransformFinalBlock throw is returned as it
            ' was, so values stored as plain text still read back.
            Return valore
        End Try
    End Function
    ''' <summary>
    ''' Sets up encryption only when the system has a non-empty key and DES does not exist yet;
    ''' later calls keep the existing transforms even if a different system is passed.
    ''' </summary>
    Private Sub CreateDES(ByVal Sistema As CSistema)
        If Sistema.ChiaveCifratura <> "" Then
            If IsNothing(DES) Then
                DES = New Security.Cryptography.TripleDESCryptoServiceProvider
                ' The key is the raw UTF-8 bytes of the configured text, so it must encode to a
                ' length TripleDES accepts (16 or 24 bytes); otherwise the assignment throws and,
                ' with no Try here, the exception reaches the caller.
                DES.Key = System.Text.Encoding.UTF8.GetBytes(Sistema.ChiaveCifratura)
                ' ECB uses no IV, so equal plaintexts always give equal ciphertexts and each value
                ' decrypts without any extra stored data.
                DES.Mode = Security.Cryptography.CipherMode.ECB
                DESEncrypt = DES.CreateEncryptor()
                DESDecrypt = DES.CreateDecryptor()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the currency settings of currency-type fields (fieldtype 5) to follow the machine's
    ''' current culture and region, touching only rows whose lowercase "table|field" pair is in
    ''' NuoviCampiValuta.
    ''' </summary>
    Public Function CambiaCampiValuta(ByVal Sistema As CSistema, ByVal errore As CPocketSell.CErrore) As Boolean
        Dim DatiGuid As DataTable
        Dim DatoCampo As Dictionary(Of String, Object)
        Dim StringaAggiornamento As String
        Dim ConfigurazioneOriginale As String
        errore.Reset()
        Try

            DatiGuid = Sistema.Tabella("SELECT gguid,tablename,fieldname,param FROM so_fields WHERE fieldtype=5")

            For Each ROW As DataRow In DatiGuid.Rows
                If NuoviCampiValuta.Contains(LCase(ROW("tablename") & "|" & ROW("fieldname"))) Then
                    ' param holds a JSON object; a row whose param deserializes to Nothing is
                    ' skipped without error.
                    DatoCampo = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(ROW("param"))
                    If Not IsNothing(DatoCampo) Then
                        If DatoCampo.ContainsKey("CU1") Then
                            ' CU1 gets the culture name, for example "it-IT", and CU2 below gets
                            ' the region's ISO currency code, for example "EUR"; existing keys are
                            ' overwritten, missing ones added, and other keys kept.
                            DatoCampo.Item("CU1") = System.Globalization.CultureInfo.CurrentCulture.Name
                        Else
                            DatoCampo.Add("CU1", System.Globalization.CultureInfo.CurrentCulture.Name)
                        End If
                        If DatoCampo.ContainsKey("CU2") Then
                            DatoCampo.Item("CU2") = System.Globalization.RegionInfo.CurrentRegion.ISOCurrencySymbol
                        Else
                            DatoCampo.Add("CU2", System.Globalization.RegionInfo.CurrentRegion.ISOCurrencySymbol)
                        End If
                        ConfigurazioneOriginale = JsonConvert.SerializeObject(DatoCampo)
                        ' tid and ut are rewritten together with param; the user name and the JSON
                        ' go through NT.CONVAP before being placed between quotes.
                        StringaAggiornamento = "UPDATE so_fields SET tid=" & NT.NTID & ","
                        StringaAggiornamento = StringaAggiornamento & "ut='" & NT.CONVAP(Sistema.NomeUtente) & "',"
                        StringaAggiornamento = StringaAggiornamento & "param='" & NT.CONVAP(ConfigurazioneOriginale) & "' WHERE gguid='" & ROW("gguid") & "'"
                        ' The first failed update ends the loop with False; rows already written
                        ' stay changed, and errore holds whatever EseguiSQL left in it.
                        If Not Sistema.EseguiSQL(StringaAggiornamento, errore, "139", False) Then
                            Return False
                        End If
                        ' Each row is passed to DB.SalvainSyncBOX with its gguid only after its
                        ' update succeeded.
                        DB.SalvainSyncBOX(Sistema, "so_fields", ROW("gguid"), 0)
                    End If
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E268D"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Merges the systems known to the cloud account into the local settings using the stored
    ''' token; an empty token means no linked account, and the method succeeds without contacting
    ''' the server.
    ''' </summary>
    Public Function AggiornaAccountVeloce(ByRef Settaggi As CPocketSell.CSettaggi, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim SettaggiCloud As CPocketSell.CSettaggi
        Dim SistemaPresente As Boolean
        errore.Reset()
        Try
            If Settaggi.TokenAccount = "" Then Return True
            SettaggiCloud = LoginServer(Settaggi.TokenAccount, errore)
            ' A Nothing result from LoginServer is a failure; errore is left as that call left it.
            If IsNothing(SettaggiCloud) Then Return False
            SistemaPresente = False
            ' Systems are matched by NomeSistema: a cloud system with no local namesake is
            ' appended, while existing local entries are not updated and local systems absent from
            ' the cloud are kept.
            For Each SistemaCloud In SettaggiCloud.Sistemi
                ' Reset for each cloud system so a match found for the previous one is not carried
                ' over.
                SistemaPresente = False
                For Each SistemaCloudLocale In Settaggi.Sistemi
                    If SistemaCloud.NomeSistema = SistemaCloudLocale.NomeSistema Then
                        SistemaPresente = True
                        Exit For
                    End If
                Next
                If Not SistemaPresente Then
                    Settaggi.Sistemi.Add(SistemaCloud)
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E268A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Asks the server to rename the cloud database identified by NomeSistema to the given label.
    ''' </summary>
    Public Function RinominaSistema(ByVal Settaggi As CPocketSell.CSettaggi, ByVal Sistema As CSistema, ByVal Etichetta As String, ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()
        Try
            ' The whole URL, token, database name and label included, goes through EscapeUriString
            ' once, so characters such as spaces in the label become percent-encoded.
            Dim query As String = System.Uri.EscapeUriString(My.Settings.IndirizzoServer & "_master/?action=db_rename&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&label=" & Etichetta & "&system=" & LCase(SiglaProgramma))
            Dim response As Net.HttpWebResponse = CType(NT.CreaConnessioneHTTP(query).GetResponse, Net.HttpWebResponse)
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
            ' The reply must be a JSON object with an "error" key; if the key is missing the
            ' lookup throws and the method fails with E268B.
            Dim Risultato As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(sr.ReadToEnd())
            sr.Close()
            response.Close()
            sr.Dispose()
            response.Dispose()
            response = Nothing
            ' On a server-side error the server's code and message replace errore's fields, so the
            ' caller sees the server's own text.
            If CBool(Risultato("error")) Then
                errore.CodiceErrore = Risultato("error_code")
                errore.MessaggioErrore = Risultato("error_message")
                Return False
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E268B"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Removes the local copy of a cloud system, acting only on non-administrator cloud systems
    ''' stored in Access with a database string; for any other system it returns True without
    ''' touching anything.
    ''' </summary>
    Public Function EliminaSistema(ByVal Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()
        Try
            If Sistema.TipoDB <> CDati.TipoDataBase.Access Then Return True
            If Sistema.StringaDataBase = "" Then Return True
            If Sistema.Amministratore Then Return True
            If Not Sistema.Cloud Then Return True
            ' Attachments are stored as <gguidrif>.filenios4 in the save folder; each one listed
            ' in lo_file is deleted if present, before the database that lists them.
            If Sistema.PercorsoSalvataggioFile <> "" Then
                For Each ROW As DataRow In Sistema.Tabella("select * from lo_file").Rows
                    If File.Exists(Sistema.PercorsoSalvataggioFile & "\" & ROW("gguidrif") & ".filenios4") Then File.Delete(Sistema.PercorsoSalvataggioFile & "\" & ROW("gguidrif") & ".filenios4")
                Next
            End If
            ' EliminatoCloud is set only after every deletion succeeded; if a delete throws, files
            ' already removed stay removed and the flag is left unchanged.
            If File.Exists(Sistema.PercorsoDataBase) Then File.Delete(Sistema.PercorsoDataBase)
            Sistema.EliminatoCloud = True
        Catch ex As Exception
            errore.CodiceErrore = "E268C"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Converts a local system to a cloud one: ownership markers are rewritten, settings saved,
    ''' active counters sent, then a synchronisation is run and settings are saved again.
    ''' </summary>
    Public Function TrasformaSistemaInCloud(ByRef Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim ListaTabelle As Dictionary(Of String, Double)
        Dim ElencoTabelle As List(Of String)
        Dim Stringa As String
        Dim ModificaStringa As Boolean

        Dim DatiSistema As System.Data.DataTable
        Dim NewCounters As List(Of Object)
        errore.Reset()
        Try
            ListaTabelle = Sistema.ElencoTabelle()
            ElencoTabelle = New List(Of String)(ListaTabelle.Keys)
            Stringa = ""
            ModificaStringa = False
            For Each NomeTabella As String In ElencoTabelle
                For Each ROW As DataRow In Sistema.Tabella("SELECT gguid,uta FROM " & NomeTabella).Rows
                    ModificaStringa = False
                    Stringa = NT.CheckStringDBNull(ROW("uta"))
                    Dim TestoDaTrattare() As String
                    ' uta is a pipe-separated list; each entry equal to "0" becomes the current
                    ' IDUtente. Example: "0|15|0" with IDUtente 42 builds "42|15|42|", and the
                    ' trailing pipe is cut to give "42|15|42".
                    TestoDaTrattare = Split(Stringa, "|")
                    Stringa = ""
                    For Each VALORE As String In TestoDaTrattare
                        If VALORE = "0" Then
                            ModificaStringa = True
                            VALORE = Sistema.IDUtente.ToString
                        End If
                        Stringa = Stringa & VALORE & "|"
                    Next
                    ' Rows without a "0" entry are not written, which also covers an empty uta,
                    ' since Split returns a single empty entry.
                    If ModificaStringa Then
                        Stringa = Mid(Stringa, 1, Len(Stringa) - 1)
                        If Not Sistema.EseguiSQL("UPDATE " & NomeTabella & " SET uta='" & Stringa & "',tid=" & NT.NTID & " WHERE gguid='" & ROW("gguid") & "'", errore, "140", False) Then
                            Return False
                        End If
                    End If
                Next
            Next
            ' Settings are saved before the counters are sent and the sync starts, and again after
            ' the sync, so the TIDXFile value set below is persisted as well.
            If Not Sistema.SalvaSettaggiSO(errore) Then
                Return False
            End If
            If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then Return False


            ' Only counters with eli=0 are sent; each becomes a dictionary holding its gguid, its
            ' tidserver as tid, and its value, mask and label.
            DatiSistema = Sistema.Tabella("SELECT * FROM so_counters WHERE eli=0")
            NewCounters = New List(Of Object)
            For Each ROW As DataRow In DatiSistema.Rows
                Dim NewCounter As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                NewCounter.Add("gguid", ROW("gguid").ToString)
                NewCounter.Add("tid", ROW("tidserver"))
                NewCounter.Add("countervalue", ROW("countervalue"))
                NewCounter.Add("countermask", ROW("countermask"))
                NewCounter.Add("counterlabel", ROW("counterlabel"))
                NewCounters.Add(NewCounter)
            Next
            ' InviaContatori is called only when at least one counter exists.
            If NewCounters.Count > 0 Then
                If Not InviaContatori(Settaggi, Sistema, NewCounters, errore) Then
                    Return False
                End If
            End If

            ' TIDXFile is set to 1 before the sync starts with 0 as its fourth argument; when FM
            ' exists, its NavButton2 and TileNavPane1 are passed, otherwise Nothing for both.
            Sistema.TIDXFile = 1
            If Not IsNothing(FM) Then
                If Not Sincronizza(Settaggi, Sistema, errore, 0, FM.NavButton2, FM.TileNavPane1, False) Then
                    Return False
                End If
            Else
                If Not Sincronizza(Settaggi, Sistema, errore, 0, Nothing, Nothing, False) Then
                    Return False
                End If
            End If
            If Not Sistema.SalvaSettaggiSO(errore) Then
                Return False
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E268D"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Converts a cloud system back to a local one: the server is told to flag the database, server
    ''' users are removed and every record is stamped with the local account.
    ''' </summary>
    Public Function TrasformaSistemaInLocale(ByRef Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, ByRef errore As CPocketSell.CErrore, Optional ByVal ChiudiCN As Boolean = False) As Boolean

        Dim Tabelle As DataTable
        Try
            ' The cloud flags are cleared first, so they stay cleared even when the method returns
            ' early or fails.
            Sistema.DemoCloud = False
            Sistema.Cloud = False
            ' With no database file there is nothing to convert and the method succeeds.
            If Not File.Exists(Sistema.PercorsoDataBase) Then Return True
            ' The server call is skipped when EliminaSistema already deleted the local copy; the
            ' flag is cleared afterwards in either case.
            If Not Sistema.EliminatoCloud Then
                Dim queryMailboxCloud As String = My.Settings.IndirizzoServer & "_master/?action=db_delete_flag&token=" & Settaggi.TokenAccount & "&db=" & Sistema.NomeSistema & "&system=" & LCase(SiglaProgramma)
                Dim responseMailboxCloud As Net.HttpWebResponse = CType(NT.CreaConnessioneHTTP(queryMailboxCloud).GetResponse, Net.HttpWebResponse)
                Dim srMailboxCloud As System.IO.StreamReader = New System.IO.StreamReader(responseMailboxCloud.GetResponseStream(), System.Text.Encoding.UTF8)
                Dim Risultato As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(srMailboxCloud.ReadToEnd())
                srMailboxCloud.Close()
                responseMailboxCloud.Close()
                srMailboxCloud.Dispose()
                responseMailboxCloud.Dispose()
                responseMailboxCloud = Nothing
                ' Same reply rule as in RinominaSistema: a true "error" copies the server's code
                ' and message into errore.
                If CBool(Risultato("error")) Then
                    errore.CodiceErrore = Risultato("error_code")
                    errore.MessaggioErrore = Risultato("error_message")
                    Return False
                End If
            End If
            Sistema.EliminatoCloud = False
            If IsNothing(Sistema.CN) Then Sistema.CN = New OleDb.OleDbConnection
            ' A closed connection is replaced by a fresh one whose string has the **VOLUME**
            ' placeholder replaced with NT.VolumeProgramma.
            If Sistema.CN.State = ConnectionState.Closed Then
                Sistema.CN = New OleDb.OleDbConnection
                Sistema.CN.ConnectionString = Replace(Sistema.StringaDataBase, "**VOLUME**", NT.VolumeProgramma)
                If DebugMode And Sistema.PercorsoDataBase <> "" Then
                    If Not File.Exists(Sistema.PercorsoDataBase) Then
                        Sistema.CN.ConnectionString = Replace(Sistema.CN.ConnectionString, Mid(Sistema.PercorsoDataBase, 1, 3), NT.VolumeProgramma & "\")
                    End If
                End If
            End If

            If Sistema.CN.State = ConnectionState.Closed Then Sistema.CN.Open()
            If Sistema.CN.State = ConnectionState.Open Then
                ' so_users is emptied entirely; the account's own entry survives only in
                ' so_localusers below.
                If Not Sistema.EseguiSQL("DELETE FROM so_users", errore, "149", False) Then Return False
                Tabelle = Sistema.Tabella("SELECT * FROM so_tables")
                For Each ROW As DataRow In Tabelle.Rows
                    ' Tables whose names start with so_ or lo_ in any case are skipped; every
                    ' other existing table listed in so_tables gets all rows stamped with a new
                    ' tid and a uta equal to the account id.
                    If LCase(Mid(ROW("tablename"), 1, 3)) <> "so_" And LCase(Mid(ROW("tablename"), 1, 3)) <> "lo_" Then
                        If DB.EsisteTabella(ROW("tablename"), Sistema) Then
                            If Not Sistema.EseguiSQL("UPDATE [" & ROW("tablename") & "] SET tid=" & NT.NTID & ",uta='" & Settaggi.IdAccount & "'", errore, "141", False) Then Return False
                        End If
                    End If
                Next
                If DB.EsisteTabella("so_localusers", Sistema) Then
                    Tabelle = Sistema.Tabella("SELECT * FROM so_localusers")
                    For Each ROW As DataRow In Tabelle.Rows
                        ' Every local user other than the current account is deleted, leaving at
                        ' most the account's own entry.
                        If ROW("id") <> Settaggi.IdAccount Then
                            If Not Sistema.EseguiSQL("DELETE FROM so_localusers WHERE gguid='" & NT.CONVAP(ROW("gguid")) & "'", errore, "142", False) Then Return False
                        End If
                    Next
                End If

                If Not Sistema.SalvaSettaggiSO(errore) Then Return False

                ' The connection is closed and released only when the caller passes ChiudiCN;
                ' otherwise it is left open.
                If Not IsNothing(Sistema.CN) And ChiudiCN Then
                    If Sistema.CN.State = ConnectionState.Open Then
                        Sistema.CN.Close()
                        Sistema.CN.Dispose()
                    End If
                    Sistema.CN = Nothing
                End If
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E268C"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Changes the account password: asks for the new one, checks it by logging in, then writes its
    ''' hash into the user tables of every configured system.
    ''' </summary>
    Public Function AggiornaPasswordAccount(ByRef Settaggi As CPocketSell.CSettaggi, ByVal Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean

        Dim SettaggiCloud As CPocketSell.CSettaggi
        Dim nuovaPassword As String
        Dim F As FSceltaSuVGriglia
        Try
            errore.Reset()
            F = New FSceltaSuVGriglia
            F.Text = NT.TR("UPDATEPASSDB")
            F.AggiungiRiga(NT.TR("PASSUSERCLOUD"), "PASSWORD", FSceltaSuVGriglia.TipoRiga.Password, Nothing)
            F.Height = 140
            F.ShowDialog()
            ' Closing the dialog with X or leaving the field empty ends the method successfully
            ' with nothing changed.
            If F.ChiusoConX Then Return True
            nuovaPassword = F.Valore("PASSWORD")
            If nuovaPassword = "" Then Return True
            ' Logging in with the new password both checks it and returns the new token and
            ' password, which replace those in Settaggi before any database is touched.
            SettaggiCloud = LoginServer(Settaggi.NomeAccount, nuovaPassword, errore)
            If IsNothing(SettaggiCloud) Then Return False
            Settaggi.TokenAccount = SettaggiCloud.TokenAccount
            Settaggi.PasswordAccount = SettaggiCloud.PasswordAccount
            For Each SistemaAggiornare In Settaggi.Sistemi
                ' Errors inside one system are swallowed by this inner Try, so the remaining
                ' systems are still processed; the results of the EseguiSQL calls are not checked
                ' either.
                Try
                    If SistemaAggiornare.StringaDataBase <> "" Then
                        If IsNothing(SistemaAggiornare.CN) Then SistemaAggiornare.CN = New OleDb.OleDbConnection
                        If SistemaAggiornare.CN.State = ConnectionState.Closed Then
                            SistemaAggiornare.CN = New OleDb.OleDbConnection
                            SistemaAggiornare.CN.ConnectionString = Replace(SistemaAggiornare.StringaDataBase, "**VOLUME**", NT.VolumeProgramma)
                            ' In DebugMode, when the configured database file does not exist, the
                            ' first three characters of its path are swapped for
                            ' NT.VolumeProgramma plus a backslash; for "D:\Dati\db.mdb" the "D:\"
                            ' inside the connection string is replaced.
                            If DebugMode And SistemaAggiornare.PercorsoDataBase <> "" Then
                                If Not File.Exists(SistemaAggiornare.PercorsoDataBase) Then
                                    SistemaAggiornare.CN.ConnectionString = Replace(SistemaAggiornare.CN.ConnectionString, Mid(SistemaAggiornare.PercorsoDataBase, 1, 3), NT.VolumeProgramma & "\")
                                End If
                            End If
                        End If
                        If SistemaAggiornare.CN.State = ConnectionState.Closed Then SistemaAggiornare.CN.Open()
                        ' The hash from NT.ConvertiPassWordPHP is written to both so_users and
                        ' so_localusers, only in the row matching the account name and id
                        ' together.
                        SistemaAggiornare.EseguiSQL("UPDATE so_users SET password_hash='" & NT.ConvertiPassWordPHP(nuovaPassword) & "',tid=" & NT.NTID & " WHERE [username]='" & NT.CONVAP(Settaggi.NomeAccount) & "' AND id=" & CStr(Settaggi.IdAccount), errore, "147", False)
                        DB.SalvainSyncBOX(NT.Sistema, "so_users", "*" & Settaggi.IdAccount.ToString, 0)
                        SistemaAggiornare.EseguiSQL("UPDATE so_localusers SET password_hash='" & NT.ConvertiPassWordPHP(nuovaPassword) & "',tid=" & NT.NTID & " WHERE [username]='" & NT.CONVAP(Settaggi.NomeAccount) & "' AND id=" & CStr(Settaggi.IdAccount), errore, "143", False)
                        ' When a current Sistema is given, connections opened for other systems
                        ' are closed again and the current system reloads its user list; with
                        ' Sistema Nothing, opened connections stay open.
                        If Not IsNothing(Sistema) Then
                            If Sistema.NomeSistema <> SistemaAggiornare.NomeSistema Then
                                If Not IsNothing(SistemaAggiornare.CN) Then
                                    If SistemaAggiornare.CN.State = ConnectionState.Open Then
                                        SistemaAggiornare.CN.Close()
                                        SistemaAggiornare.CN.Dispose()
                                    End If
                                    SistemaAggiornare.CN = Nothing
                                End If
                            Else
                                SistemaAggiornare.CaricaListaUtenti(errore)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            ' A failure here returns False even though Settaggi and the databases were already
            ' updated.
            If Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, errore) Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "E268D"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
