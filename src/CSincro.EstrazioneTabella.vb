' Collects the definition of one table and everything it depends on into a dictionary of three
' lists, "tables", "fields" and "sync_box", ready for synchronisation. EstraiTabella reads the
' table's so_tables row and its so_fields rows. It then calls itself for additional tables, the
' rows table and subtables, and appends each child result to its own lists. Linked counters,
' trees, lists, schemes, prints and scripts are fetched through Estrai_RigheXSynBOX or
' EstraiAlbero into "sync_box". The class-level TabelleEstratte list is shared across the whole
' recursion and records every table name and list guid already handled, so each is exported once
' and cycles end; any failure returns Nothing with errore filled, and every caller passes that
' Nothing straight up.
Imports System.Drawing.Imaging
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports System.Windows.Forms
Imports MoonSharp
Imports DevExpress.Data
Imports DevExpress.XtraSpreadsheet.Model
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Schema
Imports DevExpress.XtraEditors
Imports DevExpress.XtraCharts

Partial Class CSincro
    ''' <summary>
    ''' ISottoTabelle and IElenchi drop fields of those types, while ISchemi, IStampe and IScript
    ''' skip the related objects. EsportazioneProfonda gates only the subtable recursion, since
    ''' additional tables and rows tables are followed regardless of it. Every flag is forwarded
    ''' unchanged to the recursive calls, so the whole tree is filtered the same way.
    ''' </summary>
    Public Function EstraiTabella(Sistema As CSistema, NomeTabella As String, EsportazioneProfonda As Boolean, EsportazioneDati As Boolean, ByRef errore As CPocketSell.CErrore, Optional ISottoTabelle As Boolean = True, Optional IElenchi As Boolean = True, Optional ISchemi As Boolean = True, Optional IScript As Boolean = True, Optional IStampe As Boolean = True) As Dictionary(Of String, Object)
        ' Every call, nested ones included, clears errore first. A failing nested call returns at
        ' once with no further reset, so the error that reaches the top caller is the one set by
        ' the deepest failure.
        errore.Reset()
        Try
            ' The list is created only when missing and is never cleared here. A caller starting a
            ' fresh export must empty it first, or tables from an earlier run count as already
            ' extracted and are skipped.
            If IsNothing(TabelleEstratte) Then
                TabelleEstratte = New List(Of String)
            End If

            Dim oDatiEstratti As New Dictionary(Of String, Object)
            oDatiEstratti.Add("tables", New List(Of Object))
            oDatiEstratti.Add("fields", New List(Of Object))
            oDatiEstratti.Add("sync_box", New List(Of Object))


            ' Marking the table before any recursion is what stops cycles: if A lists B as a
            ' subtable and B lists A, the call for B finds A already marked and does not descend
            ' again.
            TabelleEstratte.Add(NomeTabella)


            'ESTRAGGO DATI MAIN TABLE
            Dim oDicPar As New Dictionary(Of String, Object)
            ' Single quotes are doubled to fit inside the SQL literal, so a name such as O'X is
            ' sent as O''X; the same doubling is used in every query below.
            Dim OMainTable = Sistema.Tabella("SELECT * FROM so_tables where tablename='" & Replace(NomeTabella, "'", "''") & "'")
            For Each rigatn As DataRow In OMainTable.Rows
                Dim orow As New Dictionary(Of String, Object)
                For Each cn As DataColumn In OMainTable.Columns
                    ' Each column becomes a key of the row dictionary, with its value passed
                    ' through MMain.DB.ControllaNull together with the column.
                    orow.Add(cn.ColumnName, MMain.DB.ControllaNull(cn, rigatn(cn.ColumnName)))
                Next
                oDatiEstratti("tables").Add(orow)
                ' Only the first matching row is used. If none exists, "tables" stays empty and
                ' oDicPar remains the empty dictionary created above, so no additional or rows
                ' tables are followed. If param deserialises to Nothing, the whole block below is
                ' skipped.
                oDicPar = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(rigatn("param"))
                Exit For
            Next


            'ESTRAGGO DATI SOTTOTABELLE AGGIUNTIVE AUTOMATICHE SE PARAM PRESENTE
            If Not IsNothing(oDicPar) Then
                If oDicPar.ContainsKey("additionals_tables") Then

                    ' additionals_tables is read as a JSON array of plain values, each a table
                    ' name, and names already in TabelleEstratte are skipped.
                    For Each OAggTab As JValue In oDicPar("additionals_tables")
                        If Not TabelleEstratte.Contains(OAggTab.Value) Then
                            Dim osubPar = EstraiTabella(Sistema, OAggTab.Value, EsportazioneProfonda, EsportazioneDati, errore, ISottoTabelle, IElenchi, ISchemi, IScript, IStampe)
                            If IsNothing(osubPar) Then
                                Return Nothing
                            Else
                                ' The child's results come after this table's own row in "tables",
                                ' but the child's fields land before this table's own fields,
                                ' which are added further down.
                                For Each oSubTabTable In osubPar("tables")
                                    oDatiEstratti("tables").add(oSubTabTable)
                                Next
                                For Each oSubTabField In osubPar("fields")
                                    oDatiEstratti("fields").add(oSubTabField)
                                Next
                                For Each oSubTabSyncBox In osubPar("sync_box")
                                    oDatiEstratti("sync_box").add(oSubTabSyncBox)
                                Next
                            End If
                        End If
                    Next

                End If
                '-- FINE DATI SOTTOTABELLE AGGIUNTIVE AUTOMATICHE SE PARAM PRESENTE

                'ESTRAGGO DATI TABELLE RIGHE SE ESSISTENTE
                If oDicPar.ContainsKey("TTYPE") AndAlso oDicPar("TTYPE") = 4 And Sistema.ListaTabelle.Contains(NomeTabella & MMain.NT.SuffissoRighe) Then
                    ' Type 4 tables have a companion table whose name is this one plus
                    ' MMain.NT.SuffissoRighe. It is extracted only if it exists in
                    ' Sistema.ListaTabelle and has not been handled yet.
                    If Not TabelleEstratte.Contains(NomeTabella & MMain.NT.SuffissoRighe) Then
                        Dim osubPar = EstraiTabella(Sistema, NomeTabella & MMain.NT.SuffissoRighe, EsportazioneProfonda, EsportazioneDati, errore, ISottoTabelle, IElenchi, ISchemi, IScript, IStampe)
                        If IsNothing(osubPar) Then
                            Return Nothing
                        Else
                            For Each oSubTabTable In osubPar("tables")
                                oDatiEstratti("tables").add(oSubTabTable)
                            Next
                            For Each oSubTabField In osubPar("fields")
                                oDatiEstratti("fields").add(oSubTabField)
                            Next
                            For Each oSubTabSyncBox In osubPar("sync_box")
                                oDatiEstratti("sync_box").add(oSubTabSyncBox)
                            Next
                        End If
                    End If

                End If
                '-- FINE ESTRAGGO DATI TABELLE RIGHE SE ESSISTENTE

            End If

            'ESTRAGGO DATI FIELDS
            Dim OTFields = Sistema.Tabella("SELECT * FROM so_fields where tablename='" & Replace(NomeTabella, "'", "''") & "'")
            ' ckTF decides whether a field row is exported. It starts as True for each row, so
            ' field types not named in the Select below are always kept.
            Dim ckTF As Boolean = False
            Dim Tiporowfield As CDati.TipoCampo
            For Each rigafd As DataRow In OTFields.Rows
                ' The stored fieldtype number is converted to CDati.TipoCampo, which chooses both
                ' the filtering and the extra data gathered below.
                Tiporowfield = rigafd("fieldtype")
                ckTF = True
                Select Case Tiporowfield
                    Case CDati.TipoCampo.Elenco, CDati.TipoCampo.ElencoStati, CDati.TipoCampo.ElencoCheck
                        ckTF = IElenchi
                    Case CDati.TipoCampo.SottoTabella
                        ckTF = ISottoTabelle
                End Select
                If ckTF = True Then
                    Dim orowfield As New Dictionary(Of String, Object)
                    For Each cn As DataColumn In OTFields.Columns
                        orowfield.Add(cn.ColumnName, MMain.DB.ControllaNull(cn, rigafd(cn.ColumnName)))
                    Next
                    oDatiEstratti("fields").Add(orowfield)

                    'controllo se sono presenti altri dati
                    Select Case Tiporowfield
                        ' Global counter fields name their counter by guid in the "gcounter" key
                        ' of param, and the matching so_counters rows are added to sync_box. A
                        ' field without that key exports nothing extra.
                        Case CDati.TipoCampo.ContatoreGlobale 'cerco il contatore collegato e lo aggiungo in sync_box
                            Dim ocampo As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(rigafd("param"))
                            If ocampo.ContainsKey("gcounter") Then 'verifico che sia settato il contatore

                                Dim ores = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_counters WHERE gguid='" & Replace(ocampo("gcounter"), "'", "''") & "'", "so_counters", errore)

                                If IsNothing(ores) Then
                                    Return Nothing
                                Else
                                    For Each rowres In ores
                                        oDatiEstratti("sync_box").add(rowres)
                                    Next
                                End If
                            End If

                        ' Tree fields name their tree in the "TREE" key. Whatever EstraiAlbero
                        ' collects in atreearr is appended to sync_box, and without the key the
                        ' list stays empty.
                        Case CDati.TipoCampo.Albero 'estraggo dati albero
                            Dim ocampo As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(rigafd("param"))
                            Dim atreearr As New List(Of Object)
                            If ocampo.ContainsKey("TREE") Then 'verifico che sia settato il codice albero
                                EstraiAlbero(Sistema, ocampo("TREE"), atreearr)
                            End If
                            For Each orowresalb In atreearr
                                oDatiEstratti("sync_box").add(orowresalb)
                            Next
                        Case CDati.TipoCampo.Elenco, CDati.TipoCampo.ElencoStati, CDati.TipoCampo.ElencoCheck
                            If IElenchi Then 'esporto solo se parametro attivo
                                Dim ocampo As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(rigafd("param"))
                                ' glist holds a list guid, which is stored in TabelleEstratte next
                                ' to table names. A list used by several fields or tables is
                                ' therefore exported only once per run.
                                If ocampo.ContainsKey("glist") AndAlso Not TabelleEstratte.Contains(ocampo("glist")) Then
                                    'Estraggo solo gli elenchi non già attualmente selezionati tra i dati
                                    Dim ores = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_lists WHERE gguid='" & Replace(ocampo("glist"), "'", "''") & "'", "so_lists", errore)

                                    If IsNothing(ores) Then
                                        Return Nothing
                                    Else
                                        For Each rowres In ores
                                            oDatiEstratti("sync_box").add(rowres)
                                        Next
                                    End If
                                    ' The guid is recorded only after the rows were fetched,
                                    ' because a failed fetch has already returned above.
                                    TabelleEstratte.Add(ocampo("glist"))
                                End If
                            End If


                        Case CDati.TipoCampo.SottoTabella
                            If ISottoTabelle Then 'esporto solo se parametro attivo
                                Dim ocampo As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(rigafd("param"))
                                If ocampo.ContainsKey("ntab") Then 'verifico che sia settato la tabella
                                    'CONTROllO NUOVA TABELLA
                                    If Not TabelleEstratte.Contains(ocampo("ntab")) And EsportazioneProfonda = True Then
                                        ' The main subtable named in "ntab" is followed only for
                                        ' deep exports and only if it has not been extracted yet.
                                        Dim osubPar = EstraiTabella(Sistema, ocampo("ntab"), EsportazioneProfonda, EsportazioneDati, errore, ISottoTabelle, IElenchi, ISchemi, IScript, IStampe)
                                        If IsNothing(osubPar) Then
                                            Return Nothing
                                        Else
                                            For Each oSubTabTable In osubPar("tables")
                                                oDatiEstratti("tables").add(oSubTabTable)
                                            Next
                                            For Each oSubTabField In osubPar("fields")
                                                oDatiEstratti("fields").add(oSubTabField)
                                            Next
                                            For Each oSubTabSyncBox In osubPar("sync_box")
                                                oDatiEstratti("sync_box").add(oSubTabSyncBox)
                                            Next
                                        End If
                                    End If
                                    ' "subtab" holds further subtable entries, each an object with
                                    ' its own "ntab". Empty names are skipped, and the deep-export
                                    ' and once-per-run rules apply to the rest.
                                    If ocampo.ContainsKey("subtab") Then
                                        Dim ArrSubTab As JArray = ocampo("subtab")
                                        For Each rsubtab As JObject In ArrSubTab
                                            If rsubtab("ntab").ToString <> "" And Not TabelleEstratte.Contains(rsubtab("ntab").ToString) And EsportazioneProfonda = True Then
                                                Dim osubPar = EstraiTabella(Sistema, rsubtab("ntab").ToString, EsportazioneProfonda, EsportazioneDati, errore, ISottoTabelle, IElenchi, ISchemi, IScript, IStampe)
                                                If IsNothing(osubPar) Then
                                                    Return Nothing
                                                Else
                                                    For Each oSubTabTable In osubPar("tables")
                                                        oDatiEstratti("tables").add(oSubTabTable)
                                                    Next
                                                    For Each oSubTabField In osubPar("fields")
                                                        oDatiEstratti("fields").add(oSubTabField)
                                                    Next
                                                    For Each oSubTabSyncBox In osubPar("sync_box")
                                                        oDatiEstratti("sync_box").add(oSubTabSyncBox)
                                                    Next
                                                End If
                                            End If
                                        Next

                                    End If
                                End If
                            End If

                    End Select


                End If

            Next


            'ESTRAGGO DATI SCHEMI
            If ISchemi Then
                ' Desktop schemes and then mobile schemes from so_schemesmo are added for this
                ' table, and either query failing aborts the whole extraction.
                Dim orows = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_schemes WHERE tablename='" & Replace(NomeTabella, "'", "''") & "'", "so_schemes", errore, Nothing, Nothing)
                If IsNothing(orows) Then
                    Return Nothing
                Else
                    For Each rowres In orows
                        oDatiEstratti("sync_box").add(rowres)
                    Next
                End If

                'ESTRAGGO DATI SCHEMI MOBILE
                Dim orowsmo = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_schemesmo WHERE tablename='" & Replace(NomeTabella, "'", "''") & "'", "so_schemesmo", errore, Nothing, Nothing)
                If IsNothing(orowsmo) Then
                    Return Nothing
                Else
                    For Each rowresmo In orowsmo
                        oDatiEstratti("sync_box").add(rowresmo)
                    Next
                End If
            End If


            'ESTRAGGO DATI STAMPE
            If IStampe Then
                ' Print definitions for this table are added to sync_box when IStampe is set.
                Dim orows = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_prints WHERE tablename='" & Replace(NomeTabella, "'", "''") & "'", "so_prints", errore, Nothing, Nothing)
                If IsNothing(orows) Then
                    Return Nothing
                Else
                    For Each rowres In orows
                        oDatiEstratti("sync_box").add(rowres)
                    Next
                End If
            End If


            'ESTRAGGO DATI SCRIPT
            If IScript Then
                ' Both script tables, so_scripts and so_scriptslua, are read for this table, and a
                ' failure in either returns Nothing.
                Dim orows = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_scripts WHERE tablename='" & Replace(NomeTabella, "'", "''") & "'", "so_scripts", errore, Nothing, Nothing)
                If IsNothing(orows) Then
                    Return Nothing
                Else
                    For Each rowres In orows
                        oDatiEstratti("sync_box").add(rowres)
                    Next
                End If

                Dim lista = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_scriptslua WHERE tablename='" & Replace(NomeTabella, "'", "''") & "'", "so_scriptslua", errore, Nothing, Nothing)
                If IsNothing(lista) Then
                    Return Nothing
                Else
                    For Each rowres In lista
                        oDatiEstratti("sync_box").add(rowres)
                    Next
                End If
            End If


            ' The dictionary holds only this table and its descendants, and a recursive caller
            ' merges it into its own lists.
            Return oDatiEstratti
        Catch ex As Exception
            ' Any exception raised while building the result, such as a param value that is not
            ' valid JSON, ends the extraction here with code E275 and the exception's message.
            errore.CodiceErrore = "E275"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try


    End Function


End Class
