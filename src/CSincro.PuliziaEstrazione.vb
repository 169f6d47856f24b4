' Prepares an extracted database package for sending by removing user data and resetting
' update-tracking values, then appends one generated settings row. The method works in place on
' the Pacchetto dictionary in a fixed order. It drops "users" and blanks "ut" on tables and
' fields. It deletes every so_settings row from sync_box, then rewrites each remaining row's
' nested cvalues JSON, with extra handling for so_counters and formtype-1 so_forms rows. Last, it
' builds a new so_settings insert row from the "data" entry and appends it after the deletions, so
' those deletions do not remove it. Any exception fills errore and returns False, and the package
' keeps whatever changes were already made.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro

    ''' <summary>
    ''' Pacchetto values are accessed late-bound, so "tables", "fields" and "sync_box" must be
    ''' enumerable collections of rows indexable by string, such as a JArray of JObject.
    ''' </summary>
    Function PulisciEstrazioneDatabase(ByRef Pacchetto As Dictionary(Of String, Object), Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        Try

            'svuoto la tabella users se presente
            If Pacchetto.ContainsKey("users") Then
                Pacchetto.Remove("users")
            End If

            If Pacchetto.ContainsKey("tables") Then
                ' Assigning "ut" through a JObject indexer also creates the key when a row lacks
                ' it.
                For Each tabella In Pacchetto("tables")
                    tabella("ut") = ""
                Next
            End If

            If Pacchetto.ContainsKey("fields") Then
                For Each riga In Pacchetto("fields")
                    riga("ut") = ""
                Next
            End If

            If Pacchetto.ContainsKey("sync_box") Then
                ' Removing an item during For Each breaks the enumerator, so each pass removes at
                ' most one so_settings row and then restarts. The loop ends on the first pass that
                ' removes nothing; three such rows take four passes.
                Dim trovato = True
                While trovato = True
                    trovato = False
                    For Each riga In Pacchetto("sync_box")
                        If riga("tablename").ToString = "so_settings" Then
                            ' Only JArray and List(Of Object) containers are handled. With any
                            ' other type a matching row stays, trovato remains False, and the loop
                            ' ends.
                            If TypeOf Pacchetto("sync_box") Is JArray Then
                                CType(Pacchetto("sync_box"), JArray).Remove(riga)
                                trovato = True
                                Exit For
                            ElseIf TypeOf Pacchetto("sync_box") Is List(Of Object) Then
                                CType(Pacchetto("sync_box"), List(Of Object)).Remove(riga)
                                trovato = True
                                Exit For
                            End If
                        End If
                    Next
                End While

                'front end sync_box azzero gli update dei setting
                For Each riga In Pacchetto("sync_box")
                    riga("ut") = ""
                    riga("uta") = ""

                    ' cvalues is a JSON object stored as a string inside the row. It is parsed,
                    ' and only the tracking keys it already has are blanked, so no keys are added.
                    ' It is then serialized back.
                    Dim cvalues As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(riga("cvalues").ToString)
                    If cvalues.ContainsKey("ut") Then cvalues("ut") = ""
                    If cvalues.ContainsKey("uta") Then cvalues("uta") = ""
                    If cvalues.ContainsKey("utc") Then cvalues("utc") = ""
                    If cvalues.ContainsKey("dsc") Then cvalues("dsc") = ""
                    If cvalues.ContainsKey("dsp") Then cvalues("dsp") = ""

                    ' Quantity fields are reset to the number 0 instead of an empty string.
                    If cvalues.ContainsKey("dsq1") Then cvalues("dsq1") = 0
                    If cvalues.ContainsKey("dsq2") Then cvalues("dsq2") = 0

                    riga("cvalues") = JsonConvert.SerializeObject(cvalues)

                    'front end sync_box azzero gli update dei contatori
                    If riga("tablename").ToString = "so_counters" Then
                        ' Re-reads the string just written, so the counter reset builds on the
                        ' cleaning above.
                        cvalues = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(riga("cvalues").ToString)
                        If cvalues.ContainsKey("countervalue") Then cvalues("countervalue") = 0
                        If cvalues.ContainsKey("countermask") Then cvalues("countermask") = ""

                        riga("cvalues") = JsonConvert.SerializeObject(cvalues)
                    End If

                    ' Caso override operatore in so_forms
                    If riga("tablename").ToString() = "so_forms" Then
                        cvalues = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(riga("cvalues").ToString)
                        ' The comparison is late-bound against whatever type Json.NET produced,
                        ' and the key must exist or the method fails with False.
                        If cvalues("formtype") = 1 Then
                            ' param is a third level of JSON string nesting, inside cvalues, which
                            ' is inside the row.
                            Dim params As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(cvalues("param").ToString())
                            Dim togliUser As Boolean = False
                            If Not IsNothing(params) Then
                                If params.ContainsKey("USERS") Then
                                    ' Json.NET returns nested objects in a Dictionary(Of String,
                                    ' Object) as JObject, and this assignment requires that type.
                                    Dim usrListJToken As JObject = params("USERS")
                                    Dim userToken As JToken = usrListJToken(Sistema.NomeUtente)
                                    Dim jollyToken As JToken = usrListJToken("*")
                                    ' Both tokens are read before the map is cleared, so the map
                                    ' ends with at most one "*" entry. The current user's entry
                                    ' wins over an existing "*". For {"u1":A,"*":J}, user u1 gives
                                    ' {"*":A}, another user gives {"*":J}, and a map with neither
                                    ' gives {}.
                                    usrListJToken.RemoveAll()
                                    If Not IsNothing(userToken) Then
                                        usrListJToken.Add("*", userToken)
                                    Else
                                        If Not IsNothing(jollyToken) Then
                                            usrListJToken.Add("*", jollyToken)
                                        End If
                                    End If

                                    params("USERS") = usrListJToken

                                    ' Both nesting levels must be serialized again, or the edited
                                    ' USERS map would not reach the row.
                                    cvalues("param") = JsonConvert.SerializeObject(params)
                                    riga("cvalues") = JsonConvert.SerializeObject(cvalues)
                                Else
                                    ' The dashboard lookup below runs only when param has no USERS
                                    ' key.
                                    togliUser = True
                                End If

                                ' Cerca nel DB, ultima modifica dashboard per l'utente corrente/form corrente, inserisce in JSON corrente come override
                                If togliUser Then
                                    If params.ContainsKey("USERS") Then
                                        params.Remove("USERS")
                                    End If

                                    Dim dashboardDT As DataTable
                                    ' Values are embedded in the SQL with single quotes doubled.
                                    ' ORDER BY tid DESC puts the newest dashboard row for this
                                    ' user and form first. The query runs through
                                    ' MMain.NT.Sistema, while the user name comes from the Sistema
                                    ' argument.
                                    dashboardDT = MMain.NT.Sistema.Tabella("SELECT param FROM so_dashboard WHERE [username]='" & Replace(Sistema.NomeUtente, "'", "''") & "' AND gguidp='" & Replace(CStr(cvalues("gguid")), "'", "''") & "' ORDER BY tid DESC")

                                    ' With no dashboard row, the row's cvalues stay as already
                                    ' cleaned above.
                                    If dashboardDT.Rows.Count > 0 Then
                                        Dim userJtkn As JObject = JsonConvert.DeserializeObject(Of JObject)(CStr(dashboardDT.Rows(0)("param")))
                                        Dim organizedJtkn As JObject = New JObject
                                        ' The dashboard param becomes the "*" entry, the same
                                        ' shape the USERS branch above produces.
                                        organizedJtkn.Add("*", userJtkn)
                                        params.Add("USERS", organizedJtkn)

                                        cvalues("param") = JsonConvert.SerializeObject(params)
                                        riga("cvalues") = JsonConvert.SerializeObject(cvalues)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

            End If

            If Pacchetto.ContainsKey("data") Then
                ' data is late-bound, and TryGetValue with Nothing only tests for the key's
                ' presence, discarding the value.
                Dim data As Object = Pacchetto("data")
                Dim rigaConfigurazione As New JObject
                ' Format pads 1 to "000000000001", giving a fixed gguid ending in 000000000001.
                ' The same value is used again for the row's cvalues.
                rigaConfigurazione.Add("gguid", "10000000-0000-0000-0000-" & Format(1, "000000000000"))
                rigaConfigurazione.Add("tid", 0)
                rigaConfigurazione.Add("arc", 0)
                rigaConfigurazione.Add("ut", "")
                rigaConfigurazione.Add("uta", "")
                rigaConfigurazione.Add("client", 0)
                rigaConfigurazione.Add("tablename", "so_settings")
                rigaConfigurazione.Add("command", "insert")

                Dim rigaCvalues As New JObject

                rigaCvalues.Add("gguid", "10000000-0000-0000-0000-" & Format(1, "000000000000"))
                rigaCvalues.Add("tid", 0)
                rigaCvalues.Add("arc", 0)
                rigaCvalues.Add("ut", "")
                rigaCvalues.Add("uta", "0")
                rigaCvalues.Add("gguidp", "")
                rigaCvalues.Add("ind", 0)
                rigaCvalues.Add("tap", "")
                rigaCvalues.Add("dsp", "")
                rigaCvalues.Add("dsc", "")
                rigaCvalues.Add("dsq1", 0)
                rigaCvalues.Add("dsq2", 0)
                rigaCvalues.Add("utc", "")
                rigaCvalues.Add("tidc", 0)

                ' Only the keys checked below are copied into params. Missing keys are left out,
                ' and any other key in data is dropped.
                Dim params As New Dictionary(Of String, Object)
                If data.TryGetValue("SSEED", Nothing) = True Then
                    params.Add("SSEED", data("SSEED"))
                End If
                If data.TryGetValue("SEED", Nothing) = True Then
                    params.Add("SEED", data("SEED"))
                End If
                If data.TryGetValue("TEMPLATE", Nothing) = True Then
                    ' TEMPLATE is stored as 1 whatever value data holds for it.
                    params.Add("TEMPLATE", 1)
                End If
                If data.TryGetValue("LIM", Nothing) = True Then
                    params.Add("LIM", data("LIM"))
                End If
                If data.TryGetValue("BOXW", Nothing) = True Then
                    params.Add("BOXW", data("BOXW"))
                End If
                If data.TryGetValue("VIDEO", Nothing) = True Then
                    params.Add("VIDEO", data("VIDEO"))
                End If
                If data.TryGetValue("LHELP", Nothing) = True Then
                    params.Add("LHELP", data("LHELP"))
                End If
                If data.TryGetValue("TWE", Nothing) = True Then
                    params.Add("TWE", data("TWE"))
                End If
                If data.TryGetValue("DWE", Nothing) = True Then
                    params.Add("DWE", data("DWE"))
                End If
                If data.TryGetValue("TBWE", Nothing) = True Then
                    params.Add("TBWE", data("TBWE"))
                End If

                If data.TryGetValue("TBWE2", Nothing) = True Then
                    params.Add("TBWE2", data("TBWE2"))
                End If
                If data.TryGetValue("LBWE", Nothing) = True Then
                    params.Add("LBWE", data("LBWE"))
                End If

                If data.TryGetValue("ABWE", Nothing) = True Then
                    params.Add("ABWE", data("ABWE"))
                End If
                If data.TryGetValue("ABWE2", Nothing) = True Then
                    params.Add("ABWE2", data("ABWE2"))
                End If
                If data.TryGetValue("CSWE", Nothing) = True Then
                    params.Add("CSWE", data("CSWE"))
                End If
                If data.TryGetValue("PBWE", Nothing) = True Then
                    params.Add("PBWE", data("PBWE"))
                End If
                If data.TryGetValue("PBWE2", Nothing) = True Then
                    params.Add("PBWE2", data("PBWE2"))
                End If
                If data.TryGetValue("TCWE", Nothing) = True Then
                    params.Add("TCWE", data("TCWE"))
                End If
                If data.TryGetValue("DCWE", Nothing) = True Then
                    params.Add("DCWE", data("DCWE"))
                End If
                If data.TryGetValue("BCWE", Nothing) = True Then
                    params.Add("BCWE", data("BCWE"))
                End If
                If data.TryGetValue("BCWE2", Nothing) = True Then
                    params.Add("BCWE2", data("BCWE2"))
                End If
                If data.TryGetValue("BFCWE", Nothing) = True Then
                    params.Add("BFCWE", data("BFCWE"))
                End If
                If data.TryGetValue("BFCWE2", Nothing) = True Then
                    params.Add("BFCWE2", data("BFCWE2"))
                End If
                If data.TryGetValue("IMWE", Nothing) = True Then
                    params.Add("IMWE", data("IMWE"))
                End If

                If data.TryGetValue("CSDB", Nothing) = True Then
                    params.Add("CSDB", data("CSDB"))
                End If
                If data.TryGetValue("CTDB", Nothing) = True Then
                    params.Add("CTDB", data("CTDB"))
                End If

                If data.TryGetValue("TABLETRADFIELD", Nothing) = True Then
                    params.Add("TABLETRADFIELD", data("TABLETRADFIELD"))
                End If

                If data.TryGetValue("KEYTRADFIELD", Nothing) = True Then
                    params.Add("KEYTRADFIELD", data("KEYTRADFIELD"))
                End If

                If data.TryGetValue("SPECTRADFIELD", Nothing) = True Then
                    params.Add("SPECTRADFIELD", data("SPECTRADFIELD"))
                End If


                ' params goes into cvalues, and cvalues goes into the row, both as JSON strings.
                ' This is the same nesting the cleaning loop above parses.
                rigaCvalues.Add("param", JsonConvert.SerializeObject(params))

                rigaConfigurazione.Add("cvalues", JsonConvert.SerializeObject(rigaCvalues))

                ' A new JArray is created only when sync_box is absent. Otherwise the existing
                ' collection's add is called late-bound.
                If Not Pacchetto.ContainsKey("sync_box") Then Pacchetto.Add("sync_box", New JArray)

                ' The row is appended after the so_settings removal loop, so it survives.
                Pacchetto("sync_box").add(rigaConfigurazione)

            End If



        Catch ex As Exception
            ' The error code is fixed for every failure, and only the exception message varies.
            errore.CodiceErrore = "E276PP"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function


End Class
