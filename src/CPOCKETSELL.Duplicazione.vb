' Builds a new detail record as a copy of an existing one, possibly into a different target table.
' DuplicaDettaglio first copies the main record field by field. It resets system fields and
' applies per-target rules read from the source table's "duplications_fields" parameter, which are
' skip pairs and FROM-to-TO mappings. It then copies the rows of each additional table with new
' numbering and new keys, and finally re-runs the source's Ripartitori and the expression
' recalculation on the copy. The same three rule lists are filled for the main record and then
' cleared and refilled per additional table. On failure it returns Nothing with a code and message
' in errore.
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports MoonSharp.Interpreter
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO

Partial Class CPocketSell


    ''' <summary>
    ''' Returns the copy, or Nothing with errore set: S1 when the source must be saved first, E302
    ''' for the field phase, E303 for the additional tables, E304 for anything else. NomeTabella is
    ''' the target table, and GGUIDSchema decides which concrete IDettaglio is created.
    ''' </summary>
    Public Function DuplicaDettaglio(Dettaglio As IDettaglio, NomeTabella As String, GGUIDSchema As String, ByRef errore As CErrore) As IDettaglio
        ' Clears errore up front, so any code found in it afterwards comes from this call.
        errore.Reset()

        Try
            ' Both operands of this And are evaluated. Duplication is refused only when the source
            ' has entries in ElencoTEMPFile and its MODATT flag is set at the same time.
            If Dettaglio.ElencoTEMPFile.Count > 0 And Dettaglio.MODATT Then
                errore.CodiceErrore = "S1"
                errore.MessaggioErrore = NT.TR("SAVEFIRSTCARDDUP")
                Return Nothing
            End If
            Dim dettaglioDup As IDettaglio = Nothing
            ' An empty schema id yields a CDettaglioMobile. Otherwise a CDettaglio is created and
            ' given the schema id.
            If GGUIDSchema = "" Then
                dettaglioDup = New CDettaglioMobile()
                dettaglioDup.NomeTabella = NomeTabella

            Else
                dettaglioDup = New CDettaglio()
                dettaglioDup.NomeTabella = NomeTabella
                DirectCast(dettaglioDup, CDettaglio).GGUIDSchema = GGUIDSchema
            End If

            ' This value is written into the arc field of the main copy and into the arc column of
            ' every duplicated child row.
            Dim arc As Integer = 0
            If LCase(Dettaglio.NomeTabella) <> LCase(NomeTabella) Then arc = 0
            ' The white icon is looked up for the target table, not for the source.
            dettaglioDup.IconaBianca = FM.TrovaIconaBianca(NomeTabella)

            ' FieldsToSkip holds "FROM|TO" strings from entries with SKIP = 1. FieldsReplace holds
            ' {FROM, TO} pairs for mappings, and FieldsReplaceName holds only the FROM names so
            ' the plain same-name copy can leave them out.
            Dim FieldsToSkip As New List(Of String)
            Dim FieldsReplace As New List(Of Object())
            Dim FieldsReplaceName As New List(Of String)

            ' Rules come from the source table's parameters. Each entry carries a tablename and a
            ' fields array of FROM/TO/SKIP objects. Only entries whose tablename matches the
            ' target apply, so one source can carry rules for several targets.
            If Dettaglio.TabellaDB.Parametri.ContainsKey("duplications_fields") Then
                For Each fieldsParams As JObject In Dettaglio.TabellaDB.Parametri("duplications_fields")
                    ' The configured tablename is compared with the lower-cased target name, so an
                    ' entry written with capitals in its tablename does not match.
                    If fieldsParams("tablename") = LCase(NomeTabella) Then
                        For Each singleField As JObject In fieldsParams("fields")
                            If CInt(singleField("SKIP")) = 1 Then
                                ' Example: an entry {FROM: x, TO: x, SKIP: 1} becomes "x|x" (each
                                ' name after NT.NPAR), which is the exact form the same-name copy
                                ' checks below.
                                FieldsToSkip.Add(NT.NPAR(singleField("FROM").ToString()) & "|" & NT.NPAR(singleField("TO").ToString()))
                            Else
                                FieldsReplaceName.Add(NT.NPAR(singleField("FROM").ToString()))
                                FieldsReplace.Add({NT.NPAR(singleField("FROM").ToString()), NT.NPAR(singleField("TO").ToString())})
                            End If
                        Next
                    End If
                Next
            End If


            'campi
            Dim ElencoCampi As New List(Of String)(Dettaglio.ElencoCampi.Keys)
            ' The type table is loaded once and passed to every DB.GruppoCampo call, which
            ' compares the group of the source field type with the group of the target field type.
            Dim ElencoCampiTipo As Dictionary(Of String, Object()) = DB.ElencoTipoCampi(True)
            Try
                ' Iterates over a snapshot of the source keys. Every field name is tried against
                ' the new record, even names the target table does not have.
                For Each campo As String In ElencoCampi

                    ' Signature fields are never copied. A field that is the FROM of a mapping is
                    ' also left out here, because the mapping loop below places its value under
                    ' the TO name.
                    If Dettaglio.ElencoCampi(campo).TipoCampo <> CDati.TipoCampo.Firma And Not FieldsReplaceName.Contains(campo) Then
                        ' An exception on one field is caught here, so the remaining fields are
                        ' still processed.
                        Try
                            Select Case campo
                                Case "gguid"
                                    ' Identity and system fields are not copied. gguid and gguidp
                                    ' are emptied, tid gets a fresh NTID() value, and ind is taken
                                    ' from DB.RecuperaIND for the target table.
                                    dettaglioDup.ElencoCampi(campo)(False) = ""
                                Case "gguidp"
                                    dettaglioDup.ElencoCampi(campo)(False) = ""
                                Case "tid"
                                    dettaglioDup.ElencoCampi(campo)(False) = NTID()
                                Case "arc"
                                    dettaglioDup.ElencoCampi(campo)(False) = arc
                                ' exp and tap keep whatever the freshly created record holds.
                                Case "exp"
                                    'lasciamo vuoto
                                Case "ind"
                                    dettaglioDup.ElencoCampi(campo)(False) = DB.RecuperaIND(NomeTabella, Sistema)
                                Case "tap"
                                    'lasciamo vuoto
                                Case "dsp"
                                    ' dsp and dsc are emptied, and dsq1, dsq2 and eli are set to 0
                                    ' instead of being copied.
                                    dettaglioDup.ElencoCampi(campo)(False) = ""
                                Case "dsc"
                                    dettaglioDup.ElencoCampi(campo)(False) = ""
                                Case "dsq1"
                                    dettaglioDup.ElencoCampi(campo)(False) = 0
                                Case "dsq2"
                                    dettaglioDup.ElencoCampi(campo)(False) = 0
                                Case "eli"
                                    dettaglioDup.ElencoCampi(campo)(False) = 0
                                Case Else
                                    ' And binds tighter than AndAlso, so the type comparison runs
                                    ' only when the field exists in the target and "name|name" is
                                    ' not in FieldsToSkip. A field missing from the target
                                    ' therefore never reaches the indexer. Values are copied only
                                    ' when both types fall in the same group, and never into a
                                    ' global counter.
                                    If dettaglioDup.ElencoCampi.ContainsKey(campo) And Not FieldsToSkip.Contains(campo & "|" & campo) AndAlso
                                        (DB.GruppoCampo(dettaglioDup.ElencoCampi(campo).TipoCampo, ElencoCampiTipo) = DB.GruppoCampo(Dettaglio.ElencoCampi(campo).TipoCampo, ElencoCampiTipo) And dettaglioDup.ElencoCampi(campo).TipoCampo <> CDati.TipoCampo.ContatoreGlobale) Then
                                        ' The value is read and written through the indexer with
                                        ' False. When the target field has a control, that control
                                        ' is also given the value through its indexer with True.
                                        dettaglioDup.ElencoCampi(campo)(False) = Dettaglio.ElencoCampi(campo)(False)
                                        If Not IsNothing(dettaglioDup.ElencoCampi(campo).Controllo) Then
                                            dettaglioDup.ElencoCampi(campo).Controllo(True) = Dettaglio.ElencoCampi(campo)(False)
                                        End If
                                        ' Images are copied control to control and only when the
                                        ' source has a control. A target without a control would
                                        ' fail the cast and be caught by the per-field handler.
                                        If dettaglioDup.ElencoCampi(campo).TipoCampo = CDati.TipoCampo.Immagine Then
                                            If Not IsNothing(Dettaglio.ElencoCampi(campo).Controllo) Then
                                                DirectCast(dettaglioDup.ElencoCampi(campo).Controllo, CImmagine).TextEdit1.Image = DirectCast(Dettaglio.ElencoCampi(campo).Controllo, CImmagine).TextEdit1.Image
                                            End If
                                        End If
                                        ' Composite types keep part of their data in companion
                                        ' fields named with a prefix plus the field name.
                                        ' Sub-tables use "gguid_", files use "file_", document
                                        ' states use "dat_", and geographic positions use "dat_",
                                        ' "lat_" and "lng_". These companions are copied alongside
                                        ' the main value.
                                        If dettaglioDup.ElencoCampi(campo).TipoCampo = CDati.TipoCampo.SottoTabella Then
                                            dettaglioDup.ElencoCampi("gguid_" & campo)(False) = Dettaglio.ElencoCampi("gguid_" & campo)(False)
                                        End If
                                        If dettaglioDup.ElencoCampi(campo).TipoCampo = CDati.TipoCampo.File Then
                                            ' For files, the companion file name is also shown in
                                            ' the target's file control text.
                                            dettaglioDup.ElencoCampi("file_" & campo)(False) = Dettaglio.ElencoCampi("file_" & campo)(False)
                                            If Not IsNothing(dettaglioDup.ElencoCampi(campo).Controllo) Then
                                                DirectCast(dettaglioDup.ElencoCampi(campo).Controllo, CFile).TextEdit1.Text = Dettaglio.ElencoCampi("file_" & campo)(False)
                                            End If
                                        End If
                                        If dettaglioDup.ElencoCampi(campo).TipoCampo = CDati.TipoCampo.StatoDocumento Then
                                            dettaglioDup.ElencoCampi("dat_" & campo)(False) = Dettaglio.ElencoCampi("dat_" & campo)(False)
                                        End If

                                        If dettaglioDup.ElencoCampi(campo).TipoCampo = CDati.TipoCampo.PosizioneGeografica Then
                                            dettaglioDup.ElencoCampi("dat_" & campo)(False) = Dettaglio.ElencoCampi("dat_" & campo)(False)
                                            dettaglioDup.ElencoCampi("lat_" & campo)(False) = Dettaglio.ElencoCampi("lat_" & campo)(False)
                                            dettaglioDup.ElencoCampi("lng_" & campo)(False) = Dettaglio.ElencoCampi("lng_" & campo)(False)
                                        End If

                                    End If
                            End Select
                        Catch ex As Exception
                        End Try
                    End If
                Next

                'campi da mappare
                Try
                    ' Applies the configured FROM-to-TO mappings. The source field is FROM, and
                    ' the target field is TO.
                    For Each fieldToReplace As Object() In FieldsReplace
                        ' Here the skip check uses the real pair "FROM|TO". Example: a mapping {a,
                        ' b} together with a SKIP entry {a, b} copies nothing. Both names must
                        ' exist, and the group and global-counter rules match the same-name copy.
                        If Dettaglio.ElencoCampi.ContainsKey(fieldToReplace(0)) And
                            dettaglioDup.ElencoCampi.ContainsKey(fieldToReplace(1)) And
                            Not FieldsToSkip.Contains(fieldToReplace(0) & "|" & fieldToReplace(1)) AndAlso
                            (DB.GruppoCampo(dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo, ElencoCampiTipo) = DB.GruppoCampo(Dettaglio.ElencoCampi(fieldToReplace(0)).TipoCampo, ElencoCampiTipo) And dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo <> CDati.TipoCampo.ContatoreGlobale) Then
                            dettaglioDup.ElencoCampi(fieldToReplace(1))(False) = Dettaglio.ElencoCampi(fieldToReplace(0))(False)
                            If Not IsNothing(dettaglioDup.ElencoCampi(fieldToReplace(1)).Controllo) Then
                                dettaglioDup.ElencoCampi(fieldToReplace(1)).Controllo(True) = Dettaglio.ElencoCampi(fieldToReplace(0))(False)
                            End If
                            If dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo = CDati.TipoCampo.Immagine Then
                                If Not IsNothing(Dettaglio.ElencoCampi(fieldToReplace(0)).Controllo) Then
                                    DirectCast(dettaglioDup.ElencoCampi(fieldToReplace(1)).Controllo, CImmagine).TextEdit1.Image = DirectCast(Dettaglio.ElencoCampi(fieldToReplace(0)).Controllo, CImmagine).TextEdit1.Image
                                End If
                            End If
                            ' Companion fields follow the same prefix rule with the names swapped
                            ' in. For example, a sub-table mapped from a to b copies "gguid_a"
                            ' into "gguid_b".
                            If dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo = CDati.TipoCampo.SottoTabella Then
                                dettaglioDup.ElencoCampi("gguid_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("gguid_" & fieldToReplace(0))(False)
                            End If
                            If dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo = CDati.TipoCampo.File Then
                                dettaglioDup.ElencoCampi("file_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("file_" & fieldToReplace(0))(False)
                                If Not IsNothing(dettaglioDup.ElencoCampi(fieldToReplace(1)).Controllo) Then
                                    DirectCast(dettaglioDup.ElencoCampi(fieldToReplace(1)).Controllo, CFile).TextEdit1.Text = Dettaglio.ElencoCampi("file_" & fieldToReplace(0))(False)
                                End If
                            End If
                            If dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo = CDati.TipoCampo.StatoDocumento Then
                                dettaglioDup.ElencoCampi("dat_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("dat_" & fieldToReplace(0))(False)
                            End If

                            If dettaglioDup.ElencoCampi(fieldToReplace(1)).TipoCampo = CDati.TipoCampo.PosizioneGeografica Then
                                dettaglioDup.ElencoCampi("dat_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("dat_" & fieldToReplace(0))(False)
                                dettaglioDup.ElencoCampi("lat_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("lat_" & fieldToReplace(0))(False)
                                dettaglioDup.ElencoCampi("lng_" & fieldToReplace(1))(False) = Dettaglio.ElencoCampi("lng_" & fieldToReplace(0))(False)
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try
                ' The ControlloUTA value is carried over only when both records have that control.
                If Not IsNothing(dettaglioDup.ControlloUTA) And Not IsNothing(Dettaglio.ControlloUTA) Then
                    dettaglioDup.ControlloUTA.ValoreCampo = Dettaglio.ControlloUTA.ValoreCampo
                End If
            Catch ex As Exception
                ' Any other failure in the field phase aborts the whole duplication with E302.
                errore.CodiceErrore = "E302"
                errore.MessaggioErrore = ex.Message
                Return Nothing
            End Try

            Try
                ' indLocal is the running value for the ind column. It restarts at 1 for every
                ' child table filled.
                Dim indLocal As Integer = 0
                ' Records which target child tables were already filled, so the extra-rules pass
                ' below does not fill them a second time.
                Dim TabelleAppernse As New List(Of String)
                ' Iterates over a snapshot of the source's additional-table names.
                For Each NomeTabellaAgg As String In New List(Of String)(Dettaglio.TabelleAggiuntive.Keys)
                    Dim tabAggNew As String = NomeTabellaAgg
                    ' A source table whose name ends with NT.SuffissoRighe (ignoring case) is sent
                    ' to the target's own row table, which is the target name plus that suffix.
                    ' Names of 5 characters or fewer, and other tables, keep their name.
                    If tabAggNew.Length > 5 Then
                        If Mid(LCase(NomeTabellaAgg), Len(NomeTabellaAgg) - Len(NT.SuffissoRighe) + 1) = LCase(SuffissoRighe) Then
                            tabAggNew = dettaglioDup.NomeTabella & NT.SuffissoRighe
                        End If
                    End If
                    ' Only tables that also exist in the new record are filled. A source table
                    ' with no counterpart still gets the extra-rules pass below.
                    If dettaglioDup.TabelleAggiuntive.ContainsKey(tabAggNew) Then
                        TabelleAppernse.Add(tabAggNew)
                        Dim dtDup As DataTable = dettaglioDup.TabelleAggiuntive(tabAggNew).TabellaDati
                        Dim dt As DataTable = Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDati
                        indLocal = 1
                        'elaboro i campi da saltare
                        FieldsToSkip.Clear()
                        'questa è la seconda istanza, quella delle dipendenti ma devo prendere il nome della tabella e quindi lo forzo a tabelle
                        FieldsReplace.Clear()
                        FieldsReplaceName.Clear()
                        ' Rules are re-read from the child table's own parameters and matched
                        ' against the resolved target child table name. The main-record rules in
                        ' the three lists are discarded here.
                        If Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDB.Parametri.ContainsKey("duplications_fields") Then
                            For Each fieldsParams As JObject In Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDB.Parametri("duplications_fields")
                                If fieldsParams("tablename") = LCase(tabAggNew) Then
                                    For Each singleField As JObject In fieldsParams("fields")
                                        If CInt(singleField("SKIP")) = 1 Then
                                            FieldsToSkip.Add(NT.NPAR(singleField("FROM").ToString()) & "|" & NT.NPAR(singleField("TO").ToString()))
                                        Else
                                            FieldsReplaceName.Add(NT.NPAR(singleField("FROM").ToString()))
                                            FieldsReplace.Add({NT.NPAR(singleField("FROM").ToString()), NT.NPAR(singleField("TO").ToString())})
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        ' Each source row becomes a new row in the target table. The new row is
                        ' first filled with defaults by DB.RigaConValoriDefault, with errore
                        ' passed along.
                        For Each dr As DataRow In dt.Rows
                            Dim drNew As DataRow = dtDup.NewRow
                            DB.RigaConValoriDefault(dtDup.TableName, drNew, Sistema, errore)
                            For Each column As DataColumn In dt.Columns
                                Select Case column.ColumnName
                                    Case "exp"
                                        ' exp is copied only when the target table name equals the
                                        ' source name exactly. When duplicating into another table
                                        ' it is emptied.
                                        If dettaglioDup.NomeTabella <> Dettaglio.NomeTabella Then
                                            drNew(column.ColumnName) = ""
                                        Else
                                            drNew(column.ColumnName) = dr(column.ColumnName)
                                        End If
                                    Case "ind"
                                        ' Rows are renumbered in source order. Example: three
                                        ' source rows get ind 1, 2 and 3, whatever their original
                                        ' values.
                                        drNew(column.ColumnName) = indLocal
                                        indLocal = indLocal + 1
                                    Case "tap"
                                        ' tap receives the target table name. NN is set to True,
                                        ' and gguid gets a new value from DB.GGUIDCORTO.
                                        drNew(column.ColumnName) = dettaglioDup.NomeTabella
                                    Case "NN"
                                        drNew(column.ColumnName) = True
                                    Case "gguidp"
                                        ' gguidp and dsp/dsc are emptied, tid gets a fresh NTID()
                                        ' value, dsq1/dsq2/eli become 0, and arc takes the shared
                                        ' arc value.
                                        drNew(column.ColumnName) = ""
                                    Case "gguid"
                                        drNew(column.ColumnName) = DB.GGUIDCORTO
                                    Case "tid"
                                        drNew(column.ColumnName) = NTID()
                                    Case "dsp"
                                        drNew(column.ColumnName) = ""
                                    Case "dsc"
                                        drNew(column.ColumnName) = ""
                                    Case "dsq1"
                                        drNew(column.ColumnName) = 0
                                    Case "dsq2"
                                        drNew(column.ColumnName) = 0
                                    Case "eli"
                                        drNew(column.ColumnName) = 0
                                    Case "arc"
                                        drNew(column.ColumnName) = arc
                                    Case Else
                                        ' Same-named columns are copied only when present in the
                                        ' target, not a mapping source, not skipped as
                                        ' "name|name", and of exactly the same DataType. A DBNull
                                        ' source value is replaced by DB.ValoreDefaultRiga for
                                        ' that column.
                                        If dtDup.Columns.Contains(column.ColumnName) And
                                            Not FieldsReplaceName.Contains(column.ColumnName) And
                                            Not FieldsToSkip.Contains(column.ColumnName & "|" & column.ColumnName) Then
                                            If dtDup.Columns(column.ColumnName).DataType = dt.Columns(column.ColumnName).DataType Then
                                                If Not IsDBNull(dr(column.ColumnName)) Then
                                                    drNew(column.ColumnName) = dr(column.ColumnName)
                                                Else
                                                    drNew(column.ColumnName) = DB.ValoreDefaultRiga(column)
                                                End If
                                            End If
                                        End If
                                End Select

                                'campi da mappare
                                For Each fieldToReplace As Object() In FieldsReplace
                                    ' This runs after every source column, so a mapping always
                                    ' overwrites anything a same-named copy wrote to its TO
                                    ' column. For child rows it requires an identical DataType
                                    ' rather than a type group, and a DBNull becomes the default
                                    ' of the TO column.
                                    If dt.Columns.Contains(fieldToReplace(0)) And
                                        dtDup.Columns.Contains(fieldToReplace(1)) Then
                                        If dtDup.Columns(fieldToReplace(1)).DataType = dt.Columns(fieldToReplace(0)).DataType Then
                                            If Not IsDBNull(dr(fieldToReplace(0))) Then
                                                drNew(fieldToReplace(1)) = dr(fieldToReplace(0))
                                            Else
                                                drNew(fieldToReplace(1)) = DB.ValoreDefaultRiga(dtDup.Columns(fieldToReplace(1)))
                                            End If

                                        End If
                                    End If
                                Next
                            Next
                            ' The row is added only after all columns and mappings have been
                            ' applied.
                            dtDup.Rows.Add(drNew)
                        Next
                    End If

                    'eventuali campi aggiuntivi 
                    If Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDB.Parametri.ContainsKey("duplications_fields") Then
                        ' Extra pass: a rule naming another target child table that was not filled
                        ' above, and that exists in the new record, copies this source table's
                        ' rows into it through mappings alone.
                        For Each fieldsParams As JObject In Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDB.Parametri("duplications_fields")
                            If Not TabelleAppernse.Contains(fieldsParams("tablename")) And dettaglioDup.TabelleAggiuntive.ContainsKey(fieldsParams("tablename")) Then
                                FieldsToSkip.Clear()
                                FieldsReplace.Clear()
                                FieldsReplaceName.Clear()
                                For Each singleField As JObject In fieldsParams("fields")
                                    If CInt(singleField("SKIP")) = 1 Then
                                        FieldsToSkip.Add(NT.NPAR(singleField("FROM").ToString()) & "|" & NT.NPAR(singleField("TO").ToString()))
                                    Else
                                        FieldsReplaceName.Add(NT.NPAR(singleField("FROM").ToString()))
                                        FieldsReplace.Add({NT.NPAR(singleField("FROM").ToString()), NT.NPAR(singleField("TO").ToString())})
                                    End If
                                Next
                                ' The destination is the table named by the rule, while the rows
                                ' still come from the current source child table.
                                Dim dtDup As DataTable = dettaglioDup.TabelleAggiuntive(fieldsParams("tablename")).TabellaDati
                                Dim dt As DataTable = Dettaglio.TabelleAggiuntive(NomeTabellaAgg).TabellaDati
                                indLocal = 1
                                'prendo le righe originali
                                For Each dr As DataRow In dt.Rows
                                    Dim drNew As DataRow = dtDup.NewRow
                                    ' Apart from the mapped columns, these rows keep the values
                                    ' set by RigaConValoriDefault. Only ind, NN, gguid, tid and
                                    ' arc are filled in automatically.
                                    DB.RigaConValoriDefault(dtDup.TableName, drNew, Sistema, errore)
                                    'compilazione automatica per righe che non dipendono da origine
                                    drNew("ind") = indLocal
                                    indLocal = indLocal + 1
                                    drNew("NN") = True
                                    drNew("gguid") = DB.GGUIDCORTO
                                    drNew("tid") = NTID()
                                    drNew("arc") = arc


                                    'campi da mappare
                                    For Each fieldToReplace As Object() In FieldsReplace
                                        If dt.Columns.Contains(fieldToReplace(0)) And
                                            dtDup.Columns.Contains(fieldToReplace(1)) Then
                                            If dtDup.Columns(fieldToReplace(1)).DataType = dt.Columns(fieldToReplace(0)).DataType Then
                                                If Not IsDBNull(dr(fieldToReplace(0))) Then
                                                    drNew(fieldToReplace(1)) = dr(fieldToReplace(0))
                                                Else
                                                    drNew(fieldToReplace(1)) = DB.ValoreDefaultRiga(dtDup.Columns(fieldToReplace(1)))
                                                End If

                                            End If
                                        End If
                                    Next
                                    ' Rows are appended, so if several rules target the same
                                    ' table, each one adds its own set of rows.
                                    dtDup.Rows.Add(drNew)
                                Next
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                ' Any failure while copying child tables aborts with E303, and the partly filled
                ' copy is discarded.
                errore.CodiceErrore = "E303"
                errore.MessaggioErrore = ex.Message
                Return Nothing
            End Try

            'se ci sono dei ripartitori li rilancio
            For Each rip As CLRipartitore In Dettaglio.Ripartitori
                ' Each source Ripartitore is re-run on the copy and given the copy's field named
                ' by the first entry of its ListaCampi. A False result aborts, with errore left as
                ' that call set it.
                If Not rip.ValoreCambiato(dettaglioDup.ElencoCampi(rip.ListaCampi(0)), errore) Then
                    Return Nothing
                End If
            Next

            ' Expressions are recalculated on the complete copy, after the fields, child rows and
            ' ripartitori have all been set. A False result aborts.
            If Not NT.ForzaRicalcoloEspressioni(dettaglioDup, errore, True) Then
                Return Nothing
            End If


            ' The copy is returned with MODATT set, the same flag that, together with temp files,
            ' makes a record refuse duplication.
            dettaglioDup.MODATT = True

            Return dettaglioDup
        Catch ex As Exception
            ' Any failure outside the inner handlers, including the ripartitori and expression
            ' steps, is reported as E304.
            errore.CodiceErrore = "E304"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try

    End Function



End Class
