' Handles the maintenance buttons and editors of a settings control. SimpleButton4 restores the
' colour rows, and RepositoryItemHyperLinkEdit2 looks at which VGridControl2 row has focus to pick
' one of five tasks: grid layout reset, file export to a folder tree, thumbnail rebuild, bulk
' download, or upload marking followed by sync. The other button editors fill grid rows: a folder
' path, a table name chosen from so_tables, and two bracketed field names of that table. Row 49
' must hold a table before rows 50 and 51 can be picked. Failures are passed through the shared
' Errore object to FM.VisualizzaErrore.
Imports DevExpress.XtraEditors.Controls
Imports Newtonsoft.Json
Imports System.Data.OleDb

Partial Friend Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Restores each of the 22 colour rows from NT.ColoriDefault at the matching index, 1 through
    ''' 22. Wrapping the writes in BeginDataUpdate and EndDataUpdate makes the grid refresh once
    ''' instead of after each row.
    ''' </summary>
    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        VGridControl1.BeginDataUpdate()
        row1.Properties.Value = NT.ColoriDefault(1)
        row2.Properties.Value = NT.ColoriDefault(2)
        row3.Properties.Value = NT.ColoriDefault(3)
        row4.Properties.Value = NT.ColoriDefault(4)
        row5.Properties.Value = NT.ColoriDefault(5)
        row6.Properties.Value = NT.ColoriDefault(6)
        row7.Properties.Value = NT.ColoriDefault(7)
        row8.Properties.Value = NT.ColoriDefault(8)
        row9.Properties.Value = NT.ColoriDefault(9)
        row10.Properties.Value = NT.ColoriDefault(10)
        row11.Properties.Value = NT.ColoriDefault(11)
        row12.Properties.Value = NT.ColoriDefault(12)
        row13.Properties.Value = NT.ColoriDefault(13)
        row14.Properties.Value = NT.ColoriDefault(14)
        row15.Properties.Value = NT.ColoriDefault(15)
        row16.Properties.Value = NT.ColoriDefault(16)
        row17.Properties.Value = NT.ColoriDefault(17)
        row18.Properties.Value = NT.ColoriDefault(18)
        row19.Properties.Value = NT.ColoriDefault(19)
        row20.Properties.Value = NT.ColoriDefault(20)
        row21.Properties.Value = NT.ColoriDefault(21)
        row22.Properties.Value = NT.ColoriDefault(22)
        VGridControl1.EndDataUpdate()
    End Sub




    ''' <summary>
    ''' Writes the chosen folder into whichever VGridControl2 row has focus, so this editor relies
    ''' on sitting in the focused row. On cancel the value stays as it was.
    ''' </summary>
    Private Sub RepositoryItemButtonEdit1_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit1.ButtonPressed
        Dim f As New FolderBrowserDialog


        If f.ShowDialog() = DialogResult.OK Then
            VGridControl2.FocusedRow.Properties.Value = f.SelectedPath
        End If

    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click


        ' When the call returns False, Errore is read for the message, so the call is expected to
        ' fill it.
        If Not NT.LinkRedirect("setting", Errore) Then
            FM.VisualizzaErrore(Errore.MessaggioErrore)
        End If

    End Sub


    ''' <summary>
    ''' One handler serves several hyperlink rows. The identity of the focused row picks the task,
    ''' and each branch ends with Exit Sub, so one click runs at most one task. Any exception that
    ''' no branch catches reaches the outer Catch with code E329B.
    ''' </summary>
    Private Sub RepositoryItemHyperLinkEdit2_Click(sender As Object, e As EventArgs) Handles RepositoryItemHyperLinkEdit2.Click


        Try

            If VGridControl2.FocusedRow.Equals(row55) Then
                ' A No answer leaves before any data is touched.
                If NT.CBOX(NT.TR("RESETGRIDCOLUMN?"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda) = FMessaggio.TipoMessaggio.No Then
                    Exit Sub
                End If

                ' If this step returns False, the menu is not regenerated and no confirmation is
                ' shown.
                If Not DB.EliminaDefinitivamenteDaSQLLight(NT.Sistema, "select * from so_gridusers", Errore) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If

                ' The Errore filled by GeneraMenu is not checked, so the confirmation follows in
                ' any case.
                FM.GeneraMenu(True, Errore)
                FM.VisualizzaConferma(NT.TR("CONFIRMRESETCOLUMN"))
                Exit Sub

            End If

            If VGridControl2.FocusedRow.Equals(row35) Then
                If NT.CBOX(NT.TR("EXPORTALLFILE?"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda) = FMessaggio.TipoMessaggio.No Then
                    Exit Sub
                End If


                ' The dialog result is ignored; only an empty SelectedPath stops the export.
                Dim fd As New FolderBrowserDialog
                fd.ShowDialog()
                If fd.SelectedPath = "" Then
                    Exit Sub
                End If

                ' The target folder must hold no files and no subfolders. If either is present,
                ' the same EMPTYFOLDER! message is shown and the export stops, so exported files
                ' never mix with existing content.
                Dim percorso As String = fd.SelectedPath

                ' controllo se il percorso è vuoto
                If IO.Directory.GetFiles(percorso).Count > 0 Then
                    FM.VisualizzaErrore(NT.TR("EMPTYFOLDER!"))
                    Exit Sub
                End If

                ' controllos se ci sono cartelle
                If IO.Directory.GetDirectories(percorso).Count > 0 Then
                    FM.VisualizzaErrore(NT.TR("EMPTYFOLDER!"))
                    Exit Sub
                End If


                Dim CartellaTabella As String = ""
                Dim CartellaRecord As String = ""

                Dim NomeFile As String = ""

                ' Keys have the form "table|field" and map to a CDati.TipoCampo; every field
                ' except Firma is exported. The loop runs over a copied key list.
                Dim ElencoCampi = NT.Sistema.ElencoCampiFileImmagini

                Dim KEY As New List(Of String)(ElencoCampi.Keys)

                For Each k As String In KEY

                    If ElencoCampi.Item(k) <> CDati.TipoCampo.Firma Then


                        ' Info(0) is the table and Info(1) the field. The field holds a JSON
                        ' object that carries at least gguidfile.
                        Dim Info() As String = Split(k, "|")

                        Dim td = NT.Sistema.Tabella("SELECT * FROM " & Info(0) & " WHERE eli=0 ORDER BY IND")
                        For Each RR As DataRow In td.Rows

                            ' An empty field means the record has no attached file, so nothing is
                            ' written.
                            If RR.Item(Info(1)) <> "" Then


                                ' This Try covers one record at a time. Malformed JSON, a missing
                                ' gguidfile key or a failed write skips that record silently, and
                                ' the export goes on.
                                Try
                                    Dim Ogg As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(RR.Item(Info(1)))
                                    Dim gguidimmagine As String = Trim(Ogg.Item("gguidfile"))

                                    ' controllo nel caso in cui limmagine non c'e

                                    Dim b() As Byte = DB.RecuperaFile(NT.Sistema, Info(0), gguidimmagine)

                                    ' Continue For moves on to the next row of td, the innermost
                                    ' loop.
                                    If IsNothing(b) Then
                                        ' se non cè lo skippo 
                                        Continue For
                                    End If


                                    ' CartellaTabella is rebuilt from percorso for each row, so
                                    ' record folders don't pile up inside each other. The layout
                                    ' is percorso\table\record\file.
                                    CartellaTabella = percorso & "\" & NT.RimpiazzaCaratteriVietati(Info(0))

                                    If Not IO.Directory.Exists(CartellaTabella) Then
                                        IO.Directory.CreateDirectory(CartellaTabella)
                                    End If

                                    CartellaRecord = DB.CreaTitolo(NT.Sistema, Info(0), RR)
                                    ' When CreaTitolo gives back the table name itself, the
                                    ' record's gguid is used as the folder name, so such records
                                    ' still get folders of their own.
                                    If CartellaRecord = Info(0) Then
                                        CartellaRecord = RR.Item("gguid").ToString
                                    End If

                                    CartellaTabella = CartellaTabella & "\" & NT.RimpiazzaCaratteriVietati(CartellaRecord)

                                    If Not IO.Directory.Exists(CartellaTabella) Then
                                        IO.Directory.CreateDirectory(CartellaTabella)
                                    End If


                                    ' The field name is put before the file name so that two file
                                    ' fields of one record don't collide in the same folder.
                                    ' Without nomefile, a field "foto" becomes foto.UNKNOW for a
                                    ' File field and foto.jpg otherwise.
                                    If Ogg.ContainsKey("nomefile") Then
                                        Dim p = NT.SmontaPercorso(Ogg.Item("nomefile"))

                                        NomeFile = Info(1) & "_" & p.NomeFileCompleto
                                    Else
                                        If ElencoCampi.Item(k) = CDati.TipoCampo.File Then
                                            NomeFile = Info(1) & ".UNKNOW"
                                        Else
                                            NomeFile = Info(1) & ".jpg"
                                        End If

                                    End If


                                    ' WriteAllBytes replaces any file of the same name already
                                    ' there.
                                    IO.File.WriteAllBytes(CartellaTabella & "\" & NomeFile, b)
                                Catch ex As Exception

                                End Try
                            End If

                        Next

                    End If

                Next

                FM.VisualizzaConferma(NT.TR("ENDEXPORTFILE"))

                Exit Sub

            End If


            ' Rebuilds thumbnails in two passes. The first pass collects candidate records, and
            ' the second writes each scaled image into that record's thumb_ column.
            If VGridControl2.FocusedRow.Equals(row38) Then
                ' The wait cursor is set before the question. It is reset on No, at the end, and
                ' in the outer Catch.
                Me.Cursor = Cursors.WaitCursor

                If NT.CBOX(NT.TR("PROCEDE"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda) = FMessaggio.TipoMessaggio.No Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If

                ' Each candidate is an Object array of table, file gguid, file name, field type,
                ' field name and record gguid. The update loop reads only indexes 0, 1, 4 and 5.
                Dim ElencoCandidati As New List(Of Object())

                Dim icn As Dictionary(Of String, CDati.TipoCampo) = NT.Sistema.ElencoCampiFileImmagini()
                Dim Ik As New List(Of String)(icn.Keys)
                For Each k In Ik
                    ' Only Immagine and Firma fields get thumbnails; File fields are skipped.
                    If icn(k) = CDati.TipoCampo.Immagine Or icn(k) = CDati.TipoCampo.Firma Then

                        Dim Info() As String = Split(k, "|")
                        Dim tc = NT.Sistema.Tabella("SELECT gguid," & Info(1) & " FROM " & Info(0) & " WHERE eli=0 ORDER BY IND")
                        For Each RR As DataRow In tc.Rows

                            If RR.Item(Info(1)) <> "" Then


                                Try
                                    Dim Ogg As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(RR.Item(Info(1)))
                                    ' The file gguid is looked up in lo_file as gguidrif. When
                                    ' lo_file has no matching row, the record is still added, and
                                    ' its name is taken from the JSON nomefile key.
                                    Dim gguidimmagine As String = Trim(Ogg.Item("gguidfile"))


                                    ' controllo che ci sia limmagine
                                    Dim td = NT.Sistema.Tabella("select [file],[filename] FROM lo_file WHERE gguidrif='" & Replace(gguidimmagine, "'", "''") & "'")

                                    ' se cè
                                    If td.Rows.Count > 0 Then

                                        ' A lo_file row counts as present when its file column is
                                        ' not DBNull. Otherwise it counts when gguid.filenios4
                                        ' exists under PercorsoSalvataggioFile. A row that passes
                                        ' neither test is dropped.
                                        Dim CeLoFile As Boolean = False
                                        If IsDBNull(td.Rows(0).Item("file")) Then
                                        Else
                                            CeLoFile = True
                                        End If

                                        If Not CeLoFile Then
                                            ' controllo che ci sia il file nella cartella filenios 
                                            If NT.Sistema.PercorsoSalvataggioFile <> "" Then
                                                If IO.Directory.Exists(NT.Sistema.PercorsoSalvataggioFile) Then
                                                    If IO.File.Exists(NT.Sistema.PercorsoSalvataggioFile & "\" & gguidimmagine & ".filenios4") Then
                                                        CeLoFile = True
                                                    End If
                                                End If
                                            End If
                                        End If


                                        If CeLoFile Then
                                            ElencoCandidati.Add({Info(0), gguidimmagine, td.Rows(0).Item("filename"), icn.Item(k), Info(1), RR!gguid})
                                        End If

                                    Else
                                        ' altrimenti cè il vecchio file e lo considero
                                        ElencoCandidati.Add({Info(0), gguidimmagine, Ogg.Item("nomefile"), icn.Item(k), Info(1), RR!gguid})

                                    End If
                                Catch ex As Exception

                                End Try
                            End If

                        Next

                    End If
                Next

                ' cont counts from 1, so the caption reads like "(3/10)" while the third of ten
                ' candidates is being processed.
                Dim cont As Integer = 1
                For Each f In ElencoCandidati

                    With FM


                        ' The loop runs on the UI thread without yielding, so Refresh forces the
                        ' progress caption to repaint on each pass.
                        .TileNavPane1.BeginUpdate()
                        .TileNavPane1.Appearance.BackColor = Color.DarkOrange

                        .NavButton2.Caption = NT.TR("ELABDATASYNC") & " (" & cont.ToString & "/" & ElencoCandidati.Count.ToString & ")"

                        .TileNavPane1.EndUpdate()
                        .TileNavPane1.Refresh()

                    End With

                    ' Files are fetched by table and file gguid. A Nothing or zero-length result
                    ' leaves that record's thumbnail as it is.
                    Dim DatiDaVedere() As Byte = DB.RecuperaFile(NT.Sistema, f(0), f(1))


                    If Not IsNothing(DatiDaVedere) Then
                        If DatiDaVedere.Length > 0 Then
                            Using MS As New IO.MemoryStream(DatiDaVedere)
                            Using I As System.Drawing.Image = System.Drawing.Image.FromStream(MS)

                            Using Immagine As System.Drawing.Image = New System.Drawing.Bitmap(MS)

                            ' The bitmap is scaled by NT.ScalaImmagine, with DimensioneThumb given
                            ' as both width and height.
                            Using NuovaImm As System.Drawing.Image = NT.ScalaImmagine(Immagine, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)

                            ' The column is "thumb_" followed by the field name. The record gguid
                            ' is quoted with its single quotes doubled.
                            Dim sql As String = "UPDATE " & f(0) & " SET thumb_" & f(4) & "=@immagine WHERE gguid='" & Replace(f(5).ToString, "'", "''") & "'"

                            ' For SQLServer the named marker becomes "?", because OleDb binds
                            ' parameters by position. For other database types @immagine stays in
                            ' the text.
                            If NT.Sistema.TipoDB = CDati.TipoDataBase.SQLServer Then
                                sql = Replace(sql, "@immagine", "?")
                            End If

                            Using Comando As New OleDbCommand(sql, NT.Sistema.CN)

                            Dim imm() As Byte = NT.BufferImmagine(NuovaImm)
                            Dim paramFoto As New OleDbParameter("@immagine", SqlDbType.Image)
                            paramFoto.Value = imm
                            Comando.Parameters.Add(paramFoto)
                            ' The update loop has no Try of its own. A failure here goes to the
                            ' outer Catch, and the remaining candidates are not processed.
                            Comando.ExecuteNonQuery()
                            End Using
                            End Using
                            End Using
                            End Using
                            End Using


                        End If
                    End If

                    cont = cont + 1
                Next

                ' The sections and the menu are reloaded once, after all thumbnails are written.
                ' Neither call's Errore is checked.
                NT.Sistema.CaricaSezioniEsterne(Errore)
                FM.GeneraMenu(True, Errore)
                Me.Cursor = Cursors.Default
                FM.VisualizzaConferma(NT.TR("OPERATIONPERFORMED"))

                Exit Sub

            End If


            If VGridControl2.FocusedRow.Equals(row34) Then


                If NT.CBOX(NT.TR("DOWNLOADALLFILE?"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda) = FMessaggio.TipoMessaggio.No Then
                    Exit Sub
                End If


                Dim ElencoCampi = NT.Sistema.ElencoCampiFileImmagini

                ' The whole download is handed to ScaricaTuttiIFile, using the same field list
                ' that the export reads.
                If Not FM.ScaricaTuttiIFile(ElencoCampi, Errore) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If

                NT.Sistema.CaricaSezioniEsterne(Errore)
                FM.GeneraMenu(True, Errore)
                FM.VisualizzaConferma(NT.TR("ALLFILERECEIVE"))

                Exit Sub

            End If


            If VGridControl2.FocusedRow.Equals(row54) Then

                If NT.CBOX(NT.TR("CONFIRMUPLOADALLFILE"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda) = FMessaggio.TipoMessaggio.No Then
                    Exit Sub
                End If

                ' Sets tid to the NTID value on every lo_file row with a non-empty gguidrif. If
                ' this fails, the error is shown but the sync still runs.
                If Not NT.Sistema.EseguiSQL("UPDATE lo_file SET tid=" & NT.NTID().ToString & " WHERE gguidrif<>''", Errore, "SYNCIM", True) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If


                ' The nav button and pane are passed in so the sync can show its progress on them.
                If Not FM.SincronizzaMAIN(Errore, FM.NavButton2, FM.TileNavPane1) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If

                FM.VisualizzaConferma(NT.TR("SYNCCOMPLETE"))
                FM.AggiornaTitoloForm()
                Exit Sub

            End If


        Catch ex As Exception
            ' The cursor is reset here because the thumbnail branch may fail after setting the
            ' wait cursor.
            Me.Cursor = Cursors.Default
            Errore.CodiceErrore = "E329B"
            Errore.MessaggioErrore = ex.Message
            FM.VisualizzaErrore(Errore.MessaggioErrore)
            Exit Sub
        End Try

    End Sub

    Private Sub RepositoryItemHyperLinkEdit3_Click(sender As Object, e As EventArgs) Handles RepositoryItemHyperLinkEdit3.Click
        Process.Start(LinkUpdate)
    End Sub

    Private Sub RepositoryItemButtonEdit2_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit2.ButtonPressed

        ' Tag 0 opens the table picker. Clearing is tested through e.Button.Index = 1, while the
        ' two field editors test Tag 1.
        If e.Button.Tag = 0 Then

            Dim f As New FSceltaSuTabella
            f.Text = NT.TR("SELECTTABLE")

            ' Two text columns are added to the picker grid before its data is set. If adding one
            ' fails, the picker never opens.
            If IsNothing(DB.AggiungiColonnaGriglia(NT.Sistema, f.CTabella1.VistaGriglia, f.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablename", NT.TR("TABLE"), 100), True, Errore)) Then
                FM.VisualizzaErrore(Errore.MessaggioErrore)
                Exit Sub
            End If

            If IsNothing(DB.AggiungiColonnaGriglia(NT.Sistema, f.CTabella1.VistaGriglia, f.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablelabel", NT.TR("LABEL"), 100), True, Errore)) Then
                FM.VisualizzaErrore(Errore.MessaggioErrore)
                Exit Sub
            End If

            f.SelezioneSingola = True
            ' The brackets in 'so[_]%' make the underscore literal. Only names starting with "so_"
            ' are left out, so a table named "sorting" still appears.
            f.CTabella1.TabellaDati = NT.Sistema.Tabella("SELECT * FROM so_tables WHERE eli=0 AND tablename NOT LIKE 'so[_]%' ORDER BY tablename")
            f.ShowDialog()

            ' ChiusoConX means the picker closed without a selection, so row 49 stays unchanged.
            If f.ChiusoConX Then Exit Sub

            VGridControl3.BeginDataUpdate()
            row49.Properties.Value = f.RigaSelezionata.Item("tablename")
            VGridControl3.EndDataUpdate()


        End If

        If e.Button.Index = 1 Then
            VGridControl3.BeginDataUpdate()
            ' Clearing the table also clears rows 50 and 51, since their field names belong to
            ' that table.
            row49.Properties.Value = ""
            row50.Properties.Value = ""
            row51.Properties.Value = ""
            VGridControl3.EndDataUpdate()
        End If


    End Sub

    Private Sub RepositoryItemButtonEdit3_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit3.ButtonPressed
        ' Tag 0 requires row 49 to hold a table. The chosen field is wrapped in square brackets,
        ' so "descrizione" becomes "[descrizione]". An empty choice leaves row 50 unchanged.
        If e.Button.Tag = 0 Then

            ' apro la maschera x scelta
            If row49.Properties.Value = "" Then
                FM.VisualizzaErrore(NT.TR("SELTABLETRAD"))
                Exit Sub
            End If


            Dim f = NT.SceltaCampo(row49.Properties.Value, NT.Sistema.ElencoCampiTesto(row49.Properties.Value))
            If f <> "" Then
                VGridControl3.BeginDataUpdate()
                row50.Properties.Value = "[" & f & "]"
                VGridControl3.EndDataUpdate()

            End If

        End If
        ' se x cancellare
        If e.Button.Tag = 1 Then
            ' Tag 1 clears only row 50; the table in row 49 is kept.
            VGridControl3.BeginDataUpdate()
            row50.Properties.Value = ""
            VGridControl3.EndDataUpdate()


        End If

    End Sub

    Private Sub RepositoryItemButtonEdit4_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemButtonEdit4.ButtonPressed


        ' Follows the same steps as RepositoryItemButtonEdit3 but writes to row 51, so the two
        ' field choices are kept apart for the same table.
        If e.Button.Tag = 0 Then

            ' apro la maschera x scelta
            If row49.Properties.Value = "" Then
                FM.VisualizzaErrore(NT.TR("SELTABLETRAD"))
                Exit Sub
            End If


            Dim f = NT.SceltaCampo(row49.Properties.Value, NT.Sistema.ElencoCampiTesto(row49.Properties.Value))
            If f <> "" Then
                VGridControl3.BeginDataUpdate()
                row51.Properties.Value = "[" & f & "]"
                VGridControl3.EndDataUpdate()

            End If

        End If
        ' se x cancellare
        If e.Button.Tag = 1 Then
            VGridControl3.BeginDataUpdate()
            row51.Properties.Value = ""
            VGridControl3.EndDataUpdate()


        End If
    End Sub

End Class
