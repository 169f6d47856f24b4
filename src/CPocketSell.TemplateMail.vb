' Fills mail templates from record data and builds the right-click menus for table rows.
' GeneraTemplateMail reads a JSON object from the third template element, whose optional "subject"
' and "body" entries are base64 documents. It passes each one to GeneraBloccoTemplateMail, which
' loads it into the shared text control MMain.FM.TFinale, replaces every text field with a
' formatted value and returns the plain text. The two right-click handlers reset the form's shared
' popup menu and add items that all route to PremoBottonePOPDettaglio, each carrying an object
' array with a command string. The menu is shown at the cursor only if it ended up with items.
Imports Newtonsoft.Json.Linq
Imports TX = TXTextControl

Partial Friend Class CPocketSell


    ''' <summary>
    ''' Uses MMain.FM.TFinale as scratch space, so its previous contents are lost and calls must not
    ''' interleave. Any failure is reported through VisualizzaErrore and yields "", so callers get
    ''' an empty string rather than an exception.
    ''' </summary>
    Private Function GeneraBloccoTemplateMail(BloccoTesto As String, Dettaglio As IDettaglio) As String
        Dim ritorno As String = ""

        With MMain.FM.TFinale
            .ResetContents()
            Try
                ' The block is the base64 text of a document in the control's internal Unicode
                ' format; invalid base64 throws and lands in the Catch.
                Dim sBytesComposizione() As Byte = System.Convert.FromBase64String(BloccoTesto)
                .Load(sBytesComposizione, TX.BinaryStreamType.InternalUnicodeFormat)
                For t As Integer = 0 To .TextFields.Count - 1
                    Dim item As TX.TextField = CType(.TextFields.Cast(Of Object)().ElementAtOrDefault(t), TX.TextField)
                    ' Each field's Name holds a JSON object with keys NC (the key into
                    ' Dettaglio.ElencoCampi), TC (a CDati.TipoCampo value) and MS, all handed to
                    ' FormattaCampoTemplateMail; a missing key throws.
                    Dim pName As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(item.Name)
                    Dim NC As String = pName("NC").ToString
                    Dim TC As CDati.TipoCampo = CType(pName("TC"), CDati.TipoCampo)
                    Dim MS As String = pName("MS").ToString
                    Dim sValue As String = ""
                    ' A field whose NC is absent from ElencoCampi is still formatted, with Nothing
                    ' as its value, rather than skipped.
                    If Dettaglio.ElencoCampi.ContainsKey(NC) Then
                        sValue = FormattaCampoTemplateMail(TC, Dettaglio.ElencoCampi(NC)(False), MS)
                    Else
                        sValue = FormattaCampoTemplateMail(TC, Nothing, MS)
                    End If
                    item.Text = sValue
                    ' Blanking the name marks the field as processed. The removal pass below drops
                    ' every field whose name does not start with "<", and after this loop that
                    ' includes all of them.
                    item.Name = ""

                Next
                Dim qui As Boolean = True
                ' Removing a field shifts the collection's indices, so each removal exits the For
                ' and rescans from index 0 until a full pass removes nothing.
                While qui
                    qui = False
                    For t As Integer = 0 To .TextFields.Count - 1
                        Dim item As TX.TextField = CType(.TextFields.Cast(Of Object)().ElementAtOrDefault(t), TX.TextField)
                        If Mid(item.Name, 1, 1) <> "<" Then
                            .TextFields.Remove(item, True)
                            qui = True
                            Exit For
                        End If
                    Next
                End While

                ' The control's plain text, with the filled values now inline, is the result.
                ritorno = .Text
            Catch ex As Exception
                MMain.FM.VisualizzaErrore(ex.Message)
                Return ""
            End Try


        End With


        Return ritorno
    End Function


    ''' <summary>
    ''' Returns a two-element array with the subject at 0 and the body at 1, each "" when its key is
    ''' absent. DatiTemplate(2) must be a JSON object string; a parse failure sets error E300 and
    ''' returns the empty pair. Failures inside GeneraBloccoTemplateMail are caught there, so they
    ''' never reach this Catch.
    ''' </summary>
    Public Function GeneraTemplateMail(Riga As DataRow, DatiTemplate() As Object, ByRef errore As CErrore) As Object()
        errore.Reset()

        Dim Ritorno(1) As Object
        Ritorno(0) = ""
        Ritorno(1) = ""

        Try
            Dim TemplateFinale As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(CStr(DatiTemplate(2)))
            If TemplateFinale.ContainsKey("subject") Then
                Ritorno(0) = GeneraBloccoTemplateMail(CStr(TemplateFinale("subject")), Riga)
            End If
            If TemplateFinale.ContainsKey("body") Then
                Ritorno(1) = GeneraBloccoTemplateMail(CStr(TemplateFinale("body")), Riga)
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E300"
            errore.MessaggioErrore = ex.Message
        End Try

        Return Ritorno
    End Function

    ''' <summary>
    ''' Same flow as the DataRow overload, but fields are filled from an IDettaglio and parse
    ''' failures are reported as E301.
    ''' </summary>
    Public Function GeneraTemplateMail(Dettaglio As IDettaglio, DatiTemplate() As Object, ByRef errore As CErrore) As Object()
        errore.Reset()

        Dim Ritorno(1) As Object
        Ritorno(0) = ""
        Ritorno(1) = ""

        Try
            Dim TemplateFinale As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(CStr(DatiTemplate(2)))
            If TemplateFinale.ContainsKey("subject") Then
                Ritorno(0) = GeneraBloccoTemplateMail(CStr(TemplateFinale("subject")), Dettaglio)
            End If
            If TemplateFinale.ContainsKey("body") Then
                Ritorno(1) = GeneraBloccoTemplateMail(CStr(TemplateFinale("body")), Dettaglio)
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E301"
            errore.MessaggioErrore = ex.Message
        End Try

        Return Ritorno
    End Function


    Public Sub ClickRigaDettaglioTabella(Tabella As CTabella, Riga As DataRow, e As MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Builds the context menu for a table as a whole: insert, copy and cut, plus paste only when
    ''' RigheCopiate holds rows. Its command strings carry a 2 suffix, unlike those of
    ''' ClickDestroRigaDettaglioTabella, which checks RigheTabelleCopiate instead.
    ''' </summary>
    Public Sub ClickDestroTabellaGenerica(Tabella As CTabella, Riga As DataRow, e As MouseEventArgs)

        ' The popup is shared across the form, so it is cleared before any items are added.
        MMain.FM.ResettaPopMenu()
        Dim bInserisci As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("INSERTROW"), New Object() {Tabella.Dettaglio, "INSERISCIRIGA", Tabella, Riga}, My.Resources.Resources.add_row32, True)
        AddHandler bInserisci.ItemClick, AddressOf PremoBottonePOPDettaglio
        Dim bCopy As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("COPY"), New Object() {Tabella.Dettaglio, "COPIARIGHETABELLA2", Tabella, Riga}, My.Resources.Resources.copy2, True)
        AddHandler bCopy.ItemClick, AddressOf PremoBottonePOPDettaglio
        Dim bCut As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("CUT"), New Object() {Tabella.Dettaglio, "TAGLIARIGHETABELLA2", Tabella, Riga}, My.Resources.Resources.scissors32, True)
        AddHandler bCut.ItemClick, AddressOf PremoBottonePOPDettaglio
        If RigheCopiate.Count > 0 Then
            Dim bpaste As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("PASTE"), New Object() {Tabella.Dettaglio, "INCOLLARIGHETABELLA2", Tabella, Riga}, My.Resources.Resources.paste32, True)
            AddHandler bpaste.ItemClick, AddressOf PremoBottonePOPDettaglio
        End If

        ' The menu opens at the current cursor position, not at the coordinates in e.
        If MMain.FM.BottoniMenuPop.Count > 0 Then
            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
            MMain.FM.PM.ShowPopup(System.Windows.Forms.Control.MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' Builds the context menu for one detail row. The reminder submenu comes first and appears
    ''' only when the table allows the Promemoria button. It is followed by insert, copy, cut, paste
    ''' (only when RigheTabelleCopiate has rows) and delete.
    ''' </summary>
    Public Sub ClickDestroRigaDettaglioTabella(Tabella As CTabella, Riga As DataRow, UsaArchivi As Boolean, e As MouseEventArgs)

        MMain.FM.ResettaPopMenu()

        If Tabella.VisualizzaBottone(CTabella.TipoBottone.Promemoria) Then
            Dim itmtemplate As DevExpress.XtraBars.BarItem
            Dim elencobottoni As New List(Of DevExpress.XtraBars.BarItem)
            ' Without templates, "new reminder" is a single plain item whose fifth array element
            ' is Nothing. With templates it becomes a nested submenu holding that plain item
            ' followed by one item per template.
            If Tabella.TemplatePromemoria.Count = 0 Then

                itmtemplate = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("NEWREMINDER"), New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, Nothing}, My.Resources.Resources.push_pin, False)
                elencobottoni.Add(itmtemplate)
                itmtemplate.Tag = New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, Nothing}
                AddHandler itmtemplate.ItemClick, AddressOf PremoBottonePOPDettaglio
            Else
                Dim elencobottonitemplate As New List(Of DevExpress.XtraBars.BarItem)
                itmtemplate = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("NEWREMINDER"), New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, Nothing}, My.Resources.Resources.push_pin, False)
                elencobottonitemplate.Add(itmtemplate)
                itmtemplate.Tag = New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, Nothing}
                AddHandler itmtemplate.ItemClick, AddressOf PremoBottonePOPDettaglio

                For Each voceTemplate As JToken In Tabella.TemplatePromemoria

                    ' Each template must be a JSON object, or the cast throws. Its DES entry
                    ' becomes the label, and the whole object goes as the fifth array element.
                    Dim jobj As JObject = CType(voceTemplate, JObject)
                    itmtemplate = MMain.FM.AggiungiVocePopMenu(jobj("DES").ToString, New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, jobj}, My.Resources.Resources.push_pin, False)
                    itmtemplate.Tag = New Object() {Tabella.Dettaglio, "NUOVOPTABELLA", Tabella, Riga, jobj}
                    AddHandler itmtemplate.ItemClick, AddressOf PremoBottonePOPDettaglio
                    elencobottonitemplate.Add(itmtemplate)
                Next
                Dim mitm As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiMenuPopMenu(MMain.NT.TR("NEWREMINDER"), My.Resources.Resources.push_pin2, elencobottonitemplate, False)
                elencobottoni.Add(mitm)
            End If

            ' Lists existing reminders for this exact row, matched by table name and the row's
            ' gguid, limited to eli = 0, with the newest noticedate first. Single quotes are
            ' doubled so the value stays inside the SQL literal; for example, a gguid of ab'c
            ' becomes 'ab''c'.
            Dim dtNotifiche As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_notifications WHERE tap='" & Replace(Tabella.NomeTabella, "'", "''") & "' AND gguidp='" & Replace(Riga("gguid").ToString, "'", "''") & "' AND eli = 0 ORDER by noticedate DESC")
            For Each NotificaRif As DataRow In dtNotifiche.Rows
                ' Each notification becomes an item titled by notificationtitle, carrying its own
                ' DataRow as the fifth element under the PROMEMORIATABELLA command.
                itmtemplate = MMain.FM.AggiungiVocePopMenu(CStr(NotificaRif("notificationtitle")), New Object() {Tabella.Dettaglio, "PROMEMORIATABELLA", Tabella, Riga, NotificaRif}, My.Resources.Resources.bell32, False)
                elencobottoni.Add(itmtemplate)
                itmtemplate.Tag = New Object() {Tabella.Dettaglio, "PROMEMORIATABELLA", Tabella, Riga, NotificaRif}

                AddHandler itmtemplate.ItemClick, AddressOf PremoBottonePOPDettaglio
            Next

            ' The collected items, including the nested template submenu when present, are grouped
            ' under one REMINDER submenu.
            MMain.FM.AggiungiMenuPopMenu(MMain.NT.TR("REMINDER"), My.Resources.Resources.bell32, elencobottoni, True)
        End If


        Dim bm1 As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("INSERTROW"), New Object() {Tabella.Dettaglio, "INSERISCIRIGA", Tabella, Riga}, My.Resources.Resources.add_row32, True)
        AddHandler bm1.ItemClick, AddressOf PremoBottonePOPDettaglio
        Dim bm2 As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("COPY"), New Object() {Tabella.Dettaglio, "COPIARIGHETABELLA", Tabella, Riga}, My.Resources.Resources.copy2, True)
        AddHandler bm2.ItemClick, AddressOf PremoBottonePOPDettaglio
        Dim bm3 As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("CUT"), New Object() {Tabella.Dettaglio, "TAGLIARIGHETABELLA", Tabella, Riga}, My.Resources.Resources.scissors32, True)
        AddHandler bm3.ItemClick, AddressOf PremoBottonePOPDettaglio
        If RigheTabelleCopiate.Count > 0 Then
            Dim bm4 As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("PASTE"), New Object() {Tabella.Dettaglio, "INCOLLARIGHETABELLA", Tabella, Riga}, My.Resources.Resources.paste32, True)
            AddHandler bm4.ItemClick, AddressOf PremoBottonePOPDettaglio
        End If
        Dim bm5 As DevExpress.XtraBars.BarItem = MMain.FM.AggiungiVocePopMenu(TR("DELETEROW"), New Object() {Tabella.Dettaglio, "ELIMINARIGHEDETTAGLIO", Tabella, Riga}, My.Resources.Resources.trash_can32, True)
        AddHandler bm5.ItemClick, AddressOf PremoBottonePOPDettaglio

        If MMain.FM.BottoniMenuPop.Count > 0 Then
            MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
            MMain.FM.PM.ShowPopup(System.Windows.Forms.Control.MousePosition)
        End If

    End Sub

End Class
