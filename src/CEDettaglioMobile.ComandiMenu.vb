Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab
Imports DevExpress.XtraVerticalGrid.Rows
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend Class CEDettaglioMobile
    Inherits UserControl

    ''' <summary>
    ''' Handles every item of the designer's popup menus. The command id in Tag(0) selects one
    ''' branch. That branch edits the in-memory layout held in _ElencoCampi, a tab page or the
    ''' schema's own properties, and marks what changed with MODATT. Most layout branches then call
    ''' InserisciCampi or the schema's AllineaCampi to redraw. Only the sync, export and delete
    ''' commands reach the database or a file. Any exception is caught at the end and shown with a
    ''' code built from the branch that was running.
    ''' </summary>
    Public Sub PremoBottonePOP(sender As Object, e As ItemClickEventArgs)
        ' Errore is reset first so that the CodiceErrore checks made after CreaCampo further down
        ' read the outcome of this click only, not a code left over from an earlier command.
        Errore.Reset()
        ' Each branch sets this phase tag on entry. The catch block appends it to "900D-", so a
        ' failure message tells which command was running, e.g. "900D-7a" for a move into a grid
        ' section.
        Dim FaseDelProgramma As String = ""
        Try
            ' Tag is read by position. Element 0 is always the command id. Depending on the
            ' command, element 1 holds the field control, element 2 the target tab page or grid
            ' section, and element 3 a panel index. The comparisons below are made on this
            ' late-bound value.
            Dim IDMenu As Object = e.Item.Tag(0)
            ' Sync all: after confirmation, each field of _ElencoCampi is saved and queued for
            ' synchronization. Answering No leaves without touching anything.
            If IDMenu = "SYNCTUTTIIFILE" Then
                If MsgBox("Sync all field?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, NomeProgramma) = MsgBoxResult.No Then Exit Sub
                ' The keys are copied into a list, so the loop does not enumerate the dictionary
                ' itself while the per-field database calls run.
                Dim elencochiavi As New List(Of String)(_ElencoCampi.Keys)
                For Each chiave As String In elencochiavi
                    Dim CECAmpo As CCampoMobileDummy = _ElencoCampi(chiave)
                    ' Each field definition is saved first. A sync entry for so_fields is then
                    ' queued with a key made of "*", the table name, "|" and the field name, e.g.
                    ' "*T|F" for field F of table T.
                    DB.SalvaCampo(CECAmpo.Campo, NT.Sistema, Errore, False, False, False)
                    DB.SalvainSyncBOX(NT.Sistema, "so_fields", "*" & CECAmpo.Campo.NomeTabella & "|" & CECAmpo.Campo.NomeCampo, 0)
                Next
                MsgBox("Done", MsgBoxStyle.Information, NomeProgramma)

            ElseIf IDMenu = "ESPORTA" Then
                ' Export writes one package file holding this schema as a single so_schemesmo sync
                ' row. Nothing is written to the database in this branch.
                FaseDelProgramma = "1"
                'Preparo la riga dello schema da salvare
                Dim TabSchema As DataTable = NT.Sistema.Tabella("SELECT * FROM so_schemesmo WHERE gguid='X'")
                ' TabSchema comes from a query filtered on a fixed gguid and is used for its
                ' columns. AggiungiRigaVuota adds a new row to it. A Nothing result means failure,
                ' with the reason left in Errore.
                Dim rigadascrivere As DataRow = DB.AggiungiRigaVuota(NT.Sistema, TabSchema, Errore)
                If IsNothing(rigadascrivere) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                ' An already saved schema keeps its identifier in the exported row. A schema
                ' without one gets a new GUID, so exporting the same unsaved schema twice yields
                ' two different identifiers.
                If GGUIDSchemaMobile = "" Then
                    rigadascrivere("gguid") = Guid.NewGuid.ToString
                Else
                    rigadascrivere("gguid") = GGUIDSchemaMobile
                End If
                ' Each field becomes one JObject with short keys: NC name, IND order index, INDPA
                ' panel index, PAN panel, LAR width, LAB and LAB2 labels, PARA parameters, STYLE
                ' style. Array order follows the key order of _ElencoCampi.
                Dim CamposSP As New JArray
                Dim elencochiavi As New List(Of String)(_ElencoCampi.Keys)
                Dim schema As String = ""
                For Each NomeCampoParametri As String In elencochiavi
                    Dim CECAmpo As CCampoMobileDummy = _ElencoCampi(NomeCampoParametri)
                    Dim Campo As New JObject
                    Campo.Add("NC", _ElencoCampi(NomeCampoParametri).Campo.NomeCampo)
                    Campo.Add("IND", _ElencoCampi(NomeCampoParametri).Campo.Indice)
                    Campo.Add("INDPA", _ElencoCampi(NomeCampoParametri).Campo.IndicePannello)
                    Campo.Add("PAN", _ElencoCampi(NomeCampoParametri).Campo.Pannello)
                    ' Larghezza is stored as its integer value, so a width enumeration ends up in
                    ' the JSON as a number, not as a name.
                    Campo.Add("LAR", CInt(_ElencoCampi(NomeCampoParametri).Campo.Larghezza))
                    Campo.Add("LAB", _ElencoCampi(NomeCampoParametri).Campo.EtichettaCampo)
                    Campo.Add("LAB2", _ElencoCampi(NomeCampoParametri).Campo.EtichettaCampo2)
                    ' Parametri and Stile are serialized and parsed back into JObject so that they
                    ' nest as JSON objects inside the field. Adding the serialized string directly
                    ' would embed them as quoted strings. The schema variable is only scratch here
                    ' and is reused for the final array.
                    schema = JsonConvert.SerializeObject(_ElencoCampi(NomeCampoParametri).Campo.Parametri)
                    Campo.Add("PARA", JsonConvert.DeserializeObject(Of JObject)(schema))
                    schema = JsonConvert.SerializeObject(_ElencoCampi(NomeCampoParametri).Campo.Stile)
                    Campo.Add("STYLE", JsonConvert.DeserializeObject(Of JObject)(schema))
                    CamposSP.Add(Campo)
                Next
                ' The whole field array is stored as one JSON string in schemetable. Beside it go
                ' the view type, the permission mask in Permesso, the name shown in Label1 and the
                ' table name.
                schema = JsonConvert.SerializeObject(CamposSP)
                rigadascrivere("schemetable") = schema
                rigadascrivere("schemetype") = Visualizzazione
                rigadascrivere("displayable") = Permesso
                rigadascrivere("schemename") = Label1.Text
                rigadascrivere("tablename") = _NomeTabella
                'Preparo la sICRO
                Dim NewRow As Dictionary(Of String, Object) = New CSincro().Estrai_RigaXSynBOX(NT.Sistema, rigadascrivere, "so_schemesmo", TabSchema, NT.Sistema.ElencoTipoCampi("so_schemesmo"), 0, Errore)
                ' The package has four sections. tables and fields stay empty lists, and sync_box
                ' carries only the schema row. data is added after the dialog and carries the seed
                ' parameters.
                Dim sincro As New Dictionary(Of String, Object)
                sincro.Add("tables", New List(Of Object))
                sincro.Add("fields", New List(Of Object))
                sincro.Add("sync_box", New List(Of Object))
                sincro("sync_box").add(NewRow)
                ' The filter text comes from a translation in which the marker "*n*" is replaced
                ' by the package extension. The proposed name is "scheme_" plus the schema name,
                ' with forbidden file-name characters replaced.
                Dim SD As New SaveFileDialog With {.Filter = Replace(NT.TR("FILETYPE2"), "*n*", EstensionePacchetto), .Title = NT.TR("NAMEFILEEXPORT"), .CheckPathExists = True, .FileName = NT.RimpiazzaCaratteriVietati("scheme_" & Label1.Text)}
                Dim Risposta As DialogResult = SD.ShowDialog
                ' Both a cancelled dialog and an empty file name stop the export before anything
                ' is written.
                If SD.FileName = "" Or Risposta <> DialogResult.OK Then Exit Sub
                Dim nomefile As String = SD.FileName
                'e cominciamo
                Dim Parametri As New Dictionary(Of String, Object)
                ' SSEED, TEMPLATE fixed at 0, and SEED from the current system are stored with the
                ' package. SalvaPacchetto receives the whole dictionary.
                Parametri.Add("SSEED", SuperSEME)
                Parametri.Add("TEMPLATE", 0)
                Parametri.Add("SEED", NT.Sistema.Seme)
                sincro.Add("data", Parametri)
                ' SalvaPacchetto returns False with the reason in Errore. The success confirmation
                ' appears only after a successful write.
                If Not NT.SalvaPacchetto(nomefile, sincro, Errore) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                FM.VisualizzaConferma(NT.TR("EXPORTSUCCESS"))

            ElseIf IDMenu = "PLACEHOLDER_CAMPO" Then
                FaseDelProgramma = "2"
                ' The placeholder text lives in Stile under "pho". The current value, if any, is
                ' offered as the default answer.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim placeholder As String = ""
                If CECAmpo.Campo.Stile.ContainsKey("pho") Then placeholder = CECAmpo.Campo.Stile("pho")
                Dim Risposta As String = NT.CINPUT(NT.TR("REQPLACEHOLDER"), placeholder)
                ' An empty answer is treated as cancel, so this command cannot clear an existing
                ' placeholder.
                If Risposta = "" Then Exit Sub
                ' The key is updated when present and added otherwise. The new text is then shown
                ' on LabelControl3 at once.
                If CECAmpo.Campo.Stile.ContainsKey("pho") Then
                    CECAmpo.Campo.Stile("pho") = Risposta
                Else
                    CECAmpo.Campo.Stile.Add("pho", Risposta)
                End If
                CECAmpo.LabelControl3.Text = Risposta
            ElseIf IDMenu = "ELIMINASCHEMA" Then
                FaseDelProgramma = "3"
                ' Deletes the stored so_schemesmo row identified by GGUIDSchemaMobile. On failure
                ' the error is shown and the detail stays open.
                If Not DB.EliminaDefinitivamenteLight(NT.Sistema, "so_schemesmo", GGUIDSchemaMobile, Errore) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                Else
                    ' The cache key is the lower-cased string of system name, "|" and this
                    ' schema's table name.
                    DB.ElencoTabelleDB.Remove(DB.ElencoTabelleDB.Remove(LCase(NT.Sistema.NomeSistema & "|" & _NomeTabella)))
                    ' The options page, when it is open, is flagged to reload its permission
                    ' nodes. The detail then closes; an error while closing is only shown.
                    If Not IsNothing(FM.PaginaOpzioni) Then FM.PaginaOpzioni.VotoRicaricaNodiPermessi = True
                    If Not ChiudiDettaglio(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If
            ElseIf IDMenu = "NOMESCHEMA" Then
                FaseDelProgramma = "4"
                ' The current name is offered as default, and an empty answer cancels. The new
                ' name goes to NomeSchemaMobile and to the label, and _MODATT marks the schema as
                ' changed.
                Dim Risposta As String = NT.CINPUT(NT.TR("SCHEMANAME"), Label1.Text)
                If Risposta = "" Then Exit Sub
                NomeSchemaMobile = Risposta
                Label1.Text = NomeSchemaMobile
                _MODATT = True
            ElseIf IDMenu = "PERMESSI" Then
                FaseDelProgramma = "5"
                ' Permission editing. Permesso is a bit mask over user categories; it is shown as
                ' a checklist in a selection dialog and rebuilt from the ticks.
                Dim Risp As New FSceltaSuTabella
                Risp.Text = NT.TR("VIEWINGPERMISSIONS")
                Risp.CTabella1.VisualizzaBottoni = False
                Risp.CTabella1.VistaGriglia.Columns.Clear()
                ' The grid gets a fixed-width check column bound to "sel" and a text column for
                ' "categoria". These column names must match the columns of the table built below.
                DB.AggiungiColonnaGriglia(NT.Sistema, Risp.CTabella1.VistaGriglia, Risp.CTabella1, New CDati.CCampo(CDati.TipoCampo.Check, "sel", NT.TR("SEL."), 60, NT.ColoreTestoColonna, NT.ColoreSfondoColonna), True, Errore).OptionsColumn.FixedWidth = True
                DB.AggiungiColonnaGriglia(NT.Sistema, Risp.CTabella1.VistaGriglia, Risp.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "categoria", NT.TR("CATEGORY"), 150, NT.ColoreTestoColonna, NT.ColoreDisattivatoCampo), False, Errore)
                'Creo una tabella fittizia che poi verrà passata
                Dim tab As New DataTable
                ' In-memory table for the dialog. sel holds 0 or 1 for the checkbox, indice the
                ' category's bit value, categoria its name, and gguid a throwaway GUID per row.
                Dim col As New DataColumn
                col.ColumnName = "sel"
                col.DataType = System.Type.GetType("System.Int32")
                tab.Columns.Add(col)
                col = New DataColumn
                col.ColumnName = "indice"
                col.DataType = System.Type.GetType("System.Int32")
                tab.Columns.Add(col)
                col = New DataColumn
                col.ColumnName = "categoria"
                col.DataType = System.Type.GetType("System.String")
                tab.Columns.Add(col)
                col = New DataColumn
                col.ColumnName = "gguid"
                col.DataType = System.Type.GetType("System.String")
                tab.Columns.Add(col)
                ' One row per user category of the current system, in the order of
                ' CategorieUtenti.
                For Each row As CDati.DatCategoriaBitWise In NT.Sistema.CategorieUtenti
                    Dim NewRow As DataRow = tab.NewRow
                    NewRow("gguid") = Guid.NewGuid.ToString
                    NewRow("categoria") = row.NomeCategoria
                    NewRow("indice") = row.Indicebitwise
                    ' A category is ticked when its bit is set in Permesso. Example: Permesso 5
                    ' (binary 101) with a category of bit value 4 gives 5 And 4 = 4, so it is
                    ' ticked. A category of bit value 2 gives 0, so it is not.
                    If (Permesso And CLng(row.Indicebitwise)) <> 0 Then
                        NewRow("sel") = 1
                    Else
                        NewRow("sel") = 0
                    End If
                    tab.Rows.Add(NewRow)
                Next
                Risp.CTabella1.TabellaDati = tab
                Risp.ShowDialog()
                ' Closing with the X discards all changes and leaves Permesso as it was.
                If Risp.ChiusoConX Then Exit Sub
                ' Closing the edit form and posting the editor push a checkbox edit that is still
                ' open in the grid into the table. This way the last click is counted by the loop
                ' below.
                Risp.CTabella1.VistaGriglia.CloseEditForm()
                Risp.CTabella1.VistaGriglia.PostEditor()
                ' Names of ticked categories are joined with commas, and Mid then drops the
                ' trailing comma, e.g. "A,B," becomes "A,B". GeneraBitWiseCategorieUtenti turns
                ' the list back into a mask. No ticks at all gives 0.
                Dim ListaCategorie As String = ""
                For Each riga As DataRow In Risp.CTabella1.TabellaDati.Rows
                    If riga("sel") = 1 Then
                        ListaCategorie = ListaCategorie & riga("categoria") & ","
                    End If
                Next
                If Len(ListaCategorie) > 0 Then
                    ListaCategorie = Mid(ListaCategorie, 1, Len(ListaCategorie) - 1)
                    Permesso = CInt(DB.GeneraBitWiseCategorieUtenti(NT.Sistema, ListaCategorie))
                Else
                    Permesso = 0
                End If
                ' _MODATT is set even when the same categories were ticked again.
                _MODATT = True
            ElseIf IDMenu = "RIORDINATAB" Then
                FaseDelProgramma = "6"
                ' Tab reordering. The dialog shows one row per orderable section, with the add and
                ' delete buttons hidden and no filter row. The row order left after the dialog
                ' becomes the new tab order.
                Dim FORDINA As New FSceltaSuTabella
                FORDINA.CTabella1.VisualizzaBottoni = True
                FORDINA.CTabella1.VisualizzaBottoniSettaggi = False
                FORDINA.CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
                FORDINA.CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
                FORDINA.CTabella1.VistaGriglia.OptionsView.ShowAutoFilterRow = False
                FORDINA.Text = NT.TR("TABORDER")
                ' oggetto is typed Object so that each row can carry the section itself. After the
                ' dialog the sections are recovered from this column, not looked up by tab
                ' caption.
                Dim tabb As New DataTable
                Dim colb As New DataColumn
                colb.ColumnName = "nometab"
                colb.DataType = System.Type.GetType("System.String")
                tabb.Columns.Add(colb)
                colb = New DataColumn
                colb.ColumnName = "oggetto"
                colb.DataType = System.Type.GetType("System.Object")
                tabb.Columns.Add(colb)
                ' The dialog shows only the nometab column. If that column cannot be added, the
                ' error is shown and nothing changes.
                If IsNothing(DB.AggiungiColonnaGriglia(NT.Sistema, FORDINA.CTabella1.VistaGriglia, FORDINA.CTabella1, New CDati.CCampo("nometab", NT.TR("TAB"), CDati.TipoCampo.Testo), False, Errore)) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                FORDINA.CTabella1.TabellaDati = tabb
                ' Data updates are suspended while the rows are filled, so the grid refreshes once
                ' at EndDataUpdate.
                FORDINA.CTabella1.VistaGriglia.BeginDataUpdate()
                ' j gives each row its starting position 0, 1, 2 and so on, in the current order
                ' of SezioniOrdinabili.
                Dim j As Integer = 0
                For Each Sez As CESezioneMobile In SezioniOrdinabili
                    Dim NewRow As DataRow = tabb.NewRow
                    NewRow("gguid") = Guid.NewGuid.ToString
                    NewRow("ind") = j
                    j += 1
                    NewRow("nometab") = Sez.PaginaTAB.Text
                    NewRow("oggetto") = Sez
                    NewRow("CC") = 0
                    tabb.Rows.Add(NewRow)
                Next
                FORDINA.CTabella1.VistaGriglia.EndDataUpdate()
                FORDINA.ShowDialog()
                ' Closing with the X keeps the current tabs untouched.
                If FORDINA.ChiusoConX Then Exit Sub
                ' Every orderable page is taken out and the list is emptied before pages are
                ' re-added in table order. Pages that are not in SezioniOrdinabili stay where they
                ' are.
                For Each Sez As CESezioneMobile In SezioniOrdinabili
                    ContenitoreTAB.TabPages.Remove(Sez.PaginaTAB)
                Next
                SezioniOrdinabili.Clear()
                ' Each section gets a starting index 1000 apart, beginning at 5000; three sections
                ' get 5000, 6000 and 7000. RiallineaIndiciCampi then renumbers each section's
                ' fields from its start, so fields sort section by section.
                Dim ind As Integer = 5000
                For Each riga As DataRow In tabb.Rows
                    ' Rows marked deleted are skipped, so their sections are neither re-added as
                    ' pages nor kept in the list.
                    If riga.RowState <> DataRowState.Deleted Then
                        Dim sez As CESezioneMobile = riga("oggetto")
                        sez.IndicePartenza = ind
                        ind = ind + 1000
                        sez.RiallineaIndiciCampi()
                        ' Pages are added back in loop order, so tab order equals the row order of
                        ' tabb.
                        ContenitoreTAB.TabPages.Add(sez.PaginaTAB)
                        SezioniOrdinabili.Add(sez)
                    End If
                Next
            ElseIf IDMenu = "PANNELLOGRIGLIA" Then
                FaseDelProgramma = "7a"
                ' Moves the field into a grid section. Pannello becomes the section's table name
                ' and IndicePannello the index carried in Tag(3). InserisciCampi then rebuilds the
                ' layout from the updated values.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim SEZION As CESezioneTabella = e.Item.Tag(2)
                Dim indice As Integer = e.Item.Tag(3)
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = SEZION.Tabella.NomeTabella
                CECAmpo.Campo.IndicePannello = indice
                InserisciCampi()
            ElseIf IDMenu = "PANNELLO" Then
                FaseDelProgramma = "7"
                ' Moves the field to the page in Tag(2) at panel index 0. The panel is identified
                ' by the page caption.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim PAGTAB As XtraTabPage = e.Item.Tag(2)
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = PAGTAB.Text
                CECAmpo.Campo.IndicePannello = 0
                InserisciCampi()
            ElseIf IDMenu = "INSCAMPO_PANNELLOGRIGLIA" Then
                FaseDelProgramma = "8a"
                ' ScegliCampo returns the chosen field, or an empty string on cancel. The name is
                ' passed through NT.NPAR before being used as a key of _ElencoCampi.
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim SEZION As CESezioneTabella = e.Item.Tag(2)
                Dim indice As Integer = e.Item.Tag(3)
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.IndicePannello = indice
                _ElencoCampi(NomeCampo).Campo.Pannello = SEZION.Tabella.NomeTabella
                InserisciCampi()
            ElseIf IDMenu = "INSCAMPO_PANNELLO" Then
                FaseDelProgramma = "8"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                Dim PAGTAB As XtraTabPage = e.Item.Tag(2)
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 0
                _ElencoCampi(NomeCampo).Campo.Pannello = PAGTAB.Text
                InserisciCampi()
            ElseIf IDMenu = "CREACAMPO_PANNELLO" Then
                FaseDelProgramma = "9"
                ' CreaCampo reports failure through Errore with a code other than "E000". It
                ' returns an empty name when nothing was created. Its result is used as a key
                ' without NT.NPAR.
                Dim NomeCampo As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NomeCampo = "" Then Exit Sub
                Dim PAGTAB As XtraTabPage = e.Item.Tag(2)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.Pannello = PAGTAB.Text
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 0
                InserisciCampi()
            ElseIf IDMenu = "RINOMINATAB" Then
                FaseDelProgramma = "10"
                ' The current caption is offered as default. An empty or unchanged answer cancels.
                Dim Risposta As String = NT.CINPUT(NT.TR("INSERTNEWNAMETAB"), ContenitoreTAB.SelectedTabPage.Text)
                If Risposta = "" Or Risposta = ContenitoreTAB.SelectedTabPage.Text Then Exit Sub
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    ' Captions are compared case-insensitively against every other page, so
                    ' "Notes" and "NOTES" clash. The page being renamed is skipped.
                    If Not PAGTAB.Equals(ContenitoreTAB.SelectedTabPage) And UCase(PAGTAB.Text) = UCase(Risposta) Then
                        FM.VisualizzaErrore(NT.TR("NAMETABEXIST"))
                        Exit Sub
                    End If
                Next
                ' Fields are matched on the old caption, so this loop must run before the page
                ' text changes below. Each moved field is marked with MODATT.
                Dim elencochiavi As New List(Of String)(_ElencoCampi.Keys)
                For Each chiave As String In elencochiavi
                    If _ElencoCampi(chiave).Campo.Pannello = ContenitoreTAB.SelectedTabPage.Text Then
                        _ElencoCampi(chiave).Campo.Pannello = Risposta
                        _ElencoCampi(chiave).MODATT = True
                    End If
                Next

                ' The page itself is renamed last, and _MODATT marks the schema as changed.
                ContenitoreTAB.SelectedTabPage.Text = Risposta
                _MODATT = True
            ElseIf IDMenu = "PDETTAGLIOINFDX" Then
                FaseDelProgramma = "11"
                ' This DX entry writes panel "-4" with IndicePannello 2; the CEN and SX entries
                ' write 1 and 0 for the same panel. The field is also set to full width, mirrored
                ' in Stile "L".
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' The caption of the current page is kept before InserisciCampi rebuilds the
                ' layout.
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = "-4"
                CECAmpo.Campo.IndicePannello = 2
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Totale
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                InserisciCampi()
                ' The page with the remembered caption is selected again. Matching is by exact
                ' text; if no page matches, the selection is left as it is.
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PDETTAGLIOINFCEN" Then
                FaseDelProgramma = "12"
                ' Same move into panel "-4" at full width as the DX entry, but at IndicePannello
                ' 1.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = "-4"
                CECAmpo.Campo.IndicePannello = 1
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Totale
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PDETTAGLIOINFSX" Then
                FaseDelProgramma = "13"
                ' Same move into panel "-4" at full width, but at IndicePannello 0.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = "-4"
                CECAmpo.Campo.IndicePannello = 0
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Totale
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PDETTAGLIOSUP" Then
                FaseDelProgramma = "14"
                ' Panel "-2" at index 0. Unlike the "-4" entries, the width is left unchanged
                ' here.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = "-2"
                CECAmpo.Campo.IndicePannello = 0
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PALTRO" Then
                FaseDelProgramma = "15"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' The field's current panel name is offered as default, and an empty answer
                ' cancels.
                Dim Risposta As String = NT.CINPUT(NT.TR("INSERTNAMEPANEL"), CECAmpo.Campo.Pannello)
                If Risposta = "" Then Exit Sub
                ' Names equal to the translated ADDITIONALDATA or MAIN texts, compared
                ' case-insensitively, are refused.
                If UCase(Risposta) = UCase(NT.TR("ADDITIONALDATA")) Or UCase(Risposta) = UCase(NT.TR("MAIN")) Then
                    FM.VisualizzaErrore(NT.TR("PANELNAMEINVALID"))
                    Exit Sub
                End If
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = Risposta
                CECAmpo.Campo.IndicePannello = 0
                InserisciCampi()
                ' After the rebuild, the page captioned with the new panel name is selected, not
                ' the one that was open before.
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = Risposta Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PPRINCIPALE" Then
                FaseDelProgramma = "16"
                ' An empty Pannello puts the field in the main panel at index 0.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                CECAmpo.MODATT = True
                CECAmpo.Campo.Pannello = ""
                CECAmpo.Campo.IndicePannello = 0
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "CREACPRIMA" Then
                FaseDelProgramma = "17"
                ' Creates a new field and inserts it before the field in Tag(1), inside that
                ' field's own local schema.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                ' In a vertical-grid schema, signature, image and file fields are refused with an
                ' error, and nothing is inserted.
                If CECAmpo.Schema.GrigliaVerticale Then
                    Select Case CECAmpo.Schema.ElencoCampiTotali(NuovoNome).Campo.TipoCampo
                        Case CDati.TipoCampo.Firma, CDati.TipoCampo.Immagine, CDati.TipoCampo.File
                            FM.VisualizzaErrore(NT.TR("")) : Exit Sub
                    End Select
                End If
                ' Renumbering from the target onward. The target and every later local field move
                ' up by 10, earlier ones keep their index, and the target's old index is left
                ' free. Example: 100, 110, 120 with target 110 become 100, 120, 130, and the new
                ' field takes 110. The loop starts at 1, so slot 0 is never renumbered. If the
                ' target is not found, nothing is renumbered and indicebase stays -1.
                Dim indicebase As Integer = -1
                Dim indice As Integer = 1
                For t = 1 To UBound(CECAmpo.Schema.ElencoCampiLocali)
                    Dim CampoLocale As CCampoMobileDummy = CECAmpo.Schema.ElencoCampiLocali(t)
                    If CampoLocale.Equals(CECAmpo) Then
                        indicebase = CampoLocale.Campo.Indice
                        indice = indicebase + 10
                    End If
                    If indicebase <> -1 Then
                        CampoLocale.MODATT = True
                        CampoLocale.Campo.Indice = indice
                        indice = indice + 10
                    End If
                Next
                ' The array grows by one. The new slot refers to the same field object as the
                ' detail's ElencoCampi entry, so MODATT set through either path is the same flag.
                Dim NuovoIndice As Integer = UBound(CECAmpo.Schema.ElencoCampiLocali) + 1
                ReDim Preserve CECAmpo.Schema.ElencoCampiLocali(NuovoIndice)
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice) = CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome)
                CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome).MODATT = True
                ' The new field takes the freed index and copies the target's panel and panel
                ' index, so it lands beside the target. It is then attached to the schema and its
                ' container, and RiallineaIndiciCampi tidies the indices.
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Indice = indicebase
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Pannello = CECAmpo.Campo.Pannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.IndicePannello = CECAmpo.Campo.IndicePannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Schema = CECAmpo.Schema
                CECAmpo.Schema.PannelloContenitore.Controls.Add(CECAmpo.Schema.ElencoCampiLocali(NuovoIndice))
                CECAmpo.Schema.RiallineaIndiciCampi()
            ElseIf IDMenu = "CPRIMA" Then
                FaseDelProgramma = "18"
                ' Inserts an existing, user-chosen field before the target, using the same
                ' renumbering as the create-before entry.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                NomeCampo = NT.NPAR(NomeCampo)
                If CECAmpo.Schema.GrigliaVerticale Then
                    Select Case CECAmpo.Schema.ElencoCampiTotali(NomeCampo).Campo.TipoCampo
                        Case CDati.TipoCampo.Firma, CDati.TipoCampo.Immagine, CDati.TipoCampo.File
                            FM.VisualizzaErrore(NT.TR("")) : Exit Sub
                    End Select
                End If
                Dim indicebase As Integer = -1
                Dim indice As Integer = 1
                For t = 1 To UBound(CECAmpo.Schema.ElencoCampiLocali)
                    Dim CampoLocale As CCampoMobileDummy = CECAmpo.Schema.ElencoCampiLocali(t)
                    If CampoLocale.Equals(CECAmpo) Then
                        indicebase = CampoLocale.Campo.Indice
                        indice = indicebase + 10
                        CampoLocale.Campo.Indice = indice
                    End If
                    If indicebase <> -1 Then
                        CampoLocale.MODATT = True
                        CampoLocale.Campo.Indice = indice
                        indice = indice + 10
                    End If
                Next
                Dim NuovoIndice As Integer = UBound(CECAmpo.Schema.ElencoCampiLocali) + 1
                ReDim Preserve CECAmpo.Schema.ElencoCampiLocali(NuovoIndice)
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice) = CECAmpo.Schema.Dettaglio.ElencoCampi(NomeCampo)
                CECAmpo.Schema.Dettaglio.ElencoCampi(NomeCampo).MODATT = True
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Indice = indicebase
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Pannello = CECAmpo.Campo.Pannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.IndicePannello = CECAmpo.Campo.IndicePannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Schema = CECAmpo.Schema
                CECAmpo.Schema.PannelloContenitore.Controls.Add(CECAmpo.Schema.ElencoCampiLocali(NuovoIndice))
                CECAmpo.Schema.RiallineaIndiciCampi()
            ElseIf IDMenu = "CREACDOPO" Then
                FaseDelProgramma = "19"
                ' Creates a field and inserts it after the target.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                If CECAmpo.Schema.GrigliaVerticale Then
                    Select Case CECAmpo.Schema.ElencoCampiTotali(NuovoNome).Campo.TipoCampo
                        Case CDati.TipoCampo.Firma, CDati.TipoCampo.Immagine, CDati.TipoCampo.File
                            FM.VisualizzaErrore(NT.TR("")) : Exit Sub
                    End Select
                End If
                ' Renumbering for insertion after. The target keeps its index, indicebase becomes
                ' target + 10 for the new field, and indice is raised before each later
                ' assignment. Example: 100, 110, 120, 130 with target 110: indice starts at 130,
                ' so 120 becomes 140 and 130 becomes 150, while the new field takes 120. If the
                ' target is the last field, nothing is renumbered.
                Dim indicebase As Integer = -1
                Dim indice As Integer = 1
                For t = 1 To UBound(CECAmpo.Schema.ElencoCampiLocali)
                    Dim CampoLocale As CCampoMobileDummy = CECAmpo.Schema.ElencoCampiLocali(t)
                    If indicebase <> -1 Then
                        CampoLocale.MODATT = True
                        indice = indice + 10
                        CampoLocale.Campo.Indice = indice
                    End If
                    If CampoLocale.Equals(CECAmpo) Then
                        indicebase = CampoLocale.Campo.Indice + 10
                        indice = indicebase + 10
                    End If
                Next
                Dim NuovoIndice As Integer = UBound(CECAmpo.Schema.ElencoCampiLocali) + 1
                ReDim Preserve CECAmpo.Schema.ElencoCampiLocali(NuovoIndice)
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice) = CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome)
                CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome).MODATT = True
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Indice = indicebase
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Pannello = CECAmpo.Campo.Pannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.IndicePannello = CECAmpo.Campo.IndicePannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Schema = CECAmpo.Schema
                CECAmpo.Schema.PannelloContenitore.Controls.Add(CECAmpo.Schema.ElencoCampiLocali(NuovoIndice))
                CECAmpo.Schema.RiallineaIndiciCampi()
            ElseIf IDMenu = "CDOPO" Then
                FaseDelProgramma = "20"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' Inserts an existing, user-chosen field after the target.
                Dim NuovoNome As String = ScegliCampo()
                If NuovoNome = "" Then Exit Sub
                NuovoNome = NT.NPAR(NuovoNome)
                If CECAmpo.Schema.GrigliaVerticale Then
                    Select Case CECAmpo.Schema.ElencoCampiTotali(NuovoNome).Campo.TipoCampo
                        Case CDati.TipoCampo.Firma, CDati.TipoCampo.Immagine, CDati.TipoCampo.File
                            FM.VisualizzaErrore(NT.TR("")) : Exit Sub
                    End Select
                End If
                ' Same insertion after the target, but here indice is assigned before it is
                ' raised. With 100, 110, 120, 130 and target 110, 120 becomes 130 and 130 becomes
                ' 140, and the new field takes 120.
                Dim indicebase As Integer = -1
                Dim indice As Integer = 1
                For t = 1 To UBound(CECAmpo.Schema.ElencoCampiLocali)
                    Dim CampoLocale As CCampoMobileDummy = CECAmpo.Schema.ElencoCampiLocali(t)
                    If indicebase <> -1 Then
                        CampoLocale.MODATT = True
                        CampoLocale.Campo.Indice = indice
                        indice = indice + 10
                    End If
                    If CampoLocale.Equals(CECAmpo) Then
                        indicebase = CampoLocale.Campo.Indice + 10
                        indice = indicebase + 10
                    End If
                Next
                Dim NuovoIndice As Integer = UBound(CECAmpo.Schema.ElencoCampiLocali) + 1
                ReDim Preserve CECAmpo.Schema.ElencoCampiLocali(NuovoIndice)
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice) = CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome)
                CECAmpo.Schema.Dettaglio.ElencoCampi(NuovoNome).MODATT = True
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Indice = indicebase
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.Pannello = CECAmpo.Campo.Pannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Campo.IndicePannello = CECAmpo.Campo.IndicePannello
                CECAmpo.Schema.ElencoCampiLocali(NuovoIndice).Schema = CECAmpo.Schema
                CECAmpo.Schema.PannelloContenitore.Controls.Add(CECAmpo.Schema.ElencoCampiLocali(NuovoIndice))
                CECAmpo.Schema.RiallineaIndiciCampi()
            ElseIf IDMenu = "FNORMALE" Then
                FaseDelProgramma = "21"
                ' The font style code in Stile "TF" is 0 for normal, 1 for bold and 2 for italic,
                ' as these three entries write it. LabelControl2 gets a new font built from
                ' FontCampoMobile with that style.
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.MODATT = True
                CECAmpo.Campo.Stile("TF") = 0
                CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size)
            ElseIf IDMenu = "FGRASSETTO" Then
                FaseDelProgramma = "22"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.MODATT = True
                CECAmpo.Campo.Stile("TF") = 1
                CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Bold)
            ElseIf IDMenu = "FCORSIVO" Then
                FaseDelProgramma = "23"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.MODATT = True
                CECAmpo.Campo.Stile("TF") = 2
                CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Italic)
            ElseIf IDMenu = "ETICHETTAT" Then
                FaseDelProgramma = "24"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' The dialog starts from the current label color and the shared custom palette.
                ' Only a confirmed choice writes back the palette, the color and Stile "CTE".
                Dim COLOR As New ColorDialog With {.Color = CECAmpo.LabelControl1.ForeColor, .CustomColors = NT.Sistema.ColoriCustom}
                If COLOR.ShowDialog <> DialogResult.Cancel Then
                    NT.Sistema.ColoriCustom = COLOR.CustomColors
                    CECAmpo.MODATT = True
                    CECAmpo.LabelControl1.ForeColor = COLOR.Color
                    ' Colors are stored as ToArgb integers. For example, opaque red is -65536,
                    ' which is 0xFFFF0000 read as a signed 32-bit value.
                    CECAmpo.Campo.Stile("CTE") = CECAmpo.LabelControl1.ForeColor.ToArgb
                End If
            ElseIf IDMenu = "SFONDOT" Then
                FaseDelProgramma = "25"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' Background color of the field control, stored under "CDS" once confirmed.
                Dim COLOR As New ColorDialog With {.CustomColors = NT.Sistema.ColoriCustom, .Color = CECAmpo.BackColor}
                If COLOR.ShowDialog <> DialogResult.Cancel Then
                    NT.Sistema.ColoriCustom = COLOR.CustomColors
                    CECAmpo.MODATT = True
                    CECAmpo.BackColor = COLOR.Color
                    CECAmpo.Campo.Stile("CDS") = CECAmpo.BackColor.ToArgb
                End If
            ElseIf IDMenu = "COLORE_PLACE" Then
                FaseDelProgramma = "26"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' Placeholder color goes to LabelControl3 and to Stile "cpho"; the key is added
                ' when missing.
                Dim COLOR As New ColorDialog With {.CustomColors = NT.Sistema.ColoriCustom, .Color = CECAmpo.ColoreBordo}
                If COLOR.ShowDialog <> DialogResult.Cancel Then
                    NT.Sistema.ColoriCustom = COLOR.CustomColors
                    CECAmpo.MODATT = True
                    CECAmpo.LabelControl3.ForeColor = COLOR.Color
                    CECAmpo.Invalidate()
                    If CECAmpo.Campo.Stile.ContainsKey("cpho") Then
                        CECAmpo.Campo.Stile("cpho") = CECAmpo.LabelControl3.ForeColor.ToArgb
                    Else
                        CECAmpo.Campo.Stile.Add("cpho", CECAmpo.LabelControl3.ForeColor.ToArgb)
                    End If
                End If
            ElseIf IDMenu = "BORDO_CAMPO" Then
                FaseDelProgramma = "27"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                Dim COLOR As New ColorDialog With {.CustomColors = NT.Sistema.ColoriCustom, .Color = CECAmpo.ColoreBordo}
                If COLOR.ShowDialog <> DialogResult.Cancel Then
                    NT.Sistema.ColoriCustom = COLOR.CustomColors
                    CECAmpo.MODATT = True
                    ' ColoreBordo is set on the field control, and Invalidate requests a repaint
                    ' of it. The value is stored under "CBO".
                    CECAmpo.ColoreBordo = COLOR.Color
                    CECAmpo.Invalidate()
                    CECAmpo.Campo.Stile("CBO") = CECAmpo.ColoreBordo.ToArgb
                End If
            ElseIf IDMenu = "TESTOT" Then
                FaseDelProgramma = "28"
                ' Value text color of LabelControl2, stored under "CDT" once confirmed.
                Dim COLOR As New ColorDialog With {.CustomColors = NT.Sistema.ColoriCustom}
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                COLOR.Color = CECAmpo.LabelControl2.ForeColor
                If COLOR.ShowDialog <> DialogResult.Cancel Then
                    NT.Sistema.ColoriCustom = COLOR.CustomColors
                    CECAmpo.MODATT = True
                    CECAmpo.LabelControl2.ForeColor = COLOR.Color
                    CECAmpo.Campo.Stile("CDT") = CECAmpo.LabelControl2.ForeColor.ToArgb
                End If
            ElseIf IDMenu = "LPIENA" Then
                FaseDelProgramma = "29"
                ' Totale, Mezzo, Quarto and Ottavo are written by the four width entries. The
                ' value is mirrored in Stile "L". AllineaCampi re-lays out only this field's
                ' schema, not the whole detail.
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Totale
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                CECAmpo.MODATT = True
                CECAmpo.Schema.AllineaCampi()
            ElseIf IDMenu = "LMETA" Then
                FaseDelProgramma = "30"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Mezzo
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                CECAmpo.MODATT = True
                CECAmpo.Schema.AllineaCampi()
            ElseIf IDMenu = "LQUARTO" Then
                FaseDelProgramma = "31"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Quarto
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                CECAmpo.MODATT = True
                CECAmpo.Schema.AllineaCampi()
            ElseIf IDMenu = "LOTTAVO" Then
                FaseDelProgramma = "31B"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                CECAmpo.Campo.Larghezza = CDati.CCampo.TipLarghezza.Ottavo
                CECAmpo.Campo.Stile("L") = CECAmpo.Campo.Larghezza
                CECAmpo.MODATT = True
                CECAmpo.Schema.AllineaCampi()
            ElseIf IDMenu = "PNASCONDI" Then
                FaseDelProgramma = "32"
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' Mandatory fields cannot be removed from the layout; the error is shown and
                ' nothing changes.
                If CECAmpo.Campo.Obbligatorio Then
                    FM.VisualizzaErrore(NT.TR("NOREMOVEFIELDOBBLI")) : Exit Sub
                End If
                CECAmpo.MODATT = True
                ' This hide entry writes Indice -10 and panel index 0. InserisciCampi rebuilds
                ' from the new values, and the previous page is then selected again.
                CECAmpo.Campo.Indice = -10
                CECAmpo.Campo.IndicePannello = 0
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "PARAMETRI" Then
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' The phase tag includes table and field, e.g. "33.T.F", so an error from the
                ' field dialog names the field.
                FaseDelProgramma = "33." & CECAmpo.Campo.NomeTabella & "." & CECAmpo.Campo.NomeCampo
                ' FCampo is opened on this field's Campo, with the button hidden and rows 11 and
                ' 12 shown. If CampoCorretto is False, the dialog was left without a valid result
                ' and nothing is reapplied.
                Dim CEDC As New FCampo With {.Text = CECAmpo.Campo.NomeTabella & "." & CECAmpo.Campo.NomeCampo, .Campo = CECAmpo.Campo}
                CEDC.SimpleButton1.Visible = False
                CEDC.row11.Visible = True
                CEDC.row12.Visible = True
                CEDC.ShowDialog()
                If Not CEDC.CampoCorretto Then Exit Sub
                CECAmpo.MODATT = True
                ' After the dialog the look is rebuilt from Stile. The TF code picks the label
                ' font, and CDS and CDT, when present, set background and text colors through
                ' NT.COLORE. Label and layout are refreshed last, and RicalcolaLayout recomputes
                ' the detail.
                If CInt(CECAmpo.Campo.Stile("TF")) = 0 Then CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size)
                If CInt(CECAmpo.Campo.Stile("TF")) = 1 Then CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Bold)
                If CInt(CECAmpo.Campo.Stile("TF")) = 2 Then CECAmpo.LabelControl2.Font = New Drawing.Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Italic)
                If CECAmpo.Campo.Stile.TryGetValue("CDS", Nothing) Then
                    CECAmpo.BackColor = NT.COLORE(CInt(CECAmpo.Campo.Stile("CDS")))
                End If
                If CECAmpo.Campo.Stile.TryGetValue("CDT", Nothing) Then
                    CECAmpo.LabelControl2.ForeColor = NT.COLORE(CInt(CECAmpo.Campo.Stile("CDT")))
                End If
                CECAmpo.Etichetta = CECAmpo.Campo.EtichettaCampo
                CECAmpo.Schema.AllineaCampi()
                RicalcolaLayout()
            ElseIf IDMenu = "ETICHETTA" Then
                FaseDelProgramma = "34"
                Dim CECAmpo As CCampoMobileDummy = e.Item.Tag(1)
                ' An empty answer cancels. The label is set both on the control and in
                ' Campo.EtichettaCampo.
                Dim Risposta As String = NT.CINPUT(NT.TR("INSERTLABELFIELD"), CECAmpo.Campo.EtichettaCampo)
                If Risposta = "" Then Exit Sub
                CECAmpo.MODATT = True
                CECAmpo.Etichetta = Risposta
                CECAmpo.Campo.EtichettaCampo = Risposta
                CECAmpo.Schema.AllineaCampi()
            ElseIf IDMenu = "CREACAMPO_PDETTAGLIOSUP" Then
                FaseDelProgramma = "35"
                ' Creates a field for the header panel "-2", with Indice and IndicePannello 0.
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 0
                _ElencoCampi(NuovoNome).Campo.Pannello = "-2"
                InserisciCampi()
            ElseIf IDMenu = "INSCAMPO_PDETTAGLIOSUP" Then
                FaseDelProgramma = "36"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                ' Same header placement for an existing field, whose name goes through NT.NPAR
                ' first.
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 0
                _ElencoCampi(NomeCampo).Campo.Pannello = "-2"
                InserisciCampi()
            ElseIf IDMenu = "CREACAMPO_PDETTAGLIOINFSX" Then
                FaseDelProgramma = "37"
                ' Creates a field for panel "-4" at IndicePannello 0. Here the page caption is
                ' read after InserisciCampi, and that page is selected again.
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 0
                _ElencoCampi(NuovoNome).Campo.Pannello = "-4"
                InserisciCampi()
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "INSCAMPO_PDETTAGLIOINFSX" Then
                FaseDelProgramma = "38"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 0
                _ElencoCampi(NomeCampo).Campo.Pannello = "-4"
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "CREACAMPO_PDETTAGLIOINFCEN" Then
                FaseDelProgramma = "39"
                ' Creates a field for panel "-4" at IndicePannello 1, keeping the current page
                ' selected.
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 1
                _ElencoCampi(NuovoNome).Campo.Pannello = "-4"
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "INSCAMPO_PDETTAGLIOINFCEN" Then
                FaseDelProgramma = "40"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 1
                _ElencoCampi(NomeCampo).Campo.Pannello = "-4"
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "CREACAMPO_PDETTAGLIOINFDX" Then
                FaseDelProgramma = "41"
                ' Creates a field for panel "-4" at IndicePannello 2, keeping the current page
                ' selected.
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 2
                _ElencoCampi(NuovoNome).Campo.Pannello = "-4"
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "INSCAMPO_PDETTAGLIOINFDX" Then
                FaseDelProgramma = "42"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 2
                _ElencoCampi(NomeCampo).Campo.Pannello = "-4"
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "CREACAMPO_PPRINCIPALE" Then
                FaseDelProgramma = "43"
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 1
                ' The new field goes to the main panel "" at IndicePannello 1, whereas the
                ' PPRINCIPALE move writes 0.
                _ElencoCampi(NuovoNome).Campo.Pannello = ""
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "INSCAMPO_PPRINCIPALE" Then
                FaseDelProgramma = "44"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                _ElencoCampi(NomeCampo).MODATT = True
                ' Places an existing field in the main panel at IndicePannello 1, as the create
                ' variant does.
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 1
                _ElencoCampi(NomeCampo).Campo.Pannello = ""
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = NomeTab Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "CREACAMPO_PALTRO" Then
                FaseDelProgramma = "45"
                ' The field is created before the panel name is asked. If the name is then
                ' cancelled or refused, the new field keeps whatever placement CreaCampo gave it.
                Dim NuovoNome As String = CreaCampo(Errore)
                If Errore.CodiceErrore <> "E000" Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If NuovoNome = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                'qui inserisco in un pannello
                Dim Risposta As String = NT.CINPUT(NT.TR("INSERTNAMEPANEL"), "")
                If Risposta = "" Then Exit Sub
                If UCase(Risposta) = UCase(NT.TR("ADDITIONALDATA")) Or UCase(Risposta) = UCase(NT.TR("MAIN")) Then
                    FM.VisualizzaErrore(NT.TR("PANELNAMEINVALID"))
                    Exit Sub
                End If
                _ElencoCampi(NuovoNome).MODATT = True
                _ElencoCampi(NuovoNome).Campo.Indice = 0
                _ElencoCampi(NuovoNome).Campo.IndicePannello = 1
                _ElencoCampi(NuovoNome).Campo.Pannello = Risposta
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = Risposta Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            ElseIf IDMenu = "INSCAMPO_PALTRO" Then
                FaseDelProgramma = "46"
                Dim NomeCampo As String = ScegliCampo()
                If NomeCampo = "" Then Exit Sub
                Dim NomeTab As String = ContenitoreTAB.SelectedTabPage.Text
                NomeCampo = NT.NPAR(NomeCampo)
                'qui inserisco in un pannello
                Dim Risposta As String = NT.CINPUT(NT.TR("INSERTNAMEPANEL"), "")
                If Risposta = "" Then Exit Sub
                If UCase(Risposta) = UCase(NT.TR("ADDITIONALDATA")) Or UCase(Risposta) = UCase(NT.TR("MAIN")) Then
                    FM.VisualizzaErrore(NT.TR("PANELNAMEINVALID"))
                    Exit Sub
                End If
                _ElencoCampi(NomeCampo).MODATT = True
                ' Places an existing field in a named panel at Indice 0 and IndicePannello 1,
                ' after the same reserved-name check.
                _ElencoCampi(NomeCampo).Campo.Indice = 0
                _ElencoCampi(NomeCampo).Campo.IndicePannello = 1
                _ElencoCampi(NomeCampo).Campo.Pannello = Risposta
                InserisciCampi()
                For Each PAGTAB As XtraTabPage In ContenitoreTAB.TabPages
                    If PAGTAB.Text = Risposta Then
                        ContenitoreTAB.SelectedTabPage = PAGTAB
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' The code "900D-" plus the phase tag is stored in Errore together with the exception
            ' message. Only the message is shown.
            Errore.CodiceErrore = "900D-" & FaseDelProgramma
            Errore.MessaggioErrore = ex.Message
            FM.VisualizzaErrore(Errore.MessaggioErrore)
        End Try
    End Sub
End Class
