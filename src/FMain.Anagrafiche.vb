' Keeps the tabs open on the main form in step with a record that has just changed, and builds
' items for a pop-up menu. AggiornaAnagrafiche visits each tab page and refreshes the views,
' dashboards and web pages tied to the record's table. For record-list tabs it either reloads the
' grid through the menu item's SQL or patches the bound DataTable by gguid, overwriting, removing
' or appending rows. Failures are not thrown; they land in the CErrore passed by reference. The
' pop-up helpers share BottoniMenuPop: each Aggiungi function records its item there when asked,
' and ResettaPopMenu removes those items from BM.Items and empties the list.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Partial Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Patches each open tab that shows the table of Dettaglio, then calls
    ''' AggiornaSezioniSpecifiche. Exceptions do not escape: the catch stores code E107 with the
    ''' table name and message in errore, closes a pending grid data update and still returns True,
    ''' so callers have to inspect errore rather than the return value.
    ''' </summary>
    Public Function AggiornaAnagrafiche(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        ' tabella and vg are declared outside the Try so the catch can name the table in its
        ' message and close the grid update that was open when the exception hit.
        Dim tabella As String = ""
        Dim vg As GridView = Nothing
        ' Clears errore first, so a caller that checks it afterwards sees only failures from this
        ' call.
        errore.Reset()
        Try

            ' Without a TabellaDB there is no table to match tabs against, so the whole tab loop
            ' is skipped, while AggiornaSezioniSpecifiche at the end still runs.
            If Not IsNothing(Dettaglio.TabellaDB) Then
                ' The overwrite loop and the new-row loop below both walk this copy of the field
                ' keys.
                Dim ElencoCampi As New List(Of String)(Dettaglio.ElencoCampi.Keys)
                tabella = Dettaglio.TabellaDB.NomeTabella
                ' Rebuilds the record's caption through DB.CreaTitolo and, when the record has a
                ' menu item, copies it onto that item so the menu entry shows the new caption.
                Dettaglio.Etichetta = DB.CreaTitolo(NT.Sistema, Dettaglio)
                If Not IsNothing(Dettaglio.VoceMenu) Then
                    Dettaglio.VoceMenu.Text = Dettaglio.Etichetta
                End If
                ' Every tab page is visited, but a page takes part only when its first control
                ' implements IPagina; AndAlso keeps an empty page from being indexed.
                For Each Page As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
                    If Page.Controls.Count > 0 AndAlso TypeOf Page.Controls(0) Is IPagina Then
                        Dim Pagina As IPagina = CType(Page.Controls(0), IPagina)
                        ' The specific page kinds are tested first; only the final generic branch
                        ' reads the page's VoceMenu.Modulo.NomeTabella to decide whether the tab
                        ' shows this table.
                        If TypeOf Pagina Is CVista Then
                            'Verifico se la tabella è visualizzata in questa scheda
                            Dim Vista As CVista = CType(Pagina, CVista)
                            ' Both the lookup in ElencoTabelle and the refresh call use the
                            ' lower-cased table name.
                            If Vista.ElencoTabelle.Contains(LCase(tabella)) Then
                                Vista.Aggiorna(LCase(tabella))
                            End If

                        ElseIf TypeOf Pagina Is CDashBoard Then


                            ' Dashboards are refreshed whatever table changed, with no check on
                            ' what they display, and receive the table name as it came from
                            ' TabellaDB.
                            Dim Cruscotto As CDashBoard = CType(Pagina, CDashBoard)
                            Cruscotto.AggiornaDati(tabella)
                        ElseIf TypeOf Pagina Is CWebView Then
                            Dim PaginaWEB As CWebView = CType(Pagina, CWebView)
                            ' Web pages compare table names exactly as written, unlike the
                            ' case-insensitive test used for record lists below.
                            If PaginaWEB.VoceMenu.Modulo.NomeTabella = tabella Then
                                PaginaWEB.Aggiorna(tabella)
                            End If
                        Else
                            ' Case-insensitive match between the table behind this tab's menu item
                            ' and the changed record's table; tabs for other tables are left
                            ' alone.
                            If LCase(Pagina.VoceMenu.Modulo.NomeTabella) = LCase(Dettaglio.TabellaDB.NomeTabella) Then
                                ' Only CAnagrafica pages are patched; any other IPagina whose
                                ' table matches gets no update here.
                                If TypeOf Pagina Is CAnagrafica Then
                                    Dim Anagrafica As CAnagrafica = CType(Pagina, CAnagrafica)
                                    ' Remembers this grid view so the catch can call EndDataUpdate
                                    ' on it if an exception is raised between the BeginDataUpdate
                                    ' and EndDataUpdate calls below.
                                    vg = Anagrafica.Tabella.VistaGriglia
                                    Dim aggiornato As Boolean = False
                                    ' A non-empty FSQLV parameter makes this tab reload its whole
                                    ' grid from NT.Sistema.Tabella with the menu item's StringaSQL
                                    ' instead of patching single rows; aggiornato then keeps the
                                    ' row-by-row path from running as well.
                                    If Pagina.VoceMenu.Modulo.Parametri.ContainsKey("FSQLV") Then
                                        If Pagina.VoceMenu.Modulo.Parametri("FSQLV") <> "" Then
                                            Anagrafica.Tabella.Griglia.DataSource = NT.Sistema.Tabella(Pagina.VoceMenu.StringaSQL)
                                            ' CTabella1 is pointed at the new data source too, so
                                            ' both controls keep sharing one table after the
                                            ' reload.
                                            Anagrafica.CTabella1.TabellaDati = Anagrafica.Tabella.Griglia.DataSource
                                            PostAggiornamentoAnagrafica(Anagrafica)
                                            aggiornato = True
                                        End If
                                    End If

                                    If Not aggiornato Then
                                        ' The grid's DataSource is used as a DataTable, so the
                                        ' patch path relies on the grid being bound directly to
                                        ' one.
                                        Dim datatab As DataTable = Anagrafica.Tabella.Griglia.DataSource
                                        ' Rows are matched by gguid. Matching rows are overwritten
                                        ' in place while the record still belongs to this tab's
                                        ' archive and trash side, and removed once it has left it
                                        ' (moved to the trash, archived); a new row may be added
                                        ' below when none match.
                                        Dim righeDati() As DataRow = datatab.Select("gguid='" & Dettaglio.GGUID & "'")
                                        ' Rows are overwritten only while the record's arc value
                                        ' equals the tab's NumeroArchivio and its eli value equals
                                        ' the tab's Cestino. Example: in a tab with NumeroArchivio
                                        ' 1 and Cestino 0, a record saved with arc 1 and eli 0 is
                                        ' rewritten in place, while the same record saved with arc
                                        ' 2 goes to the Else branch and its rows are removed. And
                                        ' evaluates every operand, so arc and eli are read even
                                        ' when no row matched.
                                        If righeDati.Count > 0 And Dettaglio.ElencoCampi("arc").ValoreRecord(False) = Anagrafica.NumeroArchivio And Dettaglio.ElencoCampi("eli").ValoreRecord(False) = Anagrafica.Cestino Then
                                            ' Collects the derived file_ and thumb_ column names
                                            ' written so far; a field whose own NomeCampo equals
                                            ' one of them is skipped by the test below, so its raw
                                            ' value cannot overwrite the derived one. The list is
                                            ' shared across all matching rows.
                                            Dim ElencoCampiFile = New List(Of String)
                                            ' Suspends grid refreshes while cells change;
                                            ' EndDataUpdate follows the loops, and the catch
                                            ' closes it through vg if a write throws.
                                            Anagrafica.Tabella.VistaGriglia.BeginDataUpdate()
                                            For Each riga As DataRow In righeDati
                                                For Each el As String In ElencoCampi
                                                    ' In this loop separator, button, Html and
                                                    ' TabellaAggiuntiva fields are not written into the
                                                    ' row, and neither are names already collected in
                                                    ' ElencoCampiFile.
                                                    If Not ElencoCampiFile.Contains(Dettaglio.ElencoCampi(el).NomeCampo) And
                                                            Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Separatore And
                                                              Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Pulsante And
                                                        Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Html And
                                                        Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.TabellaAggiuntiva Then

                                                        ' A field whose value is Nothing clears its column
                                                        ' to DBNull.Value in the final Else branch, whatever
                                                        ' its type.
                                                        If Not IsNothing(Dettaglio.ElencoCampi(el).ValoreRecord(False)) Then
                                                            ' A File field keeps its JSON text in its own column
                                                            ' and also fills file_<NomeCampo> with the
                                                            ' NomeFileCompleto that NT.SmontaPercorso returns
                                                            ' for the "nomefile" entry; JSON that deserializes
                                                            ' to Nothing leaves that column as an empty string,
                                                            ' and text that Json.NET cannot parse as an object
                                                            ' throws and ends the call as E107.
                                                            If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.File Then
                                                                Dim valore As Dictionary(Of String, Object)
                                                                valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                                ElencoCampiFile.Add("file_" & Dettaglio.ElencoCampi(el).NomeCampo)
                                                                riga(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                If Not IsNothing(valore) Then
                                                                    riga("file_" & Dettaglio.ElencoCampi(el).NomeCampo) = NT.SmontaPercorso(valore("nomefile")).NomeFileCompleto
                                                                Else
                                                                    riga("file_" & Dettaglio.ElencoCampi(el).NomeCampo) = ""
                                                                End If
                                                            Else
                                                                ' For an Immagine field only thumb_<NomeCampo> is
                                                                ' written here; the field's own column keeps
                                                                ' whatever it held.
                                                                If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Immagine Then
                                                                    Dim valore As Dictionary(Of String, Object)
                                                                    valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                                    If Not IsNothing(valore) Then
                                                                        ' With an editor control present, the thumbnail is
                                                                        ' built from the picture the control currently holds
                                                                        ' rather than from storage; a control that is
                                                                        ' neither CImmagine nor CRigaVerticale leaves the
                                                                        ' thumbnail cell untouched.
                                                                        If Not IsNothing(Dettaglio.ElencoCampi(el).Controllo) Then
                                                                            ElencoCampiFile.Add("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo)
                                                                            If TypeOf Dettaglio.ElencoCampi(el).Controllo Is CImmagine Then
                                                                                If Not IsNothing(CType(Dettaglio.ElencoCampi(el).Controllo, CImmagine).TextEdit1.Image) Then
                                                                                    Using s1 = New IO.MemoryStream
                                                                                        Dim img2 As Image = CType(Dettaglio.ElencoCampi(el).Controllo, CImmagine).TextEdit1.Image
                                                                                        ' Scales the picture with NT.ScalaImmagine to
                                                                                        ' DimensioneThumb for both width and height, then
                                                                                        ' saves it in the format NT.TipoImmagine gives for
                                                                                        ' it, so the cell receives the encoded bytes.
                                                                                        img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                                        img2.Save(s1, NT.TipoImmagine(img2))
                                                                                        riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                                    End Using
                                                                                Else
                                                                                    ' An empty picture control clears the thumbnail to
                                                                                    ' DBNull.
                                                                                    riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                                End If
                                                                            ElseIf TypeOf Dettaglio.ElencoCampi(el).Controllo Is CRigaVerticale Then
                                                                                If Not IsNothing(CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine) Then
                                                                                    Using s1 = New IO.MemoryStream
                                                                                        Dim img2 As Image = CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine
                                                                                        img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                                        img2.Save(s1, NT.TipoImmagine(img2))
                                                                                        riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                                    End Using
                                                                                Else
                                                                                    riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Without a control, the thumbnail bytes come from
                                                                            ' DB.RecuperaFile using the "gguidfile" entry of the
                                                                            ' JSON; when that returns Nothing, the previous
                                                                            ' thumbnail stays in the cell.
                                                                            ElencoCampiFile.Add("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo)
                                                                            Dim b() As Byte = DB.RecuperaFile(NT.Sistema, "", valore("gguidfile"))
                                                                            If Not IsNothing(b) Then
                                                                                riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = b
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' JSON that deserializes to Nothing writes Nothing
                                                                        ' into the thumbnail cell.
                                                                        riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = Nothing
                                                                    End If
                                                                Else
                                                                    ' Signature fields follow the same thumbnail rules
                                                                    ' as images, with CFirma in place of CImmagine.
                                                                    If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Firma Then
                                                                        Dim valore As Dictionary(Of String, Object)
                                                                        valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                                        If Not IsNothing(valore) Then
                                                                            If Not IsNothing(Dettaglio.ElencoCampi(el).Controllo) Then
                                                                                If TypeOf Dettaglio.ElencoCampi(el).Controllo Is CFirma Then
                                                                                    If Not IsNothing(CType(Dettaglio.ElencoCampi(el).Controllo, CFirma).TextEdit1.Image) Then
                                                                                        Using s1 = New IO.MemoryStream
                                                                                            Dim img2 As Image = CType(Dettaglio.ElencoCampi(el).Controllo, CFirma).TextEdit1.Image
                                                                                            img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                                            img2.Save(s1, NT.TipoImmagine(img2))
                                                                                            riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                                        End Using
                                                                                    Else
                                                                                        riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                                    End If
                                                                                ElseIf TypeOf Dettaglio.ElencoCampi(el).Controllo Is CRigaVerticale Then
                                                                                    If Not IsNothing(CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine) Then
                                                                                        Using s1 = New IO.MemoryStream
                                                                                            Dim img2 As Image = CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine
                                                                                            img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                                            img2.Save(s1, NT.TipoImmagine(img2))
                                                                                            riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                                        End Using
                                                                                    Else
                                                                                        riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                                    End If
                                                                                End If
                                                                            Else

                                                                                ElencoCampiFile.Add("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo)
                                                                                Dim b() As Byte = DB.RecuperaFile(NT.Sistema, "", valore("gguidfile"))
                                                                                If Not IsNothing(b) Then
                                                                                    riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = b
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            riga("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = Nothing
                                                                        End If
                                                                    Else
                                                                        ' Non-date fields are written only when their value
                                                                        ' is not DBNull, so a DBNull value leaves the cell
                                                                        ' as it was; dates are always assigned, which lets a
                                                                        ' date be cleared with DBNull.
                                                                        If Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Data Then
                                                                            If Not IsDBNull(Dettaglio.ElencoCampi(el).ValoreRecord(False)) Then
                                                                                ' The type test looks at what the cell holds now: if
                                                                                ' it is a Double, the new value passes through Val,
                                                                                ' which reads a dot as the decimal separator, so
                                                                                ' "12.5" becomes 12.5 while "12,5" becomes 12.
                                                                                If TypeOf (riga.Item(Dettaglio.ElencoCampi(el).NomeCampo)) Is Double Then
                                                                                    riga.Item(Dettaglio.ElencoCampi(el).NomeCampo) = Val(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                                                Else
                                                                                    riga.Item(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            riga.Item(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            riga(Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                        End If
                                                    End If
                                                Next
                                            Next
                                            ' Closes the BeginDataUpdate opened before the loops,
                                            ' so the grid redraws once with all changed cells.
                                            Anagrafica.Tabella.VistaGriglia.EndDataUpdate()
                                        Else
                                            ' Reached both when the record has left this tab's arc
                                            ' and eli pair and when no row matched; in the second
                                            ' case the loop removes nothing and the insert below
                                            ' decides. Rows are removed through
                                            ' Anagrafica.Tabella.TabellaDati, so that table must
                                            ' be the one the grid is bound to.
                                            Anagrafica.Tabella.VistaGriglia.BeginDataUpdate()
                                            For Each riga As DataRow In righeDati
                                                Anagrafica.Tabella.TabellaDati.Rows.Remove(riga)
                                            Next
                                            Anagrafica.Tabella.VistaGriglia.EndDataUpdate()
                                        End If
                                        ' When no row matched, a record that belongs to this tab's
                                        ' arc and eli pair is added as a new row; a record outside
                                        ' that pair is ignored.
                                        If righeDati.Count = 0 Then
                                            If Dettaglio.ElencoCampi("arc").ValoreRecord(False) = Anagrafica.NumeroArchivio And Dettaglio.ElencoCampi("eli").ValoreRecord(False) = Anagrafica.Cestino Then
                                                Anagrafica.Tabella.VistaGriglia.BeginDataUpdate()
                                                Dim rigatab As DataRow = datatab.NewRow
                                                ' Seeds fixed columns with defaults before the field
                                                ' values; each of these columns has to exist in the
                                                ' grid's table, or the assignment throws and the
                                                ' call ends as E107.
                                                rigatab("NN") = False
                                                rigatab("CC") = 0
                                                rigatab("utc") = ""
                                                rigatab("tidc") = 0
                                                rigatab("tap") = ""
                                                rigatab("dsp") = ""
                                                rigatab("dsc") = ""
                                                rigatab("dsq1") = 0
                                                rigatab("dsq2") = 0
                                                ' Fills the new row from the same field list; unlike
                                                ' the overwrite loop, this one does not consult
                                                ' ElencoCampiFile.
                                                For Each el As String In ElencoCampi
                                                    If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.File Then
                                                        Dim valore As Dictionary(Of String, Object)
                                                        valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                        rigatab(el) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                        If Not IsNothing(valore) Then
                                                            rigatab("file_" & Dettaglio.ElencoCampi(el).NomeCampo) = NT.SmontaPercorso(valore("nomefile")).NomeFileCompleto
                                                        Else
                                                            rigatab("file_" & Dettaglio.ElencoCampi(el).NomeCampo) = ""
                                                        End If
                                                    Else
                                                        If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Immagine Then
                                                            Dim valore As Dictionary(Of String, Object)
                                                            valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                            If Not IsNothing(valore) Then
                                                                ' With an editor control, the thumbnail comes from
                                                                ' its current picture, scaled and encoded as above;
                                                                ' without one it is read through DB.RecuperaFile
                                                                ' from the "gguidfile" entry, and a Nothing result
                                                                ' leaves the cell unset.
                                                                If Not IsNothing(Dettaglio.ElencoCampi(el).Controllo) Then
                                                                    ' A vertical-row card keeps the picture in its row control.
                                                                    Dim img2 As Image = If(TypeOf Dettaglio.ElencoCampi(el).Controllo Is CRigaVerticale, CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine, CType(Dettaglio.ElencoCampi(el).Controllo, CImmagine).TextEdit1.Image)
                                                                    If Not IsNothing(img2) Then
                                                                        Using s1 = New IO.MemoryStream
                                                                            img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                            img2.Save(s1, NT.TipoImmagine(img2))
                                                                            rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                        End Using
                                                                    Else
                                                                        rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                    End If
                                                                Else
                                                                    Dim b() As Byte = DB.RecuperaFile(NT.Sistema, "", valore("gguidfile"))
                                                                    If Not IsNothing(b) Then
                                                                        rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = b
                                                                    End If
                                                                End If
                                                            Else
                                                                rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = Nothing
                                                            End If
                                                        Else
                                                            ' Firma fields repeat the Immagine rules with CFirma
                                                            ' as the control; JSON that deserializes to Nothing
                                                            ' writes no thumbnail here.
                                                            If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Firma Then
                                                                Dim valore As Dictionary(Of String, Object)
                                                                valore = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Dettaglio.ElencoCampi(el).ValoreRecord(False))
                                                                If Not IsNothing(valore) Then
                                                                    If Not IsNothing(Dettaglio.ElencoCampi(el).Controllo) Then
                                                                        ' A vertical-row card keeps the picture in its row control.
                                                                        Dim img2 As Image = If(TypeOf Dettaglio.ElencoCampi(el).Controllo Is CRigaVerticale, CType(Dettaglio.ElencoCampi(el).Controllo, CRigaVerticale).Immagine, CType(Dettaglio.ElencoCampi(el).Controllo, CFirma).TextEdit1.Image)
                                                                        If Not IsNothing(img2) Then
                                                                            Using s1 = New IO.MemoryStream
                                                                                img2 = NT.ScalaImmagine(img2, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)
                                                                                img2.Save(s1, NT.TipoImmagine(img2))
                                                                                rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = s1.ToArray
                                                                            End Using
                                                                        Else
                                                                            rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                        End If
                                                                    Else
                                                                        Dim b() As Byte = DB.RecuperaFile(NT.Sistema, "", valore("gguidfile"))
                                                                        If Not IsNothing(b) Then
                                                                            rigatab("thumb_" & Dettaglio.ElencoCampi(el).NomeCampo) = b
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                If Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Separatore And
                                                                  Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Pulsante And
                                                                Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Html And
                                                            Not Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.TabellaAggiuntiva Then
                                                                    ' Decimal, currency and percentage values that
                                                                    ' arrive as strings have every dot replaced by a
                                                                    ' comma before going into the cell, so "12.5" is
                                                                    ' offered as "12,5"; if the column refuses that
                                                                    ' text, the original string is stored instead. A
                                                                    ' DBNull value writes nothing here and is left to
                                                                    ' the column sweep below.
                                                                    If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.NumeroVirgola Or Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Valuta Or Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Percentuale Then
                                                                        If Not IsDBNull(Dettaglio.ElencoCampi(el).ValoreRecord(False)) Then
                                                                            If TypeOf (Dettaglio.ElencoCampi(el).ValoreRecord(False)) Is String Then
                                                                                Try
                                                                                    rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = Replace(Dettaglio.ElencoCampi(el).ValoreRecord(False), ".", ",")
                                                                                Catch ex As Exception
                                                                                    rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                                End Try
                                                                            Else
                                                                                rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        If Not IsDBNull(Dettaglio.ElencoCampi(el).ValoreRecord(False)) Then
                                                                            ' The value is written only when
                                                                            ' NT.CheckStringDBNull of the cell gives "", so a
                                                                            ' cell whose current content does not yield "" keeps
                                                                            ' it.
                                                                            If NT.CheckStringDBNull(rigatab(Dettaglio.ElencoCampi(el).NomeCampo)) = "" Then
                                                                                rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = Dettaglio.ElencoCampi(el).ValoreRecord(False)
                                                                            End If
                                                                        Else
                                                                            ' A missing date becomes DBNull, and any other
                                                                            ' missing value becomes an empty string.
                                                                            If Dettaglio.ElencoCampi(el).TipoCampo = CDati.TipoCampo.Data Then
                                                                                rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = DBNull.Value
                                                                            Else
                                                                                rigatab(Dettaglio.ElencoCampi(el).NomeCampo) = ""
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    End If

                                                Next
                                                ' Sweeps every column still holding DBNull: String
                                                ' columns get "" and Double, Int32 or Single columns
                                                ' get 0, while other types such as dates, byte
                                                ' arrays or Boolean stay DBNull. Example: a Valuta
                                                ' field sent as DBNull was skipped above, so it ends
                                                ' at 0 if its column is Double.
                                                For Each Colonna As DataColumn In datatab.Columns
                                                    If IsDBNull(rigatab(Colonna.ColumnName)) Then
                                                        Select Case Colonna.DataType.ToString
                                                            Case "System.String"
                                                                rigatab(Colonna.ColumnName) = ""
                                                            Case "System.Double", "System.Int32", "System.Single"
                                                                rigatab(Colonna.ColumnName) = 0
                                                        End Select
                                                    End If
                                                Next
                                                ' The new row appears in the grid once EndDataUpdate
                                                ' runs on the next line.
                                                datatab.Rows.Add(rigatab)
                                                Anagrafica.Tabella.VistaGriglia.EndDataUpdate()
                                            End If
                                        End If
                                        ' Runs after every patch, including when rows were only
                                        ' removed or when nothing matched and nothing was added.
                                        PostAggiornamentoAnagrafica(Anagrafica)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' Runs after the tab loop, and also when TabellaDB is Nothing; it is skipped only when
            ' an exception has already left the Try, and it reports through the same errore.
            AggiornaSezioniSpecifiche(Dettaglio, errore)

        Catch ex As Exception
            errore.CodiceErrore = "E107"
            ' The message starts with the table name in parentheses; it stays empty when the
            ' failure came before TabellaDB was read.
            errore.MessaggioErrore = " (" & tabella & ") " & ex.Message
            ' vg is the grid view of the last CAnagrafica reached; ending its update releases a
            ' BeginDataUpdate that the exception may have left open.
            If Not IsNothing(vg) Then
                vg.EndDataUpdate()
            End If
            ' Returns True after a failure as well, so only errore tells the two outcomes apart.
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Removes each item recorded in BottoniMenuPop from BM.Items and empties the list, undoing
    ''' what the two Aggiungi functions below recorded.
    ''' </summary>
    Public Sub ResettaPopMenu()
        For Each bottone As DevExpress.XtraBars.BarItem In BottoniMenuPop
            BM.Items.Remove(bottone)
        Next
        BottoniMenuPop.Clear()
    End Sub

    ''' <summary>
    ''' Creates a static caption item for a pop-up menu with the given text and glyph. It is not
    ''' added to BM.Items here; it is recorded in BottoniMenuPop only when AggiungiAMenu is True,
    ''' and the caller places the returned item.
    ''' </summary>
    Public Function AggiungiTestoPopMenu(Descrizione As String, Immagine As Image, Optional AggiungiAMenu As Boolean = True) As DevExpress.XtraBars.BarStaticItem
        Dim bottone As New DevExpress.XtraBars.BarStaticItem
        bottone.Caption = Descrizione
        bottone.Glyph = Immagine
        ' Gives the item a fixed opaque background colour when it is shown inside a menu.
        bottone.ItemInMenuAppearance.Normal.Options.UseBackColor = True
        bottone.ItemInMenuAppearance.Normal.BackColor = Color.FromArgb(255, 226, 229, 234)
        bottone.ItemInMenuAppearance.Normal.Options.UseBackColor = True
        bottone.ItemAppearance.Normal.Options.UseFont = True
        ' Bold Arial 10 with word wrap turned off keeps the caption on a single line.
        bottone.ItemAppearance.Normal.Font = New Font("Arial", 10, FontStyle.Bold)
        bottone.ItemAppearance.Normal.TextOptions.WordWrap = WordWrap.NoWrap
        If AggiungiAMenu Then
            BottoniMenuPop.Add(bottone)
        End If
        Return bottone
    End Function
    ''' <summary>
    ''' Builds a submenu from Bottoni through BM.Items.CreateMenu, so unlike the text item it is
    ''' created through BM; Bottoni must not be Nothing because of ToArray. The caption is set again
    ''' after creation, the glyph and FontEtichetta are applied, and the item is recorded in
    ''' BottoniMenuPop when AggiungiAMenu is True so ResettaPopMenu can remove it later.
    ''' </summary>
    Public Function AggiungiMenuPopMenu(Descrizione As String, Immagine As Image, Bottoni As List(Of DevExpress.XtraBars.BarItem), Optional AggiungiAMenu As Boolean = True) As DevExpress.XtraBars.BarItem
        Dim bottone As DevExpress.XtraBars.BarItem = BM.Items.CreateMenu(Descrizione, Bottoni.ToArray)
        bottone.Caption = Descrizione
        bottone.Glyph = Immagine
        bottone.ItemAppearance.SetFont(FontEtichetta)
        If AggiungiAMenu Then
            BottoniMenuPop.Add(bottone)
        End If
        Return bottone
    End Function
End Class
