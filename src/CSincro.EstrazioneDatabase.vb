' Builds the nested dictionary that describes one system's database for synchronization: general
' settings, table definitions, field definitions, users and a block of rows under "sync_box".
' EstraiDataBase opens the shared connection held on Sistema and then calls the so_tables,
' so_fields and so_users extractors. Each extractor merges rows read directly from its table with
' rows named by pending lo_syncbox entries of typeoperation 0. Every function first resets the
' ByRef error object, and on an exception sets its own error code and returns Nothing.
' EstraiDataBase treats Nothing from any step as failure and stops. The two Estrai_Del functions
' read lo_cleanbox instead and return only tid and name columns.
Imports Newtonsoft.Json

Partial Friend Class CSincro

    ''' <summary>
    ''' Returns Nothing on failure, with errore holding the code of whichever step failed. On
    ''' success it returns the keys "data", "tables", "fields", "users" and "sync_box". When
    ''' CopiaDati is True, "sync_box" comes from Estrai_SynBOX. Otherwise it holds the full contents
    ''' of a fixed list of configuration tables, after which PulisciEstrazioneDatabase cleans the
    ''' result.
    ''' </summary>
    Public Function EstraiDataBase(Sistema As CSistema, CopiaDati As Boolean, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        ' Cleared first so that a successful call never returns with an error left over from an
        ' earlier call.
        errore.Reset()
        Try

            '----------------------------------------
            'apro il database se non fosse aperto
            '----------------------------------------
            If IsNothing(Sistema.CN) Then
                ' The connection is created only once and kept on Sistema, so later calls and the
                ' extractors reuse it.
                Sistema.CN = New System.Data.OleDb.OleDbConnection
                ' The stored connection string contains the placeholder **VOLUME**, which is
                ' replaced with the program's volume before opening.
                Sistema.CN.ConnectionString = Replace(Sistema.StringaDataBase, "**VOLUME**", MMain.NT.VolumeProgramma)
                Sistema.CN.Open()
            End If
            ' Covers a connection object that exists but was closed since it was created.
            If Sistema.CN.State = ConnectionState.Closed Then Sistema.CN.Open()
            ' TID 0 with EstraiTutto True makes each extractor read every row whose tid is at
            ' least 0, whatever VerSync is. Each extractor resets errore itself, so when one
            ' returns Nothing the error it reports is its own.
            Dim dtTables = Me.Estrai_SynTabelle(Sistema, 0, True, errore)
            If IsNothing(dtTables) Then Return Nothing

            Dim dtFields = Me.Estrai_SynCampi(Sistema, 0, True, errore)
            If IsNothing(dtFields) Then Return Nothing

            Dim dtUsers = Me.Estrai_SynUtenti(Sistema, 0, True, errore)
            If IsNothing(dtUsers) Then Return Nothing

            Dim Dati As New Dictionary(Of String, Object)
            Dim dt_data As New Dictionary(Of String, Object)
            ' Short keys map to values taken from Sistema and MMain; the receiving side must use
            ' these exact key strings.
            dt_data.Add("SSEED", MMain.SuperSEME)
            dt_data.Add("TEMPLATE", 1)
            dt_data.Add("SEED", Sistema.Seme)
            dt_data.Add("ETI", Sistema.Etichetta)
            dt_data.Add("NF", Sistema.NomeFile)
            ' The data limits are serialized to JSON and passed through MMain.NT.CRIPTA before
            ' being stored, so this entry is a string rather than an object.
            dt_data.Add("LIM", MMain.NT.CRIPTA(JsonConvert.SerializeObject(Sistema.LimitiDati), ""))
            ' The export time uses Now.ToString, so its format follows the current culture of the
            ' machine.
            dt_data.Add("DATE", Now.ToString)
            dt_data.Add("WELCOME", MMain.NT.CONVBO(Sistema.VediBenvenuto))
            dt_data.Add("BOXW", Sistema.BoxBenvenuto)
            dt_data.Add("VIDEO", Sistema.Video)
            dt_data.Add("LHELP", Sistema.LinkGuida)
            dt_data.Add("TWE", Sistema.TitoloBenvenuto)
            dt_data.Add("TLOGO", Sistema.TipoLogo)
            dt_data.Add("DWE", Sistema.DescrizioneBenvenuto)
            dt_data.Add("TBWE", Sistema.TestoPulsanteBenvenuto)
            dt_data.Add("TBWE2", Sistema.TestoPulsanteBenvenuto2)
            dt_data.Add("LBWE", Sistema.LinkPulsanteBenvenuto)
            dt_data.Add("ABWE", Sistema.AzionePulsanteBenvenuto)
            dt_data.Add("ABWE2", Sistema.AzionePulsanteBenvenuto2)
            dt_data.Add("PBWE", Sistema.ParametroPulsanteBenvenuto)
            dt_data.Add("PBWE2", Sistema.ParametroPulsanteBenvenuto2)
            ' Colors are stored as ARGB integers from ToArgb, so they survive JSON serialization
            ' as plain numbers.
            dt_data.Add("CSWE", Sistema.ColoreSfondoBenvenuto.ToArgb())
            dt_data.Add("TCWE", Sistema.ColoreTitoloBenvenuto.ToArgb())
            dt_data.Add("DCWE", Sistema.ColoreDescrizioneBenvenuto.ToArgb())
            dt_data.Add("BCWE", Sistema.ColorePulsanteBenvenuto.ToArgb())
            dt_data.Add("BCWE2", Sistema.ColorePulsanteBenvenuto2.ToArgb())
            dt_data.Add("BFCWE", Sistema.ColoreTestoPulsanteBenvenuto.ToArgb())
            dt_data.Add("BFCWE2", Sistema.ColoreTestoPulsanteBenvenuto2.ToArgb())
            dt_data.Add("IMWE", Sistema.IndiceImmagineBenvenuto)
            dt_data.Add("CSDB", Sistema.ColoreSfondoFasciaDB.ToArgb())
            dt_data.Add("CTDB", Sistema.ColoreTestoFasciaDB.ToArgb())
            dt_data.Add("TABLETRADFIELD", Sistema.TabellaTraduzioniDataBase)
            dt_data.Add("KEYTRADFIELD", Sistema.CampoChiaveTraduzioniDataBase)
            dt_data.Add("SPECTRADFIELD", Sistema.CampoSpecialeTraduzioniDataBase)
            dt_data.Add("webview_link", Sistema.welcomewebview_linkweb)
            dt_data.Add("webview_html", Sistema.welcomewebview_html)
            dt_data.Add("webview_htmltable", Sistema.welcomewebview_tabellahtml)
            dt_data.Add("webview_htmlfield", Sistema.welcomewebview_campohtml)
            dt_data.Add("webview_recordgguid", Sistema.welcomewebview_gguidrecord)
            dt_data.Add("webview_gguidscript", Sistema.welcomewebview_gguidscript)
            ' Dictionary.Add throws on a duplicate key; that would be caught below and reported as
            ' E067.
            Dati.Add("data", dt_data)
            Dati.Add("tables", dtTables)
            Dati.Add("fields", dtFields)
            Dati.Add("users", dtUsers)

            If CopiaDati Then
                Dim dtBox = Me.Estrai_SynBOX(Sistema, 0, errore, Nothing, Nothing)
                If IsNothing(dtBox) Then Return Nothing
                Dati.Add("sync_box", dtBox)
            Else

                ' The order of this list sets the order of rows in "sync_box": all rows of
                ' so_counters come first, then so_lists, and so on.
                Dim tables As New List(Of String)
                tables.Add("so_counters")
                tables.Add("so_lists")
                tables.Add("so_schemes")
                tables.Add("so_schemesmo")
                tables.Add("so_prints")
                tables.Add("so_scripts")
                tables.Add("so_scriptslua")
                tables.Add("so_forms")
                tables.Add("so_allocators")
                tables.Add("so_constant")
                tables.Add("so_archives")
                tables.Add("so_mails")
                tables.Add("so_trees")
                tables.Add("so_categories")
                tables.Add("so_reports")
                Dim rws As New List(Of Object)
                For Each table In tables
                    ' Each table is read in full with SELECT *, and the table name is passed along
                    ' as NomeTabella. A single failing table aborts the whole extraction.
                    Dim dtBox = Me.Estrai_RigheXSynBOX(Sistema, "SELECT * FROM " & table, table, errore)
                    If IsNothing(dtBox) Then Return Nothing
                    ' Rows from all tables are flattened into one list rather than grouped by
                    ' table.
                    For Each row In dtBox
                        rws.Add(row)
                    Next
                Next
                Dati.Add("sync_box", rws)

                ' Cleaning works on the whole Dati dictionary; a False result discards everything
                ' and returns Nothing.
                If PulisciEstrazioneDatabase(Dati, Sistema, errore) = False Then Return Nothing

            End If

            Return Dati


        Catch ex As Exception
            ' Any exception not handled by a called extractor ends here, including failures while
            ' opening the connection.
            errore.CodiceErrore = "E067"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns so_users rows as dictionaries of column name to value, with nulls passed through
    ''' MMain.DB.ControllaNull. Pending lo_syncbox entries name users either by gguid or by "*"
    ''' followed by the numeric id. Entries already covered by the main query are dropped. Each
    ''' remaining entry triggers its own lookup, so those users are included even when the main
    ''' query is skipped.
    ''' </summary>
    Public Function Estrai_SynUtenti(Sistema As CSistema, TID As Double, EstraiTutto As Boolean, ByRef errore As CPocketSell.CErrore) As List(Of Object)
        errore.Reset()
        Try
            Dim dtBox As System.Data.DataTable = Nothing
            '------------------------------------------
            'NUOVA IMPLEMENTAZIONE DEL METODO
            'CONTROLLO SE LO UTENTE VA AGGIUNTO ANCHE NEL QUERY
            '------------------------------------------
            If Sistema.TipoDB = CDati.TipoDataBase.Access Then
                ' Access filters in HAVING, while other databases filter in WHERE. Both give one
                ' row per distinct gguid of so_users with typeoperation 0, so each key appears in
                ' the list only once.
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox GROUP BY tablename, gguid, typeoperation HAVING typeoperation=0 AND tablename='so_users'")
            Else
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox WHERE typeoperation=0 AND tablename='so_users' GROUP BY tablename, gguid, typeoperation")
            End If
            Dim SyncBox As New List(Of String)
            For Each row As System.Data.DataRow In dtBox.Rows
                SyncBox.Add(row("gguid"))
            Next
            Dim EstrattiInRecords As New List(Of Object)

            ' The main query runs only for sync version 1 or a full extraction. Otherwise the
            ' result holds just the users named in lo_syncbox.
            If Sistema.VerSync = 1 Or EstraiTutto Then
                ' TID is concatenated into the SQL. Rows are ordered by ind, so this part of the
                ' output follows that column.
                Dim dtTables = Sistema.Tabella("SELECT * FROM so_users where tid >= " & TID & " ORDER BY ind")
                For Each row As System.Data.DataRow In dtTables.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtTables.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                    ' Removing keys already emitted prevents duplicates. For example, a user with
                    ' id 12 removes the entry "*12", and its gguid entry as well. A single Remove
                    ' is enough because the grouped query gives distinct keys.
                    If SyncBox.Contains("*" & row("id").ToString) Then SyncBox.Remove("*" & row("id").ToString)
                    If SyncBox.Contains(row("gguid")) Then SyncBox.Remove(row("gguid"))
                Next
            End If

            ' AGGIUNTA DI TUTTE LE RIGHE A CUI HO CAMBIATO L'ELIMINATO DA PC, ma non ho propagato il cambimento alle tabelle o ai campi
            For Each qsb In SyncBox
                Dim dtX As System.Data.DataTable
                ' A leading "*" marks an id-based key. For example, "*12" becomes the query where
                ' id=12; Mid(qsb, 2) drops the "*".
                If Mid(qsb, 1, 1) = "*" Then
                    dtX = Sistema.Tabella("SELECT * FROM so_users where id=" & Mid(qsb, 2))
                Else
                    ' Single quotes are doubled so the gguid stays one SQL string literal.
                    dtX = Sistema.Tabella("SELECT * FROM so_users where gguid='" & Replace(qsb, "'", "''") & "'")
                End If
                ' A key with no matching row adds nothing. A key matching several rows adds all of
                ' them, after the rows from the main query.
                For Each row As System.Data.DataRow In dtX.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtX.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                Next
            Next
            Return EstrattiInRecords

        Catch ex As Exception
            errore.CodiceErrore = "E068"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try


    End Function

    ''' <summary>
    ''' Same merge as for users, applied to so_tables. Here a "*" key carries the table name instead
    ''' of an id. Table definitions with a nonzero eli reach the output only through lo_syncbox
    ''' entries, because the main query keeps eli=0 only.
    ''' </summary>
    Public Function Estrai_SynTabelle(Sistema As CSistema, TID As Double, EstraiTutto As Boolean, ByRef errore As CPocketSell.CErrore) As List(Of Object)
        errore.Reset()
        Try
            Dim dtBox As System.Data.DataTable = Nothing
            If Sistema.TipoDB = CDati.TipoDataBase.Access Then
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox GROUP BY tablename, gguid, typeoperation HAVING typeoperation=0 AND tablename='so_tables'")
            Else
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox WHERE typeoperation=0 AND tablename='so_tables' GROUP BY tablename, gguid, typeoperation")
            End If
            Dim SyncBox As New List(Of String)
            For Each row As System.Data.DataRow In dtBox.Rows
                SyncBox.Add(row("gguid"))
            Next

            Dim EstrattiInRecords As New List(Of Object)

            If Sistema.VerSync = 1 Or EstraiTutto Then
                Dim dtTables = Sistema.Tabella("SELECT * FROM so_tables where eli=0 AND tid >= " & TID & " ORDER BY ind")
                For Each row As System.Data.DataRow In dtTables.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtTables.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                    ' The name-based key is "*" plus tablename; for a table named ABC the entry
                    ' "*ABC" is dropped here.
                    If SyncBox.Contains("*" & row("tablename")) Then SyncBox.Remove("*" & row("tablename"))
                    If SyncBox.Contains(row("gguid")) Then SyncBox.Remove(row("gguid"))
                Next
            End If

            ' AGGIUNTA DI TUTTE LE RIGHE A CUI HO CAMBIATO L'ELIMINATO DA PC, ma non ho propagato il cambimento alle tabelle o ai campi
            For Each qsb In SyncBox
                Dim dtX As System.Data.DataTable
                If Mid(qsb, 1, 1) = "*" Then
                    ' For "*ABC", Mid(qsb, 2) gives ABC, which is quoted and escaped before the
                    ' lookup by tablename.
                    dtX = Sistema.Tabella("SELECT * FROM so_tables where tablename='" & Replace(Mid(qsb, 2), "'", "''") & "'")
                Else
                    dtX = Sistema.Tabella("SELECT * FROM so_tables where gguid='" & Replace(qsb, "'", "''") & "'")
                End If
                For Each row As System.Data.DataRow In dtX.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtX.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                Next
            Next
            Return EstrattiInRecords
        Catch ex As Exception
            ' Each extractor uses a distinct error code so the caller can tell which step failed.
            errore.CodiceErrore = "E069"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns table removals queued in lo_cleanbox, marked by gguidrif '1', in TID order. Each
    ''' record keeps only tid and tablename; an empty table gives an empty list, not Nothing.
    ''' </summary>
    Public Function Estrai_DelSynTabelle(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As List(Of Object)
        errore.Reset()
        Try
            Dim EstrattiInRecords As New List(Of Object)


            Dim dtTables = Sistema.Tabella("SELECT * FROM lo_cleanbox WHERE gguidrif = '1' ORDER BY TID")
            For Each row As System.Data.DataRow In dtTables.Rows
                Dim riga As New Dictionary(Of String, Object)
                riga.Add("tid", row("tid"))
                riga.Add("tablename", row("tablename"))
                EstrattiInRecords.Add(riga)
            Next

            Return EstrattiInRecords
        Catch ex As Exception
            errore.CodiceErrore = "E070C"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns field removals queued in lo_cleanbox with gguidrif '2', in TID order. Here tablename
    ''' holds "table|field".
    ''' </summary>
    Public Function Estrai_DelSynCampi(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As List(Of Object)
        errore.Reset()
        Try
            Dim EstrattiInRecords As New List(Of Object)


            Dim dtTables = Sistema.Tabella("SELECT * FROM lo_cleanbox WHERE gguidrif = '2' ORDER BY TID")
            For Each row As System.Data.DataRow In dtTables.Rows
                Dim riga As New Dictionary(Of String, Object)
                ' For "T|F", LL is {"T","F"}, giving tablename T and fieldname F. With "T|F|X", X
                ' is ignored. A value without "|" gives one element and the row is skipped
                ' silently.
                Dim LL = Split(row("tablename"), "|")
                If LL.Length >= 2 Then
                    riga.Add("tid", row("tid"))
                    riga.Add("tablename", LL(0))
                    riga.Add("fieldname", LL(1))
                    EstrattiInRecords.Add(riga)
                End If
            Next

            Return EstrattiInRecords
        Catch ex As Exception
            errore.CodiceErrore = "E070B"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same merge as for tables and users, applied to so_fields. Here a "*" key names a field as
    ''' "*table|field". The main query has no eli filter, so it returns every field whose tid is at
    ''' least TID.
    ''' </summary>
    Public Function Estrai_SynCampi(Sistema As CSistema, TID As Double, EstraiTutto As Boolean, ByRef errore As CPocketSell.CErrore) As List(Of Object)
        errore.Reset()
        Try
            Dim dtBox As System.Data.DataTable = Nothing
            If Sistema.TipoDB = CDati.TipoDataBase.Access Then
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox GROUP BY tablename, gguid, typeoperation HAVING typeoperation=0 AND tablename='so_fields'")
            Else
                dtBox = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox WHERE typeoperation=0 AND tablename='so_fields' GROUP BY tablename, gguid, typeoperation")
            End If
            Dim SyncBox As New List(Of String)
            For Each row As System.Data.DataRow In dtBox.Rows
                SyncBox.Add(row("gguid"))
            Next

            Dim EstrattiInRecords As New List(Of Object)

            If Sistema.VerSync = 1 Or EstraiTutto Then
                Dim dtTables = Sistema.Tabella("SELECT * FROM so_fields where tid >= " & TID & " ORDER BY ind")
                For Each row As System.Data.DataRow In dtTables.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtTables.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                    ' The composite key is built the same way it is parsed below. For table T and
                    ' field F, the entry "*T|F" is removed.
                    If SyncBox.Contains("*" & row("tablename") & "|" & row("fieldname")) Then SyncBox.Remove("*" & row("tablename") & "|" & row("fieldname"))
                    If SyncBox.Contains(row("gguid")) Then SyncBox.Remove(row("gguid"))
                Next
            End If

            ' AGGIUNTA DI TUTTE LE RIGHE A CUI HO CAMBIATO L'ELIMINATO DA PC, ma non ho propagato il cambimento alle tabelle o ai campi
            For Each qsb In SyncBox
                Dim dtX As System.Data.DataTable
                If Mid(qsb, 1, 1) = "*" Then
                    ' For "*T|F", LL is {"T","F"}. A "*" key with no "|" leaves LL with one
                    ' element, so LL(1) throws, and the whole call ends with E070.
                    Dim LL = Split(Mid(qsb, 2), "|")
                    dtX = Sistema.Tabella("SELECT * FROM so_fields where tablename='" & Replace(LL(0), "'", "''") & "' and fieldname='" & Replace(LL(1), "'", "''") & "'")
                Else
                    dtX = Sistema.Tabella("SELECT * FROM so_fields where gguid='" & Replace(qsb, "'", "''") & "'")
                End If
                For Each row As System.Data.DataRow In dtX.Rows
                    Dim riga As New Dictionary(Of String, Object)
                    For Each colonna As System.Data.DataColumn In dtX.Columns
                        riga.Add(colonna.ColumnName, MMain.DB.ControllaNull(colonna, row(colonna.ColumnName)))
                    Next
                    EstrattiInRecords.Add(riga)
                Next
            Next
            Return EstrattiInRecords
        Catch ex As Exception
            errore.CodiceErrore = "E070"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the given SQL and hands the resulting DataTable to the Estrai_RigheXSynBOX overload
    ''' that takes a DataTable. NomeTabella and the two optional navigation controls are passed to
    ''' it unchanged. An exception thrown while running the query is caught here and reported as
    ''' E277.
    ''' </summary>
    Public Function Estrai_RigheXSynBOX(Sistema As CSistema, StringaSQL As String, NomeTabella As String, ByRef errore As CPocketSell.CErrore, Optional NavEtichetta As DevExpress.XtraBars.Navigation.NavButton = Nothing, Optional BarraEtichetta As DevExpress.XtraBars.Navigation.TileNavPane = Nothing) As List(Of Object)
        errore.Reset()
        Try
            Dim dtExport As System.Data.DataTable
            dtExport = Sistema.Tabella(StringaSQL)
            Return Estrai_RigheXSynBOX(Sistema, dtExport, NomeTabella, errore, NavEtichetta, BarraEtichetta)
        Catch ex As Exception
            errore.CodiceErrore = "E277"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

End Class
