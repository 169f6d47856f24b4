Imports System.IO
Imports Newtonsoft.Json.Linq

Partial Friend Class CSincro
    ''' <summary>
    ''' Builds one "insert" sync record for a row. The envelope keys copy the row's gguid, tid, arc,
    ''' ut and uta columns and add the client flag, the table name and the command. All column
    ''' values then go into a separate dictionary that is sent as JSON text under "cvalues". A
    ''' missing envelope column or a failing conversion raises an exception. The catch turns that
    ''' into E278A and returns Nothing, which makes Estrai_RigheXSynBOX stop the whole table.
    ''' </summary>
    Public Function Estrai_RigaXSynBOX(ByVal Sistema As CSistema, ByVal Riga As DataRow, ByVal NomeTabella As String, ByVal Tabella As DataTable, ByVal Campi As Dictionary(Of String, CDati.TipoCampo), ByVal Rielabora As Integer, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        Try

            Dim DatiTrasmettere As New Dictionary(Of String, Object)

            DatiTrasmettere.Add("gguid", Riga("gguid"))
            DatiTrasmettere.Add("tid", Riga("tid"))
            DatiTrasmettere.Add("arc", Riga("arc"))
            DatiTrasmettere.Add("ut", Riga("ut"))
            DatiTrasmettere.Add("uta", Riga("uta"))
            ' Rielabora is computed once per table by the caller from Sistema.RielaboraDatiCloud2
            ' and is repeated in every record.
            DatiTrasmettere.Add("client", Rielabora)
            DatiTrasmettere.Add("tablename", NomeTabella)
            DatiTrasmettere.Add("command", "insert")

            Dim ValoriTrasmessi As New Dictionary(Of String, Object)

            ' The loop walks the table's real columns, not the so_fields list, so columns that
            ' have no so_fields entry are still sent by the ElseIf branch below.
            For Each campo As DataColumn In Tabella.Columns
                If Campi.ContainsKey(campo.ColumnName) Then
                    'ho un campo del database
                    Select Case Campi(campo.ColumnName)
                        ' Counter fields use ControllaNull instead of ControllaNullSYNC and are
                        ' never encrypted, because Continue For skips the check below.
                        Case CDati.TipoCampo.ContatoreGlobale
                            ValoriTrasmessi.Add(campo.ColumnName, MMain.DB.ControllaNull(campo, Riga(campo.ColumnName)))
                            Continue For
                        Case CDati.TipoCampo.Data
                            ' A date is sent as the number MMain.NT.TidToNum returns, and a DBNull
                            ' date is sent as 0, so this field always carries a number.
                            If Not (IsDBNull(Riga(campo.ColumnName))) Then
                                ValoriTrasmessi.Add(campo.ColumnName, MMain.NT.TidToNum(Riga(campo.ColumnName)))
                                Continue For
                            Else
                                ValoriTrasmessi.Add(campo.ColumnName, 0)
                                Continue For
                            End If

                    End Select
                    ' The lookup key is "table|column", e.g. "orders|notes", the same format
                    ' ElencoCampiFileImmagini uses for its keys. Only fields not handled by the
                    ' Select Case reach this test.
                    If CampiCriptati.Contains(NomeTabella & "|" & campo.ColumnName) Then
                        ValoriTrasmessi.Add(campo.ColumnName, Cripta(MMain.DB.ControllaNullSYNC(campo, Riga(campo.ColumnName))))
                    Else
                        ValoriTrasmessi.Add(campo.ColumnName, MMain.DB.ControllaNullSYNC(campo, Riga(campo.ColumnName)))


                    End If
                ElseIf campo.DataType.ToString <> "System.Byte[]" Then
                    ValoriTrasmessi.Add(campo.ColumnName, Riga(campo.ColumnName))
                End If
            Next
            ' cvalues holds a JSON string, not a nested object, so the receiver must parse it a
            ' second time.
            DatiTrasmettere.Add("cvalues", Newtonsoft.Json.JsonConvert.SerializeObject(ValoriTrasmessi))

            Return DatiTrasmettere
        Catch ex As Exception
            errore.CodiceErrore = "E278A"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Converts every non-deleted row of Tabella into an insert record, in row order. Field types
    ''' are read once per call and shared by all rows. When both UI controls are passed, a progress
    ''' caption is updated every few rows. The first row that fails ends the call with Nothing, and
    ''' errore keeps that row's code (E278A). An exception here gives E278.
    ''' </summary>
    Public Function Estrai_RigheXSynBOX(ByVal Sistema As CSistema, ByVal Tabella As DataTable, ByVal NomeTabella As String, ByRef errore As CPocketSell.CErrore, Optional ByVal NavEtichetta As DevExpress.XtraBars.Navigation.NavButton = Nothing, Optional ByVal BarraEtichetta As DevExpress.XtraBars.Navigation.TileNavPane = Nothing) As List(Of Object)
        errore.Reset()
        Try
            Dim ListaDatiTrasmettere As New List(Of Object)
            Dim Rielabora As Integer = MMain.NT.CONVBO(Sistema.RielaboraDatiCloud2)
            ' If the so_fields query fails, the dictionary comes back empty, and every column is
            ' then sent raw by Estrai_RigaXSynBOX.
            Dim Campi As Dictionary(Of String, CDati.TipoCampo) = Sistema.ElencoTipoCampi(NomeTabella)
            Dim recordTOT As Single
            Dim recordLetti As Integer
            ' recordTOT counts deleted rows too, while recordLetti counts only the rows processed,
            ' so the last caption can show, for example, 98/100.
            recordTOT = Tabella.Rows.Count
            recordLetti = 0
            ' The counter starts at 11, so the first row refreshes the caption whenever
            ' segnainterazioni is below 12. After each reset to 0, the caption refreshes every
            ' segnainterazioni+1 rows. With 10, for example, it refreshes at rows 1, 12 and 23.
            Dim righe As Integer = 11
            Dim barraAttiva As Boolean = False
            ' The caption is updated only when both controls are supplied. Passing just one of
            ' them turns progress off.
            If Not IsNothing(NavEtichetta) And Not IsNothing(BarraEtichetta) Then barraAttiva = True

            For Each riga As DataRow In Tabella.Rows
                ' Deleted rows are skipped, because reading the columns of a deleted DataRow
                ' throws.
                If riga.RowState <> DataRowState.Deleted Then
                    If barraAttiva Then
                        righe += 1
                        recordLetti += 1
                        If righe > segnainterazioni Then
                            ' BeginUpdate/EndUpdate wrap the caption change. MMain.FM.Refresh is
                            ' then called only when FM is set.
                            BarraEtichetta.BeginUpdate()
                            NavEtichetta.Caption = MMain.NT.TR("PREPAREDATATABLESYNC") & " " & NomeTabella & " (" & recordLetti & "/" & recordTOT & ")"
                            BarraEtichetta.EndUpdate()

                            If Not IsNothing(MMain.FM) Then MMain.FM.Refresh()
                            righe = 0
                        End If

                    End If
                    ' errore is passed ByRef, so a row failure's E278A reaches this method's
                    ' caller unchanged.
                    Dim DatiTrasmettere As Dictionary(Of String, Object) = Estrai_RigaXSynBOX(Sistema, riga, NomeTabella, Tabella, Campi, Rielabora, errore)
                    If IsNothing(DatiTrasmettere) Then
                        Return Nothing
                    End If
                    ListaDatiTrasmettere.Add(DatiTrasmettere)

                End If

            Next
            Return ListaDatiTrasmettere
        Catch ex As Exception
            errore.CodiceErrore = "E278"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Selects the rows whose tid is at least TID, ordered by ind, and converts them with
    ''' Estrai_RigheXSynBOX. For example, TID 1000 includes a row with tid 1000. If the query fails,
    ''' Sistema.Tabella returns Nothing, and the row extraction's catch then reports E278. Only an
    ''' exception raised here gives E071.
    ''' </summary>
    Public Function Estrai_TabellaXSynBOX(ByVal Sistema As CSistema, ByVal TID As Double, ByVal NomeTabella As String, ByRef errore As CPocketSell.CErrore, Optional ByVal NavEtichetta As DevExpress.XtraBars.Navigation.NavButton = Nothing, Optional ByVal BarraEtichetta As DevExpress.XtraBars.Navigation.TileNavPane = Nothing) As List(Of Object)
        errore.Reset()
        Dim Tabella As DataTable
        Dim ListaDatiTrasmettere As New List(Of Object)
        Try
            Tabella = Sistema.Tabella("SELECT * FROM " & NomeTabella & " where tid >=" & TID & "  ORDER BY ind")

            ListaDatiTrasmettere = Estrai_RigheXSynBOX(Sistema, Tabella, NomeTabella, errore, NavEtichetta, BarraEtichetta)
            If IsNothing(ListaDatiTrasmettere) Then
                Return Nothing
            End If
            Return ListaDatiTrasmettere
        Catch ex As Exception
            errore.CodiceErrore = "E071"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Builds the whole outgoing batch. First come the insert records of each table listed in
    ''' so_tables (eli=0, by ind), all filtered by TID. Then comes one "delete" record per
    ''' lo_cleanbox row, which is not filtered by TID. Inserts always come before deletes in the
    ''' returned list. A failing table aborts everything with Nothing and leaves that table's error
    ''' code in errore.
    ''' </summary>
    Public Function Estrai_SynBOX(ByVal Sistema As CSistema, ByVal TID As Double, ByRef errore As CPocketSell.CErrore, Optional ByVal NavEtichetta As DevExpress.XtraBars.Navigation.NavButton = Nothing, Optional ByVal BarraEtichetta As DevExpress.XtraBars.Navigation.TileNavPane = Nothing) As List(Of Object)
        Dim Tabella As DataTable
        errore.Reset()

        Try
            Tabella = Sistema.Tabella("SELECT * FROM so_tables where eli=0  ORDER BY ind")
            Dim ListaDatiTrasmettere As New List(Of Object)


            For Each riga As DataRow In Tabella.Rows
                If riga.RowState <> 0 Then
                    Dim lista As List(Of Object) = Estrai_TabellaXSynBOX(Sistema, TID, riga("tablename"), errore, NavEtichetta, BarraEtichetta)
                    ' The error code set by the table or row level is kept; this method does not
                    ' overwrite it.
                    If IsNothing(lista) Then
                        Return Nothing
                    End If
                    For Each obj In lista
                        ListaDatiTrasmettere.Add(obj)
                    Next

                End If
            Next

            Dim Rielabora As Integer = MMain.NT.CONVBO(Sistema.RielaboraDatiCloud2)

            ' Rows whose gguidrif is '1' or '2' are excluded. Every other row is sent, ordered by
            ' TID.
            Tabella = Sistema.Tabella("SELECT * FROM lo_cleanbox WHERE gguidrif <> '1' and gguidrif <> '2' ORDER BY TID")
            For Each riga As DataRow In Tabella.Rows

                Dim DatiTrasmettere As New Dictionary(Of String, Object)

                ' gguidrif and tablename are trimmed of surrounding spaces here, while insert
                ' records send gguid exactly as stored.
                DatiTrasmettere.Add("gguid", Trim(riga("gguidrif")))
                DatiTrasmettere.Add("tid", riga("tid"))
                DatiTrasmettere.Add("arc", riga("arc"))
                DatiTrasmettere.Add("ut", riga("ut"))
                DatiTrasmettere.Add("uta", riga("uta"))
                DatiTrasmettere.Add("client", Rielabora)
                DatiTrasmettere.Add("tablename", Trim(riga("tablename")))
                ' Delete records carry no cvalues key; only the envelope identifies what to
                ' remove.
                DatiTrasmettere.Add("command", "delete")

                ListaDatiTrasmettere.Add(DatiTrasmettere)
            Next

            Return ListaDatiTrasmettere
        Catch ex As Exception
            errore.CodiceErrore = "E072"
            errore.MessaggioErrore = ex.Message
            Return Nothing

        End Try
    End Function


    ''' <summary>
    ''' Scans the so_fields entries of type 21 and parses each one's param JSON. For every "state"
    ''' entry with a non-empty "mov" array, the field's table is registered in TabelleRicalcolo with
    ''' the field's name. "table-field" is added to CampiSottoRicalcolo, and each mov's TA table is
    ''' mapped to the parent table in SottoTabelleRicalcolo. All three collections are ByRef and
    ''' filled without being cleared. There is no Try, so malformed JSON or a missing "state" or
    ''' "mov" key throws to the caller.
    ''' </summary>
    Public Sub EstraiDocumentiStato(ByVal Sistema As CSistema, ByRef TabelleRicalcolo As Dictionary(Of String, DatTabellaRicalcolo), ByRef SottoTabelleRicalcolo As Dictionary(Of String, String), ByRef CampiSottoRicalcolo As List(Of String))
        Dim TabellaCampi As DataTable = Sistema.Tabella("SELECT fieldname,tablename,param FROM so_fields WHERE fieldtype=21 AND eli=0")
        For Each riga As DataRow In TabellaCampi.Rows
            Dim parametri As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(riga("param"))
            ' After deserializing to Dictionary(Of String, Object), the nested "state" array is a
            ' JArray of JObject items.
            For Each stat As JObject In parametri("state")
                If stat("mov").Count > 0 Then
                    If Not TabelleRicalcolo.ContainsKey(riga("tablename")) Then
                        Dim DatTabella As New DatTabellaRicalcolo
                        DatTabella.NomeTabella = riga("tablename")
                        DatTabella.NomiCampi = New List(Of String)
                        DatTabella.NomiCampi.Add(riga("fieldname"))
                        DatTabella.SottoTabella = New List(Of String)
                        ' Parametri keeps the param of the first field registered for the table;
                        ' later fields of the same table add only their names.
                        DatTabella.Parametri = parametri
                        TabelleRicalcolo.Add(riga("tablename"), DatTabella)
                    ElseIf Not TabelleRicalcolo(riga("tablename")).NomiCampi.Contains(riga("fieldname")) Then
                        TabelleRicalcolo(riga("tablename")).NomiCampi.Add(riga("fieldname"))
                    End If
                    If Not CampiSottoRicalcolo.Contains(riga("tablename") & "-" & riga("fieldname")) Then
                        CampiSottoRicalcolo.Add(riga("tablename") & "-" & riga("fieldname"))
                    End If
                    For Each lin As JObject In stat("mov")
                        ' The first table to claim a TA wins. If TA is already mapped elsewhere,
                        ' it is not added to this table's SottoTabella either.
                        If Not SottoTabelleRicalcolo.ContainsKey(lin("TA").ToString) Then
                            SottoTabelleRicalcolo.Add(lin("TA").ToString, riga("tablename"))
                            If Not TabelleRicalcolo(riga("tablename")).SottoTabella.Contains(lin("TA").ToString) Then
                                TabelleRicalcolo(riga("tablename")).SottoTabella.Add(lin("TA").ToString)
                            End If
                        End If

                    Next

                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Writes a package of records into a local table. A table not in ListaTabelle is ignored and
    ''' returns True. For each object in values_list, a record matching the keys_list fields is
    ''' looked up; a match is updated, otherwise a new row is inserted first. Every property of the
    ''' object that names a known field is then written with a fresh tid. The first failing command
    ''' returns False with E203 or E150 in errore, unlogged because Registra is False.
    ''' </summary>
    Public Function InstallaPacchettoDati(ByVal settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, ByVal Pacchetto As Dictionary(Of String, Object), ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try
            If Not Sistema.ListaTabelle.Contains(Pacchetto("tablename").ToString) Then
                Return True
            End If
            Dim tbcampi As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(Sistema, Pacchetto("tablename").ToString)
            Dim Keys As New List(Of String)
            For Each chiave In Pacchetto("keys_list")
                Keys.Add(chiave.ToString)
            Next

            For Each valo As JObject In Pacchetto("values_list")
                Dim GGUID As String = ""
                Dim trovato As Boolean = False
                Dim StringaSql As String = ""
                Dim Campi As List(Of String) = valo.Properties.Select(Function(x) x.Name).ToList
                ' With an empty keys_list, no lookup is made and every value inserts a new row.
                If Keys.Count > 0 Then
                    StringaSql = "SELECT gguid FROM " & Pacchetto("tablename").ToString & " WHERE "

                    For Each chiave In Keys
                        ' Key names not present in the table's metadata are skipped. If none
                        ' match, trovato stays False and a new row is inserted.
                        If tbcampi.Campi.ContainsKey(chiave) Then
                            StringaSql += chiave & "=" & MMain.DB.PreparaCampoDaSincronizzatore(tbcampi.Campi(chiave).TipoCampo, Sistema.TipoDB, valo(chiave)) & " AND "
                            trovato = True
                        End If

                    Next

                    If trovato Then
                        ' Removes the trailing " AND " (5 characters). For example, "…WHERE a=1
                        ' AND b='x' AND " becomes "…WHERE a=1 AND b='x'".
                        StringaSql = Mid(StringaSql, 1, Len(StringaSql) - 5)
                        Dim Tabella As DataTable = Sistema.Tabella(StringaSql)
                        If Tabella.Rows.Count > 0 Then
                            ' If several rows match the keys, the first returned row's gguid is
                            ' updated.
                            GGUID = Tabella.Rows(0)("gguid")
                        Else
                            trovato = False
                        End If

                    End If
                End If

                If Not trovato Then
                    'inserimento nuova Riga
                    GGUID = Guid.NewGuid.ToString
                    ' The new row starts with fixed defaults: utc, tidc and uta from the current
                    ' user and clock, eli and arc 0, ind from RecuperaIND, and blank or zero
                    ' values for the remaining columns.
                    If Not Sistema.EseguiSQL("INSERT INTO " & Pacchetto("tablename").ToString & "(gguid,utc,tidc,uta,eli,arc,ind,tap,gguidp,dsp,dsc,dsq1,dsq2) VALUES ('" & GGUID & "','" & MMain.NT.CONVAP(Sistema.NomeUtente) & "'," & MMain.NT.NTID & ",'" & Sistema.IDUtente & "',0,0," & MMain.DB.RecuperaIND(Pacchetto("tablename").ToString, Sistema) & ",'','','','',0,0)", errore, "203", False) Then Return (False)


                End If
                'Aggiorno i campi
                trovato = False
                ' The same gguid is used whether the row was found or just inserted, so the field
                ' values below always reach one row.
                StringaSql = "UPDATE " & Pacchetto("tablename").ToString & " SET "
                For Each chiave In Campi
                    If tbcampi.Campi.ContainsKey(chiave) Then
                        StringaSql += chiave & "=" & MMain.DB.PreparaCampoDaSincronizzatore(tbcampi.Campi(chiave).TipoCampo, Sistema.TipoDB, valo(chiave)) & ","
                        trovato = True
                    End If
                Next

                ' Appending tid absorbs the trailing comma left by the loop, e.g. "UPDATE t SET
                ' a=1,b='x', tid=… WHERE gguid='…'". The update runs only if at least one property
                ' named a known field; otherwise a newly inserted row keeps its defaults.
                StringaSql += " tid=" & MMain.NT.NTID & " WHERE gguid='" & GGUID & "'"
                If trovato Then
                    If Not Sistema.EseguiSQL(StringaSql, errore, "150", False) Then
                        Return (False)
                    End If
                End If
            Next

        Catch ex As Exception
            errore.CodiceErrore = "E073B"
            errore.MessaggioErrore = ex.Message
            Return (False)

        End Try
        Return True

    End Function


    ''' <summary>
    ''' Downloads the welcome images (welcome, then welcome1 to welcome5) and logo1 with
    ''' ScaricaFile, storing each one with DB.InserisciFile under the group "*welcome*" or "*logo*".
    ''' A Nothing result with code E000 means the file is absent and is skipped. Nothing with any
    ''' other code returns False. An exception returns False without setting an error code.
    ''' </summary>
    Public Function ScaricaWelcome(ByVal Settaggi As CPocketSell.CSettaggi, ByVal Sistema As CSistema) As Boolean
        Dim DatiFile As Byte()
        Dim Immagine As Image
        Dim Estensione As String

        Try

            DatiFile = ScaricaFile(Settaggi, Sistema, "*welcome*", "welcome", False, Errore)
            If IsNothing(DatiFile) And Errore.CodiceErrore <> "E000" Then
                Return (False)
            End If
            If Not IsNothing(DatiFile) Then
                ' The stored name gets "png" when NT.TipoImmagine's result equals ImageFormat.Png,
                ' and "jpg" in every other case.
                Immagine = Image.FromStream(New MemoryStream(DatiFile))
                Estensione = "jpg"
                If NT.TipoImmagine(Immagine).Equals(Imaging.ImageFormat.Png) Then
                    Estensione = "png"
                End If
                If Not DB.InserisciFile(Sistema, "*welcome*", "welcome", "welcome." & Estensione, DatiFile, CDati.CTEMPFile.TipoFile.Immagine, NT.NTID(), Errore) Then
                    Return (False)
                End If
            End If

            Dim cont As Integer = 1
            ' The loop runs exactly five times, cont 1 to 5. A missing welcome3, for example, does
            ' not stop welcome4 and welcome5 from being tried.
            Do
                DatiFile = ScaricaFile(Settaggi, Sistema, "*welcome*", "welcome" & cont.ToString, False, Errore)
                If IsNothing(DatiFile) And Errore.CodiceErrore <> "E000" Then
                    Return (False)
                End If
                If Not IsNothing(DatiFile) Then
                    Immagine = Image.FromStream(New MemoryStream(DatiFile))
                    Estensione = "jpg"
                    If NT.TipoImmagine(Immagine).Equals(Imaging.ImageFormat.Png) Then
                        Estensione = "png"
                    End If
                    If Not DB.InserisciFile(Sistema, "*welcome*", "welcome" & cont.ToString, "welcome" & cont.ToString & "." & Estensione, DatiFile, CDati.CTEMPFile.TipoFile.Immagine, NT.NTID(), Errore) Then
                        Return (False)
                    End If
                End If
                cont += 1
            Loop Until cont > 5


            ' Only one logo, logo1, is downloaded.
            DatiFile = ScaricaFile(Settaggi, Sistema, "*logo*", "logo1", False, Errore)
            If IsNothing(DatiFile) And Errore.CodiceErrore <> "E000" Then
                Return (False)
            End If
            If Not IsNothing(DatiFile) Then
                Immagine = Image.FromStream(New MemoryStream(DatiFile))
                Estensione = "jpg"
                If NT.TipoImmagine(Immagine).Equals(Imaging.ImageFormat.Png) Then
                    Estensione = "png"
                End If
                If Not DB.InserisciFile(Sistema, "*logo*", "logo1", "logo1." & Estensione, DatiFile, CDati.CTEMPFile.TipoFile.Immagine, NT.NTID(), Errore) Then
                    Return (False)
                End If
            End If


        Catch ex As Exception
            Return (False)


        End Try
        Return (True)
    End Function


End Class
