' Saves the mobile field layout edited in this control and builds the popup menu for one field.
' Salva takes one of two paths depending on Visualizzazione. In normal view, every field flagged
' MODATT has its current so_fields rows packed into a rewind snapshot, then is saved on its own
' and queued for sync. In any other view, all fields are serialized to JSON and written into one
' so_schemesmo row, which is reused or created by its gguid. Both paths then save child tables,
' drop the cached table definition, run a silent sync and clear the modified flag; the save button
' calls Salva and then reloads base tables.
Imports System.IO
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports TXTextControl.Forms

Partial Friend Class CEDettaglioMobile
    Inherits UserControl

    ''' <summary>
    ''' Returns False on the first failing step, with errore filled by that step, or on any
    ''' exception, with code E182. Returns True only when every step succeeds. On an early return
    ''' Me.MODATT stays set, so the control still reads as modified.
    ''' </summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean

        ' errore is passed ByRef and reset here, so the checks below see only errors raised during
        ' this call.
        errore.Reset()

        Try

            ' Normal view saves each field definition in so_fields one by one; every other view
            ' value stores the whole layout as a single schema record.
            If Me.Visualizzazione = TipoVisualizzazione.Normale Then
                'Salvo sempre in modello speciale MOBILE

                Dim chiavi As New List(Of String)(Me._ElencoCampi.Keys)

                ' This first pass only detects whether any field is modified, so no rewind packet
                ' is built or saved when nothing changed.
                Dim modattrilevate As Boolean = False

                For Each key In chiavi
                    If Me._ElencoCampi.Item(key).MODATT Then
                        modattrilevate = True
                        Exit For
                    End If
                Next

                If modattrilevate Then
                    'Effettuo il rewind
                    Dim pacchetto As New Dictionary(Of String, Object)
                    ' "fields" gets one dictionary per so_fields row. These rows are read before
                    ' DB.SalvaCampo runs below, so the packet holds the state as it was before
                    ' this save.
                    pacchetto.Add("fields", New List(Of Object))

                    Dim campimodificati As String = ""

                    For Each key In chiavi
                        Dim campo As CCampoMobileDummy = Me._ElencoCampi.Item(key)

                        If campo.MODATT Then
                            ' Builds a comma list such as "clienti-nome,clienti-cap," that is
                            ' later used in the rewind description.
                            campimodificati &= campo.Campo.NomeTabella & "-" & campo.Campo.NomeCampo & ","
                            'Valorizzo i parametri di questo campo e aggiungo
                            'Aggiungo il campo al pacchetto
                            Dim datic As DataTable = NT.Sistema.Tabella("SELECT * FROM so_fields where tablename='" & NT.CONVAP(campo.Campo.NomeTabella) & "' AND fieldname='" & NT.CONVAP(campo.Campo.NomeCampo) & "'")
                            ' Every matching row becomes a column-name to value map, and each
                            ' value goes through DB.ControllaNULL.
                            For Each rigac As DataRow In datic.Rows
                                Dim pc As New Dictionary(Of String, Object)
                                For Each col As DataColumn In datic.Columns
                                    pc.Add(col.ColumnName, DB.ControllaNULL(col, rigac.Item(col.ColumnName)))
                                Next
                                pacchetto.Item("fields").Add(pc)
                            Next
                        End If

                    Next

                    ' Drops the trailing comma, so "a-b,c-d," becomes "a-b,c-d". The string can't
                    ' be empty here because modattrilevate guarantees at least one name was
                    ' appended.
                    campimodificati = Mid(campimodificati, 1, Len(campimodificati) - 1)
                    ' The return value is not checked, so the per-field saves below run whether or
                    ' not the rewind packet was stored.
                    NT.SalvaPacchettoRewind(NT.Sistema, pacchetto, NT.TR("MODIFYFIELD2") & " (" & campimodificati & ")", errore)
                End If


                'Ciclo di nuovo
                For Each key In chiavi

                    ' This second pass saves only modified fields and stops at the first failure.
                    ' Fields already saved have MODATT cleared, while later ones stay flagged for
                    ' a retry.
                    Dim campo As CCampoMobileDummy = Me._ElencoCampi.Item(key)

                    If campo.MODATT Then
                        'Salvo il campo
                        If DB.SalvaCampo(campo.Campo, NT.Sistema, errore, False, False, False) = False Then
                            Return False
                        End If
                        ' Queues the field for sync under the key "*table|field" in the so_fields
                        ' area.
                        DB.SalvainSyncBOX(NT.Sistema, "so_fields", "*" & campo.Campo.NomeTabella & "|" & campo.Campo.NomeCampo, 0)
                        ' The flag is cleared only after a successful save, so a later Salva does
                        ' not write this field again.
                        campo.MODATT = False
                    End If
                Next

                ' Reloads the options page field editor, if that page exists, whenever the layout
                ' has any fields at all, even if none were modified.
                If chiavi.Count > 0 Then
                    If IsNothing(FM.PaginaOpzioni) = False Then
                        FM.PaginaOpzioni.CEditorCampi1.CaricaCampi(errore)
                    End If
                End If


            Else
                ' An empty GGUIDSchemaMobile means no schema row is bound yet. The lookup matches
                ' on table name, displayable permission and schema type.
                If Me.GGUIDSchemaMobile = "" Then

                    Dim DTAP As DataTable = NT.Sistema.Tabella("SELECT gguid FROM so_schemesmo WHERE tablename='" & NT.CONVAP(Me._NomeTabella) & "' AND displayable=" & Me.Permesso & " AND schemetype=" & Me.Visualizzazione)
                    If DTAP.Rows.Count > 0 Then
                        ' If the user answers No, the save is abandoned and returns False with
                        ' errore still empty. If the user answers Yes, the existing gguid is
                        ' adopted, so the UPDATE below overwrites that row.
                        If NT.CBOX(NT.TR("MOBILESCHEMAEXIST"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then
                            Return False
                        Else
                            Me.GGUIDSchemaMobile = DTAP.Rows(0).Item("gguid")
                        End If
                    Else
                        ' A new gguid plus a minimal INSERT gives the UPDATE below a row to
                        ' target; the IND value comes from DB.RecuperaIND.
                        Me.GGUIDSchemaMobile = Guid.NewGuid.ToString

                        'Non abbiamo gguid richiedo IND
                        If NT.Sistema.EseguiSQL("INSERT INTO so_schemesmo (gguid,ind,utc,tidc) VALUES('" & Me.GGUIDSchemaMobile & "'," & DB.RecuperaIND("so_schemesmo", NT.Sistema) & ",'" & NT.CONVAP(NT.Sistema.NomeUtente) & "'," & NT.NTID & ")", errore, "200", False) = False Then
                            ' The gguid is cleared again on failure, so the next attempt retries
                            ' creation instead of updating a row that does not exist.
                            Me.GGUIDSchemaMobile = ""
                            Return False
                        End If

                    End If

                End If


                ' Every field, modified or not, goes into the array, because schemetable is
                ' replaced as a whole.
                Dim campi As New JArray
                Dim chiavi As New List(Of String)(Me._ElencoCampi.Keys)

                Dim ser As String = ""

                For Each key In chiavi

                    Dim campo As CCampoMobileDummy = Me._ElencoCampi.Item(key)
                    'Salvo il campo
                    Dim DOC As New JObject
                    DOC.Add("NC", Me._ElencoCampi.Item(key).Campo.NomeCampo)
                    DOC.Add("IND", Me._ElencoCampi.Item(key).Campo.Indice)
                    DOC.Add("INDPA", Me._ElencoCampi.Item(key).Campo.IndicePannello)
                    DOC.Add("PAN", Me._ElencoCampi.Item(key).Campo.Pannello)
                    DOC.Add("LAR", Me._ElencoCampi.Item(key).Campo.Larghezza)
                    DOC.Add("LAB", Me._ElencoCampi.Item(key).Campo.EtichettaCampo)
                    DOC.Add("LAB2", Me._ElencoCampi.Item(key).Campo.EtichettaCampo2)
                    ' Parametri and Stile are turned into a JSON string and parsed back into a
                    ' JObject, so they nest as objects inside DOC rather than as strings.
                    ser = JsonConvert.SerializeObject(Me._ElencoCampi.Item(key).Campo.Parametri)
                    DOC.Add("PARA", JsonConvert.DeserializeObject(Of JObject)(ser))
                    ser = JsonConvert.SerializeObject(Me._ElencoCampi.Item(key).Campo.Stile)
                    DOC.Add("STYLE", JsonConvert.DeserializeObject(Of JObject)(ser))
                    campi.Add(DOC)
                Next

                ser = JsonConvert.SerializeObject(campi)

                Dim UTE As String = ""

                ' The UPDATE rewrites the metadata columns on every save: uta is set to the empty
                ' UTE, and exp, gguidp, tap, dsp, dsc, eli, arc, dsq1 and dsq2 are reset to empty
                ' or zero. Text values go through NT.CONVAP; Permesso and Visualizzazione are
                ' concatenated as numbers.
                Dim SQL As String = "UPDATE so_schemesmo SET tid=" & NT.NTID() & ","
                SQL &= "ut='" & NT.CONVAP(NT.Sistema.NomeUtente) & "',"
                SQL &= "uta='" & UTE & "',"
                SQL &= "tablename='" & NT.CONVAP(Me._NomeTabella) & "',"
                SQL &= "exp='',"
                SQL &= "gguidp='',"
                SQL &= "tap='',"
                SQL &= "dsp='',"
                SQL &= "dsc='',"
                SQL &= "eli=0,"
                SQL &= "arc=0,"
                SQL &= "dsq1=0,"
                SQL &= "dsq2=0,"
                SQL &= "schemetable='" & NT.CONVAP(ser) & "',"
                SQL &= "displayable=" & Me.Permesso & ","
                SQL &= "schemetype=" & Me.Visualizzazione & ","
                ' The schema name is taken from the text shown in Label1.
                SQL &= "schemename='" & NT.CONVAP(Me.Label1.Text) & "' WHERE gguid='" & Me.GGUIDSchemaMobile & "'"

                If NT.Sistema.EseguiSQL(SQL, errore, "198", False) = False Then
                    Return False
                End If

                ' Field flags are cleared only once the UPDATE has succeeded.
                For Each key In chiavi

                    Dim campo As CCampoMobileDummy = Me._ElencoCampi.Item(key)
                    campo.MODATT = False

                Next

            End If

            ' Child tables are saved after either path, and the first one that fails ends the
            ' save.
            Dim tchiavi As New List(Of String)(Me._Tabelle.Keys)
            For Each key In tchiavi
                If Me._Tabelle.Item(key).Salva(errore) = False Then
                    Return False
                End If
            Next

            ' The cache key is the lowercased "system|table". Removing it means the cache no
            ' longer holds this table's pre-save definition.
            If DB.ElencoTabelleDB.ContainsKey(LCase(NT.Sistema.NomeSistema & "|" & Me._NomeTabella)) Then
                DB.ElencoTabelleDB.Remove(LCase(NT.Sistema.NomeSistema & "|" & Me._NomeTabella))
            End If

            ' The silent sync runs only after all the writes above have succeeded.
            FM.SincronizzaSilenzioso()

            Me.MODATT = False

        Catch ex As Exception
            ' Any unexpected exception is reported through errore rather than passed on to the
            ' caller.
            errore.CodiceErrore = "E182"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' On success, this flags the options page to reload permission nodes, empties the system table
    ''' list and rebuilds it through DB.CaricaTabelleBase before confirming. Any failure shows the
    ''' error and skips the confirmation.
    ''' </summary>
    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        'Salvo
        If Salva(MMain.Errore) = False Then
            FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Return
        End If
        If IsNothing(FM.PaginaOpzioni) = False Then
            FM.PaginaOpzioni.VotoRicaricaNodiPermessi = True
        End If
        ' The list is cleared before the reload, so no entries from before the save remain.
        NT.Sistema.ElencoTabelle.Clear()
        If DB.CaricaTabelleBase(NT.Sistema, MMain.Errore) = False Then
            FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Return
        End If
        FM.VisualizzaConferma(NT.TR("SAVECOMPLETE"))
    End Sub

    ''' <summary>
    ''' Rebuilds FM's shared popup for one field. Each item carries an array whose first element is
    ''' an action key and whose second is the field, plus a tab page for panel items. Most clicks go
    ''' to Controllo.Schema.Dettaglio.PremoBottonePOP, but the placeholder item goes to this
    ''' control's PremoBottonePOP. Items created with False are collected into submenu lists; those
    ''' created with True are not.
    ''' </summary>
    Public Sub CreaMenuCampo(Controllo As CCampoMobileDummy)

        ' The menu is reset first, so items from a previously clicked field are not kept.
        FM.ResettaPopMenu()

        Dim rv As DevExpress.XtraBars.BarItem

        rv = FM.AggiungiVocePopMenu(NT.TR("LABEL"), {"ETICHETTA", Controllo}, My.Resources.Resources.edit32, True)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP

        rv = FM.AggiungiVocePopMenu(NT.TR("PLACEHOLDER"), {"PLACEHOLDER_CAMPO", Controllo}, My.Resources.Resources.placeholder32, True)
        AddHandler rv.ItemClick, AddressOf PremoBottonePOP

        ' The width choices (full, half, quarter, eighth) are offered only when the schema is not
        ' a vertical grid.
        If Controllo.Schema.GrigliaVerticale = False Then

            Dim Larghezza As New List(Of DevExpress.XtraBars.BarItem)

            'LARGHEZZA
            rv = FM.AggiungiVocePopMenu(NT.TR("FULL"), {"LPIENA", Controllo}, My.Resources.Resources.horizontal_line32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Larghezza.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("HALF"), {"LMETA", Controllo}, My.Resources.Resources.columns322, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Larghezza.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("AQUARTER"), {"LQUARTO", Controllo}, My.Resources.Resources.quarto32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Larghezza.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("ONEEIGHTH"), {"LOTTAVO", Controllo}, My.Resources.Resources.quarto32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Larghezza.Add(rv)

            'Aggiungo il menu
            FM.AggiungiMenuPopMenu(NT.TR("WIDTH"), My.Resources.Resources.width32, Larghezza, True)

        End If

        Dim Colore As New List(Of DevExpress.XtraBars.BarItem)

        ' Separators, buttons and extra tables get only background and label text colors. Every
        ' other field type gets five color items, including border and placeholder.
        If Controllo.Campo.TipoCampo <> CDati.TipoCampo.Separatore And Controllo.Campo.TipoCampo <> CDati.TipoCampo.Pulsante And Controllo.Campo.TipoCampo <> CDati.TipoCampo.TabellaAggiuntiva Then

            rv = FM.AggiungiVocePopMenu(NT.TR("BACKCOLORFIELD"), {"SFONDOT", Controllo}, My.Resources.Resources.page_color32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("FORECOLORTEXTFIELD"), {"TESTOT", Controllo}, My.Resources.Resources.font_color32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("LABEL"), {"ETICHETTAT", Controllo}, My.Resources.Resources.font_color32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("BORDERCOLOR"), {"BORDO_CAMPO", Controllo}, My.Resources.Resources.page_border32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("PLACEHOLDER"), {"COLORE_PLACE", Controllo}, My.Resources.Resources.page_border32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

        Else

            rv = FM.AggiungiVocePopMenu(NT.TR("BACKCOLORSEPARATOR"), {"SFONDOT", Controllo}, My.Resources.Resources.page_color32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("FORECOLORTEXTLABEL"), {"TESTOT", Controllo}, My.Resources.Resources.font_color32, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Colore.Add(rv)

        End If

        FM.AggiungiMenuPopMenu(NT.TR("COLOR"), My.Resources.Resources.fill32, Colore, True)

        'STILE
        Dim Stile As New List(Of DevExpress.XtraBars.BarItem)

        rv = FM.AggiungiVocePopMenu(NT.TR("FONTNORMAL"), {"FNORMALE", Controllo}, My.Resources.Resources.alphabet_latin32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        Stile.Add(rv)

        rv = FM.AggiungiVocePopMenu(NT.TR("FONTBOLD"), {"FGRASSETTO", Controllo}, My.Resources.Resources.font_bold32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        Stile.Add(rv)

        rv = FM.AggiungiVocePopMenu(NT.TR("FONTITALIC"), {"FCORSIVO", Controllo}, My.Resources.Resources.font_italic32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        Stile.Add(rv)

        'Aggiungo il menu
        FM.AggiungiMenuPopMenu(NT.TR("FONTSTYLE"), My.Resources.Resources.alphabet_latin32, Stile, True)

        ' Panel choices for Nessuno, Anagrafica and Agenda modules: main, other, and one entry per
        ' additional tab page.
        If Me._TabellaDB.TipoTabella = CDati.TipoModulo.Nessuno Or Me._TabellaDB.TipoTabella = CDati.TipoModulo.Anagrafica Or Me._TabellaDB.TipoTabella = CDati.TipoModulo.Agenda Then

            Dim Pannelli As New List(Of DevExpress.XtraBars.BarItem)
            Dim npannelli As New List(Of String)

            rv = FM.AggiungiVocePopMenu(NT.TR("MAIN"), {"PPRINCIPALE", Controllo}, My.Resources.Resources.s8, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Pannelli.Add(rv)

            rv = FM.AggiungiVocePopMenu(NT.TR("OTHER"), {"PALTRO", Controllo}, My.Resources.Resources.s6, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Pannelli.Add(rv)

            ' The list is seeded with the main and other captions, so tab pages with those names,
            ' and pages with duplicate captions, are listed only once.
            npannelli.Add(NT.TR("MAIN"))
            npannelli.Add(NT.TR("OTHER"))

            For Each pannello As DevExpress.XtraTab.XtraTabPage In Me.ContenitoreTAB.TabPages
                If npannelli.Contains(pannello.Text) = False Then
                    npannelli.Add(pannello.Text)
                    ' Pages whose first control is a CESezioneTabella are skipped.
                    ' Controls.Item(0) requires every tab page to hold at least one control.
                    If TypeOf pannello.Controls.Item(0) Is CESezioneTabella = False Then
                        If pannello.Text <> NT.TR("MAIN") Then
                            rv = FM.AggiungiVocePopMenu(pannello.Text, {"PANNELLO", Controllo, pannello}, My.Resources.Resources.s12, False)
                            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
                            Pannelli.Add(rv)
                        End If
                    End If
                End If
            Next

            'Aggiungo il menu
            FM.AggiungiMenuPopMenu(NT.TR("PANEL"), My.Resources.Resources.s5, Pannelli, True)

        End If

        ' Documents offer a top detail zone, three optional lower zones, and then detail, other
        ' and custom pages.
        If Me._TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then

            Dim Pannelli As New List(Of DevExpress.XtraBars.BarItem)
            Dim npannelli As New List(Of String)

            rv = FM.AggiungiVocePopMenu(NT.TR("TOPDETAIL"), {"PDETTAGLIOSUP", Controllo}, My.Resources.Resources.s1, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Pannelli.Add(rv)

            Dim zl As Boolean = True
            ' Signature, file and image fields cannot be placed in the three lower detail zones.
            If Controllo.Campo.TipoCampo = CDati.TipoCampo.Firma Or Controllo.Campo.TipoCampo = CDati.TipoCampo.File Or Controllo.Campo.TipoCampo = CDati.TipoCampo.Immagine Then
                zl = False
            End If

            If zl Then
                rv = FM.AggiungiVocePopMenu(NT.TR("LOWERLEFTDETAIL"), {"PDETTAGLIOINFSX", Controllo}, My.Resources.Resources.s2, False)
                AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
                Pannelli.Add(rv)
                rv = FM.AggiungiVocePopMenu(NT.TR("LOWERCENTRALDETAIL"), {"PDETTAGLIOINFCEN", Controllo}, My.Resources.Resources.s3, False)
                AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
                Pannelli.Add(rv)
                rv = FM.AggiungiVocePopMenu(NT.TR("LOWERRIGHTDETAIL"), {"PDETTAGLIOINFDX", Controllo}, My.Resources.Resources.s4, False)
                AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
                Pannelli.Add(rv)
            End If

            rv = FM.AggiungiVocePopMenu(NT.TR("DETAIL"), {"PPRINCIPALE", Controllo}, My.Resources.Resources.s8, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Pannelli.Add(rv)
            ' Here the list is seeded with DETAIL rather than MAIN, and a page captioned MAIN is
            ' still excluded by the check in the loop.
            npannelli.Add(NT.TR("DETAIL"))

            rv = FM.AggiungiVocePopMenu(NT.TR("OTHER"), {"PALTRO", Controllo}, My.Resources.Resources.s6, False)
            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
            Pannelli.Add(rv)
            npannelli.Add(NT.TR("OTHER"))

            For Each pannello As DevExpress.XtraTab.XtraTabPage In Me.ContenitoreTAB.TabPages
                If npannelli.Contains(pannello.Text) = False Then
                    npannelli.Add(pannello.Text)
                    If TypeOf pannello.Controls.Item(0) Is CESezioneTabella = False Then
                        If pannello.Text <> NT.TR("MAIN") Then
                            rv = FM.AggiungiVocePopMenu(pannello.Text, {"PANNELLO", Controllo, pannello}, My.Resources.Resources.s12, False)
                            AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
                            Pannelli.Add(rv)
                        End If
                    End If
                End If
            Next

            'Aggiungo il menu
            FM.AggiungiMenuPopMenu(NT.TR("PANEL"), My.Resources.Resources.s5, Pannelli, True)

        End If


        'altre funzioni

        Dim funzioni As New List(Of DevExpress.XtraBars.BarItem)

        ' The two insert submenus both offer before and after positions and differ only in the
        ' CREA prefix of their tag keys.
        rv = FM.AggiungiVocePopMenu(NT.TR("INSERTFIRST"), {"CPRIMA", Controllo}, My.Resources.Resources.table_header32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        funzioni.Add(rv)

        rv = FM.AggiungiVocePopMenu(NT.TR("INSERTAFTERWARDS"), {"CDOPO", Controllo}, My.Resources.Resources.table_footer32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        funzioni.Add(rv)

        FM.AggiungiMenuPopMenu(NT.TR("FIELD"), My.Resources.Resources.field32, funzioni, True)

        Dim creafunzioni As New List(Of DevExpress.XtraBars.BarItem)

        rv = FM.AggiungiVocePopMenu(NT.TR("INSERTFIRST"), {"CREACPRIMA", Controllo}, My.Resources.Resources.table_header32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        creafunzioni.Add(rv)

        rv = FM.AggiungiVocePopMenu(NT.TR("INSERTAFTERWARDS"), {"CREACDOPO", Controllo}, My.Resources.Resources.table_footer32, False)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP
        creafunzioni.Add(rv)

        FM.AggiungiMenuPopMenu(NT.TR("CREATEFIELD"), My.Resources.Resources.add32, creafunzioni, True)


        rv = FM.AggiungiVocePopMenu(NT.TR("REMOVE"), {"PNASCONDI", Controllo}, My.Resources.Resources.cancel32, True)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP


        rv = FM.AggiungiVocePopMenu(NT.TR("PARAMETER"), {"PARAMETRI", Controllo}, My.Resources.Resources.equipment32, True)
        AddHandler rv.ItemClick, AddressOf Controllo.Schema.Dettaglio.PremoBottonePOP


        ' The accumulated FM.BottoniMenuPop list is converted to an array and added to FM.PM in
        ' one call.
        FM.PM.AddItems(FM.BottoniMenuPop.ToArray)

        ' The popup opens in screen coordinates, 5 pixels below the bottom edge of the field's
        ' PictureBox3.
        Dim loc As Point = Controllo.PictureBox3.PointToScreen(New Point(0, Controllo.PictureBox3.Height + 5))
        FM.PM.ShowPopup(loc)

    End Sub

End Class
