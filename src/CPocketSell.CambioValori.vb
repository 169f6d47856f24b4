' Handles value-change and focus-leave events for a detail form, and fills mail template blocks
' from a record. A field event first runs the compiled script and then every Lua script registered
' under the table name joined by "-" to the event. It then pushes the new value into subtable
' conditions, read triggers, additional tables, expressions, distributors and pending documents.
' BLOCCAMODATT is shared state: while it is True, no change or leave event does anything, and it
' is raised around expression recalculation. The template path loads a stored block into the
' form's shared text control and fills each field from the row.
Imports Newtonsoft.Json.Linq

Partial Friend Class CPocketSell
    ''' <summary>
    ''' Runs the scripts tied to leaving a field, but not while BLOCCAMODATT is set or before a
    ''' system is loaded.
    ''' </summary>
    Public Sub CampoLasciato(Dettaglio As IDettaglio, Campo As CDati.CCampoControllo)
        If Not Dettaglio.BLOCCAMODATT Then
            If Not IsNothing(MMain.NT.Sistema) Then
                Try
                    If Sistema.IndiceScript.ContainsKey(Dettaglio.NomeTabella & "-" & EnumEventi.CampoLasciato) Then
                        ' A failed compiled script only shows its message, and the Lua scripts
                        ' below still run.
                        If Sistema.IndiceScript.Item(Dettaglio.NomeTabella & "-" & EnumEventi.CampoLasciato).Execute(MMain.FM, MMain.NT, MMain.DB, Dettaglio, Campo, MMain.Errore) = False Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        End If
                    End If
                    If Sistema.IndiceScriptLUA.ContainsKey(Dettaglio.NomeTabella & "-" & EnumEventi.CampoLasciato) Then
                        ' Several Lua scripts can share one key, and they run in list order.
                        For Each item In Sistema.IndiceScriptLUA.Item(Dettaglio.NomeTabella & "-" & EnumEventi.CampoLasciato)
                            ' Each script keeps its own dataview and datafield globals, so the
                            ' current detail and field are written into them just before it runs.
                            DirectCast(item.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
                            DirectCast(item.Script.Globals("datafield"), CLUA.DataField).Campo = Campo
                            If Not MMain.LUA.Esegui(item, MMain.Errore, True) Then
                                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                ' The first failing Lua script stops the ones after it.
                                Return
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' Any exception from either script kind is reported with code E299B after
                    ' clearing earlier error data.
                    MMain.Errore.Reset()
                    MMain.Errore.CodiceErrore = "E299B"
                    MMain.Errore.MessaggioErrore = ex.Message
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Re-selects a row in the first local subtable bound to NomeCampo, using the row's gguid to
    ''' find it in the grid's DataTable.
    ''' </summary>
    Public Sub CambioValoreSottoTabellaDettaglio(Dettaglio As IDettaglio, NomeCampo As String, GGUIDRiga As String)
        ' The keys are copied into a list so the loop walks a snapshot, and changes to
        ' SottoTabelleLocali during SelezionataRiga cannot break the enumeration.
        Dim SottoTabelle As New List(Of String)(Dettaglio.SottoTabelleLocali.Keys)
        For Each chiave As String In SottoTabelle
            Dim st As CBOXSottoTabella = Dettaglio.SottoTabelleLocali(chiave)
            If st.Campo.NomeCampo = NomeCampo Then
                Dim NuovoRecord() As DataRow = DirectCast(st.Griglia.DataSource, DataTable).Select("gguid='" & GGUIDRiga & "'")
                If NuovoRecord.Count > 0 Then
                    ' CampiFatti is cleared so the row selection starts from an empty set of
                    ' handled fields.
                    st.CampiFatti.Clear()
                    st.SelezionataRiga(NuovoRecord(0), st.Campo.Parametri("ABBI"), DirectCast(st.Griglia.DataSource, DataTable), True, True)
                End If
                ' Both grid views refresh their focused row even when no row matched the gguid.
                st.VistaGriglia.RefreshRow(st.VistaGriglia.FocusedRowHandle)
                st.VistaGriglia2.RefreshRow(st.VistaGriglia2.FocusedRowHandle)
                ' Only the first subtable bound to the field is handled.
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' Propagates a changed detail field. Scripts run first, then the detail is marked modified,
    ''' and then each dependent structure is updated in turn. A failing Lua script, expression
    ''' recalculation, distributor or additional-table step returns at once and skips all later
    ''' steps.
    ''' </summary>
    Public Sub CambioValoreCampoDettaglio(Dettaglio As IDettaglio, Campo As CDati.CCampoControllo)
        If Not Dettaglio.BLOCCAMODATT Then
            If Not IsNothing(MMain.NT.Sistema) Then
                If Sistema.IndiceScript.ContainsKey(Dettaglio.NomeTabella & "-" & EnumEventi.CambioCampo) Then
                    If Sistema.IndiceScript.Item(Dettaglio.NomeTabella & "-" & EnumEventi.CambioCampo).Execute(MMain.FM, MMain.NT, MMain.DB, Dettaglio, Campo, MMain.Errore) = False Then
                        MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    End If
                End If
                If Sistema.IndiceScriptLUA.ContainsKey(Dettaglio.NomeTabella & "-" & EnumEventi.CambioCampo) Then
                    For Each item In Sistema.IndiceScriptLUA.Item(Dettaglio.NomeTabella & "-" & EnumEventi.CambioCampo)
                        DirectCast(item.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
                        DirectCast(item.Script.Globals("datafield"), CLUA.DataField).Campo = Campo
                        If Not MMain.LUA.Esegui(item, MMain.Errore, True) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Return
                        End If
                    Next
                End If
                ' MODATT is set only after every Lua script has succeeded, because a failure
                ' returns above.
                Dettaglio.MODATT = True

                Dim SottoTabelle As New List(Of String)(Dettaglio.SottoTabelleLocali.Keys)
                For Each chiave As String In SottoTabelle
                    Dim st As CBOXSottoTabella = Dettaglio.SottoTabelleLocali(chiave)
                    ' Subtable conditions written as "[field]" take the new value in SQL form for
                    ' the configured database type. For example, a change to Cliente updates the
                    ' condition keyed "[Cliente]".
                    If st.Condizioni.ContainsKey("[" & Campo.NomeCampo & "]") Then
                        st.Condizioni("[" & Campo.NomeCampo & "]") = MMain.DB.PreparaCampoXSQL(Campo.TipoCampo, MMain.NT.Sistema.TipoDB, Campo(False))
                    End If

                Next
                If Dettaglio.TriggerLettura.Count > 0 Then
                    Dim TL As New List(Of String)
                    ' A trigger fires when its key or cond text names the field in either bracket
                    ' form. TL is shared by all triggers in this pass. A failed trigger shows its
                    ' error, and the loop goes on to the next trigger.
                    For Each Trigger As JObject In Dettaglio.TriggerLettura
                        If Trigger("key").ToString.Contains("[" & Campo.NomeCampo & "]") Or Trigger("key").ToString.Contains("{" & Campo.NomeCampo & "}") Or Trigger("cond").ToString.Contains("[" & Campo.NomeCampo & "]") Or Trigger("cond").ToString.Contains("{" & Campo.NomeCampo & "}") Then
                            If Not MMain.CE.CalcolaTriggerDettaglio(Trigger, Dettaglio, TL, MMain.Errore) Then
                                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            End If
                        End If
                    Next
                End If

                ' In additional tables the field is referenced only in the "{field}" form. Updated
                ' subtable conditions also reset their links through ResetAbbinamenti.
                Dim TabelleAggiuntive As New List(Of String)(Dettaglio.TabelleAggiuntive.Keys)
                For Each chiave As String In TabelleAggiuntive
                    Dim stringKeys As New List(Of String)(Dettaglio.TabelleAggiuntive.Item(chiave).SottoTabelleLocali.Keys)
                    For Each subchiave As String In stringKeys
                        Dim st As CBOXSottoTabella = Dettaglio.TabelleAggiuntive.Item(chiave).SottoTabelleLocali(subchiave)
                        If st.Condizioni.ContainsKey("{" & Campo.NomeCampo & "}") Then
                            st.Condizioni("{" & Campo.NomeCampo & "}") = MMain.DB.PreparaCampoXSQL(Campo.TipoCampo, MMain.NT.Sistema.TipoDB, Campo(False))
                            st.ResetAbbinamenti()
                        End If
                    Next

                    ' The table's expressions are recalculated only when one of them is keyed on
                    ' this field.
                    If Dettaglio.TabelleAggiuntive.Item(chiave).ChiaviEspressioni.ContainsKey("{" & Campo.NomeCampo & "}") Then
                        If Not Dettaglio.TabelleAggiuntive.Item(chiave).ForzaRicalcoloEspressioni(MMain.Errore) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Return
                        End If
                    End If
                    ' Only trigger keys are checked here, not cond. The eseguito flag makes
                    ' ForzaRicalcoloTrigger run at most once per additional table, however many
                    ' triggers match.
                    If Dettaglio.TabelleAggiuntive.Item(chiave).TriggerLettura.Count > 0 Then
                        Dim eseguito As Boolean = False
                        For Each Trigger As JObject In Dettaglio.TabelleAggiuntive.Item(chiave).TriggerLettura
                            If Trigger("key").ToString.Contains("{" & Campo.NomeCampo & "}") And Not eseguito Then
                                If Not Dettaglio.TabelleAggiuntive.Item(chiave).ForzaRicalcoloTrigger(MMain.Errore) Then
                                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                    Return
                                Else
                                    eseguito = True
                                End If
                            End If
                        Next
                    End If
                Next
                If Dettaglio.ChiaviEspressioni.Count > 0 Then
                    If Dettaglio.ChiaviEspressioni.ContainsKey("[" & Campo.NomeCampo & "]") Or Dettaglio.ChiaviEspressioni.ContainsKey("{" & Campo.NomeCampo & "}") Then
                        ' BLOCCAMODATT is raised while the expressions are recalculated, so any
                        ' field changes made by that recalculation do not re-enter this handler.
                        ' The flag is cleared again on both the failure path and the success path.
                        Dettaglio.BLOCCAMODATT = True
                        If Not MMain.CE.CalcolaEspressioniDettaglio(Dettaglio, MMain.Errore) Then
                            ' On this path the error goes to the detail's own VisualizzaErrore
                            ' rather than the main form's.
                            Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Dettaglio.BLOCCAMODATT = False
                            Return
                        End If
                        Dettaglio.BLOCCAMODATT = False
                    End If
                End If

                ' Each distributor whose field list contains the field is told about the new
                ' value.
                For Each ric In Dettaglio.Ripartitori
                    If ric.ListaCampi.Contains(Campo.NomeCampo) Then
                        If Not ric.ValoreCambiato(Campo, MMain.Errore) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Return
                        End If
                    End If
                Next

                If Not IsNothing(Dettaglio.DocumentiInSospeso) Then
                    ' Pending documents are marked as not loaded when their CPCOL column is the
                    ' changed field.
                    If Dettaglio.DocumentiInSospeso.DatiCaricati And Dettaglio.DocumentiInSospeso.CPCOL = Campo.NomeCampo Then
                        Dettaglio.DocumentiInSospeso.DatiCaricati = False
                    End If
                End If
            End If
        End If
    End Sub
    Public Sub PreEliminazioneRigheTabella(Dettaglio As IDettaglio, Tabella As CTabella, RigheEliminate As List(Of System.Data.DataRow))
    End Sub
    ''' <summary>
    ''' Row deletion is passed on only when the detail has pending documents.
    ''' </summary>
    Public Sub ControlloRigaEliminataTabella(Dettaglio As IDettaglio, Tabella As CTabella, Riga As System.Data.DataRow)
        If Not IsNothing(Dettaglio.DocumentiInSospeso) Then
            Dettaglio.DocumentiInSospeso.ControlloRigaEliminata(Dettaglio, Tabella, Riga)
        End If
    End Sub
    ''' <summary>
    ''' Recalculates the triggers and expressions of every additional table, then the detail's own
    ''' expressions. Returns False on the first failure in an additional table, and that callee
    ''' fills errore. A failure in the detail expressions is only shown, and the function still
    ''' returns True.
    ''' </summary>
    Public Function ForzaRicalcoloEspressioni(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore, Optional SaltaTriggerTabelle As Boolean = False) As Boolean
        errore.Reset()
        Try
            Dim TabelleAggiuntive As New List(Of String)(Dettaglio.TabelleAggiuntive.Keys)
            For Each chiave As String In TabelleAggiuntive
                ' SaltaTriggerTabelle skips the per-table trigger pass but still recalculates the
                ' table expressions.
                If Not SaltaTriggerTabelle Then
                    If Not Dettaglio.TabelleAggiuntive.Item(chiave).ForzaRicalcoloTrigger(errore) Then
                        Return False
                    End If
                End If
                If Not Dettaglio.TabelleAggiuntive.Item(chiave).ForzaRicalcoloEspressioni(errore) Then
                    Return False
                End If
            Next
            If Not MMain.CE.CalcolaEspressioniDettaglio(Dettaglio, errore) Then
                MMain.FM.VisualizzaErrore(errore.MessaggioErrore)
            End If
        Catch ex As Exception
            ' Exceptions are reported as E378. errore was already reset on entry, so only this
            ' code and message are set.
            errore.CodiceErrore = "E378"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Handles a change inside a detail grid table, where references use the form table.field. For
    ''' example, field Qta in table Righe matches "[Righe.Qta]" or "{Righe.Qta}".
    ''' </summary>
    Public Sub CambioValoriTabellaDettaglio(Dettaglio As IDettaglio, Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As System.Data.DataRow, Optional CalcoloEspressioni As Boolean = True)
        If Not Dettaglio.BLOCCAMODATT Then
            Dettaglio.MODATT = True
            ' With no field given, the triggers are skipped entirely.
            If Dettaglio.TriggerLettura.Count > 0 And Not IsNothing(Campo) Then
                Dim TL As New List(Of String)
                For Each Trigger As JObject In Dettaglio.TriggerLettura
                    If Trigger("key").ToString.Contains("[" & Tabella.NomeTabella & "." & Campo.NomeCampo & "]") Or Trigger("key").ToString.Contains("{" & Tabella.NomeTabella & "." & Campo.NomeCampo & "}") Or Trigger("cond").ToString.Contains("[" & Tabella.NomeTabella & "." & Campo.NomeCampo & "]") Or Trigger("cond").ToString.Contains("{" & Tabella.NomeTabella & "." & Campo.NomeCampo & "}") Then
                        If Not MMain.CE.CalcolaTriggerDettaglio(Trigger, Dettaglio, TL, MMain.Errore) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        End If
                    End If
                Next
            End If
            ' CalcoloEspressioni set to False skips expression work entirely.
            If Dettaglio.ChiaviEspressioni.Count > 0 And CalcoloEspressioni Then
                If Not IsNothing(Campo) Then
                    If Dettaglio.ChiaviEspressioni.ContainsKey("[" & Tabella.NomeTabella & "." & Campo.NomeCampo & "]") _
                        Or Dettaglio.ChiaviEspressioni.ContainsKey("{" & Tabella.NomeTabella & "." & Campo.NomeCampo & "}") Then
                        If Not MMain.CE.CalcolaEspressioniDettaglio(Dettaglio, MMain.Errore) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        End If
                    End If
                Else
                    ' When no field is given, every detail expression is recalculated. A failure
                    ' here returns before the summary update, unlike the field path above.
                    If Not MMain.CE.CalcolaEspressioniDettaglio(Dettaglio, MMain.Errore) Then
                        Dettaglio.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Return
                    End If
                End If
            End If
            ' The grid summaries are refreshed after any recalculation, so the totals reflect the
            ' new values.
            Tabella.VistaGriglia.UpdateSummary()
            ' Pending documents are notified only when both they and the changed row exist.
            If Not IsNothing(Dettaglio.DocumentiInSospeso) And Not IsNothing(Riga) Then
                Dettaglio.DocumentiInSospeso.ModificatoValoreTabella(Dettaglio, Tabella, Campo, Riga)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills a stored template block with values from Riga and returns the resulting text, or an
    ''' empty string after showing an error. It uses the main form's TFinale control, clearing it
    ''' first, so each call overwrites whatever that control held before.
    ''' </summary>
    Private Function GeneraBloccoTemplateMail(BloccoTesto As String, Riga As DataRow) As String
        'Nome del blocco trasformato in stringa per la SQL
        Dim HTMLBlocco As String = ""
        Dim TXFinale As TXTextControl.TextControl = MMain.FM.TFinale
        TXFinale.ResetContents()
        Try
            ' BloccoTesto is base64 of the control's internal Unicode format.
            Dim selectedBytes = Convert.FromBase64String(BloccoTesto)
            TXFinale.Load(selectedBytes, TXTextControl.BinaryStreamType.InternalUnicodeFormat)

            For c As Integer = 0 To TXFinale.TextFields.Count - 1
                Dim tf As TXTextControl.TextField = TXFinale.TextFields(c)
                ' Each field's Name holds JSON with NC as the column name, TC as the field type
                ' and MS as the mask, for example {"NC":"Totale","TC":…,"MS":"n2"}.
                Dim NomeCampoTemplate As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(tf.Name)
                Dim NomeCampo As String = NomeCampoTemplate.Item("NC").ToString
                Dim TipoCampo As CDati.TipoCampo = NomeCampoTemplate.Item("TC")
                Dim MascheraCampo As String = NomeCampoTemplate.Item("MS").ToString
                Dim ValoreFormattato As String = ""
                ' When the row has no such column, Nothing is passed, and the field gets the
                ' empty-value formatting for its type.
                If Riga.Table.Columns.Contains(NomeCampo) Then
                    ValoreFormattato = FormattaCampoTemplateMail(TipoCampo, Riga.Item(NomeCampo), MascheraCampo)
                Else
                    ValoreFormattato = FormattaCampoTemplateMail(TipoCampo, Nothing, MascheraCampo)
                End If
                tf.Text = ValoreFormattato
                ' An empty name fails the "<" test below, so every field filled here is removed by
                ' the next loop.
                tf.Name = ""
            Next
            Dim cerca As Boolean = True
            ' After each removal the scan restarts from the first field, because the collection
            ' has changed. The loop ends on a pass that removes nothing, so only fields whose name
            ' starts with "<" survive.
            While cerca
                cerca = False
                For c As Integer = 0 To TXFinale.TextFields.Count - 1
                    Dim tf As TXTextControl.TextField = TXFinale.TextFields(c)
                    If Mid(tf.Name, 1, 1) <> "<" Then
                        TXFinale.TextFields.Remove(tf, True)
                        cerca = True
                        Exit For
                    End If
                Next
            End While
            ' The block is returned as the control's Text property.
            HTMLBlocco = TXFinale.Text
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
            Return ""
        End Try
        Return HTMLBlocco
    End Function
    ''' <summary>
    ''' Turns a record value into template text by field type. Missing or null values take the first
    ''' branch, which gives "" for most types, a zero formatted with the mask for numeric types, and
    ''' "p" for Check.
    ''' </summary>
    Private Function FormattaCampoTemplateMail(Tipo As CDati.TipoCampo, Valore As Object, Maschera As String) As String
        Dim ValoreFormattato As String = ""

        ' Nothing arrives when the record lacks the column; a null cell (DBNull.Value) is formatted
        ' the same way.
        If IsNothing(Valore) OrElse IsDBNull(Valore) Then
            Select Case Tipo
                Case CDati.TipoCampo.Testo, CDati.TipoCampo.Nota, CDati.TipoCampo.Elenco, CDati.TipoCampo.Email, CDati.TipoCampo.ContatoreGlobale, CDati.TipoCampo.SottoTabella, CDati.TipoCampo.RipartitoreValore, CDati.TipoCampo.ElencoCheck, CDati.TipoCampo.ElencoUtenti
                    ValoreFormattato = ""
                Case CDati.TipoCampo.StatoDocumento, CDati.TipoCampo.Albero, CDati.TipoCampo.PosizioneGeografica, CDati.TipoCampo.Link, CDati.TipoCampo.Telefono, CDati.TipoCampo.ElencoStati, CDati.TipoCampo.File
                    ValoreFormattato = ""
                Case CDati.TipoCampo.Percentuale, CDati.TipoCampo.Valuta, CDati.TipoCampo.NumeroIntero, CDati.TipoCampo.NumeroVirgola, CDati.TipoCampo.NumeroInteroBIG
                    If Maschera <> "" Then
                        ' A currency mask is JSON with ND as the .NET format and CU1 as the culture
                        ' name, as on the path below; {"ND":"c2","CU1":"en-US"} gives "$0.00".
                        If Tipo = CDati.TipoCampo.Valuta Then
                            Dim Campi As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Maschera)
                            Dim culture As New System.Globalization.CultureInfo(Campi("CU1").ToString)
                            Dim MyZero As Integer = 0
                            ValoreFormattato = MyZero.ToString(Campi("ND").ToString, culture)
                        Else
                            ' Non-currency numeric masks are .NET format strings applied to zero,
                            ' so "n2" gives "0.00" in the current culture.
                            ValoreFormattato = Format(0, Maschera)
                        End If
                    Else
                        ValoreFormattato = "0"
                    End If
                Case CDati.TipoCampo.Check
                    ValoreFormattato = "p"
                Case CDati.TipoCampo.Data
                    ValoreFormattato = ""
                ' Types not listed here also give an empty string.
                Case Else
                    Return ""
            End Select
        Else
            Select Case Tipo
                Case CDati.TipoCampo.NumeroVirgola
                    ' The default format is "n2". In en-US, 1234.5 prints as "1,234.50", and a
                    ' stored zero prints as "".
                    Dim Base As String = "n2"
                    If Maschera <> "" Then Base = Maschera
                    ' A zero value prints as an empty string.
                    Dim Tmp1 As Double = CType(Valore, Double)
                    If Tmp1 = 0 Then
                        ValoreFormattato = ""
                    Else
                        ValoreFormattato = Tmp1.ToString(Base)
                    End If
                Case CDati.TipoCampo.Percentuale
                    Dim Base As String = "P0"
                    If Maschera <> "" Then Base = Maschera
                    ' "P0" is turned into "P", which uses the culture's default percent digits
                    ' rather than none. Percent formats multiply by 100, so a stored 0.25 gives 25
                    ' with the culture's percent symbol.
                    If Base = "P0" Then Base = "P"
                    Dim Tmp2 As Single = CType(Valore, Single)
                    If Tmp2 = 0 Then
                        ValoreFormattato = ""
                    Else
                        ValoreFormattato = Tmp2.ToString(Base)
                    End If
                Case CDati.TipoCampo.Valuta
                    ' Without a mask, currency uses c2 in it-IT, so 1234.5 gives "1.234,50 €".
                    Dim ND As String = "c2"
                    Dim CU1 As String = "it-IT"
                    Dim Tmp As Double = CType(Valore, Double)
                    If Maschera <> "" Then
                        Dim Campi As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Maschera)
                        ' A mask that deserializes to Nothing keeps the defaults.
                        If Not IsNothing(Campi) Then
                            ND = Campi.Item("ND").ToString
                            CU1 = Campi("CU1").ToString
                        End If
                    End If
                    ' A zero amount prints as "" whatever the mask.
                    If Tmp = 0 Then
                        ValoreFormattato = ""
                    Else
                        ValoreFormattato = Tmp.ToString(ND, New System.Globalization.CultureInfo(CU1))
                    End If
                Case CDati.TipoCampo.Check
                    If CType(Valore, Boolean) Then
                        ValoreFormattato = "[X]"
                    Else
                        ValoreFormattato = "[ ]"
                    End If
                Case CDati.TipoCampo.Data
                    Dim DT As Date = CType(Valore, Date)
                    ' Only the masks data or date, ora or time, and dataora are recognized. Any
                    ' other non-empty mask leaves the text empty, while no mask uses the value's
                    ' default ToString.
                    If Maschera <> "" Then
                        If Maschera = "data" Or Maschera = "date" Then
                            ValoreFormattato = DT.ToShortDateString
                        End If
                        If Maschera = "ora" Or Maschera = "time" Then
                            ValoreFormattato = DT.ToShortTimeString
                        End If
                        If Maschera = "dataora" Then
                            ValoreFormattato = DT.ToString
                        End If
                    Else
                        ValoreFormattato = Valore.ToString
                    End If
                Case Else
                    ' Every other type is converted to its string form directly.
                    ValoreFormattato = CType(Valore, String)
            End Select
        End If
        Return ValoreFormattato
    End Function

End Class
