' Provides helpers for the system class: modal input and message dialogs, a localized link opener,
' timestamped log files, reminder-time arithmetic, a seed compatibility check, and two copy/paste
' pairs for grid rows. CopiaRigheTabellaGenerica stores live row references in RigheCopiate for
' IncollaRigheTabellaGenerica to read. CopiaRigheTabella stores per-field value snapshots in
' RigheTabelleCopiate and the source name in TabellaCopiata for IncollaRigheTabella to read. So
' each paste must follow its own copy. The paste and insert methods share one pattern: the rows
' below the focused row are cloned and removed, the new rows are appended, and then the clones are
' appended again, so new rows land right after the focus.
Imports DevExpress.XtraEditors

' ******************************************************************************************
' *                                 CLASSE DEL SISTEMA                                     *
' ******************************************************************************************
Partial Friend Class CPocketSell


    ''' <summary>
    ''' Reindirizza verso un link diverso
    ''' </summary>
    ''' <param name="Link">Link</param>
    ''' <param name="errore">errore</param>
    ''' <returns></returns>
    Public Function LinkRedirect(ByVal Link As String, ByRef errore As CErrore) As Boolean
        ' Reset first so a caller never sees an error code left over from an earlier call when
        ' this call succeeds.
        errore.Reset()
        Try
            Dim TestoLink As String = ""
            ' The link name gets a language suffix, for example "help" becomes "help_it" when the
            ' language is "it" and "help_en" for any other language.
            Select Case MMain.NT.Lingua
                Case "it"
                    TestoLink = Link & "_it"
                Case Else
                    TestoLink = Link & "_en"
            End Select

            If TestoLink <> "" Then
                ' Process.Start hands the address to the default handler, normally the browser;
                ' any failure is reported in errore with a False return.
                System.Diagnostics.Process.Start("https://shop.example/r/" & TestoLink)
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E365B"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Function CINPUT(ByVal Messaggio As String, Optional ByVal ValoreDefault As String = "", Optional ByVal Password As Boolean = False) As String
        ' The dialog is modal and topmost, so the call blocks until the user closes it.
        Dim f As New FInputBox
        f.Imposta(Messaggio, ValoreDefault, Password)
        f.TopMost = True
        f.ShowDialog()
        ' Valore is read before Dispose because it is not meant to be read after the form is
        ' released.
        Dim res As String = f.Valore
        f.Dispose()

        Return res
    End Function

    Public Function CPARAMETRO(ByVal Chiave As String) As String
        Dim res As String = ""
        ' Only the "$monthname" key is recognised, in any letter case; any other key returns an
        ' empty string.
        If LCase(Chiave) = "$monthname" Then
            ' MonthName uses the current culture, so the name follows the machine's language, then
            ' it is lower-cased.
            res = LCase(MonthName(Now.Date.Month, False))
        End If
        Return res
    End Function

    Public Function CBOX(ByVal Messaggio As String, ByVal Pulsanti As FMessaggio.TipoPulsanti, ByVal Icona As FMessaggio.TipoIcona, Optional ByVal TestoPulsante As String = "OK") As FMessaggio.TipoMessaggio
        Dim f As New FMessaggio
        f.Imposta(Messaggio, Pulsanti, Icona, TestoPulsante)
        f.TopMost = True

        f.ShowDialog()
        ' Reads the button the user chose before the form is disposed, as in CINPUT.
        Dim res As FMessaggio.TipoMessaggio = f.Valore
        f.Dispose()

        Return res
    End Function

    Public Sub EliminaFileLog(ByVal NomeFile As String)
        ' Any IO error is swallowed, so a locked or missing path just leaves the file as it is.
        Try
            If System.IO.File.Exists(NomeFile) Then
                System.IO.File.Delete(NomeFile)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends one line shaped as the current time, three spaces and the text; IO errors are
    ''' silently ignored, so logging never interrupts the caller.
    ''' </summary>
    Public Sub SalvaFileLog(ByVal NomeFile As String, ByVal Riga As String)
        Try
            ' Both branches write the same line; AppendText would also create a missing file, so
            ' the split only makes creation explicit.
            If Not System.IO.File.Exists(NomeFile) Then
                ' Create a new file     
                Using sw As IO.StreamWriter = IO.File.CreateText(NomeFile)
                    sw.WriteLine(Now.ToString & "   " & Riga)
                End Using
            Else
                ' Append text to the file     
                Using sw As IO.StreamWriter = IO.File.AppendText(NomeFile)
                    sw.WriteLine(Now.ToString & "   " & Riga)
                End Using
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Pastes the live rows stored by CopiaRigheTabellaGenerica right below the focused row,
    ''' copying values by column name. Unlike IncollaRigheTabella, it does not renumber "ind" or
    ''' force an expression recalculation.
    ''' </summary>
    Public Function IncollaRigheTabellaGenerica(ByVal Tabella As CTabella, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Dim InAggiornamento As Boolean = False
        Try
            ' BeginDataUpdate stops the grid from refreshing during the many row moves below; the
            ' flag ensures EndDataUpdate in Finally only runs when Begin actually ran.
            Tabella.VistaGriglia.BeginDataUpdate()
            InAggiornamento = True
            Dim NuoveRighe As New List(Of System.Data.DataRow)

            ' The copied rows' values are taken before any row is moved below, since the copied
            ' rows can be among the moved ones. A row deleted since copying is skipped.
            Dim Sorgenti As New List(Of System.Data.DataRow)
            For Each rc As System.Data.DataRow In RigheCopiate
                If rc.RowState <> DataRowState.Deleted Then
                    Dim cr As System.Data.DataRow = rc.Table.NewRow
                    cr.ItemArray = rc.ItemArray
                    Sorgenti.Add(cr)
                End If
            Next

            ' With no focused row GetDataRow returns Nothing, so no rows are moved and the pasted
            ' rows simply follow the existing ones.
            Dim RigaCorrente As System.Data.DataRow = Tabella.VistaGriglia.GetDataRow(Tabella.VistaGriglia.FocusedRowHandle)
            If Not IsNothing(RigaCorrente) Then
                Dim Trovato As Boolean = False
                Dim RigheDaEliminare As New List(Of System.Data.DataRow)
                ' Every row after the focused one is cloned into NuoveRighe and queued for
                ' removal. For example, with A,B,C,D and focus on B, C and D are cloned and
                ' removed, the paste adds X,Y, and the clones are re-added, giving A,B,X,Y,C,D.
                For Each riga As System.Data.DataRow In Tabella.TabellaDati.Rows
                    If Trovato Then
                        Dim nrig As System.Data.DataRow = Tabella.TabellaDati.NewRow
                        nrig.ItemArray = riga.ItemArray
                        NuoveRighe.Add(nrig)
                        RigheDaEliminare.Add(riga)
                    End If
                    If riga.Equals(RigaCorrente) Then
                        Trovato = True
                    End If
                Next

                ' Removal happens after the loop because removing rows while enumerating the Rows
                ' collection would break the enumeration.
                For Each riga In RigheDaEliminare
                    If riga.RowState <> DataRowState.Deleted Then
                        Tabella.TabellaDati.Rows.Remove(riga)
                    End If
                Next
            End If

            For Each riga In Sorgenti
                If riga.RowState <> DataRowState.Deleted Then
                    Dim rig As System.Data.DataRow = Tabella.AggiungiRiga(True)
                    For Each col As System.Data.DataColumn In riga.Table.Columns
                        ' gguid and tid are skipped because the new row already has its own
                        ' identity from AggiungiRiga; tid is then given a fresh NTID value.
                        ' Columns missing from the target table are ignored, so pasting between
                        ' tables with different layouts copies only the shared columns.
                        If col.ColumnName <> "gguid" And col.ColumnName <> "tid" Then
                            If rig.Table.Columns.Contains(col.ColumnName) Then
                                rig(col.ColumnName) = riga(col.ColumnName)
                            End If
                        End If
                    Next

                    If rig.Table.Columns.Contains("tid") Then
                        rig("tid") = NTID()
                    End If
                    If rig.Table.Columns.Contains("NN") Then
                        rig("NN") = True
                    End If
                End If
            Next

            ' The clones are re-created from NewRow and added at the end, after the pasted rows,
            ' which restores their original relative order.
            If NuoveRighe.Count > 0 Then
                For Each riga In NuoveRighe
                    Dim rig As System.Data.DataRow = Tabella.TabellaDati.NewRow
                    rig.ItemArray = riga.ItemArray
                    Tabella.TabellaDati.Rows.Add(rig)
                Next
            End If

        Catch ex As Exception
            ' On failure the grid update is still closed by Finally, but the table may be left
            ' with rows already moved.
            errore.CodiceErrore = "E365"
            errore.MessaggioErrore = ex.Message
            Return False
        Finally
            If InAggiornamento Then Tabella.VistaGriglia.EndDataUpdate()
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Inserisce le righe precedentemente copiate con CopiaRigheTabella
    ''' </summary>
    ''' <param name="Tabella">Tabella</param>
    ''' <param name="errore">errore</param>
    ''' <returns></returns>
    Public Function IncollaRigheTabella(ByVal Tabella As CTabella, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Dim InAggiornamento As Boolean = False
        Try
            Tabella.VistaGriglia.BeginDataUpdate()
            InAggiornamento = True
            Dim NuoveRighe As New List(Of System.Data.DataRow)

            ' Same move-below-focus pattern as IncollaRigheTabellaGenerica: later rows are cloned,
            ' removed, and re-added after the pasted rows.
            Dim RigaCorrente As System.Data.DataRow = Tabella.VistaGriglia.GetDataRow(Tabella.VistaGriglia.FocusedRowHandle)
            If Not IsNothing(RigaCorrente) Then
                Dim Trovato As Boolean = False
                Dim RigheDaEliminare As New List(Of System.Data.DataRow)
                For Each riga As System.Data.DataRow In Tabella.TabellaDati.Rows
                    If Trovato Then
                        Dim nrig As System.Data.DataRow = Tabella.TabellaDati.NewRow
                        nrig.ItemArray = riga.ItemArray
                        NuoveRighe.Add(nrig)
                        RigheDaEliminare.Add(riga)
                    End If
                    If riga.Equals(RigaCorrente) Then
                        Trovato = True
                    End If
                Next

                For Each riga In RigheDaEliminare
                    Tabella.TabellaDati.Rows.Remove(riga)
                Next
            End If

            ' Each entry in RigheTabelleCopiate is one copied row, stored as a list of field
            ' dictionaries with the keys NC, VA, TC, GGUID and SO.
            For Each therig As List(Of Dictionary(Of String, Object)) In RigheTabelleCopiate
                Dim rig As System.Data.DataRow = Tabella.AggiungiRiga(True)
                For Each cam As Dictionary(Of String, Object) In therig
                    If Tabella.ElencoCampi.ContainsKey(cam("NC")) Then
                        rig.Item(cam("NC")) = cam("VA")

                        ' The SO positions follow the order used by CopiaRigheTabella: index 0 is
                        ' the gguid_ or dat_ value, and for a geographic position indexes 1 and 2
                        ' are lat_ and lng_. The checks on TC use the field type of the source
                        ' table.
                        If (cam("TC") = CDati.TipoCampo.SottoTabella Or cam("TC") = CDati.TipoCampo.Albero) And rig.Table.Columns.Contains("gguid_" & cam("NC")) Then
                            rig.Item("gguid_" & cam("NC")) = cam("SO")(0)
                        End If
                        If cam("TC") = CDati.TipoCampo.StatoDocumento And rig.Table.Columns.Contains("dat_" & cam("NC")) Then
                            rig.Item("dat_" & cam("NC")) = cam("SO")(0)
                        End If

                        If cam("TC") = CDati.TipoCampo.PosizioneGeografica And rig.Table.Columns.Contains("dat_" & cam("NC")) Then
                            rig.Item("dat_" & cam("NC")) = cam("SO")(0)
                            rig.Item("lat_" & cam("NC")) = cam("SO")(1)
                            rig.Item("lng_" & cam("NC")) = cam("SO")(2)
                        End If

                        If cam("TC") = CDati.TipoCampo.File And rig.Table.Columns.Contains("file_" & cam("NC")) Then
                            rig.Item("file_" & cam("NC")) = cam("SO")(0)
                        End If
                        ' This check uses the target field type instead: when the target sub-table
                        ' field points to the table the rows were copied from, gguid_ is
                        ' overwritten with the copied row's own gguid, linking the new row to the
                        ' source row.
                        If Tabella.ElencoCampi.Item(cam("NC")).TipoCampo = CDati.TipoCampo.SottoTabella Then
                            If Tabella.ElencoCampi.Item(cam("NC")).Parametri("ntab").ToString = TabellaCopiata Then
                                rig.Item("gguid_" & cam("NC")) = cam("GGUID").ToString
                            End If
                        End If
                    End If
                Next


                ' NN is set on every pasted row, as on rows whose position changes below.
                rig("NN") = True
            Next

            If NuoveRighe.Count > 0 Then
                For Each riga In NuoveRighe
                    Dim rig As System.Data.DataRow = Tabella.TabellaDati.NewRow
                    rig.ItemArray = riga.ItemArray
                    Tabella.TabellaDati.Rows.Add(rig)
                Next
            End If

            ' Renumbers "ind" from 1 in the collection's current order. For example, if the
            ' re-added row C had ind 3 and now sits fifth, it gets 5 and is flagged NN; rows whose
            ' number is unchanged keep their flag as it was.
            Dim ind As Integer = 1
            For Each riga As System.Data.DataRow In Tabella.TabellaDati.Rows
                If riga.Item("ind") <> ind Then
                    riga.Item("ind") = ind
                    riga("NN") = True
                End If

                ind = ind + 1
            Next

            ' The recalculation runs after all rows are in place so expressions see the final
            ' order; if it fails, its error is returned as is and Finally still ends the grid
            ' update.
            If Not Tabella.ForzaRicalcoloEspressioni(errore) Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "E291"
            errore.MessaggioErrore = ex.Message
            Return False
        Finally
            If InAggiornamento Then Tabella.VistaGriglia.EndDataUpdate()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Inserts one empty row right after the focused row, or adds one with nothing moved when no
    ''' row has focus, using the same clone, remove and re-add steps as the paste methods.
    ''' </summary>
    Public Function InserisciRiga(ByVal Tabella As CTabella, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Dim InAggiornamento As Boolean = False
        Try
            Tabella.VistaGriglia.BeginDataUpdate()
            InAggiornamento = True
            Dim NuoveRighe As New List(Of System.Data.DataRow)

            Dim RigaCorrente As System.Data.DataRow = Tabella.VistaGriglia.GetDataRow(Tabella.VistaGriglia.FocusedRowHandle)
            If Not IsNothing(RigaCorrente) Then
                Dim Trovato As Boolean = False
                Dim RigheDaEliminare As New List(Of System.Data.DataRow)
                For Each riga As System.Data.DataRow In Tabella.TabellaDati.Rows
                    If Trovato Then
                        Dim nrig As System.Data.DataRow = Tabella.TabellaDati.NewRow
                        nrig.ItemArray = riga.ItemArray
                        NuoveRighe.Add(nrig)
                        RigheDaEliminare.Add(riga)
                    End If
                    If riga.Equals(RigaCorrente) Then
                        Trovato = True
                    End If
                Next

                For Each riga In RigheDaEliminare
                    Tabella.TabellaDati.Rows.Remove(riga)
                Next
            End If


            ' The returned row is not used further here; AggiungiRiga is called only to create the
            ' row at this point in the sequence.
            Dim rig As System.Data.DataRow = Tabella.AggiungiRiga(True)


            If NuoveRighe.Count > 0 Then
                For Each riga In NuoveRighe
                    Dim rig2 As System.Data.DataRow = Tabella.TabellaDati.NewRow
                    rig2.ItemArray = riga.ItemArray
                    Tabella.TabellaDati.Rows.Add(rig2)
                Next
            End If


            ' Renumbering and recalculation work as in IncollaRigheTabella.
            Dim ind As Integer = 1
            For Each riga As System.Data.DataRow In Tabella.TabellaDati.Rows
                If riga.Item("ind") <> ind Then
                    riga.Item("ind") = ind
                    riga("NN") = True
                End If

                ind = ind + 1
            Next

            If Not Tabella.ForzaRicalcoloEspressioni(errore) Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "E366"
            errore.MessaggioErrore = ex.Message
            Return False
        Finally
            If InAggiornamento Then Tabella.VistaGriglia.EndDataUpdate()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Stores references to the selected, not deleted, rows, not copies, so a later paste reads
    ''' their values as they are at paste time.
    ''' </summary>
    Public Function CopiaRigheTabellaGenerica(ByVal Tabella As CTabella, ByVal TagliaRighe As Boolean, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            RigheCopiate.Clear()

            ' GetSelectedRows can return group-row handles; for those GetDataRow returns Nothing,
            ' which is why Nothing is skipped.
            Dim SR() As Integer = Tabella.VistaGriglia.GetSelectedRows
            For i = 0 To UBound(SR)
                Dim rig As System.Data.DataRow = Tabella.VistaGriglia.GetDataRow(SR(i))
                If Not IsNothing(rig) Then
                    If rig.RowState <> DataRowState.Deleted Then
                        RigheCopiate.Add(rig)
                    End If
                End If
            Next


            ' When cutting, the rows are deleted only after their references have been stored.
            If TagliaRighe Then
                Tabella.EliminaRighe()
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E292"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Copia le righe selezionate in una nuova tabella in memoria
    ''' Va usata in coppia con IncollaRigheTabella() che permette di incollarle sulla tabella stessa
    ''' oppure su un'altra tabella
    ''' </summary>
    ''' <param name="Tabella">Tabella da copiare</param>
    ''' <param name="TagliaRighe">True per tagliare le righe</param>
    ''' <param name="errore">Oggetto errore</param>
    ''' <returns></returns>
    Public Function CopiaRigheTabella(ByVal Tabella As CTabella, ByVal TagliaRighe As Boolean, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            ' Closing and posting the editor first commits a cell still being edited, so the
            ' snapshot includes the value the user just typed.
            Tabella.VistaGriglia.CloseEditor()
            Tabella.VistaGriglia.PostEditor()


            ' The previous snapshot is cleared at the start, so a failure partway through leaves a
            ' partial snapshot while TabellaCopiata keeps the old name.
            RigheTabelleCopiate.Clear()

            Dim currbinding = Tabella.TabellaDati

            Dim SR() As Integer = Tabella.VistaGriglia.GetSelectedRows
            For i = 0 To UBound(SR)
                Dim rig As System.Data.DataRow = Tabella.VistaGriglia.GetDataRow(SR(i))
                If Not IsNothing(rig) Then
                    If rig.RowState <> DataRowState.Deleted Then
                        Dim TR As New List(Of Dictionary(Of String, Object))
                        ' Keys are copied to a list before looping over the field dictionary.
                        Dim kl As New List(Of String)(Tabella.ElencoCampi.Keys)
                        For Each cam As String In kl
                            Dim SO As New List(Of String)
                            Dim DC As New Dictionary(Of String, Object)
                            DC.Add("NC", Tabella.ElencoCampi.Item(cam).NomeCampo)
                            DC.Add("VA", rig.Item(Tabella.ElencoCampi.Item(cam).NomeCampo))
                            DC.Add("TC", Tabella.ElencoCampi.Item(cam).TipoCampo)

                            ' Each field dictionary also carries the row's gguid, which
                            ' IncollaRigheTabella uses to link sub-table fields back to the source
                            ' row.
                            DC.Add("GGUID", rig.Item("gguid"))
                            If Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.SottoTabella Or Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.Albero Then
                                SO.Add(rig.Item("gguid_" & Tabella.ElencoCampi.Item(cam).NomeCampo))
                            End If
                            ' Items are added to SO in a fixed order (gguid_ or dat_ first, then
                            ' lat_ and lng_, or file_), which is the order IncollaRigheTabella
                            ' reads them back by index.
                            If Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.StatoDocumento Or Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.PosizioneGeografica Then
                                SO.Add(rig.Item("dat_" & Tabella.ElencoCampi.Item(cam).NomeCampo))
                            End If
                            If Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.PosizioneGeografica Then
                                SO.Add(rig.Item("lat_" & Tabella.ElencoCampi.Item(cam).NomeCampo))
                                SO.Add(rig.Item("lng_" & Tabella.ElencoCampi.Item(cam).NomeCampo))
                            End If
                            If Tabella.ElencoCampi.Item(cam).TipoCampo = CDati.TipoCampo.File Then
                                SO.Add(rig.Item("file_" & Tabella.ElencoCampi.Item(cam).NomeCampo))
                            End If


                            DC.Add("SO", SO)
                            TR.Add(DC)
                        Next
                        RigheTabelleCopiate.Add(TR)


                    End If
                End If
            Next


            ' Cutting after the snapshot is safe because the values are already held in the
            ' dictionaries, not in the rows being deleted.
            If TagliaRighe Then
                Tabella.EliminaRighe()
            End If

            ' The source table name is recorded only after a complete snapshot, so that the paste
            ' can recognise sub-table fields that point back to this table.
            TabellaCopiata = Tabella.NomeTabella


        Catch ex As Exception
            errore.CodiceErrore = "E293"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the reminder time by subtracting the chosen lead from the start time. For example, a
    ''' start of 10:00 with Minuti30 gives 09:30, and Giorno1 gives 10:00 on the day before. A value
    ''' not listed returns the start time unchanged.
    ''' </summary>
    Public Function CalcolaTempoPromemoria(ByVal DataInizio As Date, ByVal TempoPromemoria As CDati.CNotifica.TipiPromemoria) As Date
        Dim TempoPr As Date = DataInizio
        Select Case TempoPromemoria
            Case CDati.CNotifica.TipiPromemoria.Minuti5
                TempoPr = TempoPr.Subtract(New System.TimeSpan(0, 5, 0))
            Case CDati.CNotifica.TipiPromemoria.Minuti10
                TempoPr = TempoPr.Subtract(New System.TimeSpan(0, 10, 0))
            Case CDati.CNotifica.TipiPromemoria.Minuti30
                TempoPr = TempoPr.Subtract(New System.TimeSpan(0, 30, 0))
            Case CDati.CNotifica.TipiPromemoria.Ora1
                TempoPr = TempoPr.Subtract(New System.TimeSpan(1, 0, 0))
            Case CDati.CNotifica.TipiPromemoria.Ora2
                TempoPr = TempoPr.Subtract(New System.TimeSpan(2, 0, 0))
            Case CDati.CNotifica.TipiPromemoria.Ore12
                TempoPr = TempoPr.Subtract(New System.TimeSpan(12, 0, 0))
            Case CDati.CNotifica.TipiPromemoria.Giorno1

                TempoPr = TempoPr.AddDays(-1)
            Case CDati.CNotifica.TipiPromemoria.Giorni2

                TempoPr = TempoPr.AddDays(-2)
            Case CDati.CNotifica.TipiPromemoria.Settimana1
                TempoPr = TempoPr.AddDays(-7)
        End Select
        Return TempoPr
    End Function

    ''' <summary>
    ''' Checks that a package seed matches the system's own seed. When the system has no seed, or
    ''' the seeds are equal, it returns True without touching errore.
    ''' </summary>
    Public Function ControllaSeme(ByVal Sistema As CSistema, ByVal Seme As String, ByRef errore As CErrore) As Boolean
        ' On a mismatch errore is filled first, so a False return always carries the
        ' incompatibility message.
        If Sistema.Seme <> Seme And Sistema.Seme <> "" Then
            errore.CodiceErrore = "E296"
            errore.MessaggioErrore = TR("PACKNOCOMPATIBLE")
            ' Administrators or users with SuperU may override the mismatch by answering Yes; the
            ' error fields stay filled even then. Everyone else is refused outright.
            If Sistema.Amministratore Or MMain.NT.SuperU Then
                If CBOX(TR("QUESTSEEDNOTCOMP"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Critico, "OK") = FMessaggio.TipoMessaggio.No Then
                    Return False
                End If
            Else
                Return False
            End If

        End If


        Return True
    End Function
End Class
