Imports System.Data.OleDb
Imports System.IO
Imports DevExpress.XtraBars.Navigation
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The sync engine and the packet installer that the other CSincro pieces call.
''' </summary>
Partial Class CSincro

    ''' <summary>
    ''' One sync pass from TID (-1: the stored Sistema.TID): downloads and applies the server's rows
    ''' (sync_all pages of RigheSYNC), then uploads the local ones changed since Sistema.TIDRecord
    ''' (files since Sistema.TIDXFile, none while it is 0) in blocks. It fills ListaNuoviDati/
    ''' ListaAggiornamentiDati/ListaEliminatiDati and AntiPacchetto, sets RipristinoDatabase when the
    ''' server asks for a full reload, and leaves the stamps of this pass in Sistema.TID/TIDRecord/TIDXFile.
    ''' </summary>
    Public Function Sincronizza(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByRef errore As CPocketSell.CErrore, ByRef RipristinoDatabase As Boolean, TID As Double, NavEtichetta As NavButton, BarraEtichetta As TileNavPane, Invisibile As Boolean) As Boolean
        ' The three change lists are emptied first, so after a failed pass a caller reading them
        ' sees only what this pass applied before it stopped.
        errore.Reset()
        ListaNuoviDati.Clear()
        ListaAggiornamentiDati.Clear()
        ListaEliminatiDati.Clear()
        ' The rows as they were before the server's values replaced them, for the rewind package.
        AntiPacchetto = New Dictionary(Of String, Object) From {{"tables", New List(Of Object)}, {"fields", New List(Of Object)}, {"sync_box", New List(Of Object)}}
        ' AntiPacchettoCreato stays False through the whole download and is set from the captured
        ' rows once every page and recalculation has been applied.
        AntiPacchettoCreato = False
        ' -1 means "from the stamp of the last sync".
        If TID < 0 Then TID = Sistema.TID
        ' Dropping both labels makes every Mostra call return at once, because Mostra exits when
        ' NavEtichetta is Nothing.
        If Invisibile Then
            NavEtichetta = Nothing
            BarraEtichetta = Nothing
        End If
        ' The flag is lowered on the restore return, in the Catch and at the normal end of the
        ' pass.
        MMain.NT.SINCRONIZZO = True
        ' Local rows changed from this moment on wait for the next sync.
        Dim Inizio As Double = MMain.NT.NTID
        ' What this pass wrote from the server, so that it is not sent back: "table|gguid", "so_tables|t", "so_fields|t|f", "so_users|gguid".
        Dim Ricevuti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' RiceviStruttura sets this when a table or field was added or removed. The database
        ' metadata is then reloaded once, after all pages have been applied.
        Dim Struttura As Boolean = False
        Try
            ' RICEZIONE: pages of RigheSYNC rows from partial_from; the first page also brings tables, fields, users and deletions.
            Dim TIDServer As Double = TID
            ' Totale is 0 until the first page supplies sync_box_total. With pages of 100, 100 and
            ' 50 rows and a total of 250, ContaRighe goes 100, 200, 250 and the loop stops. An
            ' empty page also ends it, so a total the server never reaches cannot loop forever.
            Dim Totale As Double = 0
            ' ContaRighe is both the progress count and the offset passed to RiceviBlocco. Its
            ' value 0 also marks the first page, the one carrying restore, stamps and structure.
            Dim ContaRighe As Single = 0
            ' These maps are keyed by document table: TabelleRicalcolo lists the document tables,
            ' and SottoTabelleRicalcolo maps a line table to its document table, as RiceviRiga
            ' reads them.
            Dim TabelleRicalcolo As New Dictionary(Of String, DatTabellaRicalcolo)
            Dim SottoTabelleRicalcolo As New Dictionary(Of String, String)
            Dim CampiSottoRicalcolo As New List(Of String)
            ' Keyed by document gguid, so that each document gets one entry however many of its
            ' rows arrive.
            Dim RicalcoliInversi As New Dictionary(Of String, DatRicalcoloInverso)
            ' Each entry is {table, gguid}. RiceviRiga adds at most one per document gguid.
            Dim DaRicalcolare As New List(Of String())
            Do
                Mostra(NavEtichetta, BarraEtichetta, MMain.NT.TR("SYNCINPROGRESS") & " (" & ContaRighe & "/" & Totale & ")")
                ' The block is requested from offset ContaRighe with the starting TID. Nothing
                ' ends the pass with False.
                Dim Blocco As Dictionary(Of String, Object) = RiceviBlocco(Settaggi, Sistema, TID, ContaRighe, errore)
                If IsNothing(Blocco) Then Return False
                If ContaRighe = 0 Then
                    ' When the server asks for a full reload, nothing is applied or uploaded and
                    ' the Sistema stamps are left untouched. The pass reports success with
                    ' RipristinoDatabase set, so the caller can perform the reload.
                    If Blocco.ContainsKey("restore") AndAlso CBool(Blocco("restore")) Then
                        RipristinoDatabase = True
                        MMain.NT.SINCRONIZZO = False
                        Return True
                    End If
                    ' The server's stamp becomes the final TID if nothing is uploaded. It is also
                    ' the tid_before expected from the first upload block.
                    TIDServer = CDbl(Blocco("tid_sync"))
                    Totale = CDbl(Blocco("sync_box_total"))
                    ' Structure is applied before any row, so the tables and columns exist when
                    ' rows are written. RiceviRiga skips rows whose table is missing locally.
                    If Not RiceviStruttura(Settaggi, Sistema, Blocco, Ricevuti, Struttura, errore) Then Return False
                    ' The recalculation maps are read after the structure, so tables created on
                    ' this page are already known.
                    EstraiDocumentiStato(Sistema, TabelleRicalcolo, SottoTabelleRicalcolo, CampiSottoRicalcolo)
                End If
                ' The page's sync_box section may be a JArray or a list of dictionaries.
                ' ElencoRighe turns both into JObjects.
                Dim Righe As List(Of JObject) = ElencoRighe(Blocco("sync_box"))
                For Each R As JObject In Righe
                    If Not RiceviRiga(Settaggi, Sistema, R, Ricevuti, TabelleRicalcolo, SottoTabelleRicalcolo, RicalcoliInversi, DaRicalcolare, errore) Then Return False
                Next
                ContaRighe += Righe.Count
                ' An empty page means the server has nothing more, even if ContaRighe is still
                ' below Totale.
                If Righe.Count = 0 Then Exit Do
            Loop While ContaRighe < Totale

            ' Rows sent by a client that leaves the stock movements to the others: the old movements are undone, the new ones applied.
            If RicalcoliInversi.Count > 0 AndAlso Not RicalcolaDocumentoInverso(Sistema, RicalcoliInversi, errore) Then Return False
            ' D(0) is the document table and D(1) its gguid. CalcolaDocumento takes the gguid
            ' first.
            For Each D As String() In DaRicalcolare
                If Not CalcolaDocumento(Sistema, D(1), D(0), errore) Then Return False
            Next
            ' One reload covers all table and field changes of every page.
            If Struttura Then MMain.DB.Inizializza()
            ' For example, one updated field and two updated rows give 1 + 0 + 2 = 3, so the
            ' rewind package counts as created.
            AntiPacchettoCreato = (AntiPacchetto("tables").Count + AntiPacchetto("fields").Count + AntiPacchetto("sync_box").Count) > 0

            ' INVIO
            Dim Admin As Boolean = Sistema.OpzioniAdmin OrElse Sistema.Amministratore
            ' A TIDRecord of 0 makes the extractors take everything, not just changes since a
            ' stamp.
            Dim EstraiTutto As Boolean = (Sistema.TIDRecord = 0)
            ' The queue is read once, here. The rows purged after the upload are exactly these, so
            ' anything queued while the upload runs stays for the next pass.
            Dim InCoda As DataTable = Sistema.Tabella("SELECT tablename, gguid, typeoperation FROM lo_syncbox")
            ' The exception lands in the Catch and becomes error E076S with the message
            ' "lo_syncbox".
            If IsNothing(InCoda) Then Throw New Exception("lo_syncbox")
            Dim Valori As New Dictionary(Of String, Object)
            If Admin Then
                ' Each extractor returns Nothing on failure, and the pass then ends with False
                ' before anything is sent.
                Dim Tabelle As List(Of Object) = Estrai_SynTabelle(Sistema, Sistema.TIDRecord, EstraiTutto, errore)
                If IsNothing(Tabelle) Then Return False
                Dim Campi As List(Of Object) = Estrai_SynCampi(Sistema, Sistema.TIDRecord, EstraiTutto, errore)
                If IsNothing(Campi) Then Return False
                Dim Utenti As List(Of Object) = Estrai_SynUtenti(Sistema, Sistema.TIDRecord, EstraiTutto, errore)
                If IsNothing(Utenti) Then Return False
                Dim DelTabelle As List(Of Object) = Estrai_DelSynTabelle(Sistema, errore)
                If IsNothing(DelTabelle) Then Return False
                Dim DelCampi As List(Of Object) = Estrai_DelSynCampi(Sistema, errore)
                If IsNothing(DelCampi) Then Return False
                ' Echo suppression: a table, field or user written from the server in this pass is
                ' not sent straight back. For example, receiving so_tables|clienti removes the
                ' local clienti row from the upload.
                Tabelle.RemoveAll(Function(x) Ricevuti.Contains("so_tables|" & x("tablename")))
                Campi.RemoveAll(Function(x) Ricevuti.Contains("so_fields|" & x("tablename") & "|" & x("fieldname")))
                Utenti.RemoveAll(Function(x) Ricevuti.Contains("so_users|" & x("gguid")))
                If Tabelle.Count > 0 Then Valori.Add("tables", Tabelle)
                If Campi.Count > 0 Then Valori.Add("fields", Campi)
                If Utenti.Count > 0 Then Valori.Add("users", Utenti)
                If DelTabelle.Count > 0 Then Valori.Add("del_tables", DelTabelle)
                If DelCampi.Count > 0 Then Valori.Add("del_fields", DelCampi)
            End If
            ' These are the data rows changed since TIDRecord. The labels are passed so the
            ' extractor can show its own progress.
            Dim Box As List(Of Object) = Estrai_SynBOX(Sistema, Sistema.TIDRecord, errore, NavEtichetta, BarraEtichetta)
            If IsNothing(Box) Then Return False
            ' Row keys are "table|gguid", compared without regard to case, as Ricevuti was built.
            Box.RemoveAll(Function(x) Ricevuti.Contains(x("tablename") & "|" & x("gguid")))
            ' Rows deleted here (CDati queues them with typeoperation 1) go up as deletes.
            For Each Riga As DataRow In InCoda.Select("typeoperation=1")
                Box.Add(New Dictionary(Of String, Object) From {{"gguid", Riga("gguid")}, {"tid", Inizio}, {"arc", 0}, {"ut", Sistema.NomeUtente}, {"uta", ""}, {"client", MMain.NT.CONVBO(Sistema.RielaboraDatiCloud2)}, {"tablename", Riga("tablename")}, {"command", "delete"}})
            Next
            ' TIDXFile 0: the files are the server's (a database just downloaded); otherwise those stored since TIDXFile go up.
            If Sistema.TIDXFile > 0 Then
                Dim Files As List(Of Object) = EstraiFile(Sistema, Sistema.TIDXFile, Ricevuti, errore)
                If IsNothing(Files) Then Return False
                If Files.Count > 0 Then Valori.Add("files", Files)
            End If

            ' This stays the final stamp unless the upload below yields an unbroken chain of
            ' server stamps.
            Dim TIDFinale As Double = TIDServer
            ' With nothing to send, the server is not called, and lo_syncbox and lo_cleanbox are
            ' left as they are.
            If Valori.Count > 0 OrElse Box.Count > 0 Then
                ' A failed count does not stop the upload: its error is cleared and a negative
                ' result is treated as 0.
                Dim NuoviRecord As Single = CalcolaNuoviRecord(Settaggi, Sistema, Sistema.TIDRecord, errore)
                errore.Reset()
                If NuoviRecord < 0 Then NuoviRecord = 0
                NuoviRecordCloud = NuoviRecord
                ' Nobody else wrote between the download and each block: the stamp of the last block covers this pass.
                Dim Continuo As Boolean = True
                Dim Precedente As Double = TIDServer
                Dim Da As Integer = 0
                Do
                    ' With 250 rows and a RigheSYNC of 100, Da goes 100, 200, 250. Parziale is
                    ' True for the first two blocks and False for the last, which ends the loop.
                    Dim Parte As List(Of Object) = Box.Skip(Da).Take(RigheSYNC).ToList
                    Da += Parte.Count
                    Dim Parziale As Boolean = Da < Box.Count
                    ' With an empty Box, the first block still goes out carrying only the
                    ' structure and file sections, and Parziale is False at once.
                    If Parte.Count > 0 Then Valori("sync_box") = Parte
                    Mostra(NavEtichetta, BarraEtichetta, MMain.NT.TR("SYNCINPROGRESS") & " (" & Da & "/" & Box.Count & ")")
                    ' Every block carries the same starting TIDServer. The server's answer says
                    ' where each block fits through tid_before and tid_sync.
                    Dim Risposta As Dictionary(Of String, Object) = SpedisciBlocco(Settaggi, Sistema, Valori, TIDServer, Parziale, NuoviRecord, errore)
                    If IsNothing(Risposta) Then Return False
                    ' A reply without tid_before breaks the chain just as a mismatched one does.
                    If Not Risposta.ContainsKey("tid_before") OrElse CDbl(Risposta("tid_before")) <> Precedente Then Continuo = False
                    Precedente = CDbl(Risposta("tid_sync"))
                    ' Clearing after each block sends the tables, fields, users, deletions and
                    ' files with the first block only.
                    Valori.Clear()
                    If Not Parziale Then Exit Do
                Loop
                If Continuo Then TIDFinale = Precedente

                ' What was sent leaves the local queues.
                For Each Riga As DataRow In InCoda.Rows
                    Using Cmd As New OleDbCommand("DELETE FROM lo_syncbox WHERE tablename=? AND gguid=?", Sistema.CN)
                        Cmd.Parameters.AddWithValue("@t", Riga("tablename"))
                        Cmd.Parameters.AddWithValue("@g", Riga("gguid"))
                        Cmd.ExecuteNonQuery()
                    End Using
                Next
                ' Entries stamped before Inizio are dropped. Later ones belong to changes made
                ' during this pass.
                Using Cmd As New OleDbCommand("DELETE FROM lo_cleanbox WHERE tid<?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@t", Inizio)
                    Cmd.ExecuteNonQuery()
                End Using
            End If

            ' Download stamps come from the server. TIDRecord and TIDXFile take Inizio, so local
            ' changes made from the start of this pass on are sent next time.
            Sistema.TID = TIDFinale
            Sistema.TIDServer = TIDFinale
            Sistema.TIDRecord = Inizio
            Sistema.TIDXFile = Inizio
            MMain.DB.DASINCRONIZZARE = False
        Catch ex As Exception
            ' Any exception in the pass, including those thrown for failed table reads, ends it
            ' here with E076S and the exception's message.
            errore.CodiceErrore = "E076S"
            errore.MessaggioErrore = ex.Message
            MMain.NT.SINCRONIZZO = False
            Return False
        End Try
        MMain.NT.SINCRONIZZO = False
        Return True
    End Function

    ''' <summary>The server's tables, fields and users (users only come with users=1), and its deleted tables and fields.</summary>
    Private Function RiceviStruttura(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, Blocco As Dictionary(Of String, Object), Ricevuti As HashSet(Of String), ByRef Struttura As Boolean, ByRef errore As CPocketSell.CErrore) As Boolean
        ' Each table row is saved with its old values kept under "tables", and its physical table
        ' is made sure to exist with the base record columns.
        If Blocco.ContainsKey("tables") Then
            For Each T As JObject In ElencoRighe(Blocco("tables"))
                Dim Nome As String = T("tablename").ToString
                If Not SalvaRiga(Sistema, "so_tables", T, "tablename=?", Nome, {"so_tables", Nome}, "tables", errore) Then Return False
                If Not MMain.DB.CreaTabellaBase(Sistema, Nome, CDati.ColonneRecord, errore) Then Return False
                Ricevuti.Add("so_tables|" & Nome)
                Struttura = True
            Next
        End If
        If Blocco.ContainsKey("fields") Then
            For Each F As JObject In ElencoRighe(Blocco("fields"))
                Dim Tab As String = F("tablename").ToString
                Dim Nome As String = F("fieldname").ToString
                ' Fields are keyed by two columns, so they are written here directly instead of
                ' through SalvaRiga.
                Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_fields WHERE tablename=? AND fieldname=?", Tab, Nome)
                If IsNothing(Prima) Then Throw New Exception("so_fields")
                Dim Chiave As New List(Of String) From {"so_fields", Tab & "|" & Nome}
                If Prima.Rows.Count > 0 Then
                    ' The old so_fields row is kept for the rewind package before it is
                    ' overwritten.
                    AntiPacchetto("fields").Add(RigaInDizionario(Prima.Rows(0)))
                    ListaAggiornamentiDati.Add(Chiave)
                    If Not ScriviRiga(Sistema, "so_fields", F, "tablename=? AND fieldname=?", {Tab, Nome}, errore) Then Return False
                Else
                    ListaNuoviDati.Add(Chiave)
                    If Not ScriviRiga(Sistema, "so_fields", F, Nothing, Nothing, errore) Then Return False
                End If
                ' A field can map to several columns (ColonneCampo). Every missing one is added
                ' with the SQL type given for Sistema.TipoDB. Columns that already exist are not
                ' altered.
                If MMain.DB.EsisteTabella(Tab, Sistema) Then
                    For Each Colonna As String() In MMain.DB.ColonneCampo(New CDati.CCampo(Nome, "", CInt(F("fieldtype"))), Sistema.TipoDB)
                        If Not MMain.DB.EsisteCampo(Tab, Colonna(0), Sistema) Then
                            If Not Sistema.EseguiSQL("ALTER TABLE " & Tab & " ADD [" & Colonna(0) & "] " & Colonna(1), errore, "SY01", True) Then Return False
                        End If
                    Next
                End If
                Ricevuti.Add("so_fields|" & Tab & "|" & Nome)
                Struttura = True
            Next
        End If
        ' A deleted table loses its physical table, its field rows and its table row. It is listed
        ' as deleted but not added to Ricevuti.
        If Blocco.ContainsKey("del_tables") Then
            For Each T As JObject In ElencoRighe(Blocco("del_tables"))
                Dim Nome As String = T("tablename").ToString
                If MMain.DB.EsisteTabella(Nome, Sistema) Then
                    If Not Sistema.EseguiSQL("DROP TABLE " & Nome, errore, "SY02", True) Then Return False
                End If
                If Not EseguiConParametri(Sistema, "DELETE FROM so_fields WHERE tablename=?", {Nome}, errore) Then Return False
                If Not EseguiConParametri(Sistema, "DELETE FROM so_tables WHERE tablename=?", {Nome}, errore) Then Return False
                ListaEliminatiDati.Add(New List(Of String) From {"so_tables", Nome})
                Struttura = True
            Next
        End If
        If Blocco.ContainsKey("del_fields") Then
            For Each F As JObject In ElencoRighe(Blocco("del_fields"))
                Dim Tab As String = F("tablename").ToString
                Dim Nome As String = F("fieldname").ToString
                ' The field type is read before its so_fields row is deleted, because it tells
                ' which columns the field owns. With no row, no column is dropped.
                Dim Prima As DataTable = Sistema.Tabella("SELECT fieldtype FROM so_fields WHERE tablename=? AND fieldname=?", Tab, Nome)
                If IsNothing(Prima) Then Throw New Exception("so_fields")
                If Prima.Rows.Count > 0 AndAlso MMain.DB.EsisteTabella(Tab, Sistema) Then
                    For Each Colonna As String() In MMain.DB.ColonneCampo(New CDati.CCampo(Nome, "", CInt(Prima.Rows(0)("fieldtype"))), Sistema.TipoDB)
                        If MMain.DB.EsisteCampo(Tab, Colonna(0), Sistema) Then
                            If Not Sistema.EseguiSQL("ALTER TABLE " & Tab & " DROP COLUMN [" & Colonna(0) & "]", errore, "SY03", True) Then Return False
                        End If
                    Next
                End If
                If Not EseguiConParametri(Sistema, "DELETE FROM so_fields WHERE tablename=? AND fieldname=?", {Tab, Nome}, errore) Then Return False
                ListaEliminatiDati.Add(New List(Of String) From {"so_fields", Tab & "|" & Nome})
                Struttura = True
            Next
        End If
        ' Users are matched by gguid but listed by id, and no rewind copy is kept (Anti is
        ' Nothing). The local account check receives the row's tid as text.
        If Blocco.ContainsKey("users") Then
            For Each U As JObject In ElencoRighe(Blocco("users"))
                Dim G As String = U("gguid").ToString
                If Not SalvaRiga(Sistema, "so_users", U, "gguid=?", G, {"so_users", U("id").ToString}, Nothing, errore) Then Return False
                If Not ControllaEsistenzaUtenteLocale(Sistema, U, U("tid").ToString, errore) Then Return False
                Ricevuti.Add("so_users|" & G)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' One sync_box row from the server: a delete, or the values of an insert (dates from yyyyMMddHHmmss numbers,
    ''' encrypted fields decrypted, the files of file and image fields fetched).
    ''' </summary>
    Private Function RiceviRiga(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, R As JObject, Ricevuti As HashSet(Of String), TabelleRicalcolo As Dictionary(Of String, DatTabellaRicalcolo), SottoTabelleRicalcolo As Dictionary(Of String, String), RicalcoliInversi As Dictionary(Of String, DatRicalcoloInverso), DaRicalcolare As List(Of String()), ByRef errore As CPocketSell.CErrore) As Boolean
        ' Rows for tables this database does not have are skipped with success, and are not marked
        ' as received.
        Dim Tab As String = R("tablename").ToString
        Dim GGUID As String = R("gguid").ToString
        If Not MMain.DB.EsisteTabella(Tab, Sistema) Then Return True
        ' A row is marked as received even when it is a delete or has no values, so the local copy
        ' of that row is not uploaded in this pass.
        Ricevuti.Add(Tab & "|" & GGUID)
        Dim Chiave As New List(Of String) From {Tab, GGUID}
        Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM " & Tab & " WHERE gguid=?", GGUID)
        If IsNothing(Prima) Then Throw New Exception(Tab)
        Dim Esiste As Boolean = Prima.Rows.Count > 0
        ' The old values go into the rewind package as an update, serialised to a JSON string,
        ' whether the incoming command is an update or a delete.
        If Esiste Then AntiPacchetto("sync_box").Add(New Dictionary(Of String, Object) From {{"tablename", Tab}, {"gguid", GGUID}, {"command", "update"}, {"cvalues", JsonConvert.SerializeObject(RigaInDizionario(Prima.Rows(0)))}})
        ' A row without a command is treated as an insert, which becomes an update when the gguid
        ' already exists.
        Dim Comando As String = If(R.ContainsKey("command"), R("command").ToString, "insert")
        Dim Valori As JObject = Nothing
        If Comando <> "delete" Then
            If Not R.ContainsKey("cvalues") Then Return True
            ' cvalues may arrive as a JSON string or as an object.
            Valori = If(R("cvalues").Type = JTokenType.String, JObject.Parse(R("cvalues").ToString), CType(R("cvalues"), JObject))
        End If

        ' The document this row moves stock for: the row itself, or its parent when it is a line of one.
        If R.ContainsKey("client") AndAlso R("client").ToString = "1" Then
            Dim Documento As String() = Nothing
            If TabelleRicalcolo.ContainsKey(Tab) Then
                Documento = {Tab, GGUID}
            ElseIf SottoTabelleRicalcolo.ContainsKey(Tab) Then
                Dim Padre As String = ""
                If Esiste Then Padre = MMain.NT.CheckStringDBNull(Prima.Rows(0)("gguidp"))
                If Padre = "" AndAlso Not IsNothing(Valori) AndAlso Not IsNothing(Valori("gguidp")) Then Padre = Valori("gguidp").ToString
                If Padre <> "" Then Documento = {SottoTabelleRicalcolo(Tab), Padre}
            End If
            If Not IsNothing(Documento) Then
                ' The inverse recalculation entry is added once per document, before this row is
                ' written.
                If Not RicalcoliInversi.ContainsKey(Documento(1)) Then AggiungiARicalcoliInversi(Sistema, RicalcoliInversi, Documento(0), Documento(1), TabelleRicalcolo)
                ' The document is queued for recalculation once, however many of its rows arrive.
                If Not DaRicalcolare.Any(Function(x) x(1) = Documento(1)) Then DaRicalcolare.Add(Documento)
            End If
        End If

        ' A delete of a row not present locally changes nothing and is not listed.
        If Comando = "delete" Then
            If Esiste Then
                If Not EseguiConParametri(Sistema, "DELETE FROM " & Tab & " WHERE gguid=?", {GGUID}, errore) Then Return False
                ListaEliminatiDati.Add(Chiave)
            End If
            Return True
        End If

        ' Only properties that are fields of the table get date, file or decryption handling.
        ' Others, such as gguid, pass through untouched.
        Dim Campi As Dictionary(Of String, CDati.TipoCampo) = Sistema.ElencoTipoCampi(Tab)
        ' ToList takes a snapshot of the properties, because the loop replaces their values.
        For Each P As JProperty In Valori.Properties.ToList
            If Not Campi.ContainsKey(P.Name) Then Continue For
            Select Case Campi(P.Name)
                Case CDati.TipoCampo.Data
                    ' Dates arrive as yyyyMMddHHmmss numbers. Null or 0 becomes a null date, and a
                    ' number (or numeric text) is converted by NumToTid.
                    If P.Value.Type = JTokenType.Null OrElse Val(P.Value.ToString) = 0 Then
                        P.Value = JValue.CreateNull
                    ElseIf P.Value.Type = JTokenType.Integer OrElse P.Value.Type = JTokenType.Float OrElse IsNumeric(P.Value.ToString) Then
                        P.Value = New JValue(MMain.NT.NumToTid(CDbl(P.Value), False))
                    End If
                ' The field value is written as received. The referenced file is fetched or
                ' removed, stamped with the row's tid.
                Case CDati.TipoCampo.File, CDati.TipoCampo.Immagine, CDati.TipoCampo.Firma
                    If Not RiceviFile(Settaggi, Sistema, Tab, P.Name, GGUID, Esiste, MMain.NT.CheckStringDBNull(P.Value.ToString), CDbl(R("tid")), errore) Then Return False
            End Select
            ' Decryption runs after the type handling and touches string values only.
            If CampiCriptati.Contains(Tab & "|" & P.Name) AndAlso P.Value.Type = JTokenType.String Then P.Value = DECripta(P.Value.ToString)
        Next
        ' The gguid is forced from the row key, so values carrying another gguid cannot redirect
        ' the write.
        Valori("gguid") = GGUID
        If Esiste Then
            ListaAggiornamentiDati.Add(Chiave)
            Return ScriviRiga(Sistema, Tab, Valori, "gguid=?", {GGUID}, errore)
        End If
        ListaNuoviDati.Add(Chiave)
        Return ScriviRiga(Sistema, Tab, Valori, Nothing, Nothing, errore)
    End Function

    ''' <summary>The file a file or image field names ({"gguidfile", "nomefile"}): fetched when it changed, dropped when emptied.</summary>
    Private Function RiceviFile(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, Tab As String, Campo As String, GGUID As String, Esiste As Boolean, Valore As String, TIDRiga As Double, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim GGUIDFile As String = ""
        Dim Esito As ConfrontoFile
        ' For an existing row, ConfrontaFile compares the stored value with the incoming one,
        ' decides the action and fills GGUIDFile.
        If Esiste Then
            Esito = ConfrontaFile(Sistema, Tab, Campo, GGUID, Valore, GGUIDFile)
        ElseIf Valore <> "" Then
            Esito = ConfrontoFile.ScaricaFile
            GGUIDFile = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(Valore, "\", "\\"))("gguidfile").ToString
        Else
            Return True
        End If
        Select Case Esito
            Case ConfrontoFile.ScaricaFile
                ' When the download returns Nothing, E000 (no such file on the server) is cleared
                ' and accepted. Any other failure returns True only if no error code was set.
                Dim Dati As Byte() = ScaricaFile(Settaggi, Sistema, Tab, GGUIDFile, False, errore)
                If IsNothing(Dati) Then
                    ' E000: the server has no such file.
                    If errore.CodiceErrore = "E000" Then errore.Reset() : Return True
                    Return errore.CodiceErrore = ""
                End If
                Dim Param As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(Valore, "\", "\\"))
                ' Without nomefile, the file is stored under its gguidfile.
                Dim NomeFile As String = If(Param.ContainsKey("nomefile"), CStr(Param("nomefile")), GGUIDFile)
                ' File fields are stored as files. Image and signature fields are both stored as
                ' images.
                Dim Tipo As CDati.CTEMPFile.TipoFile = If(Sistema.ElencoTipoCampi(Tab)(Campo) = CDati.TipoCampo.File, CDati.CTEMPFile.TipoFile.File, CDati.CTEMPFile.TipoFile.Immagine)
                Return MMain.DB.InserisciFile(Sistema, Tab, GGUIDFile, NomeFile, Dati, Tipo, TIDRiga, errore)
            Case ConfrontoFile.EliminaLocale
                ' The emptied file is removed from the files folder, when one is set, and from
                ' lo_file.
                If GGUIDFile = "" Then Return True
                If Sistema.PercorsoSalvataggioFile <> "" AndAlso File.Exists(Sistema.PercorsoSalvataggioFile & "\" & GGUIDFile & ".filenios4") Then File.Delete(Sistema.PercorsoSalvataggioFile & "\" & GGUIDFile & ".filenios4")
                Return EseguiConParametri(Sistema, "DELETE FROM lo_file WHERE gguidrif=?", {GGUIDFile}, errore)
        End Select
        ' Other comparison outcomes need no action.
        Return True
    End Function

    ''' <summary>The lo_file files stored from TIDXFile on, with their bytes (from the row or the files folder) in Base64.</summary>
    Private Function EstraiFile(Sistema As CSistema, TIDXFile As Double, Ricevuti As HashSet(Of String), ByRef errore As CPocketSell.CErrore) As List(Of Object)
        Dim Elenco As New List(Of Object)
        ' These are the files stored from TIDXFile on, compared with >=, so a file stamped exactly
        ' at the last sync's start is included.
        Dim T As DataTable = Sistema.Tabella("SELECT gguidrif, tablename, filename, [type] FROM lo_file WHERE tid>=?", TIDXFile)
        If IsNothing(T) Then
            errore.CodiceErrore = "E076F"
            errore.MessaggioErrore = "lo_file"
            Return Nothing
        End If
        For Each Riga As DataRow In T.Rows
            Dim Dati As Byte() = MMain.DB.RecuperaFile(Sistema, Riga("tablename").ToString, Riga("gguidrif").ToString)
            ' A file whose bytes cannot be recovered is left out without an error.
            If IsNothing(Dati) Then Continue For
            Elenco.Add(New Dictionary(Of String, Object) From {{"tablename", Riga("tablename").ToString}, {"gguid", Riga("gguidrif").ToString},
                {"filename", MMain.NT.CheckStringDBNull(Riga("filename"))}, {"type", Riga("type")}, {"data", Convert.ToBase64String(Dati)}})
        Next
        Return Elenco
    End Function

    ''' <summary>A server row written by its key: UPDATE when the key is there (its old values kept in AntiPacchetto(Anti) unless Nothing), else INSERT; listed as new or updated.</summary>
    Private Function SalvaRiga(Sistema As CSistema, NomeTabella As String, Valori As JObject, Condizione As String, Chiave As String, Voce As String(), Anti As String, ByRef errore As CPocketSell.CErrore) As Boolean
        ' Condizione holds one placeholder, filled with Chiave.
        Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM " & NomeTabella & " WHERE " & Condizione, Chiave)
        If IsNothing(Prima) Then Throw New Exception(NomeTabella)
        If Prima.Rows.Count > 0 Then
            ' Passing Nothing for Anti skips the rewind copy; user rows are saved that way.
            If Not IsNothing(Anti) Then AntiPacchetto(Anti).Add(RigaInDizionario(Prima.Rows(0)))
            ListaAggiornamentiDati.Add(Voce.ToList)
            Return ScriviRiga(Sistema, NomeTabella, Valori, Condizione, {Chiave}, errore)
        End If
        ListaNuoviDati.Add(Voce.ToList)
        Return ScriviRiga(Sistema, NomeTabella, Valori, Nothing, Nothing, errore)
    End Function

    Private Function EseguiConParametri(Sistema As CSistema, SQL As String, Parametri As Object(), ByRef errore As CPocketSell.CErrore) As Boolean
        Try
            Using Cmd As New OleDbCommand(SQL, Sistema.CN)
                For Each V As Object In Parametri
                    Cmd.Parameters.AddWithValue("@p" & Cmd.Parameters.Count, V)
                Next
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            errore.CodiceErrore = "E076X"
            errore.MessaggioErrore = SQL & ": " & ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Installs a packet or template {data, tables, fields, users, sync_box} into a system's
    ''' database: so_tables rows (and their tables), so_fields rows (and their columns), users, and
    ''' the sync_box rows (insert/update/delete by gguid). It fills ListaNuoviDati and
    ''' ListaAggiornamentiDati ({"so_tables", table}, {"so_fields", "table|field"}, {"so_users", id},
    ''' {table, gguid}), ListaEliminatiDati, NuoviCampiValuta, and, unless DataBaseNuovo, the
    ''' AntiPacchetto with the rows as they were. SenzaUtenti leaves the users out.
    ''' The packet's files are loaded by the caller (NT.CaricaFileDaPacchetto).
    ''' </summary>
    Public Function InstallaPacchetto(Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, DataBaseNuovo As Boolean, Pacchetto As Dictionary(Of String, Object), Opzione5 As Boolean, SenzaUtenti As Boolean, Opzione7 As Boolean, Opzione8 As Boolean, ByRef errore As CPocketSell.CErrore, Optional NavEtichetta As NavButton = Nothing, Optional BarraEtichetta As TileNavPane = Nothing, Optional Opzione12 As Boolean = False) As Boolean
        ' The same lists and rewind package as Sincronizza are reset, plus the list of new
        ' currency fields.
        errore.Reset()
        ListaNuoviDati.Clear()
        ListaAggiornamentiDati.Clear()
        ListaEliminatiDati.Clear()
        NuoviCampiValuta.Clear()
        AntiPacchetto = New Dictionary(Of String, Object) From {{"tables", New List(Of Object)}, {"fields", New List(Of Object)}, {"sync_box", New List(Of Object)}}
        AntiPacchettoCreato = False
        Try
            ' Rewind copies are kept only when installing into an existing database (DataBaseNuovo
            ' False), since a new database has nothing to restore.
            If Pacchetto.ContainsKey("tables") AndAlso Not IsNothing(Pacchetto("tables")) Then
                For Each T As JObject In ElencoRighe(Pacchetto("tables"))
                    Dim Nome As String = T("tablename").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_tables WHERE tablename=?", Nome)
                    If IsNothing(Prima) Then Throw New Exception("so_tables")
                    Dim Chiave As New List(Of String) From {"so_tables", Nome}
                    If Prima.Rows.Count > 0 Then
                        If Not DataBaseNuovo Then AntiPacchetto("tables").Add(RigaInDizionario(Prima.Rows(0)))
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_tables", T, "tablename=?", {Nome}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_tables", T, Nothing, Nothing, errore) Then Return False
                    End If
                    ' The physical table is made sure to exist after its so_tables row is written.
                    If Not MMain.DB.CreaTabellaBase(Sistema, Nome, CDati.ColonneRecord, errore) Then Return False
                    ' Progress shows the name of each table installed.
                    Mostra(NavEtichetta, BarraEtichetta, Nome)
                Next
            End If

            If Pacchetto.ContainsKey("fields") AndAlso Not IsNothing(Pacchetto("fields")) Then
                For Each F As JObject In ElencoRighe(Pacchetto("fields"))
                    Dim Tab As String = F("tablename").ToString
                    Dim Nome As String = F("fieldname").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_fields WHERE tablename=? AND fieldname=?", Tab, Nome)
                    If IsNothing(Prima) Then Throw New Exception("so_fields")
                    Dim Chiave As New List(Of String) From {"so_fields", Tab & "|" & Nome}
                    If Prima.Rows.Count > 0 Then
                        If Not DataBaseNuovo Then AntiPacchetto("fields").Add(RigaInDizionario(Prima.Rows(0)))
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_fields", F, "tablename=? AND fieldname=?", {Tab, Nome}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_fields", F, Nothing, Nothing, errore) Then Return False
                    End If
                    ' Currency fields are recorded as lowercase "table|field", for example
                    ' "Ordini|Totale" becomes "ordini|totale".
                    Dim Campo As New CDati.CCampo(Nome, "", CInt(F("fieldtype")))
                    If Campo.TipoCampo = CDati.TipoCampo.Valuta Then NuoviCampiValuta.Add(LCase(Tab & "|" & Nome))
                    If MMain.DB.EsisteTabella(Tab, Sistema) Then
                        For Each Colonna As String() In MMain.DB.ColonneCampo(Campo, Sistema.TipoDB)
                            If Not MMain.DB.EsisteCampo(Tab, Colonna(0), Sistema) Then
                                If Not Sistema.EseguiSQL("ALTER TABLE " & Tab & " ADD [" & Colonna(0) & "] " & Colonna(1), errore, "IP01", True) Then Return False
                            End If
                        Next
                    End If
                Next
            End If

            ' Users are matched by numeric id. A non-numeric id makes CInt throw, which ends the
            ' install with E373IP. No rewind copy is kept for users.
            If Not SenzaUtenti AndAlso Pacchetto.ContainsKey("users") AndAlso Not IsNothing(Pacchetto("users")) Then
                For Each U As JObject In ElencoRighe(Pacchetto("users"))
                    Dim Id As String = U("id").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_users WHERE id=?", CInt(Id))
                    If IsNothing(Prima) Then Throw New Exception("so_users")
                    Dim Chiave As New List(Of String) From {"so_users", Id}
                    If Prima.Rows.Count > 0 Then
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_users", U, "id=?", {CInt(Id)}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_users", U, Nothing, Nothing, errore) Then Return False
                    End If
                Next
            End If

            If Pacchetto.ContainsKey("sync_box") AndAlso Not IsNothing(Pacchetto("sync_box")) Then
                For Each R As JObject In ElencoRighe(Pacchetto("sync_box"))
                    Dim Tab As String = R("tablename").ToString
                    Dim GGUID As String = R("gguid").ToString
                    ' Rows for tables missing from the database are skipped.
                    If Not MMain.DB.EsisteTabella(Tab, Sistema) Then Continue For
                    Dim Chiave As New List(Of String) From {Tab, GGUID}
                    Dim Comando As String = If(R.ContainsKey("command"), R("command").ToString, "insert")
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM " & Tab & " WHERE gguid=?", GGUID)
                    If IsNothing(Prima) Then Throw New Exception(Tab)
                    ' The old values are captured before the row is deleted or overwritten.
                    If Prima.Rows.Count > 0 AndAlso Not DataBaseNuovo Then AntiPacchetto("sync_box").Add(New Dictionary(Of String, Object) From {{"tablename", Tab}, {"gguid", GGUID}, {"command", "update"}, {"cvalues", JsonConvert.SerializeObject(RigaInDizionario(Prima.Rows(0)))}})
                    If Comando = "delete" Then
                        If Prima.Rows.Count > 0 Then
                            ' Deletes here go through EliminaDefinitivamenteLight, not the plain
                            ' DELETE that the sync uses.
                            If Not MMain.DB.EliminaDefinitivamenteLight(Sistema, Tab, GGUID, errore) Then Return False
                            ListaEliminatiDati.Add(Chiave)
                        End If
                        Continue For
                    End If
                    Dim Valori As JObject
                    ' A row whose cvalues is neither a string nor an object is skipped.
                    If R.ContainsKey("cvalues") AndAlso R("cvalues").Type = JTokenType.String Then
                        Valori = JObject.Parse(R("cvalues").ToString)
                    ElseIf R.ContainsKey("cvalues") AndAlso R("cvalues").Type = JTokenType.Object Then
                        Valori = R("cvalues")
                    Else
                        Continue For
                    End If
                    Valori("gguid") = GGUID
                    ' Stamped now, as InstallaPacchettoDati does, so that the next sync sends the row.
                    Valori("tid") = MMain.NT.NTID
                    If Prima.Rows.Count > 0 Then
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, Tab, Valori, "gguid=?", {GGUID}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, Tab, Valori, Nothing, Nothing, errore) Then Return False
                    End If
                Next
            End If

            ' The metadata is reloaded every time, whether or not the packet held tables or
            ' fields.
            MMain.DB.Inizializza()
            ' The flag stays False for a new database, even though rows were written.
            AntiPacchettoCreato = Not DataBaseNuovo AndAlso (AntiPacchetto("tables").Count + AntiPacchetto("fields").Count + AntiPacchetto("sync_box").Count) > 0
        Catch ex As Exception
            errore.CodiceErrore = "E373IP"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The rows of a packet section (a JArray, or a list of dictionaries) as JObjects.</summary>
    Private Function ElencoRighe(Sezione As Object) As List(Of JObject)
        ' Callers make sure the section is present. Items that are not JObjects, such as
        ' dictionaries built in code, are converted with JObject.FromObject.
        Dim Lista As New List(Of JObject)
        For Each X As Object In CType(Sezione, IEnumerable)
            If TypeOf X Is JObject Then Lista.Add(X) Else Lista.Add(JObject.FromObject(X))
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' Column name to value, passed through DB.ControllaNull. This is the form the rewind copies
    ''' take.
    ''' </summary>
    Private Function RigaInDizionario(Riga As DataRow) As Dictionary(Of String, Object)
        Dim D As New Dictionary(Of String, Object)
        For Each C As DataColumn In Riga.Table.Columns
            D.Add(C.ColumnName, MMain.DB.ControllaNull(C, Riga(C.ColumnName)))
        Next
        Return D
    End Function

    ''' <summary>
    ''' Writes the values of a packet row into a table, for the columns the table has: an UPDATE
    ''' where Condizione (with its values) matches, else an INSERT.
    ''' </summary>
    Private Function ScriviRiga(Sistema As CSistema, NomeTabella As String, Valori As JObject, Condizione As String, ValoriCondizione As Object(), ByRef errore As CPocketSell.CErrore) As Boolean
        ' WHERE 1=0 returns the table's columns and their types without reading any row.
        Dim Schema As DataTable = Sistema.Tabella("SELECT * FROM " & NomeTabella & " WHERE 1=0")
        If IsNothing(Schema) Then
            errore.CodiceErrore = "E373IR"
            errore.MessaggioErrore = NomeTabella
            Return False
        End If
        ' Properties are taken in the order they appear in Valori, and only those matching a
        ' column of the table. The others are ignored.
        Dim Colonne As New List(Of DataColumn)
        For Each P As JProperty In Valori.Properties
            If Schema.Columns.Contains(P.Name) Then Colonne.Add(Schema.Columns(P.Name))
        Next
        ' With no matching column there is nothing to write, and this counts as success.
        If Colonne.Count = 0 Then Return True
        Dim SQL As String
        If IsNothing(Condizione) Then
            ' For columns gguid and nome this builds "INSERT INTO t ([gguid],[nome]) VALUES
            ' (?,?)".
            SQL = "INSERT INTO " & NomeTabella & " (" & Join(Colonne.Select(Function(c) "[" & c.ColumnName & "]").ToArray, ",") & ") VALUES (" & Join(Colonne.Select(Function(c) "?").ToArray, ",") & ")"
        Else
            SQL = "UPDATE " & NomeTabella & " SET " & Join(Colonne.Select(Function(c) "[" & c.ColumnName & "]=?").ToArray, ",") & " WHERE " & Condizione
        End If
        ' Parameters are added in column order and then the condition values. OleDb binds them by
        ' position, so this order must follow the SQL text.
        Try
            Using Cmd As New OleDbCommand(SQL, Sistema.CN)
                For Each C As DataColumn In Colonne
                    Dim V As JToken = Valori(C.ColumnName)
                    Dim Valore As Object = DBNull.Value
                    ' A missing or null value is written as DBNull.
                    If Not IsNothing(V) AndAlso V.Type <> JTokenType.Null Then
                        Try
                            ' Binary columns arrive as Base64 text. Other values are converted to
                            ' the column's type, and if that fails the raw text is passed instead.
                            If C.DataType Is GetType(Byte()) Then
                                Valore = Convert.FromBase64String(V.ToString)
                            Else
                                Valore = V.ToObject(C.DataType)
                            End If
                        Catch ex As Exception
                            Valore = V.ToString
                        End Try
                    End If
                    Cmd.Parameters.AddWithValue("@" & C.ColumnName, Valore)
                Next
                If Not IsNothing(ValoriCondizione) Then
                    For Each V As Object In ValoriCondizione
                        Cmd.Parameters.AddWithValue("@c" & Cmd.Parameters.Count, V)
                    Next
                End If
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' A failed write returns False with E376IW...
            errore.CodiceErrore = "E373IW"
            errore.MessaggioErrore = NomeTabella & ": " & ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Without a button there is nothing to show. The bar is refreshed so the caption repaints
    ''' while a long loop keeps the UI thread busy.
    ''' </summary>
    Private Sub Mostra(NavEtichetta As NavButton, BarraEtichetta As TileNavPane, Testo As String)
        If IsNothing(NavEtichetta) Then Exit Sub
        NavEtichetta.Caption = Testo
        If Not IsNothing(BarraEtichetta) Then BarraEtichetta.Refresh()
    End Sub

End Class
