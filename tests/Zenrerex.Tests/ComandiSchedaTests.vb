Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>The commands of a record card (its Actions menu through NT.PremoBottonePOPDettaglio), on a database made from the basic template.</summary>
Public Class ComandiSchedaTests

    ''' <summary>
    ''' Each test instance gets its own temporary folder, named with a fresh GUID, so the package,
    ''' backups and exported files of one run never land on another run's files.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-cmd-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' One error holder is passed to every call in a test. The asserts pass its MessaggioErrore as
    ''' their message, so a failed step reports the reason the code gave.
    ''' </summary>
    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>The basic template installed as the wizard does, the main window open on it, and a saved card of contacts.</summary>
    Private Function Scheda(Optional Modifica As Action(Of JObject) = Nothing) As IDettaglio
        NuovoProgramma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        ' The template JSON is read from the template folder beside the test binaries. Modifica
        ' edits the parsed object before it is packed, which is how tests add tables, fields and
        ' sync_box rows to the new database.
        Dim J As JObject = JObject.Parse(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template", "BASICEN.json")))
        If Not IsNothing(Modifica) Then Modifica(J)
        Dim Pacchetto As String = Path.Combine(Cartella, "CMD.zenrerex")
        ' The package is a zip with the template JSON as its single entry, estrazione.txt.
        ' CreaDBDaTemplate is given this file's path.
        Using Z As New Ionic.Zip.ZipFile
            Z.AddEntry("estrazione.txt", J.ToString)
            Z.Save(Pacchetto)
        End Using
        Dim F As New FStart With {.SAccount = Account}
        F.CTestone7.TestoInserito = "Shop"
        ' Creating and then opening the database are both asserted, so a failure stops the helper
        ' here with the reported error instead of showing up later as a missing system.
        Assert.True(F.CreaDBDaTemplate(Pacchetto, False, Errore), Errore.MessaggioErrore)
        Assert.True(F.SSistema.ApriSistema("", "", Errore, True, True), Errore.MessaggioErrore)
        ' The current account, the account map and the account's system list are filled and
        ' ProcedureInizio is run before the main window is built and shown below.
        MMain.NT.AccountAttuale = Account.NomeAccount
        MMain.NT.AccountMCP = New Dictionary(Of String, CPocketSell.CSettaggi) From {{Account.NomeAccount, Account}}
        Account.Sistemi.Add(F.SSistema)
        F.SSistema.ProcedureInizio(False, Errore)
        MMain.NT.Sistema = F.SSistema
        MMain.FM = New FMain
        MMain.FM.Show()
        ' DoEvents lets the newly shown main window handle its pending messages before a card is
        ' added to it.
        Application.DoEvents()
        ' An empty GGUID asks AggiungiDettaglio for a new card of the contacts module. Single
        ' fails the test unless the template yields exactly one contacts module.
        Dim D As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts"), Nothing, Nothing, Errore)
        Assert.True(D IsNot Nothing, Errore.MessaggioErrore)
        ' Both values are saved together, so every test that uses Scheda starts with one saved
        ' contacts row, which the later SELECT queries read as row 0.
        D.ElencoCampi("name")(False) = "Anna Bianchi"
        D.ElencoCampi("email")(False) = "anna@mail.example"
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Return D
    End Function

    ''' <summary>
    ''' Chiudi disposes every open form except the main window, then closes FMain and clears
    ''' MMain.FM so the next Scheda builds a new one. It stops early when a test has already closed
    ''' and cleared the main window.
    ''' </summary>
    Private Sub Chiudi()
        ' ToList copies the matching forms first, because disposing a form changes
        ' Application.OpenForms while the loop runs.
        For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(X) X IsNot MMain.FM).ToList
            F.Dispose()
        Next
        If IsNothing(MMain.FM) Then Exit Sub
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    ''' <summary>The entries of the pop-up menu as FMain holds it, sub-menus opened.</summary>
    Private Shared Function Voci() As List(Of DevExpress.XtraBars.BarItem)
        ' Entries are gathered depth first: each entry is added, then a BarSubItem's children
        ' follow right after it. Apri is declared as Nothing first so the lambda can call itself.
        Dim Tutte As New List(Of DevExpress.XtraBars.BarItem)
        Dim Apri As Action(Of IEnumerable(Of DevExpress.XtraBars.BarItem)) = Nothing
        Apri = Sub(Elenco)
                   For Each V In Elenco
                       Tutte.Add(V)
                       If TypeOf V Is DevExpress.XtraBars.BarSubItem Then Apri(CType(V, DevExpress.XtraBars.BarSubItem).Items)
                   Next
               End Sub
        Apri(MMain.FM.BottoniMenuPop)
        Return Tutte
    End Function

    ''' <summary>Clicks the menu entry whose command is Comando, as the pop-up does.</summary>
    Private Shared Sub Premi(Comando As String, Optional Quale As Func(Of Object(), Boolean) = Nothing)
        ' A menu tag is an Object array whose element 1 is the command. Quale picks among entries
        ' that share a command by looking at the whole tag, for example the archive entry whose
        ' element 2 is "0". First fails the test when nothing matches.
        Dim Voce = Voci.First(Function(V) TypeOf V.Tag Is Object() AndAlso CType(V.Tag, Object()).Length > 1 AndAlso CStr(CType(V.Tag, Object())(1)) = Comando AndAlso (IsNothing(Quale) OrElse Quale(V.Tag)))
        ' The entry goes to PremoBottonePOPDettaglio, the handler the pop-up's click reaches.
        ' DoEvents then lets any window the command opened or closed settle before the test
        ' checks.
        MMain.NT.PremoBottonePOPDettaglio(Voce, New DevExpress.XtraBars.ItemClickEventArgs(Voce))
        Application.DoEvents()
    End Sub

    ''' <summary>The cards open in floating windows.</summary>
    Private Shared Function Schede() As List(Of IDettaglio)
        ' Only the direct child controls of each open form are looked at, so a card counts here
        ' when it sits directly on its window.
        Return Application.OpenForms.Cast(Of Form).SelectMany(Function(F) F.Controls.Cast(Of Control)).OfType(Of IDettaglio).ToList
    End Function

    ''' <summary>The module's list page.</summary>
    Private Shared Function Elenco() As CAnagrafica
        ' The first control of each tab page is taken. Single requires exactly one CAnagrafica
        ' among the tabs, so a second open list page would fail every caller.
        Return MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CAnagrafica).Single
    End Function

    Private Shared Function Comandi() As String()
        ' Comandi returns element 1 of every tag in Voci order, sub-menu entries included. The
        ' expected arrays in the tests therefore fix both the set of commands and their order.
        ' Entries whose Tag is not an Object array are skipped.
        Return Voci.Where(Function(V) TypeOf V.Tag Is Object()).Select(Function(V) CStr(CType(V.Tag, Object())(1))).ToArray
    End Function

    <Fact>
    Public Sub MenuAzioni_SenzaChiaveOffreLAggiornamento_LaChiavePRODaCestinoEArchivi()
        Dim D = Scheda()
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        ' The key check runs before the menu is built, so the offered commands follow its result.
        ' Without a key, the expected array has PASSSAABASIC twice, at two places in the menu.
        MMain.NT.ControllaChiavi(MMain.NT.Sistema)
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Assert.Equal({"ELIMINADEFINITIVAMENTE", "PASSSAABASIC", "INVIAMAIL", "DUPLICA", "PASSSAABASIC"}, Comandi())

        ' A cloud database has both editions (the check's own rule).
        MMain.NT.Sistema.Cloud = True
        ' After Cloud is set, the keys are checked again and the menu is rebuilt. The second array
        ' gains trash and new-archive entries and drops both upgrade entries.
        MMain.NT.ControllaChiavi(MMain.NT.Sistema)
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Assert.Equal({"METTIINCESTINO", "ELIMINADEFINITIVAMENTE", "NUOVOARCHIVIO", "INVIAMAIL", "DUPLICA"}, Comandi())
        Chiudi()
    End Sub

    <Fact>
    Public Sub InviaMail_OgniIndirizzoOffreIModelliDellaTabella()
        ' The added sync_box row inserts a so_mails template named Welcome for the contacts table.
        ' The address sub-menu built below is expected to offer it under the INVIAMAILTEMPLATE
        ' command.
        Dim D = Scheda(Sub(J) CType(J("sync_box"), JArray).Add(New JObject From {{"tablename", "so_mails"}, {"gguid", "M1"}, {"command", "insert"}, {"cvalues", New JObject From {{"eli", 0}, {"tablename", "contacts"}, {"mailname", "Welcome"}, {"mailwindows", 0}}}}))
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        ' The email is set before the menu is built, since the address entries come from the
        ' card's values at that moment.
        D.ElencoCampi("email")(False) = "anna@mail.example"
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        ' The address's submenu: a plain mail, then the table's template (so_mails).
        Assert.Contains(Voci, Function(V) V.Caption = "Welcome" AndAlso CStr(CType(V.Tag, Object())(1)) = "INVIAMAILTEMPLATE")
        Chiudi()
    End Sub

    <Fact>
    Public Sub Archivi_NuovoSpostaERimuove()
        Dim D = Scheda()
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        MMain.NT.Sistema.Cloud = True
        MMain.NT.ControllaChiavi(MMain.NT.Sistema)
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        ' The handler is registered before Premi because the input box opens inside the click. The
        ' handler types Old as the archive name and presses Button2.
        QuandoSiApre(Of FInputBox)(Sub(F)
                                       F.TextBox1.Text = "Old"
                                       F.Button2.PerformClick()
                                   End Sub)
        Premi("NUOVOARCHIVIO")
        ' The new archive's number, 1, is written to the card's arc field. The stored row is
        ' checked only after Salva, two lines below.
        Assert.Equal(1, CInt(D.ElencoCampi("arc")(False)))
        ' The rebuilt menu keeps the open card's group.
        Assert.Contains(MMain.FM.MenuAperti, MMain.FM.AccordionControl1.Elements.Cast(Of DevExpress.XtraBars.Navigation.AccordionControlElement))
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        ' The query reads a Long because the database column comes back as a 64-bit integer, hence
        ' the 1L literal.
        Assert.Equal(1L, MMain.NT.Sistema.Tabella("SELECT arc FROM contacts").Rows(0)(0))
        ' The list page offers the archive, which shows the record.
        Elenco.BottoneArchivi.PerformClick()
        ' Pressing the list's archive button fills BottoniMenuPop with the archives. The one
        ' captioned Old is clicked through the list's own PremoBottonePOP, and the archived row
        ' then shows in the list.
        Dim Archivio = MMain.FM.BottoniMenuPop.Single(Function(V) V.Caption = "Old")
        Elenco.PremoBottonePOP(Archivio, New DevExpress.XtraBars.ItemClickEventArgs(Archivio))
        Assert.Single(Elenco.Tabella.TabellaDati.Select("name='Anna Bianchi'"))

        ' The rebuilt menu lists the archive and the way out of it.
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Assert.Contains(Voci, Function(V) V.Caption = "Old")
        ' Among the ARCHIVIO entries, the one whose tag element 2 is "0" is clicked. The next line
        ' finds arc already 0 in the database before the card is saved, so this command writes the
        ' row itself.
        Premi("ARCHIVIO", Function(T) CStr(T(2)) = "0")
        Assert.Equal(0L, MMain.NT.Sistema.Tabella("SELECT arc FROM contacts").Rows(0)(0))
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Cestino_RipristinaPoiEliminaDefinitivamente()
        Dim D = Scheda()
        ' The GGUID is kept so the same record can be reopened after its card is closed.
        Dim GGUID As String = D.ElencoCampi("gguid")(False)
        Dim Modulo = MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts")
        ' The record is trashed directly through MMain.DB and the list is refreshed. The list then
        ' has no rows, so trashed records leave it.
        Assert.True(MMain.DB.EliminaPerCestino(MMain.NT.Sistema, D, Errore), Errore.MessaggioErrore)
        Assert.True(MMain.FM.AggiornaAnagrafiche(D, Errore), Errore.MessaggioErrore)
        Assert.Empty(Elenco.Tabella.TabellaDati.Rows)
        Assert.True(D.ChiudiDettaglio(Errore), Errore.MessaggioErrore)
        ' The trashed record is reopened by its GGUID. The menu of this card is expected to start
        ' with permanent deletion and then restore.
        D = MMain.FM.AggiungiDettaglio(Nothing, GGUID, Modulo, Nothing, Nothing, Errore)
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Assert.Equal({"ELIMINADEFINITIVAMENTE", "RIPRISTINA"}, Comandi().Take(2).ToArray)
        Premi("RIPRISTINA")
        ' After restore, eli reads 0 and the list shows the row again.
        Assert.Equal(0L, MMain.NT.Sistema.Tabella("SELECT eli FROM contacts").Rows(0)(0))
        Assert.Single(Elenco.Tabella.TabellaDati.Rows)

        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Premi("ELIMINADEFINITIVAMENTE")
        ' After permanent deletion the table has no rows and no tab page holds the card any more.
        Assert.Equal(0, MMain.NT.Sistema.Tabella("SELECT * FROM contacts").Rows.Count)
        Assert.DoesNotContain(MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).SelectMany(Function(P) P.Controls.Cast(Of Control)), Function(C) C Is D)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Chiusura_ConModifiche_ChiedeESalva()
        Dim D = Scheda()
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        ' The value is set through the field's control, so the card counts as changed. The close
        ' menu then offers save-and-close and plain close, in that order.
        D.ElencoCampi("name").Controllo(False) = "Anna Rossi"
        MMain.NT.PulsanteChiudiDettaglio(D, Bottone)
        Assert.Equal({"SALVAECHIUDI", "CHIUDI"}, Comandi())
        Premi("SALVAECHIUDI")
        ' Save-and-close writes the new name to the database, and the list page shows the renamed
        ' row.
        Assert.Equal("Anna Rossi", MMain.NT.Sistema.Tabella("SELECT name FROM contacts").Rows(0)(0))
        Assert.Single(Elenco.Tabella.TabellaDati.Select("name='Anna Rossi'"))
        Chiudi()
    End Sub

    <Fact>
    Public Sub ArchivioRipristinoEliminazione_SeIlDatabaseRifiuta_MostranoLErrore()
        Dim D = Scheda()
        ' The card is the current one, as its window makes it when activated.
        MMain.DettaglioAttuale = D
        ' Closing the connection makes every later database call fail, so each of the three
        ' commands below meets a refused database.
        MMain.NT.Sistema.CN.Close()
        ' The entry is built by hand, without the menu. Its tag is card, command and argument,
        ' here archive number "1", the same layout the pop-up's entries carry.
        Dim Voce As New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {D, "ARCHIVIO", "1"}}
        MMain.NT.PremoBottonePOPDettaglio(Voce, New DevExpress.XtraBars.ItemClickEventArgs(Voce))
        ' After the failure the card is not marked as changed, and the status button does not show
        ' the archived message.
        Assert.False(D.MODATT)
        Assert.NotEqual(MMain.NT.TR("CARDARCHIVED"), MMain.FM.NavButton2.Caption)
        Voce.Tag = New Object() {D, "RIPRISTINA"}
        MMain.NT.PremoBottonePOPDettaglio(Voce, New DevExpress.XtraBars.ItemClickEventArgs(Voce))
        Assert.NotEqual(MMain.NT.TR("RESTOREDCARD"), MMain.FM.NavButton2.Caption)
        ' A refused permanent deletion leaves the card open and its row in the list.
        Voce.Tag = New Object() {D, "ELIMINADEFINITIVAMENTE"}
        MMain.NT.PremoBottonePOPDettaglio(Voce, New DevExpress.XtraBars.ItemClickEventArgs(Voce))
        Assert.Contains(D, Schede())
        Assert.Single(Elenco.Tabella.TabellaDati.Rows)
        ' The connection is reopened and the current card cleared before Chiudi, so closing the
        ' windows can reach the database and the shared MMain no longer points at this card.
        MMain.NT.Sistema.CN.Open()
        MMain.DettaglioAttuale = Nothing
        Chiudi()
    End Sub

    <Fact>
    Public Sub DuplicaInAltraTabella_PrendeIlContatoreDellaDestinazione()
        Dim D = Scheda(Sub(J)
                           ' A second table, leads, gets one text field, name. Its sync_box row L7
                           ' gives it an existing record with ind 7, the counter the copy must
                           ' continue from.
                           CType(J("tables"), JArray).Add(New JObject From {{"gguid", "t-leads"}, {"ind", 2}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "leads"}, {"tablelabel", "Leads"}, {"tabletype", 0}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"syncyes", -1}, {"syncsel", -1}, {"param", "{}"}})
                           CType(J("fields"), JArray).Add(New JObject From {{"gguid", "f-leads"}, {"ind", 10}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "leads"}, {"fieldname", "name"}, {"fieldlabel", "Name"}, {"fieldtype", 1}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", "{}"}})
                           CType(J("sync_box"), JArray).Add(New JObject From {{"tablename", "leads"}, {"gguid", "L7"}, {"command", "insert"}, {"cvalues", New JObject From {{"ind", 7}, {"eli", 0}, {"name", "Old lead"}}}})
                       End Sub)
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        MMain.NT.Sistema.Cloud = True
        MMain.NT.ControllaChiavi(MMain.NT.Sistema)
        ' An entry of label and table name in TabelleDuplicazioni makes the menu offer duplication
        ' into leads. Premi below picks that entry by element 1 of the array held in the tag's
        ' element 2.
        D.TabelleDuplicazioni.Add(New Object() {"Leads", "leads"})
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        ' The windows open before duplicating are noted, so the copy can be found as the one new
        ' card.
        Dim Prima = Schede()
        Premi("DUPLICA", Function(T) CStr(CType(T(2), Object())(1)) = "leads")
        Dim Copia As IDettaglio = Schede.Except(Prima).Single
        Assert.Equal("leads", Copia.NomeTabella)
        Assert.Equal("Anna Bianchi", Copia.ElencoCampi("name")(False))
        ' The copy's ind is 8: the only lead has ind 7, so the copy takes the destination's next
        ' number, not the next number of contacts.
        Assert.Equal(8, CInt(Copia.ElencoCampi("ind")(False)))
        Assert.True(Copia.Salva(Errore), Errore.MessaggioErrore)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Espressione_CheFallisce_NonBloccaLaScheda()
        ' The added field calc is a decimal number with the expression "[phone] * 2". It is
        ' recomputed when phone changes, so 12 gives 24.
        Dim D = Scheda(Sub(J) CType(J("fields"), JArray).Add(New JObject From {{"gguid", "f-calc"}, {"ind", 90}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", "calc"}, {"fieldlabel", "Calc"}, {"fieldtype", CInt(CDati.TipoCampo.NumeroVirgola)}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", "{""exp"":""[phone] * 2""}"}}))
        D.ElencoCampi("phone").Controllo(False) = "12"
        Assert.Equal(24, CDbl(D.ElencoCampi("calc")(False)))
        ' The text "a b" makes the expression fail. The test requires only that the next valid
        ' value, 3, brings calc to 6 and that the card still saves.
        D.ElencoCampi("phone").Controllo(False) = "a b"
        D.ElencoCampi("phone").Controllo(False) = "3"
        Assert.Equal(6, CDbl(D.ElencoCampi("calc")(False)))
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Chiudi()
    End Sub

    <Fact>
    Public Sub RigheDellaTabella_CopiaIncollaModificaEdElimina()
        Dim D = Scheda()
        ' A grid is put on the card and given a hand-built DataTable with one row. All its columns
        ' are strings except ind and NN.
        Dim Tabella As New CTabella With {.Dock = DockStyle.Fill, .Dettaglio = D}
        CType(D, Control).Controls.Add(Tabella)
        Dim Dati As New DataTable
        For Each C In {"gguid", "cat", "gguid_cat", "price", "pmod"}
            Dati.Columns.Add(C, GetType(String))
        Next
        Dati.Columns.Add("ind", GetType(Integer))
        Dati.Columns.Add("NN", GetType(Boolean))
        Dati.Rows.Add("r1", "Shoes", "node-1", "10", "", 1, False)
        Tabella.TabellaDati = Dati
        ' cat is registered as a tree field and price as a text field. The pasted row's assertion
        ' shows that cat's link column, gguid_cat, is copied along with it.
        Tabella.ElencoCampi.Add("cat", New CDati.CCampoControllo With {.NomeCampo = "cat", .TipoCampo = CDati.TipoCampo.Albero})
        Tabella.ElencoCampi.Add("price", New CDati.CCampoControllo With {.NomeCampo = "price", .TipoCampo = CDati.TipoCampo.Testo})
        Application.DoEvents()

        ' The row menu copies the row and pastes it after the focused one, tree link and all.
        Tabella.VistaGriglia.FocusedRowHandle = 0
        ' The row menu is built again before each command, because Premi reads whatever
        ' BottoniMenuPop holds at that moment.
        MMain.NT.ClickDestroRigaDettaglioTabella(Tabella, Dati.Rows(0), False, Nothing)
        Premi("COPIARIGHETABELLA")
        MMain.NT.ClickDestroRigaDettaglioTabella(Tabella, Dati.Rows(0), False, Nothing)
        Premi("INCOLLARIGHETABELLA")
        Assert.Equal(2, Dati.Rows.Count)
        Assert.Equal({"Shoes", "node-1"}, {Dati.Rows(1)("cat"), Dati.Rows(1)("gguid_cat")})

        ' A +% modifier marks the selected rows.
        Tabella.ModificatoriValori.Add(New JObject From {{"DESC", "Price"}, {"CPMOD", "[pmod]"}})
        ' The +% modifier writes into the column named by CPMOD. Typing 2,5 and choosing
        ' MOD_AUMENTAPER stores "PP2.5" in the focused row 1, so the comma input is stored with a
        ' dot.
        Tabella.VistaGriglia.FocusedRowHandle = 1
        MMain.NT.PulsanteModificatoriTabella(Tabella)
        QuandoSiApre(Of FInputBox)(Sub(F)
                                       F.TextBox1.Text = "2,5"
                                       F.Button2.PerformClick()
                                   End Sub)
        Premi("MOD_AUMENTAPER")
        Assert.Equal("PP2.5", Dati.Rows(1)("pmod"))

        MMain.NT.ClickDestroRigaDettaglioTabella(Tabella, Dati.Rows(1), False, Nothing)
        Premi("ELIMINARIGHEDETTAGLIO")
        ' Dati.Select() with no filter leaves out rows in the Deleted state, so it counts the rows
        ' left after the delete.
        Assert.Equal(1, Dati.Select().Length)

        ' A row added with the grid's Add, its tree link empty, is copied and pasted too (E293).
        Tabella.AggiungiRiga(False)("price") = "7"
        MMain.NT.ClickDestroRigaDettaglioTabella(Tabella, Dati.Rows(1), False, Nothing)
        Premi("COPIARIGHETABELLA")
        MMain.NT.ClickDestroRigaDettaglioTabella(Tabella, Dati.Rows(1), False, Nothing)
        Premi("INCOLLARIGHETABELLA")
        ' The prices read 10, 7, 7: the first row, the row added with the grid's Add, and its
        ' pasted copy.
        Assert.Equal({"10", "7", "7"}, Dati.Rows.Cast(Of DataRow).Select(Function(R) R("price")).ToArray)

        ' A right click on a row of the selection keeps the selection: two rows are copied and pasted, then deleted.
        Dim Griglia As DataGridView = Tabella.VistaGriglia.GridControl.Controls.OfType(Of DataGridView).First(Function(V) V.Dock = DockStyle.Fill)
        ' Clic sends a mouse press to the centre of the cell in the first visible column of the
        ' given row.
        Dim Clic = Sub(Riga As Integer, Tasto As MouseButtons)
                       Dim R As Rectangle = Griglia.GetCellDisplayRectangle(Griglia.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index, Riga, False)
                       ' OnMouseDown is protected, so it is called by reflection with the cell's
                       ' centre, the way a real press reaches the grid.
                       GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Griglia, {New MouseEventArgs(Tasto, 1, R.X + R.Width \ 2, R.Y + R.Height \ 2, 0)})
                       Application.DoEvents()
                   End Sub
        Dim ClickDestro = Sub(Riga As Integer) Clic(Riga, MouseButtons.Right)
        Griglia.Rows(0).Selected = True
        Griglia.Rows(1).Selected = True
        ' Rows 0 and 1 are selected and row 1 is right-clicked. Because the clicked row is inside
        ' the selection, both rows stay selected and both are copied.
        ClickDestro(1)
        Premi("COPIARIGHETABELLA")
        Griglia.ClearSelection()
        Tabella.VistaGriglia.FocusedRowHandle = 2
        ' With the selection cleared and row 2 focused, the two copied rows (10 and 7) are pasted
        ' after the third row, giving 10, 7, 7, 10, 7.
        ClickDestro(2)
        Premi("INCOLLARIGHETABELLA")
        Assert.Equal({"10", "7", "7", "10", "7"}, Dati.Rows.Cast(Of DataRow).Select(Function(R) R("price")).ToArray)
        ' A click on a cell, then Ctrl+click on another row's cell (Ctrl held in Mono's key state), selects both rows.
        Dim Driver As Object = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetField("driver", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim Tastiera As Object = Driver.GetType.GetField("Keyboard", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        ' The key-state table is reached by reflection through the keyboard object of the
        ' platform's driver, so a held Ctrl can be faked without a real keyboard.
        Dim StatoTasti As Byte() = Tastiera.GetType.GetField("key_state_table", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Tastiera)
        Clic(1, MouseButtons.Left)
        ' The Ctrl byte is set only around the second click and put back to 0 right after, so Ctrl
        ' counts as held for that click alone.
        StatoTasti(Keys.ControlKey) = &H80
        Clic(3, MouseButtons.Left)
        StatoTasti(Keys.ControlKey) = 0
        ' Rows 1 and 3 are selected, holding 7 and 10. A right click inside the selection, then
        ' delete, leaves 10, 7, 7.
        ClickDestro(3)
        Premi("ELIMINARIGHEDETTAGLIO")
        Assert.Equal({"10", "7", "7"}, Dati.Rows.Cast(Of DataRow).Select(Function(R) R("price")).ToArray)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Stampa_RiempieICampiEApreLAnteprima()
        ' A currency of a column the card lacks prints its zero by its JSON mask; an empty date prints nothing; a total with cents keeps every digit.
        Dim Corpo As String = "ZTXDOC1" & vbLf & "Dear " & ChrW(1) & "{""NC"":""name"",""TC"":1,""MS"":""""}" & ChrW(2) & "x" & ChrW(3) & " " &
            ChrW(1) & "{""NC"":""nosuch"",""TC"":5,""MS"":""{\""ND\"":\""c2\"",\""CU1\"":\""en-US\""}""}" & ChrW(2) & "x" & ChrW(3) &
            ChrW(1) & "{""NC"":""birthday"",""TC"":4,""MS"":""data""}" & ChrW(2) & "x" & ChrW(3) & " " &
            ChrW(1) & "{""NC"":""total"",""TC"":5,""MS"":""""}" & ChrW(2) & "x" & ChrW(3) & "."
        ' The print body is stored in the print's param under body, as Base64 of the UTF-16 bytes
        ' that Encoding.Unicode gives.
        Dim Param As String = New JObject From {{"body", Convert.ToBase64String(Text.Encoding.Unicode.GetBytes(Corpo))}}.ToString
        Dim D = Scheda(Sub(J)
                           CType(J("sync_box"), JArray).Add(New JObject From {{"tablename", "so_prints"}, {"gguid", "P1"}, {"command", "insert"}, {"cvalues", New JObject From {{"ind", 1}, {"eli", 0}, {"tablename", "contacts"}, {"printname", "Letter"}, {"printtype", 0}, {"param", Param}}}})
                           CType(J("fields"), JArray).Add(New JObject From {{"gguid", "f-total"}, {"ind", 90}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", "total"}, {"fieldlabel", "Total"}, {"fieldtype", CInt(CDati.TipoCampo.Valuta)}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", "{}"}})
                       End Sub)
        ' The total 1234567.89 checks that every digit and the cents reach the print. The
        ' assertion expects it in the two-decimal currency format of it-IT.
        D.ElencoCampi("total")(False) = 1234567.89
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Premi("STAMPA")
        ' Single fails the test unless exactly one print preview window is open after the command.
        Dim Anteprima As FAnteprimaStampa = Application.OpenForms.OfType(Of FAnteprimaStampa).Single
        Assert.Equal("Dear Anna Bianchi $0.00 " & 1234567.89.ToString("c2", New Globalization.CultureInfo("it-IT")) & ".", Anteprima.Testo.Text)
        ' The preview's mail list holds the card's email address, the only one on the card.
        Assert.Equal({"anna@mail.example"}, Anteprima.ElencoMail)
        Anteprima.Close()
        Chiudi()
    End Sub

    <Fact>
    Public Sub CampoPulsante_ImpostaUnCampoECalcolaUnEspressione()
        Dim Campo = Function(Nome As String, Tipo As CDati.TipoCampo, Param As String) New JObject From {{"gguid", "f-" & Nome}, {"ind", 90}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", Nome}, {"fieldlabel", Nome}, {"fieldtype", CInt(Tipo)}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", Param}}
        ' The button's two actions run in order. Type 3 sets phone to 555, then type 4 computes
        ' calc from it, so calc = 555 × 2 = 1110. Reversed, calc would read the old phone.
        Dim Azioni As String = "{""actions"":[{""type"":3,""param"":""[phone]=555""},{""type"":4,""param"":""[calc]=[phone]*2""}]}"
        Dim D = Scheda(Sub(J)
                           CType(J("fields"), JArray).Add(Campo("calc", CDati.TipoCampo.NumeroVirgola, "{}"))
                           CType(J("fields"), JArray).Add(Campo("btn", CDati.TipoCampo.Pulsante, Azioni))
                       End Sub)
        MMain.NT.PulsanteAzioniPulsante(D, D.ElencoCampi("btn"))
        Assert.Equal("555", D.ElencoCampi("phone")(False))
        Assert.Equal(1110, CDbl(D.ElencoCampi("calc")(False)))
        ' Running the actions marks the card as changed, so Salva below has something to write.
        Assert.True(D.MODATT)
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Chiudi()
    End Sub

    ''' <summary>A Lua function of the table is offered in the card's actions menu and runs on the card; a row function of a grid on the card, in the grid's Scripts menu, on its row.</summary>
    <Fact>
    Public Sub FunzioneLua_DalMenuAzioniSiEsegue()
        Dim D = Scheda(Sub(J)
                           ' Two scripts are added to so_scriptslua. Greet is a card action on
                           ' contacts and prints its card's table name; Row is a row action on the
                           ' table lines and prints its grid's table name.
                           CType(J("sync_box"), JArray).Add(New JObject From {{"tablename", "so_scriptslua"}, {"gguid", "S1"}, {"command", "insert"}, {"cvalues", New JObject From {{"ind", 1}, {"eli", 0}, {"tablename", "contacts"}, {"scriptname", "Greet"}, {"scripttype", CInt(CPocketSell.TipoScript.AzioneScheda)}, {"scriptbody", "print('hello ' .. dataview.Dettaglio.NomeTabella)"}, {"scriptenable", -1}, {"scriptclient", 1}}}})
                           CType(J("sync_box"), JArray).Add(New JObject From {{"tablename", "so_scriptslua"}, {"gguid", "S2"}, {"command", "insert"}, {"cvalues", New JObject From {{"ind", 2}, {"eli", 0}, {"tablename", "lines"}, {"scriptname", "Row"}, {"scripttype", CInt(CPocketSell.TipoScript.AzioneRigaTabella)}, {"scriptbody", "print('hello row of ' .. tableview.Tabella.NomeTabella)"}, {"scriptenable", -1}, {"scriptclient", 1}}}})
                       End Sub)
        Dim Bottone As New Button
        CType(D, Control).Controls.Add(Bottone)
        ' A multiline TextBox is set as the Lua console, so the text the scripts print can be
        ' asserted.
        MMain.LUA.TestoConsole = New TextBox With {.Multiline = True}
        MMain.NT.PulsanteAzioniDettaglio(D, Bottone)
        Assert.Contains(Voci, Function(V) V.Caption = "Greet")
        Premi("SCRIPTLUA")
        Assert.Contains("hello contacts", MMain.LUA.TestoConsole.Text)
        ' The grid is named lines to match Row's tablename, so its Scripts button offers that
        ' script.
        Dim Tabella As New CTabella With {.NomeTabella = "lines", .Dettaglio = D}
        CType(D, Control).Controls.Add(Tabella)
        ' The button tagged SCRIPT opens the grid's script menu. Premi then clicks the
        ' SCRIPTTABELLALUA entry in it.
        Tabella.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "SCRIPT").PerformClick()
        Premi("SCRIPTTABELLALUA")
        Assert.Contains("hello row of lines", MMain.LUA.TestoConsole.Text)
        Chiudi()
    End Sub

    ''' <summary>The SQL console's export asks for a file and writes the grid there (CSV with ";").</summary>
    <Fact>
    Public Sub EsportaGriglia_ScriveIlFileScelto()
        Scheda()
        Dim Console As New CSQL
        ' PremiBottone is non-public on ButtonEdit and is called by reflection with the button at
        ' the given index. Index 0 is pressed after the query is typed, and index 1 starts the
        ' export.
        Dim Premi = Sub(Indice As Integer) GetType(DevExpress.XtraEditors.ButtonEdit).GetMethod("PremiBottone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Console.ButtonEdit1, {Console.ButtonEdit1.Properties.Buttons(Indice)})
        Console.ButtonEdit1.Text = "SELECT name, email FROM contacts"
        Premi(0)
        Dim Uscita As String = Path.Combine(Cartella, "contacts.csv")
        ' The export shows a modal file dialog and Premi(1) does not return until it closes. A
        ' timer checking every 100 ms finds the dialog by its SELECTFILENAME title, fills in the
        ' path and accepts, and stops itself on the first hit so it acts once.
        Dim Attesa As New Timer With {.Interval = 100}
        AddHandler Attesa.Tick, Sub()
                                    Dim F As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(X) X.Visible AndAlso X.Text = MMain.NT.TR("SELECTFILENAME"))
                                    If IsNothing(F) Then Exit Sub
                                    Attesa.Stop()
                                    Dim Nome As ComboBox = Nothing
                                    Dim Cerca As Action(Of Control) = Nothing
                                    ' The search goes through every nested control. If several
                                    ' combo boxes end with "_Data", the last one found is used.
                                    Cerca = Sub(C)
                                                For Each X As Control In C.Controls
                                                    If TypeOf X Is ComboBox AndAlso X.Text.EndsWith("_Data") Then Nome = X
                                                    Cerca(X)
                                                Next
                                            End Sub
                                    Cerca(F)
                                    Nome.Text = Uscita
                                    CType(F.AcceptButton, Button).PerformClick()
                                End Sub
        Attesa.Start()
        Premi(1)
        Assert.Equal(MMain.NT.TR("EXPORTDATACOMPLETE"), MMain.FM.NavButton2.Caption)
        ' The file holds the row's two columns joined by ";", the CSV separator this export uses.
        Assert.Contains("Anna Bianchi;anna@mail.example", File.ReadAllText(Uscita))
        Chiudi()
    End Sub

    ''' <summary>The floating card asks to save before it closes with changes, then reopens at the size it was left at; the list shows the saved record, with its file's name and its picture.</summary>
    <Fact>
    Public Sub SchedaMobile_ChiedeDiSalvareERiapreAllaSuaDimensione()
        ' ind is 90 plus the field type, so the file field and the picture field get different
        ' positions.
        Dim Campo = Function(Nome As String, Etichetta As String, Tipo As CDati.TipoCampo) New JObject From {{"gguid", "f-" & Nome}, {"ind", 90 + Tipo}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", Nome}, {"fieldlabel", Etichetta}, {"fieldtype", CInt(Tipo)}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", "{}"}}
        Dim D = Scheda(Sub(J)
                           CType(J("fields"), JArray).Add(Campo("attachment", "Attachment", CDati.TipoCampo.File))
                           CType(J("fields"), JArray).Add(Campo("photo", "Photo", CDati.TipoCampo.Immagine))
                       End Sub)
        Dim GGUID As String = D.ElencoCampi("gguid")(False)
        Dim F As FDettaglioA = CType(CType(D, Control).FindForm, FDettaglioA)
        ' The window is resized so the reopened card can be checked against 640×420.
        F.Size = New Size(640, 420)
        D.ElencoCampi("name").Controllo(False) = "Anna Rossi"
        ' The file field's button picks a file in its dialog.
        File.WriteAllText(Path.Combine(Cartella, "att1.txt"), "first")
        ' Scegli arms a 100 ms timer before the modal Open dialog appears. The timer finds the
        ' visible window titled Open, types the file's full path into its editable combo box and
        ' accepts.
        Dim Scegli = Sub(NomeFile As String)
                         Dim Attesa As New Timer With {.Interval = 100}
                         AddHandler Attesa.Tick, Sub()
                                                     Dim Dialogo As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(X) X.Visible AndAlso X.Text = "Open")
                                                     If IsNothing(Dialogo) Then Exit Sub
                                                     Attesa.Stop()
                                                     Dialogo.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = Path.Combine(Cartella, NomeFile)
                                                     CType(Dialogo.AcceptButton, Button).PerformClick()
                                                 End Sub
                         Attesa.Start()
                     End Sub
        Scegli("att1.txt")
        Dim Bottone = CType(D.ElencoCampi("attachment").Controllo, CFile).TextEdit1
        ' The file field's first button is pressed by reflection. It opens the dialog that the
        ' timer armed just above answers.
        GetType(DevExpress.XtraEditors.ButtonEdit).GetMethod("PremiBottone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Bottone, {Bottone.Properties.Buttons(0)})
        ' Closing a changed floating card shows the close menu instead of closing. Save-and-close
        ' then takes the window out of MMain.FormAttivi.
        F.Close()
        Assert.Equal({"SALVAECHIUDI", "CHIUDI"}, Comandi())
        Premi("SALVAECHIUDI")
        Assert.DoesNotContain(F, MMain.FormAttivi)
        Assert.Equal("Anna Rossi", MMain.NT.Sistema.Tabella("SELECT name FROM contacts").Rows(0)(0))
        Dim Colonna = Elenco.Tabella.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.Caption = "Attachment")
        ' The list's Attachment column shows only the file's name, not its path.
        Assert.Equal("att1.txt", Elenco.Tabella.TabellaDati.Rows(0)(Colonna.FieldName))
        Dim Di = MMain.FM.AggiungiDettaglio(Nothing, GGUID, MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts"), Nothing, Nothing, Errore)
        ' Reopening the same record gives a window of the size it was closed at.
        Assert.Equal(New Size(640, 420), CType(Di, Control).FindForm.Size)
        Assert.Equal("att1.txt", CType(Di.ElencoCampi("attachment").Controllo, CFile).TextEdit1.Text)
        ' A new card's picture, picked with a double click, is stored as a thumbnail, which the list's picture column shows.
        Dim Dn = MMain.FM.AggiungiDettaglio(Nothing, "", MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts"), Nothing, Nothing, Errore)
        Dn.ElencoCampi("name").Controllo(False) = "Luca Verdi"
        ' A 40×30 red bitmap is saved as PNG in the test folder so the Open dialog can pick it.
        Using Rosso As New Bitmap(40, 30)
            Graphics.FromImage(Rosso).Clear(Color.Red)
            Rosso.Save(Path.Combine(Cartella, "red.png"), Imaging.ImageFormat.Png)
        End Using
        Scegli("red.png")
        ' OnDoubleClick is protected, so the picture editor's double click is raised by
        ' reflection. It opens the dialog that Scegli answers.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(CType(Dn.ElencoCampi("photo").Controllo, CImmagine).TextEdit1, {EventArgs.Empty})
        Assert.True(Dn.Salva(Errore), Errore.MessaggioErrore)
        ' After saving, the thumb_photo column holds bytes, the stored thumbnail.
        Assert.IsType(Of Byte())(MMain.NT.Sistema.Tabella("SELECT thumb_photo FROM contacts WHERE gguid=?", Dn.ElencoCampi("gguid")(False)).Rows(0)(0))
        Dim Foto = Elenco.Tabella.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.Caption = "Photo")
        Assert.Equal(GetType(Byte()), Elenco.Tabella.TabellaDati.Columns(Foto.FieldName).DataType)
        Using Miniatura As Image = Image.FromStream(New MemoryStream(CType(Elenco.Tabella.TabellaDati.Select("gguid='" & Dn.ElencoCampi("gguid")(False) & "'")(0)(Foto.FieldName), Byte())))
            ' The list's Photo column is typed as a byte array, and decoding it gives an image
            ' whose pixel (5,5) is red, so the list shows the thumbnail of the picked picture.
            Assert.Equal(Color.Red.ToArgb, CType(Miniatura, Bitmap).GetPixel(5, 5).ToArgb)
        End Using
        Chiudi()
    End Sub

    ''' <summary>A new document whose picture and signature stand in a lower section's rows joins the list with their thumbnails.</summary>
    <Fact>
    Public Sub SchedaDocumento_ImmaginiNellaSezioneVerticale_EntranoNellElenco()
        Dim Campo = Function(Nome As String, Tipo As CDati.TipoCampo) New JObject From {{"gguid", "f-" & Nome}, {"ind", 90 + Tipo}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts"}, {"fieldname", Nome}, {"fieldlabel", Nome}, {"fieldtype", CInt(Tipo)}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", "{""PAN"":""-4""}"}}
        Scheda(Sub(J)
                   ' The contacts table is turned into a document module, and a contacts_rows
                   ' table is added beside it.
                   J("tables")(0)("tabletype") = CInt(CDati.TipoModulo.Documento)
                   CType(J("tables"), JArray).Add(New JObject From {{"gguid", "t-rows"}, {"ind", 2}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", "contacts_rows"}, {"tablelabel", "Rows"}, {"tabletype", 0}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"syncyes", -1}, {"syncsel", -1}, {"param", "{}"}})
                   CType(J("fields"), JArray).Add(Campo("photo", CDati.TipoCampo.Immagine))
                   CType(J("fields"), JArray).Add(Campo("sign", CDati.TipoCampo.Firma))
               End Sub)
        Dim Dn = MMain.FM.AggiungiDettaglio(Nothing, "", MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts"), Nothing, Nothing, Errore)
        Dn.ElencoCampi("name").Controllo(False) = "Luca Verdi"
        Using Rosso As New Bitmap(40, 30)
            Graphics.FromImage(Rosso).Clear(Color.Red)
            For Each Nome In {"photo", "sign"}
                ' Each field gets a JSON value with gguidfile and nomefile, and the bitmap is set
                ' directly on its CRigaVerticale control instead of through a dialog.
                Dn.ElencoCampi(Nome)(False) = "{""gguidfile"":""" & Nome & "1"",""nomefile"":""red.png""}"
                CType(Dn.ElencoCampi(Nome).Controllo, CRigaVerticale).Immagine = Rosso
            Next
            ' Salva runs inside the Using block while the bitmap given to both controls is still
            ' alive. The list row is then expected to hold both thumbnails as bytes.
            Assert.True(Dn.Salva(Errore), Errore.MessaggioErrore)
        End Using
        Dim Riga As DataRow = Elenco.Tabella.TabellaDati.Select("gguid='" & Dn.ElencoCampi("gguid")(False) & "'").Single
        Assert.IsType(Of Byte())(Riga("thumb_photo"))
        Assert.IsType(Of Byte())(Riga("thumb_sign"))
        Chiudi()
    End Sub

    ''' <summary>The field picker lists the table's fields and gives back the one picked.</summary>
    <Fact>
    Public Sub SceltaCampo_DaIlCampoScelto()
        Scheda()
        Dim T As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, "contacts")
        Dim Scelto As String = ""
        ' The handler focuses row 1 of the picker, notes its nomecampo and presses OK. The result
        ' is expected to be ListaCampi(1), so the picker lists the fields in ListaCampi order.
        QuandoSiApre(Of FSceltaSuTabella)(Sub(F)
                                              F.CTabella1.VistaGriglia.FocusedRowHandle = 1
                                              Scelto = F.CTabella1.VistaGriglia.GetDataRow(1)("nomecampo")
                                              F.SimpleButtonOK.PerformClick()
                                          End Sub)
        ' The field objects are passed in ListaCampi order, read from the CTabellaDB made for
        ' contacts.
        Assert.Equal(T.ListaCampi(1), MMain.NT.SceltaCampo("contacts", T.ListaCampi.Select(Function(N) T.Campi(N)).ToList))
        Assert.Equal(T.ListaCampi(1), Scelto)
        Chiudi()
    End Sub

    ''' <summary>Closing the main window saves the settings, backs the database file up when asked to, and closes the database.</summary>
    <Fact>
    Public Sub ChiusuraProgramma_FaIlBackupEChiudeIlDatabase()
        Scheda()
        Dim S As CSistema = MMain.NT.Sistema
        ' With a backup folder and TipoBackup 1, closing the main window is expected to write bk_
        ' plus NomeSistema plus .zip there, holding only the database file, and to leave CN set to
        ' Nothing.
        S.CartellaBackup = Cartella
        S.TipoBackup = 1
        MMain.FM.Close()
        ' MMain.FM is cleared so Chiudi only disposes what is left and returns early.
        MMain.FM = Nothing
        Using Z As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(Path.Combine(Cartella, "bk_" & S.NomeSistema & ".zip"))
            Assert.Equal(Path.GetFileName(S.PercorsoDataBase), Z.Entries.Single.FileName)
        End Using
        Assert.Null(S.CN)
        Chiudi()
    End Sub

    ''' <summary>Closing the main window with a changed card asks first; cancelled, the window stays and its closing scripts don't run.</summary>
    <Fact>
    Public Sub ChiusuraProgramma_Annullata_NonEsegueLaChiusura()
        Dim D = Scheda()
        D.ElencoCampi("name").Controllo(False) = "Anna Rossi"
        ' The closing script sets the Lua global chiuso to 1. It is put in the system's script
        ' index under the key that closing the program runs, so the test can see whether closing
        ' went ahead.
        Dim Script As CLUA.CScriptLUA = MMain.LUA.GeneraScript("c1", "chiuso = 1", CPocketSell.TipoScript.ChiusuraProgramma, Errore)
        MMain.NT.Sistema.IndiceScriptLUA("**" & MMain.NomeProgramma & "-28") = New List(Of CLUA.CScriptLUA) From {Script}
        ' Button1 of the message answers the question about the changed card. The window stays
        ' visible and chiuso is still unset, so that button cancels the close before the closing
        ' scripts run.
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Button1.PerformClick())
        MMain.FM.Close()
        Assert.True(MMain.FM.Visible)
        Assert.Null(Script.Script.Globals("chiuso"))
        ' With the card no longer marked changed, Chiudi closes without asking. The closing script
        ' then runs, and its global comes back as the Double 1.0.
        D.MODATT = False
        Chiudi()
        Assert.Equal(1.0, Script.Script.Globals("chiuso"))
    End Sub

    ''' <summary>On a database without reports the service map section stays out, and no error shows.</summary>
    <Fact>
    Public Sub Mappa_SenzaRapportiniNonMostraErrori()
        Scheda()
        ' The status caption is noted before the sections load. An error shown while loading would
        ' have replaced it, so the caption must be unchanged afterwards.
        Dim Stato As String = MMain.FM.NavButton2.Caption
        MMain.NT.Sistema.CaricaSezioniEsterne(Errore)
        ' With no reports in the database, loading the external sections adds no CSezioneMappa.
        Assert.DoesNotContain(MMain.NT.Sistema.ListaSezioniEsterne.Values, Function(S) TypeOf S Is CSezioneMappa)
        Assert.Equal(Stato, MMain.FM.NavButton2.Caption)
        Chiudi()
    End Sub

End Class
