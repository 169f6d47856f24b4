' Imports and exports packet files. InstallaFilePacchetto unpacks a zip into the temp folder and
' reads its JSON dictionary from estrazione.txt. It then either hands a data import to CSincro,
' opens the template dialog, or installs a full packet and refreshes the open UI. SalvaPacchetto
' writes the same dictionary as plain JSON or as a zip, and for the zip it calls
' InserisciFileXEsportazione first to add stored files and their records. Both paths rely on the
' shared temp folder being emptied before use and on the JSON entry being named estrazione.txt at
' the zip root.
Imports System.IO
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports System.Text
Imports Ionic.Zip
Imports System.Collections.Concurrent

Partial Friend Class CPocketSell

#Region "File Packet"

    ''' <summary>
    ''' Returns False with errore filled on any failure; unexpected exceptions, including a missing
    ''' "seed" key on a data import, end in the outer Catch with code E365D.
    ''' </summary>
    Public Function InstallaFilePacchetto(ByVal Settaggi As CSettaggi, ByVal Sistema As CSistema, ByVal PercorsoFile As String, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Try
            Dim infofile As DatPercorsoFile = SmontaPercorso(PercorsoFile)
            Dim Pacchetto As New Dictionary(Of String, Object)

            ' Emptying temp first means estrazione.txt read below can only come from this archive,
            ' not from an earlier packet.
            NT.SvuotaTEMP()

            Using zip As ZipFile = Ionic.Zip.ZipFile.Read(PercorsoFile)
                ' Every entry is checked before anything is extracted, so a rejected archive
                ' leaves the temp folder empty. The trailing separator makes the prefix test
                ' exact: with base "C:\Temp\", an entry resolving to "C:\Temp2\a.txt" fails, while
                ' "sub\a.txt" passes.
                Dim cartellaBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(PercorsoTemp), ".", PercorsoTemp))
                If Not cartellaBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then
                    cartellaBase &= Path.DirectorySeparatorChar
                End If
                For Each voce As ZipEntry In zip
                    Dim destinazione As String = Path.GetFullPath(Path.Combine(cartellaBase, voce.FileName))
                    If Not destinazione.StartsWith(cartellaBase, StringComparison.OrdinalIgnoreCase) Then
                        errore.CodiceErrore = "E365D"
                        errore.MessaggioErrore = "error packet"
                        Return False
                    End If
                Next
                ' PercorsoTemp is used as given here and concatenated directly on the next read,
                ' so it has to end with a separator for "estrazione.txt" to land inside it.
                zip.ExtractAll(PercorsoTemp)
            End Using


            Try
                ' The packet must be a JSON object at the top level; nested objects and arrays
                ' stay as JObject/JArray, which the casts below depend on.
                Pacchetto = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(File.ReadAllText(PercorsoTemp & "estrazione.txt"))
            Catch ex As Exception
                errore.CodiceErrore = "E365DA"
                errore.MessaggioErrore = ex.Message
                Return False
            End Try

            If IsNothing(Pacchetto) Then
                errore.CodiceErrore = "E365DE"
                errore.MessaggioErrore = "error packet"
                Return False
            End If

            '0 packetcolleg
            '1 template
            '2 packet
            Dim type_packet As Integer = 2
            ' The default is 2 (full packet); data.TEMPLATE = 1 switches to template. An
            ' "import_data" key overrides both and returns before either branch runs.
            If Pacchetto.ContainsKey("data") Then
                Dim data As Newtonsoft.Json.Linq.JObject = Pacchetto("data")
                If data.ContainsKey("TEMPLATE") Then
                    If CInt(data("TEMPLATE")) = 1 Then
                        type_packet = 1
                    End If
                End If
            End If
            If Pacchetto.ContainsKey("import_data") Then
                ' The seed is checked against the current system before any import data is
                ' written; a missing "seed" key throws here.
                If ControllaSeme(Sistema, CStr(Pacchetto("seed").ToString), errore) = False Then
                    Return False
                End If
                type_packet = 0
                Dim syncro As New CSincro
                If Not syncro.InstallaPacchettoDati(Settaggi, Sistema, Pacchetto, errore) Then
                    Return False
                End If
                Return True
            End If
            ' Template packets are handed to the FStart dialog with the original file path, not
            ' the extracted contents; this branch then falls through to the final Return True
            ' whatever the user chose.
            If type_packet = 1 Then

                Using FNS As New FStart
                FNS.FileTemplate = PercorsoFile
                FNS.Storia = FStart.TipoStoria.AggiungiTemplateDAFile
                FNS.ShowDialog()

                Dim controllonuovo As Boolean = FNS.NuovoDatabase

                ' The options page's database editor is reloaded only when that page is open, so
                ' it lists any database the dialog created.
                If Not IsNothing(FM.PaginaOpzioni) AndAlso Not FM.PaginaOpzioni.CEditorDataBase1.CaricaDataBase(errore) Then
                    FM.VisualizzaErrore(errore.MessaggioErrore)
                End If

                If Not IsNothing(FNS.SSistema) Then
                    If NT.CBOX(NT.TR("OPENDATABASE"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then
                        Return True
                    End If

                    ' Dashboards, then both settings stores, are saved and the connection closed
                    ' before the other database is opened, so nothing pending is lost or written
                    ' to the wrong database. Each tab is assumed to hold at least one control.
                    For Each tabb As DevExpress.XtraTab.XtraTabPage In FM.ContenitoreTAB.TabPages
                        If TypeOf tabb.Controls(0) Is CDashBoard Then
                            CType(tabb.Controls(0), CDashBoard).SalvaDashBoard(Sistema.NomeUtente, True)
                        End If
                    Next
                    Sistema.SalvaSettaggiSO(errore)
                    Sistema.SalvaSettaggi(errore)
                    Sistema.CN.Close()
                    FM.ApriDatabase(FNS.SSistema.NomeSistema, NT.AccountAttuale, controllonuovo)
                    ' ApriDatabase makes the new system the current one once it opens; else the one open before goes on.
                    If NT.Sistema IsNot FNS.SSistema Then Sistema.CN.Open()
                    Sistema = FNS.SSistema
                End If
                End Using

            ElseIf type_packet = 2 Then
                ' Full packets must pass the super-seed check before the user is even asked to
                ' confirm.
                If Not NT.ControllaSuperSeme(Pacchetto, errore) Then
                    errore.CodiceErrore = "E365E"
                    errore.MessaggioErrore = NT.TR("PACKNOCOMPATIBLE")
                    Return False
                End If

                'cancello gli utenti se sistema cloud
                If NT.Sistema.Cloud Then
                    ' Removing "users" from the dictionary keeps CSincro from seeing any user data
                    ' for cloud systems.
                    If Pacchetto.ContainsKey("users") Then Pacchetto.Remove("users")
                End If

                If Pacchetto.ContainsKey("tables") Then
                    Dim tab As Newtonsoft.Json.Linq.JArray = Pacchetto("tables")
                    Dim num As Integer = tab.Count
                End If
                If Pacchetto.ContainsKey("fields") Then
                    Dim tab As Newtonsoft.Json.Linq.JArray = Pacchetto("fields")
                    Dim num As Integer = tab.Count
                End If
                If NT.CBOX(NT.TR("ALLERTPACKET"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then
                    Return False
                End If

                'aggiorno il db con il pacchetto
                FM.VisualizzaWarning(NT.TR("INSTALLPACK"))

                Dim syncro As New CSincro
                ' ListaNuoviDati, ListaAggiornamentiDati, ListaEliminatiDati, AntiPacchetto and
                ' AntiPacchettoCreato on this instance are all read after the call, so the same
                ' object must be kept.
                If Not syncro.InstallaPacchetto(Settaggi, Sistema, True, Pacchetto, False, True, False, False, errore, FM.NavButton2, FM.TileNavPane1, True) Then
                    Return False
                End If

                ' Each row holds a table name in item 0 and a key in item 1. The three lists are
                ' shared by both loops, so a key that is both new and updated is queued in the
                ' sync box once. For example, "so_tables" with key "T1" becomes one "*T1" entry,
                ' while user keys are stored without the asterisk.
                If NT.Sistema.Cloud Then
                    Dim lista_antirefreshtable As New List(Of String)
                    Dim lista_antirefreshfield As New List(Of String)
                    Dim lista_antirefreshuser As New List(Of String)
                    For Each riga In syncro.ListaNuoviDati
                        If (riga.Item(0) = "so_tables") And Not lista_antirefreshtable.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_tables", "*" & riga(1), 0)
                            lista_antirefreshtable.Add(riga(1))
                        End If
                        If (riga.Item(0) = "so_fields") And Not lista_antirefreshfield.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_fields", "*" & riga(1), 0)
                            lista_antirefreshfield.Add(riga(1))
                        End If
                        If (riga.Item(0) = "so_users") And Not lista_antirefreshuser.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_users", riga(1), 0)
                            lista_antirefreshuser.Add(riga(1))
                        End If
                    Next

                    For Each riga In syncro.ListaAggiornamentiDati
                        If (riga.Item(0) = "so_tables") And Not lista_antirefreshtable.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_tables", "*" & riga(1), 0)
                            lista_antirefreshtable.Add(riga(1))
                        End If
                        If (riga.Item(0) = "so_fields") And Not lista_antirefreshfield.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_fields", "*" & riga(1), 0)
                            lista_antirefreshfield.Add(riga(1))
                        End If
                        If (riga.Item(0) = "so_users") And Not lista_antirefreshuser.Contains(riga(1)) Then
                            DB.SalvainSyncBOX(Sistema, "so_users", riga(1), 0)
                            lista_antirefreshuser.Add(riga(1))
                        End If
                    Next
                End If
                If Pacchetto.ContainsKey("file") Then
                    ' Files are loaded after the data rows, so records that reference them already
                    ' exist.
                    If Not CaricaFileDaPacchetto(Settaggi, Sistema, Pacchetto.Item("file"), errore) Then
                        Return False
                    End If
                End If
                If syncro.AntiPacchettoCreato Then
                    ' The rewind packet is labelled with the package file name, so an undo entry
                    ' can be traced to the file that was installed.
                    NT.SalvaPacchettoRewind(Sistema, syncro.AntiPacchetto, NT.TR("PACKAGE") & " (" & infofile.NomeFile & ")", errore)
                End If

                ' Both settings stores must save for the install to report success; a failure here
                ' returns False even though the data is already installed.
                If Not Sistema.SalvaSettaggi(errore) Then
                    Return False
                End If

                If Not Sistema.SalvaSettaggiSO(errore) Then
                    Return False
                End If

                Sistema.RicaricaUtenteCorrente(errore)
                Sistema.ProcedureInizio(NT.SuperU, errore)

                ' The cached table list is cleared before reloading, so tables added by the packet
                ' appear and removed ones drop out.
                DB.ElencoTabelleDB.Clear()
                DB.CaricaTabelleBase(NT.Sistema, errore)

                Dim controllogoform As Boolean = False
                Dim listatable As New List(Of String)
                ' Affected tables are collected from the file records and from every new, updated
                ' or deleted row. Names starting with "so_" are skipped, so "so_tables" is left
                ' out while "orders" is kept, and duplicates are added once.
                If Pacchetto.ContainsKey("file") Then
                    For Each riga As Newtonsoft.Json.Linq.JObject In Pacchetto.Item("file")
                        If Not listatable.Contains(riga("tablename").ToString) Then
                            listatable.Add(riga("tablename").ToString)
                        End If
                    Next
                End If

                For Each riga In syncro.ListaAggiornamentiDati
                    If riga(0) = "so_forms" Then
                        controllogoform = True
                    End If
                    If (Mid(riga(0), 1, 3) <> "so_") AndAlso Not listatable.Contains(riga(0)) Then
                        listatable.Add(riga(0))
                    End If
                Next

                For Each riga In syncro.ListaNuoviDati
                    If riga(0) = "so_forms" Then
                        controllogoform = True
                    End If
                    If (Mid(riga(0), 1, 3) <> "so_") AndAlso Not listatable.Contains(riga(0)) Then
                        listatable.Add(riga(0))
                    End If
                Next


                For Each riga In syncro.ListaEliminatiDati
                    If riga(0) = "so_forms" Then
                        controllogoform = True
                    End If
                    If (Mid(riga(0), 1, 3) <> "so_") AndAlso Not listatable.Contains(riga(0)) Then
                        listatable.Add(riga(0))
                    End If
                Next


                ' A change to "so_forms" regenerates the whole menu, which replaces the per-table
                ' refresh and the reload of the options and report pages.
                If controllogoform Then
                    FM.GeneraMenu(True, errore)
                Else
                    For Each riga In listatable
                        FM.ForzaAggiornaAnagrafica(riga, errore)
                    Next

                    If Not IsNothing(FM.PaginaOpzioni) Then
                        FM.PaginaOpzioni.CaricaOpzioni(errore)
                    End If
                    If Not IsNothing(FM.PaginaReport) Then
                        FM.PaginaReport.CaricaReport(errore)
                    End If
                End If

                Return True
            End If

            Return True
        Catch ex As Exception
            errore.CodiceErrore = "E365D"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The file extension picks the format: "txt" writes plain JSON, EstensionePacchetto writes a
    ''' zip, and "ec" followed by that extension writes JSON with Encoding.UTF8. Any other extension
    ''' writes nothing and still returns True.
    ''' </summary>
    Public Function SalvaPacchetto(ByVal PercorsoFile As String, ByVal Pacchetto As Dictionary(Of String, Object), ByRef errore As CErrore, Optional ByVal listafilecampi As Dictionary(Of String, List(Of Object())) = Nothing) As Boolean
        errore.Reset()

        Try
            Dim infofile As DatPercorsoFile = NT.SmontaPercorso(PercorsoFile)

            If LCase(infofile.EstensioneFile) = "txt" Then
                Dim json As String = JsonConvert.SerializeObject(Pacchetto)
                File.WriteAllText(PercorsoFile, json)
            ElseIf LCase(infofile.EstensioneFile) = EstensionePacchetto Then
                Dim zip As New ZipFile
                Try
                If Not IsNothing(listafilecampi) Then
                    ' This runs before serialization because it adds the "file" list to Pacchetto,
                    ' and those records must be inside the JSON stored in the zip.
                    If Not InserisciFileXEsportazione(Sistema, zip, Pacchetto, listafilecampi, errore) Then
                        Return False
                    End If
                End If
                Dim json As String = JsonConvert.SerializeObject(Pacchetto)
                ' Temp is emptied so the estrazione.txt added next is the one just written; the
                ' empty directory argument places it at the zip root, where InstallaFilePacchetto
                ' reads it.
                SvuotaTEMP()
                File.WriteAllText(NT.PercorsoTemp & "estrazione.txt", json)

                zip.AddFile(NT.PercorsoTemp & "estrazione.txt", "")
                zip.Password = "dif33"
                zip.Save(PercorsoFile)
                zip.Dispose()
                ' Setting zip to Nothing after a successful save keeps the Finally block from
                ' disposing it a second time; after an exception, Finally disposes it.
                zip = Nothing
                Finally
                    If zip IsNot Nothing Then zip.Dispose()
                End Try
            ElseIf LCase(infofile.EstensioneFile) = "ec" & LCase(EstensionePacchetto) Then
                Dim json As String = JsonConvert.SerializeObject(Pacchetto)
                File.WriteAllText(PercorsoFile, json, Encoding.UTF8)
            End If
        Catch ex As Exception
            errore.CodiceErrore = "E365C"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Keys of listafilecampi are table names or the markers "*logo*" and "*welcome*". Each value
    ''' holds Object() pairs with the field name at index 0 and the field type at index 1. Entries
    ''' go into z and matching records into Pacchetto("file"); the first exception stops the work
    ''' and returns E365DD.
    ''' </summary>
    Private Function InserisciFileXEsportazione(ByVal Sistema As CSistema, ByVal z As ZipFile, ByVal Pacchetto As Dictionary(Of String, Object), ByVal listafilecampi As Dictionary(Of String, List(Of Object())), ByRef errore As CErrore) As Boolean
        errore.Reset()

        Try
            ' lo_file is read once and filtered in memory by gguidrif for every table and field.
            Dim lista_tabelle As New List(Of String)(listafilecampi.Keys)
            Dim guidfoto As String = ""

            'prendo l'elenco dei file
            Dim dt_file As DataTable = Sistema.Tabella("SELECT gguidrif,gguid,tid,uta,ut,arc,filename,tablename FROM lo_file")

            For Each TabellaFile In lista_tabelle
                If TabellaFile = "*logo*" Then
                    ' The logo uses the fixed reference "logo1". The zip entry is named by the
                    ' stored filename and skipped if that name already exists, but the record is
                    ' still appended.
                    Dim filtro = dt_file.Select("gguidrif='logo1'")
                    If filtro.Count > 0 Then
                        'prendo il file da database
                        Dim buf() As Byte = DB.RecuperaFile(Sistema, "*logo*", "logo1")
                        If Not IsNothing(buf) Then
                            If Not Pacchetto.ContainsKey("file") Then
                                Pacchetto.Add("file", New List(Of Object))
                            End If
                            If Not z.ContainsEntry(filtro(0)("filename")) Then
                                'scrivo il file nella consegna
                                z.AddEntry(filtro(0)("filename"), buf)
                            End If

                            Dim RecordFile As New Dictionary(Of String, Object)
                            RecordFile.Add("gguid", filtro(0)("gguid"))
                            RecordFile.Add("tid", filtro(0)("tid"))
                            RecordFile.Add("uta", filtro(0)("uta"))
                            RecordFile.Add("ut", filtro(0)("ut"))
                            RecordFile.Add("arc", filtro(0)("arc"))
                            RecordFile.Add("tablename", "*logo*")
                            RecordFile.Add("fieldname", "")
                            RecordFile.Add("gguidrec", "")
                            RecordFile.Add("gguidrif", "logo1")
                            RecordFile.Add("type", CDati.CTEMPFile.TipoFile.Immagine)
                            RecordFile.Add("filename", filtro(0)("filename"))
                            Pacchetto("file").Add(RecordFile)
                        End If
                    End If
                ElseIf TabellaFile = "*welcome*" Then
                    ' The six welcome slots map n1 = 1 to "welcome" and n1 = 2 to 6 to "welcome1"
                    ' through "welcome5"; each slot is exported only if lo_file has a row and the
                    ' file bytes come back.
                    For n1 = 1 To 6
                        If n1 = 1 Then
                            guidfoto = "welcome"
                        ElseIf n1 = 2 Then
                            guidfoto = "welcome1"
                        ElseIf n1 = 3 Then
                            guidfoto = "welcome2"
                        ElseIf n1 = 4 Then
                            guidfoto = "welcome3"
                        ElseIf n1 = 5 Then
                            guidfoto = "welcome4"
                        ElseIf n1 = 6 Then
                            guidfoto = "welcome5"
                        End If

                        Dim filtro = dt_file.Select("gguidrif='" & guidfoto & "'")
                        If filtro.Count > 0 Then
                            'prendo il file da database
                            Dim buf() As Byte = DB.RecuperaFile(Sistema, "*welcome*", guidfoto)
                            If Not IsNothing(buf) Then
                                If Not Pacchetto.ContainsKey("file") Then
                                    Pacchetto.Add("file", New List(Of Object))
                                End If
                                If Not z.ContainsEntry(filtro(0)("filename")) Then
                                    'scrivo il file nella consegna
                                    z.AddEntry(filtro(0)("filename"), buf)
                                End If

                                Dim RecordFile As New Dictionary(Of String, Object)
                                RecordFile.Add("gguid", filtro(0)("gguid"))
                                RecordFile.Add("tid", filtro(0)("tid"))
                                RecordFile.Add("uta", filtro(0)("uta"))
                                RecordFile.Add("ut", filtro(0)("ut"))
                                RecordFile.Add("arc", filtro(0)("arc"))
                                RecordFile.Add("tablename", "*welcome*")
                                RecordFile.Add("fieldname", "")
                                RecordFile.Add("gguidrec", "")
                                RecordFile.Add("gguidrif", guidfoto)
                                RecordFile.Add("type", CDati.CTEMPFile.TipoFile.Immagine)
                                RecordFile.Add("filename", filtro(0)("filename"))
                                Pacchetto("file").Add(RecordFile)
                            End If
                        End If
                    Next
                Else
                    For Each Campo In listafilecampi(TabellaFile)
                        ' Only rows whose file field is not empty are read; each value is a JSON
                        ' object whose "gguidfile" links it to lo_file.
                        Dim dt_file_campo As DataTable = Sistema.Tabella("SELECT gguid," & Campo(0) & " FROM " & TabellaFile & " WHERE " & Campo(0) & "<> ''")
                        For Each riga As DataRow In dt_file_campo.Rows
                            ' Backslashes are doubled before parsing, so a value holding "C:\img"
                            ' is read as the literal text rather than as JSON escapes.
                            Dim nomefilecampo As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Replace(riga(Campo(0)), "\", "\\", 1, -1, CompareMethod.Binary))
                            Dim filtro = dt_file.Select("gguidrif='" & nomefilecampo("gguidfile") & "'")
                            If filtro.Count > 0 Then
                                'prendo il file da database
                                Dim buf() As Byte = DB.RecuperaFile(Sistema, TabellaFile, nomefilecampo("gguidfile"))
                                If Not IsNothing(buf) Then
                                    If Not Pacchetto.ContainsKey("file") Then
                                        Pacchetto.Add("file", New List(Of Object))
                                    End If

                                    guidfoto = nomefilecampo("gguidfile")
                                    ' The entry name is the file guid plus the extension of the
                                    ' stored filename. For example, guid "abc" with filename
                                    ' "photo.jpg" gives "abc.jpg"; an empty filename or one
                                    ' without an extension leaves just the guid.
                                    If filtro(0)("filename") <> "" Then
                                        'aggiungo l'estensione al guid se no il controllo su ZipContainsEntry poi genera un problema
                                        Dim info_file As DatPercorsoFile = SmontaPercorso(filtro(0)("filename"))
                                        If info_file.EstensioneFile <> "" Then
                                            guidfoto = guidfoto & "." & info_file.EstensioneFile
                                        End If
                                    End If
                                    ' Unlike logo and welcome, the record is appended only when
                                    ' the entry is new, so a file referenced by several rows is
                                    ' exported with one record, pointing at the first row that
                                    ' used it.
                                    If Not z.ContainsEntry(guidfoto) Then
                                        'scrivo il file nella consegna
                                        z.AddEntry(guidfoto, buf)

                                        Dim RecordFile As New Dictionary(Of String, Object)
                                        RecordFile.Add("gguid", filtro(0)("gguid"))
                                        RecordFile.Add("tid", filtro(0)("tid"))
                                        RecordFile.Add("uta", filtro(0)("uta"))
                                        RecordFile.Add("ut", filtro(0)("ut"))
                                        RecordFile.Add("arc", filtro(0)("arc"))
                                        RecordFile.Add("tablename", Trim(filtro(0)("tablename")))
                                        RecordFile.Add("fieldname", Campo(0))
                                        RecordFile.Add("gguidrec", Trim(riga("gguid")))
                                        RecordFile.Add("gguidrif", Trim(filtro(0)("gguidrif")))
                                        ' Image and signature fields are exported as images and
                                        ' file fields as files; any other field type keeps the
                                        ' type stored in lo_file.
                                        If Campo(1) = CDati.TipoCampo.Immagine Or Campo(1) = CDati.TipoCampo.Firma Then
                                            RecordFile.Add("type", CDati.CTEMPFile.TipoFile.Immagine)
                                        ElseIf Campo(1) = CDati.TipoCampo.File Then
                                            RecordFile.Add("type", CDati.CTEMPFile.TipoFile.File)
                                        Else
                                            RecordFile.Add("type", filtro(0)("type"))
                                        End If

                                        RecordFile.Add("filename", Trim(filtro(0)("filename")))
                                        Pacchetto("file").Add(RecordFile)
                                    End If
                                End If
                            End If
                        Next
                    Next

                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E365DD"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function
#End Region

End Class
