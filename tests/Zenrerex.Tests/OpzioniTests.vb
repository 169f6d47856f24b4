Imports System.IO

''' <summary>The users and settings panels of the options page on a new local system, as COpzioni loads them and FMain saves them.</summary>
Public Class OpzioniTests

    ''' <summary>
    ''' Each test instance gets its own temporary program folder, named with a GUID in "N" form.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-options-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore
    ''' <summary>
    ''' One password serves both the account and the local system built for it.
    ''' </summary>
    Private Const Password As String = "Strong-Pass-123"

    Public Sub New()
        ' Every test starts from a new program in Cartella and a system that SistemaConClienti
        ' builds for the account. Later tests find a clienti table with the fields nome and prezzo
        ' in it.
        NuovoProgramma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "anna@mail.example", .PasswordAccount = Password}
        SistemaConClienti(Account, Password, Errore)
    End Sub

    <Fact>
    Public Sub UtenteLocale_AggiuntoESalvato_SiRicaricaConLeSueOpzioni()
        ' The owner, who sees the first user's row as well.
        MMain.NT.Sistema.Amministratore = True
        ' The main window is built before the panel. At the end it is disposed and the connection
        ' closed, as in each test that creates it.
        MMain.FM = New FMain
        Dim P As New CEditorUtenti
        Assert.True(P.CaricaUtenti(Errore), Errore.MessaggioErrore)
        ' A cloud user with the server's id 2, the id the new local user gets too.
        Assert.True(MMain.NT.Sistema.EseguiSQL("INSERT INTO so_users (gguid,id,username,categories,[param]) VALUES ('b2',2,'bruno@mail.example',0,'{}')", Errore, "", False), Errore.MessaggioErrore)
        ' SenzaNomeRifiutato becomes True only if, after the first OK, ValoriControllati is False
        ' and ChiusoConX is True, the state the window keeps when it refuses the values.
        Dim SenzaNomeRifiutato As Boolean = False
        QuandoSiApre(Of FSceltaSuVGriglia)(Sub(F)
                                              F.Valore("P1") = "Luca#2026pass"
                                              F.Valore("P2") = "Luca#2026pass"
                                              ' Without a user name, OK keeps the window open.
                                              F.SimpleButton2.PerformClick()
                                              SenzaNomeRifiutato = Not F.ValoriControllati AndAlso F.ChiusoConX
                                              ' With both names filled in, the second OK accepts
                                              ' the values.
                                              F.Valore("NOME") = "luca"
                                              F.Valore("NOME2") = "Luca Rossi"
                                              ' No initials: they are optional.
                                              F.SimpleButton2.PerformClick()
                                          End Sub)
        ' The add button is found by its Tag. Its click opens the dialog, which the timer armed
        ' above then answers.
        P.CTabella1.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "AGGIUNGI").PerformClick()
        Assert.True(SenzaNomeRifiutato)
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)

        Dim Riga As DataRow = MMain.NT.Sistema.Tabella("SELECT * FROM so_localusers WHERE username='luca'").Rows(0)
        ' The new local user takes id 2, the cloud user's id, and is stored with admin 0.
        Assert.Equal(2L, Riga("id"))
        Assert.Equal(0L, Riga("admin"))
        ' The password is kept only as a hash, which ControllaPassWordPHP checks against the plain
        ' text.
        Assert.True(MMain.NT.ControllaPassWordPHP("Luca#2026pass", CStr(Riga("password_hash"))))
        ' The cloud user's row keeps its "{}" param: saving the local user leaves so_users as it
        ' was.
        Assert.Equal("{}", MMain.NT.Sistema.Tabella("SELECT [param] FROM so_users WHERE gguid='b2'").Rows(0)(0))
        ' The panel loads the saved user again; the first user's option flags (1) show ticked.
        Assert.True(P.CaricaUtenti(Errore), Errore.MessaggioErrore)
        ' Two rows: the first user and the one just added.
        Assert.Equal(2, P.CTabella1.TabellaDati.Rows.Count)
        ' The column's check editor decides the tick, so IsChecked on the stored value is what the
        ' user sees.
        Dim Base = CType(P.CTabella1.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.FieldName = "opzioni_base").ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)
        Assert.True(Base.IsChecked(P.CTabella1.TabellaDati.Rows(0)("opzioni_base")))
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub Impostazioni_LaLinguaScelta_SiSalvaEIlProgrammaLaRilegge()
        Dim P As New CEditorSettaggi
        Assert.True(P.CaricaSettaggi(Errore), Errore.MessaggioErrore)
        ' Freshly loaded, the panel reports no change.
        Assert.False(P.MODATT)
        ' row32 holds the language.
        P.row32.Properties.Value = "it"
        ' The backup type chosen in the same save, as the list shows it in the language of before.
        P.row24.Properties.Value = MMain.NT.TR("CLOSEPRBACKUP")
        ' The thumbnail size typed in its row's editor: Enter keeps it and the row; a key typed on the row opens the editor
        ' with that key over the value, and Escape drops it.
        Dim F As New Form
        ' The panel is hosted on a shown form so the grid and its cell editors get window handles.
        F.Controls.Add(P)
        F.Show()
        ' VGridControl2 is driven through the DataGridView it contains.
        Dim Griglia As DataGridView = P.VGridControl2.Controls.OfType(Of DataGridView).Single
        ' The thumbnail row is found by its caption in column 0, and its value sits in column 1.
        Dim Riga As Integer = Griglia.Rows.Cast(Of DataGridViewRow).First(Function(R) CStr(R.Cells(0).Value) = P.row48.Properties.Caption).Index
        For Each Tasto In {Keys.Enter, Keys.Escape}
            If Tasto = Keys.Enter Then
                ' Enter pass: a click on the value cell opens the editor, and 200 is set in it.
                ClicCella(Griglia, 1, Riga)
                Griglia.Controls.OfType(Of DevExpress.XtraEditors.BaseEdit).Single.EditValue = 200
            Else
                ' Escape pass: a typed-character message for "1" goes through the grid's own key
                ' handling, as a key press would, and opens the editor with "1" over the value.
                GetType(Control).GetMethod("ProcessKeyEventArgs", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Griglia, {Message.Create(Griglia.Handle, &H102, New IntPtr(AscW("1"c)), IntPtr.Zero)})
            End If
            Dim Editor As DevExpress.XtraEditors.BaseEdit = Griglia.Controls.OfType(Of DevExpress.XtraEditors.BaseEdit).Single
            Assert.Equal(If(Tasto = Keys.Enter, "200", "1"), Editor.Text)
            ' After either key the editor is gone, the row still holds 200 (Escape drops "1"), and
            ' the current row has not moved.
            PremiTasto(Editor.Controls.OfType(Of TextBox).Single, Tasto)
            Assert.Empty(Griglia.Controls.OfType(Of DevExpress.XtraEditors.BaseEdit))
            Assert.Equal(200, CInt(P.row48.Properties.Value))
            Assert.Equal(Riga, Griglia.CurrentCell.RowIndex)
        Next
        ' Leaving the options page asks to save the panel only when it reports a change.
        Assert.True(P.MODATT)
        ' Saving clears MODATT and writes the backup type and the thumbnail size to the system.
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        Assert.False(P.MODATT)
        ' The backup type is compared as the integer of CloseProgramBackup, the form TipoBackup
        ' holds.
        Assert.Equal(CInt(CSistema.TipoBackupSistema.CloseProgramBackup), MMain.NT.Sistema.TipoBackup)
        Assert.Equal(200, MMain.NT.Sistema.DimensioneThumb)
        F.Close()

        ' The next start reads the account store again (MMain.Main).
        MMain.NT.Lingua = "en"
        ' Lingua was set back to "en" first, so "it" can only come from reading the account store
        ' again.
        Assert.NotNull(MMain.NT.CaricaSettaggiMCP(MMain.NT.CNMCP, Errore))
        Assert.Equal("it", MMain.NT.Lingua)
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub Costanti_UnaNuovaCostanteSiSalvaEPoiSiElimina()
        MMain.FM = New FMain
        ' This panel is also hosted on a shown form, so its grid buttons and rows behave as on
        ' screen.
        Dim P As New CEditorCostanti With {.Dock = DockStyle.Fill}
        Dim F As New Form
        F.Controls.Add(P)
        F.Show()
        Assert.True(P.CaricaCostanti(Errore), Errore.MessaggioErrore)
        ' Bottone finds a panel button by its Tag, where each grid button keeps its verb.
        Dim Bottone = Function(Verbo As String) P.CTabella2.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = Verbo)
        Bottone("AGGIUNGI").PerformClick()
        ' The add button put the new row at index 0, which then gets a key and a value.
        P.CTabella2.TabellaDati.Rows(0)("constantkey") = "VAT"
        P.CTabella2.TabellaDati.Rows(0)("constantvalue") = "22"
        Assert.True(P.MODATT)
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        ' Once saved, the constant is read back under its key with a "$" prefix: "$VAT" gives
        ' "22".
        Assert.Equal("22", MMain.DB.Costanti("$VAT"))
        ' Exactly one live row (eli=0) holds it.
        Assert.Equal(1, MMain.NT.Sistema.Tabella("SELECT * FROM so_constant WHERE constantkey='VAT' AND eli=0").Rows.Count)

        ' The user selects the row and deletes it.
        P.CTabella2.Griglia.Controls.OfType(Of DataGridView).First.Rows(0).Selected = True
        Bottone("ELIMINA").PerformClick()
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        ' After the delete the table holds no row at all, whether flagged or not.
        Assert.Equal(0, MMain.NT.Sistema.Tabella("SELECT * FROM so_constant").Rows.Count)
        F.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub SchemaMobile_SiApreDallaTabellaSiSalvaESiElimina()
        ' The fields carry the style and the table's permissions the field window gives them.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE so_fields SET displayable=-1, param='{""STYLE"":{""L"":300,""CDS"":-1,""CDT"":-16777216,""CTE"":-12490271,""TF"":0}}'", Errore, "", False), Errore.MessaggioErrore)
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        ' Reading Handle forces the tab container's window handle into existence, and the
        ' assertion checks that it did.
        Assert.NotEqual(IntPtr.Zero, MMain.FM.ContenitoreTAB.Handle)
        ' The options tab is kept so the end of the test can check that deleting the scheme
        ' returns to it.
        Dim Opzioni As DevExpress.XtraTab.XtraTabPage = MMain.FM.ContenitoreTAB.SelectedTabPage
        Dim P As CEditorTabelle = MMain.FM.PaginaOpzioni.CEditorTabelle1
        Assert.True(P.CaricaTabelle(Errore), Errore.MessaggioErrore)
        ' A double click on the table's row opens its layout editor as a page of the main window.
        Dim DG = P.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
        ' The current cell moves to the first visible column of row 0, the row the double click
        ' acts on.
        DG.CurrentCell = DG.Rows(0).Cells(DG.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index)
        ' GridView keeps its double-click handlers in the private DoubleClickEvent field, and
        ' invoking that delegate runs them as a double click would. Evento is kept to reopen the
        ' editor later.
        Dim Evento As [Delegate] = GetType(DevExpress.XtraGrid.Views.Grid.GridView).GetField("DoubleClickEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(P.CTabella1.VistaGriglia)
        Evento.DynamicInvoke(P.CTabella1.VistaGriglia, EventArgs.Empty)
        ' The editor is the first control of the tab that has just become selected.
        Dim Editor As CEDettaglioMobile = MMain.FM.ContenitoreTAB.SelectedTabPage.Controls(0)
        ' The keys are sorted, so the check does not depend on the order of ElencoCampi.
        Assert.Equal({"nome", "prezzo"}, Editor.ElencoCampi.Keys.OrderBy(Function(K) K).ToArray)
        Assert.Same(Editor.CeSchemaMobile1, Editor.ElencoCampi("nome").Schema)

        ' A field created from the editor's menu is stored and placed in the main section; its text styles show by name.
        Dim Stili As String() = Nothing
        QuandoSiApre(Of FCampo)(Sub(F)
                                    Stili = F.ComboStile.Items.Cast(Of Object).Select(Function(V) V.ToString).ToArray
                                    F.rowNome.Properties.Value = "citta"
                                    F.rowEtichetta.Properties.Value = "City"
                                    F.SimpleButton1.PerformClick()
                                End Sub)
        ' The Tag carries the menu command first, then the field it acts on where the command
        ' needs one; here that is Nothing.
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"CREACAMPO_PPRINCIPALE", Nothing}}))
        Assert.Equal(1, MMain.NT.Sistema.Tabella("SELECT * FROM so_fields WHERE fieldname='citta'").Rows.Count)
        ' The style list is checked after the dialog has closed, from what the dialog held while
        ' open.
        Assert.Equal({"Regular", "Bold", "Italic"}, Stili)
        Assert.Same(Editor.CeSchemaMobile1, Editor.ElencoCampi("citta").Schema)
        ' Inserted after "prezzo" from that field's menu, it shows below it at once.
        QuandoSiApre(Of FSceltaSuTabella)(Sub(F)
                                              Dim Righe = F.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
                                              Righe.CurrentCell = Righe.Rows(2).Cells(Righe.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index)
                                              F.SimpleButtonOK.PerformClick()
                                          End Sub)
        ' CDOPO carries the prezzo field, the one the new field is placed after.
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"CDOPO", Editor.ElencoCampi("prezzo")}}))
        Assert.True(Editor.ElencoCampi("citta").Top > Editor.ElencoCampi("prezzo").Top)

        ' Two named panels become two tabs, which the tab order dialog swaps.
        Editor.ElencoCampi("nome").Campo.Pannello = "A"
        Editor.ElencoCampi("prezzo").Campo.Pannello = "B"
        ' InserisciCampi lays the fields out again, so the two panel names become tabs.
        Editor.InserisciCampi()
        QuandoSiApre(Of FSceltaSuTabella)(Sub(F)
                                              Dim Righe = F.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
                                              ' The second row is selected and moved up with SU,
                                              ' so the order becomes B before A.
                                              Righe.CurrentCell = Righe.Rows(1).Cells(Righe.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index)
                                              F.CTabella1.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "SU").PerformClick()
                                              F.SimpleButtonOK.PerformClick()
                                          End Sub)
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"RIORDINATAB", Nothing}}))
        ' The first tab is skipped, and the two named panels follow it in the new order.
        Assert.Equal({"B", "A"}, Editor.ContenitoreTAB.TabPages.Cast(Of TabPage).Skip(1).Select(Function(T) T.Text).ToArray)

        ' A new layout's permission is 1, the admin category's bit: its box shows ticked, and each click on it toggles it.
        Dim Spunte As New List(Of Boolean)
        QuandoSiApre(Of FSceltaSuTabella)(Sub(F)
                                              Dim Righe = F.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
                                              ' The click point is the centre of the "sel" cell in
                                              ' row 0.
                                              Dim Cella = Righe.GetCellDisplayRectangle(Righe.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.DataPropertyName = "sel").Index, 0, False)
                                              Dim Centro As New Point(Cella.X + Cella.Width \ 2, Cella.Y + Cella.Height \ 2)
                                              ' Pass 0 reads the box as loaded. Passes 1 and 2
                                              ' each click it once through the grid's protected
                                              ' mouse handlers.
                                              For Each Volta In {0, 1, 2}
                                                  If Volta > 0 Then
                                                      For Each Metodo In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                                                          GetType(DataGridView).GetMethod(Metodo, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Righe, {New MouseEventArgs(MouseButtons.Left, 1, Centro.X, Centro.Y, 0)})
                                                      Next
                                                  End If
                                                  ' Ticked: the check mark darkens the middle of the box.
                                                  Using Immagine As New Bitmap(Righe.Width, Righe.Height)
                                                      Righe.DrawToBitmap(Immagine, New Rectangle(Point.Empty, Immagine.Size))
                                                      ' A 7x7 block around the centre is sampled: I Mod 7
                                                      ' gives the column offset -3..+3 and I \ 7 the row
                                                      ' offset. Any pixel with brightness under 0.3 counts
                                                      ' as a tick.
                                                      Spunte.Add(Enumerable.Range(0, 49).Any(Function(I) Immagine.GetPixel(Centro.X - 3 + I Mod 7, Centro.Y - 3 + I \ 7).GetBrightness < 0.3))
                                                  End Using
                                              Next
                                              F.SimpleButtonOK.PerformClick()
                                          End Sub)
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"PERMESSI"}}))
        ' Loaded ticked, the box is cleared by one click and ticked again by the next.
        Assert.Equal({True, False, True}, Spunte)
        QuandoSiApre(Of FInputBox)(Sub(F)
                                       F.TextBox1.Text = "Phone"
                                       F.Button2.PerformClick()
                                   End Sub)
        ' NOMESCHEMA asks for the layout's name in an input box, which is answered "Phone".
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"NOMESCHEMA"}}))
        Assert.True(Editor.Salva(Errore), Errore.MessaggioErrore)
        Dim Schema As DataRow = MMain.NT.Sistema.Tabella("SELECT * FROM so_schemesmo").Rows(0)
        Assert.Equal("clienti", Schema("tablename"))
        ' The saved layout names its fields in schemetable, prezzo among them.
        Assert.Contains("""NC"":""prezzo""", CStr(Schema("schemetable")))
        ' Permission 1 is back after the two clicks and is what gets saved.
        Assert.Equal(1.0, CDbl(Schema("displayable")))

        Assert.False(Editor.MODATT)
        ' Closed and opened again, the editor shows the saved scheme.
        Assert.True(Editor.ChiudiDettaglio(Errore), Errore.MessaggioErrore)
        Evento.DynamicInvoke(P.CTabella1.VistaGriglia, EventArgs.Empty)
        ' The reopened editor is a new control, taken again from the selected tab.
        Editor = MMain.FM.ContenitoreTAB.SelectedTabPage.Controls(0)
        Assert.Equal("Phone", Editor.Label1.Text)
        Assert.Equal("A", Editor.ElencoCampi("nome").Campo.Pannello)
        ' Deleting the saved scheme closes the editor back onto the options page.
        Editor.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {"ELIMINASCHEMA"}}))
        ' The scheme's row is gone from so_schemesmo.
        Assert.Equal(0, MMain.NT.Sistema.Tabella("SELECT * FROM so_schemesmo").Rows.Count)
        Assert.Same(Opzioni, MMain.FM.ContenitoreTAB.SelectedTabPage)
        ' Only the options tab is left open.
        Assert.Equal(1, MMain.FM.ContenitoreTAB.TabPages.Count)
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub CategorieUtenti_UnaCategoriaRinominataSiSalva()
        ' A user with no category yet; the table is visible to "stock" (bit 10) only, its fields to everyone.
        Assert.True(MMain.NT.Sistema.EseguiSQL("INSERT INTO so_localusers (gguid,ind,tid,eli,arc,id,username,usermail,categories,admin,optionsbase,optionsadmin,color,usercloud,[param]) VALUES ('u2',2,1,0,0,2,'luca','',0,0,0,0,0,0,'{}')", Errore, "", False), Errore.MessaggioErrore)
        ' 1024 = 2^10, so bit 10 alone sees the table, and the table's other permissions are 0.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE so_tables SET displayable=1024, editable=0, eliminable=0, syncyes=0, syncsel=0", Errore, "", False), Errore.MessaggioErrore)
        ' -1 has every bit set, so every category passes on the fields.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE so_fields SET displayable=-1, editable=-1, eliminable=-1", Errore, "", False), Errore.MessaggioErrore)
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        ' The options page on screen.
        Dim F As New Form With {.Size = New Size(1200, 800)}
        ' The options page moves onto a shown 1200x800 form, so its grids get real sizes and
        ' handles.
        F.Controls.Add(MMain.FM.PaginaOpzioni)
        F.Show()
        MMain.FM.PaginaOpzioni.ContenitoreTAB.SelectedTabPage = MMain.FM.PaginaOpzioni.XtraTabPage6
        Dim P As CEditorCategorieUtenti = MMain.FM.PaginaOpzioni.CEditorCategorieUtenti1
        ' A new database holds the unnamed categories past the eight reserved ones, 9 to 30; each name typed ends with Enter.
        Dim DG = P.Griglia.Controls.OfType(Of DataGridView).First
        ' Categories 9 to 30 make 30 - 9 + 1 = 22 rows.
        Assert.Equal(22, DG.Rows.Count)
        For Each Nome In {"sales", "stock"}
            ' Row 0 is category 9 and becomes "sales"; row 1 is category 10 and becomes "stock".
            DG.CurrentCell = DG.Rows(If(Nome = "sales", 0, 1)).Cells(DG.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index)
            ' BeginEdit(True) selects the cell text, so the typed name replaces it. Enter commits
            ' the edit, and DoEvents lets the grid finish.
            DG.BeginEdit(True)
            DG.EditingControl.Text = Nome
            PremiTasto(DG.EditingControl, Keys.Enter)
            Application.DoEvents()
        Next
        Assert.True(P.MODATT)
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal({"sales", "stock"}, MMain.NT.Sistema.Tabella("SELECT categoryname FROM so_categories WHERE bitwiseindex IN (9,10) ORDER BY bitwiseindex").Rows.Cast(Of DataRow).Select(Function(R) R(0)).ToArray)
        Assert.False(P.MODATT)
        ' A second "sales" is refused, with the panel's message.
        Dim Categorie As DataTable = P.Griglia.DataSource
        ' Giving the third row the name "sales" makes the save fail with the duplicate message.
        Categorie.Rows(2)("categoryname") = "sales"
        Assert.False(P.Salva(Errore))
        Assert.Equal("Two user categories cannot have the same name.", Errore.MessaggioErrore)
        ' The name is emptied again so the table holds no duplicate.
        Categorie.Rows(2)("categoryname") = ""

        ' The user's Category cell offers the named categories; the ticked ones are stored as the mask, and the permission tree follows.
        Dim U As CEditorUtenti = MMain.FM.PaginaOpzioni.CEditorUtenti1
        Dim Colonna = U.CTabella1.VistaGriglia.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Single(Function(C) C.FieldName = "tcategorie")
        ' The Category editor lists only named categories, with admin first.
        Assert.Equal({"admin", "sales", "stock"}, CType(Colonna.ColumnEdit, DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit).Items.Cast(Of Object).Select(Function(V) V.ToString).ToArray)
        Dim UG = U.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
        ' The user's row is focused by its index in TabellaDati.
        U.CTabella1.VistaGriglia.FocusedRowHandle = U.CTabella1.TabellaDati.Rows.IndexOf(U.CTabella1.TabellaDati.Select("username='luca'")(0))
        ' Before the change, the first node of the permission tree shows NO.
        Assert.Equal(UCase(MMain.NT.TR("NO")), U.Albero.Nodes(0).GetValue(1))
        ClicCella(UG, UG.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.DataPropertyName = "tcategorie").Index, UG.CurrentCell.RowIndex)
        ' Both categories are ticked, and CloseEditor commits the value, which turns the tree to
        ' YES.
        UG.Controls.OfType(Of DevExpress.XtraEditors.CheckedComboBoxEdit).Single.EditValue = "sales, stock"
        U.CTabella1.VistaGriglia.CloseEditor()
        Assert.Equal(UCase(MMain.NT.TR("YES")), U.Albero.Nodes(0).GetValue(1))
        Assert.True(U.Salva(Errore), Errore.MessaggioErrore)
        ' The stored mask is 2^9 + 2^10 = 512 + 1024 = 1536.
        Assert.Equal(1536.0, CDbl(MMain.NT.Sistema.Tabella("SELECT categories FROM so_localusers WHERE username='luca'").Rows(0)(0)))
        F.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub Impostazioni_LaValutaSceltaVaAOgniCampoValuta()
        ' The fields carry the parameters the field window gives them.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE so_fields SET param='{""STYLE"":{""L"":0}}'", Errore, "", False), Errore.MessaggioErrore)
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        Dim P As CEditorSettaggi = MMain.FM.PaginaOpzioni.CEditorSettaggi1
        ' The handler reads the focused row, so row31 is focused first.
        P.VGridControl3.FocusedRow = P.row31
        QuandoSiApre(Of FSceltaSuVGriglia)(Sub(F)
                                              ' The chosen currency line carries both a culture
                                              ' and a symbol.
                                              F.Valore("VALUTA") = "Euro (de-DE) - €"
                                              F.SimpleButton2.PerformClick()
                                          End Sub)
        ' The row's private click handler is invoked by reflection, as a click would invoke it.
        GetType(CEditorSettaggi).GetMethod("RepositoryItemHyperLinkEdit1_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(P, {P.row31, EventArgs.Empty})
        Dim Parametri = MMain.NT.ConvertiInDizionario(MMain.NT.Sistema.Tabella("SELECT [param] FROM so_fields WHERE fieldname='prezzo'").Rows(0)(0))
        ' The choice is split into CU1, the culture "de-DE", and CU2, the symbol.
        Assert.Equal("de-DE", Parametri("CU1"))
        Assert.Equal("€", Parametri("CU2"))
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub ScriptLua_UnoScriptAggiuntoSiScriveNellEditorESiSalva()
        MMain.FM = New FMain
        Dim P As New CEditorScriptLUA With {.Dock = DockStyle.Fill, .PrimoCaricamento = True}
        Dim F As New Form
        F.Controls.Add(P)
        F.Show()
        Assert.True(P.CaricaScript(Errore), Errore.MessaggioErrore)
        ' The new row is added and named before its editor opens.
        P.CTabella1.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "AGGIUNGI").PerformClick()
        P.CTabella1.TabellaDati.Rows(0)("scriptname") = "greet"
        ' A double click on the new row opens it in the Lua editor, which saves the text written there.
        Dim DG = P.CTabella1.Griglia.Controls.OfType(Of DataGridView).First
        DG.CurrentCell = DG.Rows(0).Cells(DG.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index)
        Dim Evento As [Delegate] = GetType(DevExpress.XtraGrid.Views.Grid.GridView).GetField("DoubleClickEvent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(P.CTabella1.VistaGriglia)
        Evento.DynamicInvoke(P.CTabella1.VistaGriglia, EventArgs.Empty)
        ' The double click opens a single FEditorScriptLUA. SimpleButton2 hands its text back
        ' before the form closes.
        Dim Editor As FEditorScriptLUA = Application.OpenForms.OfType(Of FEditorScriptLUA).Single
        Editor.RC.Text = "print('hello')"
        Editor.SimpleButton2.PerformClick()
        Editor.Close()
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        Dim Righe As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_scriptslua")
        Assert.Equal(1, Righe.Rows.Count)
        ' 36 characters is a GUID in hyphenated form: 32 hex digits and 4 hyphens.
        Assert.Equal(36, CStr(Righe.Rows(0)("gguid")).Length)
        Assert.Equal("print('hello')", Righe.Rows(0)("scriptbody"))
        Assert.Equal("greet", Righe.Rows(0)("scriptname"))
        ' Saved, it is among the scripts the system runs.
        Assert.Contains(MMain.NT.Sistema.ElencoScriptLUA, Function(S) S.NomeScript = "greet")
        F.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    ''' <summary>Once the folder dialog opens, picks Cartella in its tree and confirms.</summary>
    Private Sub QuandoSiApreCartella(Cartella As String)
        ' Every 100 ms the open forms are searched for one that holds a FolderBrowserTreeView. The
        ' first visible match stops the timer, so it is handled only once.
        Dim Attesa As New Timer With {.Interval = 100}
        AddHandler Attesa.Tick, Sub()
                                    For Each F As Form In Application.OpenForms
                                        Dim Albero As Control = F.Controls.Cast(Of Control).FirstOrDefault(Function(C) C.GetType.Name = "FolderBrowserTreeView")
                                        If IsNothing(Albero) OrElse Not F.Visible Then Continue For
                                        Attesa.Stop()
                                        ' The dialog object is reached through the tree's private
                                        ' parentDialog field, and its private selectedPath is set
                                        ' to the folder before OK is pressed.
                                        Dim Dialogo As Object = Albero.GetType.GetField("parentDialog", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Albero)
                                        GetType(FolderBrowserDialog).GetField("selectedPath", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Dialogo, Cartella)
                                        ' The OK button is found by its text.
                                        F.Controls.OfType(Of Button).Single(Function(B) B.Text = "OK").PerformClick()
                                        Exit Sub
                                    Next
                                End Sub
        Attesa.Start()
    End Sub

    ''' <summary>A customer whose photo field holds an image, as a card stores it: the bytes in lo_file, the reference the field control makes (CFile.Allega) in the field.</summary>
    Private Function ClienteConFoto(Optional Nome As String = "Anna", Optional NomeFile As String = "scan.png", Optional Larghezza As Integer = 400) As DataRow
        ' The photo field is added to clienti before the row is built, so the row has a foto
        ' column.
        Dim Campo As New CDati.CCampo(CDati.TipoCampo.Immagine, "foto", "Photo", 100) With {.NomeTabella = "clienti"}
        Assert.True(MMain.DB.SalvaCampo(Campo, MMain.NT.Sistema, Errore, True, False, False), Errore.MessaggioErrore)
        Dim Riga As DataRow = MMain.DB.AggiungiRigaVuota(MMain.NT.Sistema, MMain.NT.Sistema.Tabella("SELECT * FROM clienti WHERE 1=0"), Errore)
        ' Allega returns the JSON reference stored in the field, and its gguidfile is the key of
        ' the stored bytes.
        Riga("foto") = CFile.Allega(New CImmagine, {}, NomeFile, CDati.CTEMPFile.TipoFile.Immagine)
        ' A blank bitmap Larghezza wide and 200 high is stored under that gguidfile. The default
        ' width of 400 gives a 2:1 image.
        Assert.True(MMain.DB.InserisciFile(MMain.NT.Sistema, "clienti", Newtonsoft.Json.Linq.JObject.Parse(Riga("foto"))("gguidfile"), NomeFile, New Bitmap(Larghezza, 200), CDati.CTEMPFile.TipoFile.Immagine, MMain.NT.NTID, Errore), Errore.MessaggioErrore)
        Return SalvaCliente(MMain.NT.Sistema, Riga, Nome, Errore)
    End Function

    ''' <summary>The users table's export button is within reach of a 620-pixel panel and writes the file chosen.</summary>
    <Fact>
    Public Sub Utenti_EsportaTabella_IlPulsanteSiRaggiungeEScriveIlFile()
        MMain.FM = New FMain
        Dim P As New CEditorUtenti With {.Dock = DockStyle.Fill}
        ' A 620-pixel form narrows the panel, and the button's reach is checked against that
        ' width.
        Dim Finestra As New Form With {.Width = 620}
        Finestra.Controls.Add(P)
        Finestra.Show()
        Assert.True(P.CaricaUtenti(Errore), Errore.MessaggioErrore)
        ' DoEvents lets the panel lay out its buttons before their positions are read.
        Application.DoEvents()
        Dim Bottone As Button = P.CTabella1.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "ESPORTATABELLA")
        Assert.True(Bottone.Visible AndAlso Bottone.Right <= P.CTabella1.PannelloBottoni.ClientSize.Width, "button at " & Bottone.Right & " of " & P.CTabella1.PannelloBottoni.ClientSize.Width)
        Dim Uscita As String = Path.Combine(Cartella, "users.csv")
        Dim Attesa As New Timer With {.Interval = 100}
        AddHandler Attesa.Tick, Sub()
                                    ' The timer waits for the visible dialog whose caption is
                                    ' TR("SELECTFILENAME").
                                    Dim F As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(X) X.Visible AndAlso X.Text = MMain.NT.TR("SELECTFILENAME"))
                                    If IsNothing(F) Then Exit Sub
                                    Attesa.Stop()
                                    Dim Nome As ComboBox = Nothing
                                    ' Cerca is declared as Nothing first so the lambda can call
                                    ' itself. It walks every nested control and keeps the combo
                                    ' box whose text holds TR("USERS").
                                    Dim Cerca As Action(Of Control) = Nothing
                                    Cerca = Sub(C)
                                                For Each X As Control In C.Controls
                                                    If TypeOf X Is ComboBox AndAlso X.Text.Contains(MMain.NT.TR("USERS")) Then Nome = X
                                                    Cerca(X)
                                                Next
                                            End Sub
                                    Cerca(F)
                                    ' The full output path replaces that text, and the dialog's
                                    ' AcceptButton confirms it.
                                    Nome.Text = Uscita
                                    CType(F.AcceptButton, Button).PerformClick()
                                End Sub
        Attesa.Start()
        Bottone.PerformClick()
        ' Completion shows in the main window's NavButton2 caption.
        Assert.Equal(MMain.NT.TR("EXPORTDATACOMPLETE"), MMain.FM.NavButton2.Caption)
        ' The written file contains the current user's name.
        Assert.Contains(MMain.NT.Sistema.NomeUtente, File.ReadAllText(Uscita))
        Finestra.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    ''' <summary>The backup folder row takes the folder chosen in its dialog, and the settings keep it.</summary>
    <Fact>
    Public Sub Impostazioni_LaCartellaDiBackupSceltaSiSalva()
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        Dim P As CEditorSettaggi = MMain.FM.PaginaOpzioni.CEditorSettaggi1
        Dim Backup As String = Directory.CreateDirectory(Path.Combine(Cartella, "backup")).FullName
        ' The handler acts on the focused row, so row23 is focused before the handler is invoked
        ' by reflection with a new EditorButton.
        P.VGridControl2.FocusedRow = P.row23
        ' The folder watcher is armed before the handler blocks on the dialog.
        QuandoSiApreCartella(Backup)
        GetType(CEditorSettaggi).GetMethod("RepositoryItemButtonEdit1_ButtonPressed", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(P, {P.row23, New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(New DevExpress.XtraEditors.Controls.EditorButton)})
        Assert.Equal(Backup, P.row23.Properties.Value)
        Assert.True(P.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal(Backup, MMain.NT.Sistema.CartellaBackup)
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    ''' <summary>Exporting all files writes each record's image into an empty folder, under its table and record (its gguid, the table having no title).</summary>
    <Fact>
    Public Sub Impostazioni_EsportaTuttiIFile_ScriveLImmagineDelRecord()
        ' Two customers with different file names and widths, 400 and 300.
        Dim Clienti As DataRow() = {ClienteConFoto(), ClienteConFoto("Bruno", "logo.png", 300)}
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        Dim P As CEditorSettaggi = MMain.FM.PaginaOpzioni.CEditorSettaggi1
        Dim Uscita As String = Directory.CreateDirectory(Path.Combine(Cartella, "export")).FullName
        P.VGridControl2.FocusedRow = P.row35
        ' The confirmation box is answered, and the folder watcher is armed inside that action, so
        ' it is already waiting when the folder dialog follows.
        QuandoSiApre(Of FMessaggio)(Sub(F)
                                        QuandoSiApreCartella(Uscita)
                                        F.Button2.PerformClick()
                                    End Sub)
        GetType(CEditorSettaggi).GetMethod("RepositoryItemHyperLinkEdit2_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(P, {P.row35, EventArgs.Empty})
        Assert.Equal(MMain.NT.TR("ENDEXPORTFILE"), MMain.FM.NavButton2.Caption)
        ' Exactly two files in the whole tree, one per record.
        Assert.Equal(2, Directory.GetFiles(Uscita, "*", SearchOption.AllDirectories).Length)
        For I = 0 To 1
            ' Each path is the export folder, then the table, then the record's gguid passed
            ' through RimpiazzaCaratteriVietati, then the field name and file name joined by "_".
            Dim Scritto As String = Path.Combine(Uscita, "clienti", MMain.NT.RimpiazzaCaratteriVietati(Clienti(I)("gguid")), {"foto_scan.png", "foto_logo.png"}(I))
            ' The bytes written equal the bytes stored for that record's gguidfile.
            Assert.Equal(MMain.DB.RecuperaFile(MMain.NT.Sistema, "clienti", Newtonsoft.Json.Linq.JObject.Parse(Clienti(I)("foto"))("gguidfile")), File.ReadAllBytes(Scritto))
        Next
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    ''' <summary>Rebuilding the thumbnails writes each image, scaled to the thumbnail size, into its thumb_ column.</summary>
    <Fact>
    Public Sub Impostazioni_RicreaMiniature_ScriveLaMiniaturaInScala()
        ' One customer with a 400x200 photo.
        ClienteConFoto()
        MMain.FM = New FMain
        MMain.FM.ApriOpzioni()
        Dim P As CEditorSettaggi = MMain.FM.PaginaOpzioni.CEditorSettaggi1
        P.VGridControl2.FocusedRow = P.row38
        ' The confirmation box is answered with Button2.
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Button2.PerformClick())
        GetType(CEditorSettaggi).GetMethod("RepositoryItemHyperLinkEdit2_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(P, {P.row38, EventArgs.Empty})
        Assert.Equal(MMain.NT.TR("OPERATIONPERFORMED"), MMain.FM.NavButton2.Caption)
        Dim Miniatura As Byte() = MMain.NT.Sistema.Tabella("SELECT thumb_foto FROM clienti").Rows(0)(0)
        Using Immagine As Image = Image.FromStream(New MemoryStream(Miniatura))
            ' The 2:1 photo is scaled to the thumbnail size as its width and keeps half of it as
            ' its height: a size of 200 would give 200x100.
            Assert.Equal(MMain.NT.Sistema.DimensioneThumb, Immagine.Width)
            Assert.Equal(MMain.NT.Sistema.DimensioneThumb \ 2, Immagine.Height)
        End Using
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

End Class
