Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>The field controls of a card (date, lists, allocator), the views page, the reminders, the SQL console and the field picker, on a database made from a template package.</summary>
Public Class ControlliTests

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-ctl-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>The basic template with a single-choice, a multi-choice and an allocator field, their stored lists and an allocator, installed as the wizard does, and the main window open on it.</summary>
    Private Function Programma() As CDati.CModulo
        NuovoProgramma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        Dim J As JObject = JObject.Parse(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template", "BASICEN.json")))
        Dim Campo = Function(Nome As String, Tipo As Integer, Param As String) New JObject From {{"gguid", "f-" & Nome}, {"ind", 100 + Tipo}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", Nome}, {"fieldlabel", Nome}, {"fieldtype", Tipo}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", Param}}
        CType(J("fields"), JArray).Add(Campo("stato", CDati.TipoCampo.Elenco, "{""glist"":""L1"",""STYLE"":{""TF"":0}}"))
        CType(J("fields"), JArray).Add(Campo("tags", CDati.TipoCampo.ElencoCheck, "{""glist"":""L2"",""STYLE"":{""TF"":0}}"))
        CType(J("fields"), JArray).Add(Campo("rip", CDati.TipoCampo.RipartitoreValore, "{""STYLE"":{""TF"":0}}"))
        ' An additional-table field showing the table calls, and a button field whose action writes the notes.
        CType(J("fields"), JArray).Add(Campo("calls", CDati.TipoCampo.TabellaAggiuntiva, "{""ntab"":""calls"",""STYLE"":{""TF"":0}}"))
        CType(J("fields"), JArray).Add(Campo("fase", CDati.TipoCampo.ElencoStati, "{""glist"":""L1"",""STYLE"":{""TF"":0}}"))
        CType(J("fields"), JArray).Add(Campo("senzalista", CDati.TipoCampo.Elenco, "{""STYLE"":{""TF"":0}}"))
        CType(J("fields"), JArray).Add(Campo("dial", CDati.TipoCampo.Pulsante, "{""actions"":[{""type"":3,""param"":""[notes]=Called""}],""STYLE"":{""TF"":0}}"))
        Dim Chiamate As JObject = J("tables")(0).DeepClone
        Chiamate("gguid") = "t-calls"
        Chiamate("tablename") = "calls"
        CType(J("tables"), JArray).Add(Chiamate)
        Dim Argomento As JObject = Campo("topic", CDati.TipoCampo.Testo, "{""STYLE"":{""TF"":0}}")
        Argomento("tablename") = "calls"
        CType(J("fields"), JArray).Add(Argomento)
        Dim Chiamante As JObject = Campo("caller", CDati.TipoCampo.SottoTabella, "{""ntab"":""contacts"",""ABBI"":[{""FROM"":""[name]""}],""STYLE"":{""TF"":0}}")
        Chiamante("tablename") = "calls"
        CType(J("fields"), JArray).Add(Chiamante)
        Dim Genere As JObject = Campo("kind", CDati.TipoCampo.Albero, "{""TREE"":""k0"",""STYLE"":{""TF"":0}}")
        Genere("tablename") = "calls"
        CType(J("fields"), JArray).Add(Genere)
        Dim Minuti As JObject = Campo("minutes", CDati.TipoCampo.NumeroVirgola, "{""STYLE"":{""TF"":0}}")
        Minuti("tablename") = "calls"
        CType(J("fields"), JArray).Add(Minuti)
        Dim Riga = Function(Tab As String, G As String, Valori As JObject) New JObject From {{"tablename", Tab}, {"gguid", G}, {"command", "insert"}, {"cvalues", Valori}}
        CType(J("sync_box"), JArray).Add(Riga("so_lists", "L1", New JObject From {{"eli", 0}, {"listname", "Status"}, {"param", "{""values"":[{""v"":""N""},{""v"":""C""}]}"}}))
        CType(J("sync_box"), JArray).Add(Riga("so_lists", "L2", New JObject From {{"eli", 0}, {"listname", "Tags"}, {"param", "{""values"":[{""v"":""A""},{""v"":""B""},{""v"":""C""}]}"}}))
        CType(J("sync_box"), JArray).Add(Riga("so_trees", "k0", New JObject From {{"eli", 0}, {"nodename", "Kinds"}, {"gguidp", ""}, {"ind", 1}}))
        CType(J("sync_box"), JArray).Add(Riga("so_trees", "k1", New JObject From {{"eli", 0}, {"nodename", "Repair"}, {"gguidp", "k0"}, {"ind", 2}}))
        CType(J("sync_box"), JArray).Add(Riga("so_allocators", "R1", New JObject From {{"eli", 0}, {"allocatorname", "half"}, {"param", "[{""P"":50,""G"":30,""F"":0},{""P"":50,""G"":60,""F"":0}]"}}))
        Dim Viste As String = "{""VIEWS"":[{""gguid"":""v1"",""title"":""Names"",""default"":true,""tables"":[""contacts""],""fields"":[""name""]}]}"
        CType(J("sync_box"), JArray).Add(Riga("so_forms", "M2", New JObject From {{"ind", 2}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"formtype", CInt(CDati.TipoModulo.Vista)}, {"formlabel", "Views"}, {"formgroup", ""}, {"formicon", "0"}, {"displayable", -1}, {"clienttype", 3}, {"barbutton", 0}, {"param", Viste}}))
        CType(J("sync_box"), JArray).Add(Riga("so_forms", "M3", New JObject From {{"ind", 3}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "calls"}, {"formtype", CInt(CDati.TipoModulo.Tabella)}, {"formlabel", "Calls"}, {"formgroup", ""}, {"formicon", "0"}, {"displayable", -1}, {"clienttype", 3}, {"barbutton", 0}, {"param", "{}"}}))
        Dim Pacchetto As String = Path.Combine(Cartella, "LISTS.zenrerex")
        Using Z As New Ionic.Zip.ZipFile
            Z.AddEntry("estrazione.txt", J.ToString)
            Z.Save(Pacchetto)
        End Using
        Dim F As New FStart With {.SAccount = Account}
        F.CTestone7.TestoInserito = "Shop"
        Assert.True(F.CreaDBDaTemplate(Pacchetto, False, Errore), Errore.MessaggioErrore)
        Assert.True(F.SSistema.ApriSistema("", "", Errore, True, True), Errore.MessaggioErrore)
        MMain.NT.AccountAttuale = Account.NomeAccount
        MMain.NT.Sistema = F.SSistema
        ' Translations of the database: the lists show them and store the raw value.
        MMain.NT.TraduzioniDataBase = New Dictionary(Of String, String) From {{"N", "New"}, {"C", "Closed"}, {"half", "Half and half"}}
        MMain.FM = New FMain
        MMain.FM.Show()
        Application.DoEvents()
        Return MMain.FM.Moduli.Single(Function(M) M.TipoModulo = CDati.TipoModulo.Anagrafica)
    End Function

    Private Sub Chiudi()
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    ''' <summary>Presses a button of a field's editor, by its index, as a click on it does.</summary>
    Private Shared Sub Premi(Editor As DevExpress.XtraEditors.ButtonEdit, Indice As Integer)
        Dim Metodo = GetType(DevExpress.XtraEditors.ButtonEdit).GetMethod("PremiBottone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Metodo.Invoke(Editor, {Editor.Properties.Buttons(Indice)})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub CampiDellaScheda_DataElenchiRipartitore_SalvanoIlValoreGrezzo()
        Dim Modulo = Programma()
        Dim Scheda As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", Modulo, Nothing, Nothing, Errore)
        Assert.True(Scheda IsNot Nothing, Errore.MessaggioErrore)
        Scheda.ElencoCampi("name")(False) = "Anna"

        ' The calendar drop-down writes the chosen day; typed text is read by the mask.
        Dim Data As CDataV = Scheda.ElencoCampi("birthday").Controllo
        Premi(Data.TextEdit1, 0)
        Dim Calendario As ToolStripDropDown = GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Box As CBoxData = CType(Calendario.Items(0), ToolStripControlHost).Control
        Box.CalendarControl1.EditValue = New Date(1990, 3, 4)
        Box.SimpleButton1.PerformClick()
        Assert.Equal(New Date(1990, 3, 4), Scheda.ElencoCampi("birthday")(False))
        ' Clearing the text empties the field; typing a date sets it again.
        Data.TextEdit1.Text = ""
        Assert.True(IsNothing(Scheda.ElencoCampi("birthday")(False)))
        Data.TextEdit1.Text = New Date(1990, 3, 4).ToShortDateString

        ' The list shows the translation and stores the raw value; the clear button empties it.
        Dim Elenco As CElenco = Scheda.ElencoCampi("stato").Controllo
        Assert.Equal({"New", "Closed"}, Elenco.TextEdit1.Properties.Items.Cast(Of Object).Select(Function(I) I.ToString).ToArray)
        Elenco.TextEdit1.SelectedIndex = 1
        Assert.Equal("C", Scheda.ElencoCampi("stato")(False))
        ' A list field made with no list says so and offers none of its buttons, the edit-list one neither.
        Dim SenzaLista As CElenco = Scheda.ElencoCampi("senzalista").Controllo
        Assert.Equal(MMain.NT.TR("ERRORKEYLIST"), SenzaLista.TextEdit1.Text)
        Assert.DoesNotContain(SenzaLista.TextEdit1.Properties.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton), Function(B) B.Enabled)

        ' The checked codes are stored comma-separated.
        Dim Multi As CElencoCheck = Scheda.ElencoCampi("tags").Controllo
        Multi.TextEdit1.Text = "A, C"
        Assert.Equal("A, C", Scheda.ElencoCampi("tags")(False))

        ' The allocator's button drops down the allocators; the drop-down leaves the arrow keys to the list; the one
        ' clicked is stored by its name, not by its translation, and the field keeps the focus, so it takes keys again.
        Dim Rip As CRipartitore = Scheda.ElencoCampi("rip").Controllo
        Premi(Rip.TextEdit1, 0)
        Dim Tendina As ToolStripDropDown = GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Lista As ListBox = CType(Tendina.Items(0), ToolStripControlHost).Control
        Assert.Equal({"Half and half"}, Lista.Items.Cast(Of String))
        Assert.Equal(PreProcessControlState.MessageNeeded, Tendina.PreProcessControlMessage(Message.Create(Lista.Handle, &H100, New IntPtr(Keys.Down), IntPtr.Zero)))
        Lista.SelectedIndex = 0
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Lista, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
        Assert.Equal("half", Scheda.ElencoCampi("rip")(False))
        Assert.True(Rip.TextEdit1.ContainsFocus)

        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Dim R As DataRow = MMain.NT.Sistema.Tabella("SELECT * FROM contacts WHERE name='Anna'").Rows(0)
        Assert.Equal(New Date(1990, 3, 4), CDate(R("birthday")))
        Assert.Equal({"C", "A, C", "half"}, {R("stato"), R("tags"), R("rip")})
        Chiudi()
    End Sub

    <Fact>
    Public Sub CampiTabellaAggiuntivaEPulsante_SalvanoLeRigheEdEseguonoLeAzioni()
        Dim Modulo = Programma()
        Dim Scheda As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", Modulo, Nothing, Nothing, Errore)
        Scheda.ElencoCampi("name")(False) = "Anna"
        ' A state-list field is a list of its stored list.
        Assert.Equal(2, CType(Scheda.ElencoCampi("fase").Controllo, CElenco).TextEdit1.Properties.Items.Count)
        ' The additional-table field hosts the grid of the table its param names; its rows are saved with the record.
        Dim Griglia As CTabella = CType(Scheda.ElencoCampi("calls").Controllo, CTabellaAggiuntiva).Tabella
        Assert.Same(Scheda.TabelleAggiuntive("calls"), Griglia)
        Griglia.AggiungiRiga(False)("topic") = "Offer"
        ' The button field's button runs its actions, here writing the notes.
        Premi(CType(Scheda.ElencoCampi("dial").Controllo, CTesto).TextEdit1, 0)
        Assert.Equal("Called", CType(Scheda.ElencoCampi("notes").Controllo, CTesto).TextEdit1.Text)
        ' Leaving the button field (it has no column, so no value) confirms it without an error.
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(CType(Scheda.ElencoCampi("dial").Controllo, CTesto).TextEdit1, {EventArgs.Empty})
        Assert.NotEqual("E299", MMain.Errore.CodiceErrore)
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal("Called", MMain.NT.Sistema.Tabella("SELECT notes FROM contacts WHERE gguid=?", Scheda.GGUID).Rows(0)(0))
        Assert.Equal("Offer", MMain.NT.Sistema.Tabella("SELECT topic FROM calls WHERE gguidp=?", Scheda.GGUID).Rows(0)(0))
        ' Read again, the record shows its saved row in the field; an empty (NULL) column is left without an error.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE contacts SET phone=NULL WHERE gguid='" & Scheda.GGUID & "'", Errore, "T1"), Errore.MessaggioErrore)
        Scheda.GGUID = Scheda.GGUID
        Assert.Equal("Offer", Griglia.TabellaDati.Rows(0)("topic"))
        MMain.Errore.Reset()
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(CType(Scheda.ElencoCampi("phone").Controllo, CTesto).TextEdit1, {EventArgs.Empty})
        Assert.NotEqual("E299", MMain.Errore.CodiceErrore)
        ' A saved row deleted goes with the save, after which the card has nothing to ask; one deleted and closed with No lets the card close (E136).
        Griglia.VistaGriglia.FocusedRowHandle = 0
        Griglia.EliminaRighe()
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal(0, MMain.NT.Sistema.Tabella("SELECT topic FROM calls WHERE gguidp=?", Scheda.GGUID).Rows.Count)
        Griglia.AggiungiRiga(False)("topic") = "Visit"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Assert.False(Scheda.MODATT Or Scheda.MODATTTabelleAggiuntive())
        Griglia.EliminaRighe()
        Dim Finestra As Form = CType(Scheda, Control).FindForm
        Assert.True(Scheda.ChiudiDettaglio(Errore), Errore.MessaggioErrore)
        Assert.DoesNotContain(Finestra, MMain.FormAttivi)
        Chiudi()
    End Sub

    <Fact>
    Public Sub PaginaViste_MostraLaVistaSalvata_SalvaIlModulo()
        Programma()
        Dim Scheda As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", MMain.FM.Moduli.First(Function(M) M.TipoModulo = CDati.TipoModulo.Anagrafica), Nothing, Nothing, Errore)
        Scheda.ElencoCampi("name")(False) = "Anna"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)

        ' The module's menu entry opens its saved view, which reads its table.
        MMain.FM.SelezioneVoceMenu(MMain.FM.VociMenu.First(Function(V) Not IsNothing(V.Modulo) AndAlso V.Modulo.TipoModulo = CDati.TipoModulo.Vista))
        Dim Pagina As CVista = MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CVista).Single
        Dim Editor As CEditorVista = Pagina.XtraTabControl1.SelectedTabPage.Controls(0)
        Assert.Equal("Names", Pagina.XtraTabControl1.SelectedTabPage.Text)
        Assert.Equal({"Anna"}, Editor.CTabella3.TabellaDati.Rows.Cast(Of DataRow).Select(Function(R) R("name")).ToArray)
        Assert.Contains("contacts", Pagina.ElencoTabelle)

        ' Edit, then save: the views are written into the module's so_forms row.
        Dim Clic = Sub(B As Control) GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(B, {EventArgs.Empty})
        Clic(Pagina.SimpleButton2)
        Assert.Equal(MMain.NT.TR("SAVE"), Pagina.SimpleButton2.Text)
        Clic(Pagina.SimpleButton2)
        Dim Param As JObject = JObject.Parse(MMain.NT.Sistema.Tabella("SELECT param FROM so_forms WHERE gguid='M2'").Rows(0)("param"))
        Assert.Equal("v1", Param("VIEWS")(0)("gguid").ToString)
        Chiudi()
    End Sub

    <Fact>
    Public Sub PaginaTabella_UnaCellaCambiataSiSalva()
        Programma()
        ' A Tabella module's list is edited in its grid; a changed cell is written to its record.
        Assert.True(MMain.NT.Sistema.EseguiSQL("INSERT INTO calls (gguid, tid, eli, arc, ind, topic, minutes) VALUES ('c1', 1, 0, 0, 1, 'Offer', 10), ('c2', 1, 0, 0, 2, 'Visit', 20)", Errore, "T1"), Errore.MessaggioErrore)
        MMain.FM.SelezioneVoceMenu(MMain.FM.VociMenu.First(Function(V) Not IsNothing(V.Modulo) AndAlso V.Modulo.TipoModulo = CDati.TipoModulo.Tabella))
        Dim Pagina As CAnagrafica = MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CAnagrafica).First(Function(A) A.TipoModulo = CDati.TipoModulo.Tabella)
        Dim Griglia As DataGridView = Pagina.Tabella.VistaGriglia.GridControl.Controls.OfType(Of DataGridView).First
        Griglia.Rows(0).Cells(Griglia.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.DataPropertyName = "topic").Index).Value = "Order"
        Application.DoEvents()
        Assert.Equal("Order", MMain.NT.Sistema.Tabella("SELECT topic FROM calls WHERE gguid='c1'").Rows(0)(0))
        ' A link cell's button opens the picker of the linked table; the row picked is written to the record, with its gguid_.
        Assert.True(MMain.NT.Sistema.EseguiSQL("INSERT INTO contacts (gguid, tid, eli, arc, ind, name) VALUES ('p1', 1, 0, 0, 1, 'Anna')", Errore, "T1"), Errore.MessaggioErrore)
        Pagina.Tabella.VistaGriglia.FocusedRowHandle = 0
        Dim Pulsante = CType(Pagina.Tabella.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.FieldName = "caller").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)
        Pulsante.RaiseButtonPressed(Griglia, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(Pulsante.Buttons(0)))
        Dim Tendina As ToolStripDropDown = GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Scelta As DataGridView = CType(Tendina.Items(0), ToolStripControlHost).Control.Controls.OfType(Of DevExpress.XtraGrid.GridControl).First.Controls.OfType(Of DataGridView).First(Function(V) V.Dock = DockStyle.Fill)
        Dim R As Rectangle = Scelta.GetCellDisplayRectangle(Scelta.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index, 0, False)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Scelta, {New MouseEventArgs(MouseButtons.Left, 1, R.X + R.Width \ 2, R.Y + R.Height \ 2, 0)})
        Application.DoEvents()
        Assert.Equal({"Anna", "p1"}, MMain.NT.Sistema.Tabella("SELECT caller, gguid_caller FROM calls WHERE gguid='c1'").Rows(0).ItemArray)
        ' A cell clicked into and left unchanged, empty in its own editor or filled in the grid's, is not saved again.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE calls SET tid=1 WHERE gguid='c1'", Errore, "T1"), Errore.MessaggioErrore)
        Dim Colonna = Function(Campo As String) Griglia.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.DataPropertyName = Campo).Index
        For Each Campo In {"kind", "topic"}
            ClicCella(Griglia, Colonna(Campo), 0)
            Pagina.Tabella.VistaGriglia.CloseEditor()
            Application.DoEvents()
        Next
        Assert.Equal(1.0, CDbl(MMain.NT.Sistema.Tabella("SELECT tid FROM calls WHERE gguid='c1'").Rows(0)(0)))
        ' Enter in a cell's editor stores its value, and the totals under the list follow.
        Assert.Equal("minutes: 30.00", Pagina.LabelTotali.Text)
        ClicCella(Griglia, Colonna("minutes"), 0)
        Dim Editor As DevExpress.XtraEditors.BaseEdit = Griglia.Controls.OfType(Of DevExpress.XtraEditors.BaseEdit).Single
        Editor.EditValue = 15
        PremiTasto(Editor.Controls.OfType(Of TextBox).Single, Keys.Enter)
        Application.DoEvents()
        Assert.Equal(15.0, MMain.NT.Sistema.Tabella("SELECT minutes FROM calls WHERE gguid='c1'").Rows(0)(0))
        Assert.Equal("minutes: 35.00", Pagina.LabelTotali.Text)
        ' A tree cell's button opens the tree: OK writes the node to the record with its gguid_, Reset clears both.
        Dim Albero = CType(Pagina.Tabella.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.FieldName = "kind").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit)
        For Each Atteso In {"Repair", ""}
            Albero.RaiseButtonPressed(Griglia, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(Albero.Buttons(0)))
            Dim Scatola As CBoxAlbero = CType(CType(GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), ToolStripDropDown).Items(0), ToolStripControlHost).Control
            Scatola.SelezionaGGUID("k1")
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(If(Atteso = "", Scatola.SimpleButton1, Scatola.SimpleButton4), {EventArgs.Empty})
            Application.DoEvents()
            Assert.Equal({Atteso, If(Atteso = "", "", "k1")}, MMain.NT.Sistema.Tabella("SELECT kind, gguid_kind FROM calls WHERE gguid='c1'").Rows(0).ItemArray)
        Next
        ' A double click on another row's header opens that row's card.
        Dim Testata As Rectangle = Griglia.GetCellDisplayRectangle(-1, 1, False)
        For Each Evento In {"OnMouseDown", "OnMouseDoubleClick"}
            GetType(Control).GetMethod(Evento, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Griglia, {New MouseEventArgs(MouseButtons.Left, 1, Testata.X + 4, Testata.Y + Testata.Height \ 2, 0)})
        Next
        Dim Aperta As FDettaglioA = Application.OpenForms.OfType(Of FDettaglioA).SingleOrDefault(Function(F) F.Controls.OfType(Of IDettaglio).Any(Function(D) D.GGUID = "c2"))
        Assert.NotNull(Aperta)
        Aperta.Close()
        Chiudi()
    End Sub

    <Fact>
    Public Sub ConsoleSQL_MostraLaSelect_RifiutaLaModificaSenzaSuperutente()
        Programma()
        ' The SQL console is a page of the Lua editor, whose status line shows its errors; Enter runs a SELECT into the grid.
        Dim Editor As New FEditorScriptLUA
        Dim Console As CSQL = Editor.CSQL1
        Console.ButtonEdit1.Text = "SELECT listname FROM so_lists ORDER BY listname"
        Premi(Console.ButtonEdit1, 0)
        Assert.Equal({"Status", "Tags"}, CType(Console.Griglia.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(R) R(0)).ToArray)
        ' A change needs the super user: refused, nothing runs.
        MMain.NT.SuperU = False
        ' A read whose names only hold such a word still runs.
        Console.ButtonEdit1.Text = "SELECT listname AS last_update FROM so_lists"
        Premi(Console.ButtonEdit1, 0)
        Assert.Equal("last_update", CType(Console.Griglia.DataSource, DataTable).Columns(0).ColumnName)
        Console.ButtonEdit1.Text = "DELETE FROM so_lists"
        Premi(Console.ButtonEdit1, 0)
        Assert.Equal("NO SQL UPDATE/INSERT/DELETE/DROP!", Editor.LabelErrore.Text)
        Assert.Equal(2, MMain.NT.Sistema.Tabella("SELECT * FROM so_lists").Rows.Count)
        ' So is a change of the schema.
        Editor.LabelErrore.Text = ""
        Console.ButtonEdit1.Text = "CREATE TABLE t1 (a INT)"
        Premi(Console.ButtonEdit1, 0)
        Assert.Equal("NO SQL UPDATE/INSERT/DELETE/DROP!", Editor.LabelErrore.Text)
        Assert.Null(MMain.NT.Sistema.Tabella("SELECT * FROM t1"))
        Editor.Dispose()
        Chiudi()
    End Sub

    <Fact>
    Public Sub Promemoria_NuovoDallaScheda_EntraNellElenco()
        Programma()
        Dim Scheda As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", MMain.FM.Moduli.First(Function(M) M.TipoModulo = CDati.TipoModulo.Anagrafica), Nothing, Nothing, Errore)
        Scheda.ElencoCampi("name")(False) = "Anna"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        ' The card's reminders page; its add button opens FPromemoria, whose OK saves the reminder.
        Scheda.VisualizzaPromemoria()
        Dim Pannello As CPromemoria = CType(Scheda, Control).Controls.Find("AccordionControl2", True).Single.Parent
        Dim Avvisi As String = ""
        QuandoSiApre(Of FPromemoria)(Sub(F)
                                          Avvisi = F.TipoAvviso.Items(0) & "|" & F.TipoAvviso.Items(9)
                                          F.TestoTitolo.Text = "Call [name]"
                                          F.SimpleButtonOK.PerformClick()
                                      End Sub)
        Dim Righe As Integer = Pannello.AccordionControl2.Elements.Count
        GetType(DevExpress.XtraBars.Navigation.AccordionControl).GetMethod("OnContextButtonClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pannello.AccordionControl2, {Pannello.AccordionControlElement5.ContextButtons(0), Rectangle.Empty})
        Assert.Equal("Call Anna", MMain.NT.Sistema.Tabella("SELECT notificationtitle FROM so_notifications").Rows(0)(0))
        Assert.Equal("None|1 week before", Avvisi)
        Assert.Equal(Righe + 1, Pannello.AccordionControl2.Elements.Count)
        Chiudi()
    End Sub

    <Fact>
    Public Sub SelettoreCampo_DoppioClic_RestituisceIlCampoDellaRiga()
        Programma()
        ' A row per field, resolved to its definition; a double-click hands it back.
        Dim Selettore As New CSelettoreCampo
        Dim Scelto As Object() = Nothing
        AddHandler Selettore.ClickRiga, Sub(S, R, O) Scelto = O
        Selettore.AggiungiRiga("contacts", "birthday", New Object() {Nothing, Nothing, Nothing})
        Selettore.ApplicaTabella()
        Selettore.VistaGriglia.FocusedRowHandle = 0
        Dim Evento As [Delegate] = GetType(DevExpress.XtraGrid.Views.Grid.GridView).GetField("DoubleClickEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Selettore.VistaGriglia)
        Evento.DynamicInvoke(Selettore.VistaGriglia, EventArgs.Empty)
        Assert.Equal("[birthday]", Scelto(0))
        Assert.Equal("Birthday", CType(Scelto(2), CDati.CCampo).EtichettaCampo)
        Chiudi()
    End Sub

End Class
