' Handles three jobs for the application: loading account and system settings from the MCP table,
' closing a detail view, and reacting when a field value is confirmed. CaricaSettaggiMCP decrypts
' the first MCP row into JSON, copies global options into class members and builds one CSettaggi
' per account, each holding its CSistema list. ChiusuraDettaglio and CampoConfermato look up
' scripts in NT.Sistema.IndiceScript and IndiceScriptLUA, keyed by table name, a dash and an event
' code, and run the compiled script before any LUA ones. Failures go into a CErrore object rather
' than propagating.
Partial Class CPocketSell

    ''' <summary>
    ''' Returns an empty dictionary when MCP has no rows and Nothing on any exception, with errore
    ''' set to E135; an account is added only if at least one of its systems is not marked
    ''' Eliminato.
    ''' </summary>
    Public Function CaricaSettaggiMCP(ByVal CN As OleDb.OleDbConnection, ByRef errore As CErrore) As Dictionary(Of String, CSettaggi)
        errore.Reset()
        Dim ELENCO As New Dictionary(Of String, CSettaggi)

        Try
            Dim TakeSistema As Boolean = False

            Dim DT As DataTable = New DataTable()
            Dim CM As New OleDb.OleDbCommand
            Dim DA As OleDb.OleDbDataAdapter
            CM = New OleDb.OleDbCommand("SELECT * FROM MCP", CN)
            CM.CommandType = CommandType.Text
            DA = New OleDb.OleDbDataAdapter(CM)
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DT)

            If DT.Rows.Count > 0 Then
                ' Only the first row is read: its Data bytes are Base64-encoded and passed to
                ' DECRIPTA, whose result must be JSON text; a DBNull or non-byte Data value makes
                ' the conversion throw and the load fail with E135.
                Dim jsonstring As String = DECRIPTA(System.Convert.ToBase64String(DT.Rows(0)("Data")), "")
                Dim token = Newtonsoft.Json.Linq.JToken.Parse(jsonstring)
                Dim indent As String = token.ToString(Newtonsoft.Json.Formatting.Indented)

                Dim CONFIGURAZIONE As Dictionary(Of String, Object)
                ' Nested JSON values come back as Newtonsoft JToken objects, which is why SIST can
                ' be cast to JArray. ADEF, DBDEF, IDA and SIST are read without a ContainsKey
                ' test, so a missing one throws and fails the whole load.
                CONFIGURAZIONE = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonstring)
                AccountDefault = CONFIGURAZIONE("ADEF")
                DBDefault = CONFIGURAZIONE("DBDEF")
                IDAnonimo = CONFIGURAZIONE("IDA")
                If CONFIGURAZIONE.ContainsKey("LANGUAGE") Then
                    ' DB.Inizializza runs only when the stored language differs from the current
                    ' Lingua, so reloading with an unchanged language skips it.
                    If CONFIGURAZIONE("LANGUAGE") <> Lingua Then
                        Lingua = CONFIGURAZIONE("LANGUAGE")
                        DB.Inizializza()
                    End If
                End If
                If CONFIGURAZIONE.ContainsKey("PROXY") Then
                    Proxy = CONFIGURAZIONE("PROXY")
                End If
                If CONFIGURAZIONE.ContainsKey("PPROXY") Then
                    PortaProxy = CONFIGURAZIONE("PPROXY")
                End If
                If CONFIGURAZIONE.ContainsKey("DOWNBETA") Then
                    ScaricaBeta = CONFIGURAZIONE("DOWNBETA")
                End If
                If CONFIGURAZIONE.ContainsKey("DOWNAGG") Then
                    ScaricaAggiornamenti = CONFIGURAZIONE("DOWNAGG")
                End If

                ' SuperU is forced to False on every load; nothing in this method sets it back to
                ' True.
                SuperU = False

                If CONFIGURAZIONE.ContainsKey("CLCOUNT") Then
                    ' CLCOUNT is read as "serial|count": when the part before the pipe equals
                    ' SerialePC the second part becomes ContaCloud, e.g. "ABC|5" with SerialePC
                    ' "ABC" gives 5, otherwise 20 is used; a matching value with no pipe throws on
                    ' sPezzi(1).
                    Dim sPezzi() As String = Split(CONFIGURAZIONE("CLCOUNT"), "|")
                    If sPezzi(0) = SerialePC Then
                        ContaCloud = sPezzi(1)
                    Else
                        ContaCloud = 20
                    End If
                End If

                Dim SISTEMI As Newtonsoft.Json.Linq.JArray = CONFIGURAZIONE("SIST")
                ' After the loop this holds the SU value of the last account with a non-zero SU,
                ' counting accounts that are later dropped for having no usable system.
                UtenteIterno = 0
                For Each RIGAA As Newtonsoft.Json.Linq.JObject In SISTEMI
                    Dim SETTAGGIO As New CSettaggi
                    ' NU, PU, MU, IU and TK are required: the JObject indexer yields Nothing for
                    ' an absent key and ToString on it throws, aborting the load.
                    SETTAGGIO.NomeAccount = RIGAA("NU").ToString
                    SETTAGGIO.PasswordAccount = RIGAA("PU").ToString
                    SETTAGGIO.MailAccount = RIGAA("MU").ToString
                    SETTAGGIO.IdAccount = RIGAA("IU").ToString
                    SETTAGGIO.TokenAccount = RIGAA("TK").ToString

                    ' TryGetValue is used only as a presence test; the value is discarded and read
                    ' again through the indexer.
                    If RIGAA.TryGetValue("SU", Nothing) Then
                        SETTAGGIO.UtenteInterno = RIGAA("SU")
                    End If

                    If SETTAGGIO.UtenteInterno <> 0 Then UtenteIterno = SETTAGGIO.UtenteInterno

                    SETTAGGIO.UtenteRegistrato = RIGAA("ISP")
                    SETTAGGIO.MinutiAssistenza = 0
                    If RIGAA.TryGetValue("MIN", Nothing) Then
                        SETTAGGIO.MinutiAssistenza = RIGAA("MIN")
                    End If

                    If RIGAA.TryGetValue("WLABEL", Nothing) Then
                        SETTAGGIO.WhiteLabel = RIGAA("WLABEL")
                    End If

                    If RIGAA.TryGetValue("CDATA", Nothing) Then
                        ' CDATA is serialized back to text and parsed as a dictionary; a JSON null
                        ' parses to Nothing and is replaced by an empty dictionary, while an
                        ' absent CDATA leaves CustomData untouched.
                        SETTAGGIO.CustomData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(RIGAA("CDATA").ToString)
                        If IsNothing(SETTAGGIO.CustomData) Then
                            SETTAGGIO.CustomData = New Dictionary(Of String, Object)
                        End If
                    End If

                    SETTAGGIO.Sistemi = New List(Of CSistema)

                    ' SIS must exist and be an array of objects; each element becomes one
                    ' CSistema.
                    For Each SIS As Newtonsoft.Json.Linq.JObject In RIGAA("SIS")
                        ' The back-reference lets each system reach its owning account settings.
                        Dim SistemaAccount As New CSistema With {.Settaggi = SETTAGGIO}

                        SistemaAccount.NomeSistema = SIS("N").ToString
                        SistemaAccount.NomeFile = SIS("NF").ToString
                        SistemaAccount.NomeUtente = SIS("NU").ToString
                        SistemaAccount.Seme = SIS("SEED").ToString
                        SistemaAccount.Etichetta = SIS("E").ToString
                        SistemaAccount.StringaDataBase = SIS("S").ToString
                        SistemaAccount.DBCollegato = SIS("COL")
                        SistemaAccount.Amministratore = SIS("A")
                        ' Cloud starts from ISP and may be overwritten by the optional CLOUD flag
                        ' below.
                        SistemaAccount.Cloud = SIS("ISP")

                        If SIS.TryGetValue("CH", Nothing) Then
                            SistemaAccount.PortaChiavi = SIS("CH")
                        End If

                        ' LIM is skipped when absent or empty; otherwise it is decrypted and
                        ' parsed as a JObject, with a null result replaced by an empty JObject.
                        If SIS.TryGetValue("LIM", Nothing) AndAlso SIS("LIM").ToString <> "" Then
                            SistemaAccount.LimitiDati = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Newtonsoft.Json.Linq.JObject)(MMain.NT.DECRIPTA(SIS("LIM").ToString, ""))
                            If IsNothing(SistemaAccount.LimitiDati) Then
                                SistemaAccount.LimitiDati = New Newtonsoft.Json.Linq.JObject
                            End If
                        End If

                        If SIS.TryGetValue("CRIP", Nothing) Then
                            SistemaAccount.ChiaveCifratura = MMain.NT.DECRIPTA(SIS("CRIP").ToString, "")
                        End If

                        ' Both edition flags default to False, so a system without VPRO or VSTD is
                        ' neither edition.
                        SistemaAccount.VersionePRO = False
                        SistemaAccount.VersioneStandard = False

                        If SIS.TryGetValue("VPRO", Nothing) Then
                            SistemaAccount.VersionePRO = MMain.NT.CONVBO(SIS("VPRO").ToObject(Of Integer))
                        End If

                        If SIS.TryGetValue("VSTD", Nothing) Then
                            SistemaAccount.VersioneStandard = MMain.NT.CONVBO(SIS("VSTD").ToObject(Of Integer))
                        End If

                        If SIS.TryGetValue("CLOUD", Nothing) Then
                            SistemaAccount.Cloud = MMain.NT.CONVBO(SIS("CLOUD").ToObject(Of Integer))
                        End If

                        If SIS.TryGetValue("TCLOUD", Nothing) Then
                            SistemaAccount.TaglioCloud = SIS("TCLOUD").ToString
                        End If

                        If SIS.TryGetValue("PRUSER", Nothing) Then
                            ' PRUSER is an integer flag converted through CONVBO, like VPRO, VSTD
                            ' and CLOUD.
                            SistemaAccount.Prezzo_Per_Utenti = MMain.NT.CONVBO(SIS("PRUSER").ToObject(Of Integer))
                        End If

                        If SIS.TryGetValue("QTUSER", Nothing) Then
                            SistemaAccount.Quota_Utenti = SIS("QTUSER")
                        End If

                        If SIS.TryGetValue("USEROWNER", Nothing) Then
                            SistemaAccount.MailPropietario = SIS("USEROWNER")
                        End If

                        If SIS.TryGetValue("IDOWNER", Nothing) Then
                            SistemaAccount.IDPropietario = SIS("IDOWNER")
                        End If

                        ' This must follow the CLOUD and TCLOUD reads: a TCLOUD value on a
                        ' non-cloud system is discarded.
                        If SistemaAccount.Cloud = False Then
                            SistemaAccount.TaglioCloud = ""
                        End If
                        If SIS.TryGetValue("CSCAD", Nothing) Then
                            SistemaAccount.ScadenzaTid = SIS("CSCAD").ToObject(Of Double)
                        End If

                        ' T is required and decides the database type; only Access systems get a
                        ' file path and the existence check below.
                        SistemaAccount.TipoDB = SIS("T").ToObject(Of Integer)

                        If SistemaAccount.TipoDB = CDati.TipoDataBase.Access Then
                            SistemaAccount.PercorsoDataBase = EstraiPercorsoDBAcces(SistemaAccount.StringaDataBase)
                        End If

                        If SIS.TryGetValue("FOLBK", Nothing) Then
                            SistemaAccount.CartellaBackup = SIS("FOLBK").ToString
                        End If
                        If SIS.TryGetValue("TBK", Nothing) Then
                            SistemaAccount.TipoBackup = SIS("TBK").ToObject(Of Integer)
                        End If

                        ' TID and UTDEF are required, while TIDR and TIDXF are optional.
                        SistemaAccount.TID = SIS("TID")
                        If SIS.TryGetValue("TIDR", Nothing) Then SistemaAccount.TIDRecord = SIS("TIDR")
                        If SIS.TryGetValue("TIDXF", Nothing) Then SistemaAccount.TIDXFile = SIS("TIDXF")
                        SistemaAccount.IDUtente = SETTAGGIO.IdAccount
                        SistemaAccount.UtenteDefault = SIS("UTDEF")

                        ' Only Access systems can be marked Eliminato; every other type always
                        ' counts as available.
                        SistemaAccount.Eliminato = False
                        If SistemaAccount.TipoDB = CDati.TipoDataBase.Access Then
                            ' Every connection-string segment containing "data source" triggers
                            ' the check, but the path tested is always PercorsoDataBase, not the
                            ' text of that segment.
                            Dim sPiezziDataBase() As String = Split(SistemaAccount.StringaDataBase, ";")

                            For iCiclo As Integer = 0 To sPiezziDataBase.Length - 1
                                If sPiezziDataBase(iCiclo).ToLower.Contains("data source") Then
                                    ' The "**VOLUME**" placeholder in a stored path is replaced by
                                    ' NT.VolumeProgramma before testing the file.
                                    Dim sPercorso As String = Replace(SistemaAccount.PercorsoDataBase, "**VOLUME**", NT.VolumeProgramma)
                                    ' In DebugMode a local path containing "dropbox" and not
                                    ' starting with "\\" is moved to the program volume: the first
                                    ' three characters are swapped for VolumeProgramma plus "\",
                                    ' e.g. "D:\Dropbox\a.mdb" with volume "E:" becomes
                                    ' "E:\Dropbox\a.mdb", and the path is extracted again.
                                    If DebugMode = True And InStr(LCase(sPercorso), "dropbox") > 0 And Mid(sPercorso, 1, 2) <> "\\" Then
                                        SistemaAccount.StringaDataBase = Replace(SistemaAccount.StringaDataBase, Mid(SistemaAccount.PercorsoDataBase, 1, 3), NT.VolumeProgramma & "\")
                                        SistemaAccount.PercorsoDataBase = EstraiPercorsoDBAcces(SistemaAccount.StringaDataBase)
                                        sPercorso = Replace(SistemaAccount.PercorsoDataBase, "**VOLUME**", NT.VolumeProgramma)
                                    End If

                                    ' Any exception during the existence test is treated the same
                                    ' as a missing file.
                                    Try
                                        If IO.File.Exists(sPercorso) = False Then
                                            SistemaAccount.Eliminato = True
                                        End If
                                    Catch ex As Exception
                                        SistemaAccount.Eliminato = True
                                    End Try

                                End If
                            Next
                        End If

                        SETTAGGIO.Sistemi.Add(SistemaAccount)
                    Next

                    ' TakeSistema is reset for each account and becomes True at the first system
                    ' not marked Eliminato.
                    TakeSistema = False
                    For Each SA In SETTAGGIO.Sistemi
                        If SA.Eliminato = False Then
                            TakeSistema = True
                            Exit For
                        End If
                    Next

                    ' On duplicate account names the first account read wins and later ones are
                    ' silently skipped.
                    If TakeSistema = True And ELENCO.ContainsKey(SETTAGGIO.NomeAccount) = False Then
                        ELENCO.Add(SETTAGGIO.NomeAccount, SETTAGGIO)
                    End If

                Next

            End If

        Catch ex As Exception
            ' The partial dictionary is discarded; callers get Nothing and must check errore.
            errore.CodiceErrore = "E135"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try

        Return ELENCO
    End Function

    ''' <summary>
    ''' Returns False when the user declines to close after a script failure, or on an exception
    ''' (E136); otherwise runs the scripts, clears edit state, then removes the menu entry and tab
    ''' and closes the form, in that order.
    ''' </summary>
    Public Function ChiusuraDettaglio(ByVal Dettaglio As IDettaglio, ByRef errore As CErrore) As Boolean
        errore.Reset()

        Try
            ' The key joins the table name with the event code, e.g. table X gives "X-13"; the
            ' same key selects both the compiled and the LUA scripts.
            If NT.Sistema.IndiceScript.ContainsKey(Dettaglio.NomeTabella & "-" & 13) Then
                Dim SCRIPT As IScript = NT.Sistema.IndiceScript(Dettaglio.NomeTabella & "-" & 13)
                If SCRIPT.Execute(FM, NT, DB, Dettaglio, errore) = False Then
                    ' On script failure the user is asked whether to close anyway; Yes continues
                    ' closing, No aborts with the view left open.
                    If MsgBox(errore.MessaggioErrore & vbCrLf & NT.TR("CLOSE") & "?", vbYesNo + vbCritical, NomeProgramma) = MsgBoxResult.No Then
                        Return False
                    End If
                End If
            End If

            If NT.Sistema.IndiceScriptLUA.ContainsKey(Dettaglio.NomeTabella & "-" & 13) Then
                ' LUA scripts run in list order, each first receiving this detail through its
                ' dataview global; a No answer after a failure skips the remaining scripts.
                For Each SCRIPT In NT.Sistema.IndiceScriptLUA(Dettaglio.NomeTabella & "-" & 13)
                    CType(SCRIPT.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
                    If LUA.Esegui(SCRIPT, errore, True) = False Then
                        If MsgBox(errore.MessaggioErrore & vbCrLf & NT.TR("CLOSE") & "?", vbYesNo + vbCritical, NomeProgramma) = MsgBoxResult.No Then
                            Return False
                        End If
                    End If
                Next
            End If

            ' Every row of each additional table must have an NN column, otherwise the loop throws
            ' and closing stops with E136 after MODATT is already cleared.
            Dettaglio.MODATT = False
            Dim KeysTabelleAgg As New List(Of String)(Dettaglio.TabelleAggiuntive.Keys)
            For Each Chiave In KeysTabelleAgg
                For Each riga As DataRow In Dettaglio.TabelleAggiuntive(Chiave).TabellaDati.Rows
                    riga("NN") = False
                Next
            Next

            ' The menu entry is removed and disposed; when the open-menus group becomes empty it
            ' is removed from the accordion too and FM.MenuAperti is set to Nothing, so later code
            ' must recreate it.
            If IsNothing(Dettaglio.VoceMenu) = False Then
                FM.MenuAperti.Elements.Remove(Dettaglio.VoceMenu)
                Dettaglio.VoceMenu.Dispose()
                Dettaglio.VoceMenu = Nothing
                If FM.MenuAperti.Elements.Count = 0 Then
                    FM.AccordionControl1.Elements.Remove(FM.MenuAperti)
                    FM.MenuAperti.Dispose()
                    FM.MenuAperti = Nothing
                End If
            End If
            If IsNothing(Dettaglio.PaginaTAB) = False Then
                FM.ContenitoreTAB.TabPages.Remove(Dettaglio.PaginaTAB)
                Dettaglio.PaginaTAB.Dispose()
                Dettaglio.PaginaTAB = Nothing
            End If
            ' After the tab page is removed, the tab that was active before this view is
            ' reselected when one was recorded.
            If IsNothing(Dettaglio.TABPrecedente) = False Then FM.ContenitoreTAB.SelectedTabPage = Dettaglio.TABPrecedente

            If IsNothing(Dettaglio.FORMD) = False Then Dettaglio.FORMD.Close()

        Catch ex As Exception
            errore.CodiceErrore = "E136"
            errore.MessaggioErrore = ex.Message
            Return False

        End Try
        Return True

    End Function

    ''' <summary>
    ''' Runs only when NT.Sistema exists; errors are not returned but placed in MMain.Errore and
    ''' shown through FM.VisualizzaErrore.
    ''' </summary>
    Public Sub CampoConfermato(ByVal Dettaglio As IDettaglio, ByVal Campo As CDati.CCampoControllo, Optional ByVal ForzaEsegui As Boolean = False)
        If IsNothing(NT.Sistema) = False Then
            Try
                Dim DaEseguire As Boolean = False
                If ForzaEsegui = False Then
                    ' For date fields a DBNull old value never triggers the scripts; other types
                    ' compare the current value with the old one, and ForzaEsegui skips the
                    ' comparison.
                    If Campo.TipoCampo = CDati.TipoCampo.Data Then
                        If IsDBNull(Campo.ValoreCampoOLD) = False Then
                            If Campo(False) <> Campo.ValoreCampoOLD Then DaEseguire = True
                        End If
                    Else
                        If Campo(False) <> Campo.ValoreCampoOLD Then DaEseguire = True
                    End If
                Else
                    DaEseguire = True
                End If

                If DaEseguire Then
                    ' Joining the enum with & produces its numeric value, so the key has the same
                    ' "table-number" form as the one in ChiusuraDettaglio.
                    If Sistema.IndiceScript.ContainsKey(Dettaglio.NomeTabella & "-" & CDati.TipoLancioExtra.Confermadati) Then
                        Dim SCRIPT As IScript = Sistema.IndiceScript(Dettaglio.NomeTabella & "-" & CDati.TipoLancioExtra.Confermadati)
                        ' A failing compiled script shows its error and returns before any LUA
                        ' script runs.
                        If SCRIPT.Execute(FM, MMain.NT, MMain.DB, Dettaglio, Campo, MMain.Errore) = False Then
                            FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If

                    If Sistema.IndiceScriptLUA.ContainsKey(Dettaglio.NomeTabella & "-" & CDati.TipoLancioExtra.Confermadati) Then
                        For Each SCRIPT In Sistema.IndiceScriptLUA(Dettaglio.NomeTabella & "-" & CDati.TipoLancioExtra.Confermadati)
                            ' Each LUA script receives the detail and the field through its
                            ' dataview and datafield globals; the first failure shows its error
                            ' and stops the remaining scripts.
                            SCRIPT.Script.Globals("dataview").Dettaglio = Dettaglio
                            SCRIPT.Script.Globals("datafield").Campo = Campo
                            If LUA.Esegui(SCRIPT, MMain.Errore, True) = False Then
                                FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Exit Sub
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' MMain.Errore is reset before E299 is written so no earlier message is shown with
                ' it.
                MMain.Errore.Reset()
                MMain.Errore.CodiceErrore = "E299"
                MMain.Errore.MessaggioErrore = ex.Message
                FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)

            End Try
        End If


    End Sub

End Class
