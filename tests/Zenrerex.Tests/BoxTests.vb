Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json.Linq

''' <summary>The field boxes, the report page, the web module and the map, on a database installed from a template package as the start wizard installs it.</summary>
Public Class BoxTests
    Implements IClassFixture(Of ServerAvviato)

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-box-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore
    Private Const Stile As String = "{""STYLE"":{""L"":300,""CDS"":-1,""CDT"":-16777216,""CTE"":-12490271,""TF"":0}"

    Public Sub New(S As ServerAvviato)
        MMain.FM = Nothing
        NuovoProgramma(Cartella)
    End Sub

    Private Shared Function Riga(Tabella As String, Gguid As String, Valori As JObject) As JObject
        Valori("gguid") = Gguid
        For Each C In {"eli", "arc", "tid"}
            If IsNothing(Valori(C)) Then Valori(C) = 0
        Next
        Return New JObject From {{"tablename", Tabella}, {"gguid", Gguid}, {"command", "insert"}, {"cvalues", Valori}}
    End Function

    ''' <summary>
    ''' A template package installed (FStart.CreaDBDaTemplate) and opened with the main window: places (name, address a geographic
    ''' position, area a tree field, customer a sub-table of customers), customers, rapportini; the places module, a web module and the
    ''' map module; a tree, a report and a customer.
    ''' </summary>
    Private Function Sistema(Optional Report As String = "{}") As CSistema
        Dim Campo = Function(T As String, Nome As String, Tipo As Integer, Param As String) New JObject From {{"gguid", "f-" & T & Nome}, {"ind", Tipo}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", T}, {"fieldname", Nome}, {"fieldlabel", Nome}, {"fieldtype", Tipo}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"param", Stile & Param & "}"}}
        Dim Tabella = Function(Nome As String) New JObject From {{"gguid", "t-" & Nome}, {"ind", 1}, {"eli", 0}, {"arc", 0}, {"tid", 1}, {"tablename", Nome}, {"tablelabel", Nome}, {"tabletype", 0}, {"displayable", -1}, {"editable", -1}, {"eliminable", -1}, {"syncyes", -1}, {"syncsel", -1}, {"param", "{}"}}
        Dim Modulo = Function(G As String, Nome As String, Tipo As Integer, Param As String) Riga("so_forms", G, New JObject From {{"ind", 1}, {"tablename", Nome}, {"formtype", Tipo}, {"formlabel", G}, {"formgroup", ""}, {"formicon", "0"}, {"displayable", -1}, {"clienttype", 3}, {"barbutton", 1}, {"param", Param}})
        Dim Web As String = "<p>Hello <a href=""{&quot;NC&quot;:&quot;name&quot;,&quot;NT&quot;:&quot;customers&quot;,&quot;gguid&quot;:&quot;c1&quot;}"">?</a></p>" &
            "<a href=""nios://{&quot;type&quot;:4,&quot;tablename&quot;:&quot;customers&quot;,&quot;gguidrecord&quot;:&quot;c1&quot;}"">Open Rossi</a>" &
            "<p>Order #5 <a href=""#"">Top</a> <a href=""nios://{&quot;type&quot;:1,&quot;note&quot;:&quot;x&quot;,&quot;displayable&quot;:0}"">Secret</a></p>"
        Dim Pacchetto As New JObject From {
            {"data", New JObject From {{"TEMPLATE", 1}, {"SEED", "BOXES"}}},
            {"tables", New JArray(Tabella("places"), Tabella("customers"), Tabella("rapportini"))},
            {"fields", New JArray(Campo("places", "name", CDati.TipoCampo.Testo, ""), Campo("places", "address", CDati.TipoCampo.PosizioneGeografica, ""),
                                  Campo("places", "area", CDati.TipoCampo.Albero, ",""TREE"":""root"""), Campo("places", "customer", CDati.TipoCampo.SottoTabella, ",""ntab"":""customers"",""ABBI"":[{""FROM"":""[name]""}]"),
                                  Campo("customers", "name", CDati.TipoCampo.Testo, ""),
                                  Campo("rapportini", "cliente", CDati.TipoCampo.Testo, ""), Campo("rapportini", "tecnico", CDati.TipoCampo.Testo, ""), Campo("rapportini", "sede", CDati.TipoCampo.PosizioneGeografica, ""),
                                  Campo("rapportini", "stato", CDati.TipoCampo.Testo, ""), Campo("rapportini", "inizio", CDati.TipoCampo.Data, ""), Campo("rapportini", "fine", CDati.TipoCampo.Data, ""))},
            {"sync_box", New JArray(Modulo("m-places", "places", CDati.TipoModulo.Anagrafica, "{}"),
                                    Modulo("m-web", "customers", CDati.TipoModulo.WebView, New JObject From {{"webview_html", Web}}.ToString),
                                    Modulo("m-map", "xxMappa", CDati.TipoModulo.DLL, "{}"),
                                    Riga("customers", "c1", New JObject From {{"name", "Rossi"}, {"ind", 1}}), Riga("customers", "c2", New JObject From {{"name", "Verdi"}, {"ind", 2}}),
                                    Riga("so_trees", "root", New JObject From {{"nodename", "Areas"}, {"gguidp", ""}, {"ind", 1}}),
                                    Riga("so_trees", "north", New JObject From {{"nodename", "North"}, {"gguidp", "root"}, {"ind", 2}}),
                                    Riga("so_trees", "turin", New JObject From {{"nodename", "Turin"}, {"gguidp", "north"}, {"ind", 3}}),
                                    Riga("so_reports", "r1", New JObject From {{"reportname", "Visits"}, {"param", Report}}))}}
        Dim Zip As String = Path.Combine(Cartella, "BOXES.zenrerex")
        Using Z As New Ionic.Zip.ZipFile
            Z.AddEntry("estrazione.txt", Pacchetto.ToString)
            Z.Save(Zip)
        End Using
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "box@mail.example", .PasswordAccount = "Strong-Pass-123"}
        Dim F As New FStart With {.SAccount = Account}
        F.CTestone7.TestoInserito = "Boxes"
        Assert.True(F.CreaDBDaTemplate(Zip, False, Errore), Errore.MessaggioErrore)
        ' The coordinates of a geographic position (CDati.ColonneCampo makes only its text column: reported).
        For Each C As String In {"places lat_address DOUBLE", "places lng_address DOUBLE", "places dat_address MEMO", "rapportini lat_sede DOUBLE", "rapportini lng_sede DOUBLE", "rapportini dat_sede MEMO"}
            Dim P As String() = Split(C)
            If Not F.SSistema.Tabella("SELECT * FROM " & P(0) & " WHERE 1=0").Columns.Contains(P(1)) Then Assert.True(F.SSistema.EseguiSQL("ALTER TABLE " & P(0) & " ADD COLUMN " & P(1) & " " & P(2), Errore, "T1"))
        Next
        Assert.True(F.SSistema.ApriSistema("", "", Errore, True, True), Errore.MessaggioErrore)
        MMain.NT.AccountAttuale = Account.NomeAccount
        MMain.NT.Sistema = F.SSistema
        MMain.FM = New FMain
        MMain.FM.Show()
        Application.DoEvents()
        Return F.SSistema
    End Function

    ''' <summary>A new card of places.</summary>
    Private Function Scheda() As IDettaglio
        Dim Modulo As CDati.CModulo = MMain.FM.Moduli.Single(Function(M) M.GGUIDModulo = "m-places")
        Dim D As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", Modulo, Nothing, Nothing, Errore)
        Assert.True(D IsNot Nothing, Errore.MessaggioErrore)
        Return D
    End Function

    Private Sub Chiudi(S As CSistema)
        For Each F As Form In Application.OpenForms.Cast(Of Form).Where(Function(X) X IsNot MMain.FM).ToList
            F.Dispose()
        Next
        MMain.FM.Dispose()
        MMain.FM = Nothing
        S.CN.Close()
    End Sub

    ''' <summary>A left click (or double click) on a data row of a grid, where the grid shows it.</summary>
    Private Shared Sub CliccaRiga(G As DevExpress.XtraGrid.GridControl, Indice As Integer, Optional Doppio As Boolean = False)
        Dim T As DataGridView = G.Controls.OfType(Of DataGridView).First(Function(V) V.Dock = DockStyle.Fill)
        Dim Colonna As Integer = T.Columns.Cast(Of DataGridViewColumn).First(Function(C) C.Visible).Index
        Dim R As Rectangle = T.GetCellDisplayRectangle(Colonna, Indice, False)
        Dim Evento As MethodInfo = GetType(Control).GetMethod(If(Doppio, "OnMouseDoubleClick", "OnMouseDown"), BindingFlags.Instance Or BindingFlags.NonPublic)
        Evento.Invoke(T, {New MouseEventArgs(MouseButtons.Left, If(Doppio, 2, 1), R.X + R.Width \ 2, R.Y + R.Height \ 2, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>A mouse click on a button (those that take no focus too).</summary>
    Private Shared Sub Premi(B As Button)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(B, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>A control shown in a window of its own, as a drop-down shows it.</summary>
    Private Shared Sub Mostra(C As Control)
        Dim F As New Form With {.Size = New Size(800, 600)}
        C.Dock = DockStyle.Fill
        F.Controls.Add(C)
        F.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>A card's geographic field geocoded through the server (RECOVERGPS): one place is stored at once, several are offered in the candidate list.</summary>
    <Fact>
    Public Sub PosizioneGeografica_RecuperaGPS_UnLuogoOPiuCandidati()
        Dim S As CSistema = Sistema()
        Dim D As IDettaglio = Scheda()
        Dim G As CPosizioneGeografica = CType(D.ElencoCampi("address").Controllo, CPosizioneGeografica)
        G.TextEdit1.Text = "Via Po 1, Torino"
        D.ElencoCampi("name")(False) = "Office"
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Dim Voce = Function(Verbo As String) New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {Verbo}})
        G.PremoBottonePOP(Nothing, Voce("PUNTOGPS"))
        Dim R As DataRow = S.Tabella("SELECT * FROM places WHERE name='Office'").Rows(0)
        Assert.Equal("Torino, Piemonte, Italia", R("address"))
        Assert.Equal(45.0703, CDbl(R("lat_address")))
        Assert.Equal(MMain.NT.TR("GPSACQUIRED"), MMain.FM.NavButton2.Caption)

        ' Two places in the text: the candidate list (as PremoBottonePOP fills it); a click on Milano stores it.
        G.TextEdit1.Text = "Roma or Milano"
        Dim Candidati As JArray = New CSincro().RecuperaGPS(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), S, G.TextEdit1.Text, Errore)
        Dim Lista As New CBoxGPS With {.Elenco = Candidati, .Contenitore = New ToolStripDropDown, .ControlloPadre = G}
        Mostra(Lista)
        CliccaRiga(Lista.Griglia, 1)
        R = S.Tabella("SELECT * FROM places WHERE name='Office'").Rows(0)
        Assert.Equal("Milano, Lombardia, Italia", R("address"))
        Assert.Equal(9.19, CDbl(R("lng_address")))
        Assert.Equal("Milano, Lombardia, Italia", G.TextEdit1.Text)
        Chiudi(S)
    End Sub

    ''' <summary>The tree picker shows the subtree of its root; OK writes the node's name and gguid into the grid row, Reset clears them; a root that is missing or unreadable gives False.</summary>
    <Fact>
    Public Sub Albero_OKScriveIlNodo_ResetLoCancella()
        Dim S As CSistema = Sistema()
        Dim T As New CTabella With {.TabellaDati = S.Tabella("SELECT * FROM places WHERE 1=0")}
        Dim R As DataRow = T.TabellaDati.Rows.Add()
        Dim A As New CBoxAlbero With {.Contenitore = New ToolStripDropDown, .Campo = New CDati.CCampoControllo With {.NomeCampo = "area", .NomeTabella = "places"}, .TabellaPadre = T, .RigaAttuale = R}
        Mostra(A)
        Assert.True(A.CaricaAlbero("root", Errore), Errore.MessaggioErrore)
        Assert.Equal("North", A.Albero.Nodes(0).GetValue(0).ToString)
        A.SelezionaGGUID("turin")
        Premi(A.SimpleButton4)
        Assert.Equal("Turin", R("area"))
        Assert.Equal("turin", R("gguid_area"))
        Premi(A.SimpleButton1)
        Assert.Equal("", R("gguid_area"))

        Assert.False(A.CaricaAlbero("nowhere", Errore))
        Assert.False(A.CaricaAlbero("x'y", Errore))
        Assert.Equal("E167", Errore.CodiceErrore)
        Chiudi(S)
    End Sub

    ''' <summary>Sub-table picker: a card's tree field writes the node its tree box gives; its sub-table field's button opens the linked rows, a click on one writes it and gives the keys back to the field.</summary>
    <Fact>
    Public Sub SchedaAlberoESottoTabella_IPickerScrivonoNellaScheda()
        Dim S As CSistema = Sistema()
        Dim D As IDettaglio = Scheda()
        D.ElencoCampi("name")(False) = "Depot"
        ' The tree box as the field's button opens it, on the field's root.
        Dim Area As CTesto = D.ElencoCampi("area").Controllo
        Dim A As New CBoxAlbero With {.Contenitore = New ToolStripDropDown, .Campo = Area.Campo, .ControlloPadre = Area}
        Assert.True(A.CaricaAlbero(Area.Campo.Parametri("TREE"), Errore), Errore.MessaggioErrore)
        A.SelezionaGGUID("turin")
        Premi(A.SimpleButton4)
        Assert.Equal("Turin", Area.TextEdit1.Text)
        Dim Cliente As CTesto = D.ElencoCampi("customer").Controllo
        Dim Dove As Point
        ' Opened a second time, the picker shows its box where it did the first time.
        For Each Volta In {1, 2}
            GetType(DevExpress.XtraEditors.ButtonEdit).GetMethod("PremiBottone", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Cliente.TextEdit1, {Cliente.TextEdit1.Properties.Buttons(0)})
            Application.DoEvents()
            If Volta = 1 Then Dove = D.SottoTabelleLocali("customer").Location Else Assert.Equal(Dove, D.SottoTabelleLocali("customer").Location)
            CliccaRiga(D.SottoTabelleLocali("customer").Griglia, 1)
            Assert.Equal("Verdi", Cliente.TextEdit1.Text)
            Assert.True(Cliente.TextEdit1.ContainsFocus)
            Assert.Null(GetType(Application).GetProperty("KeyboardCapture", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        Next
        Assert.True(D.Salva(Errore), Errore.MessaggioErrore)
        Dim R As DataRow = S.Tabella("SELECT * FROM places WHERE name='Depot'").Rows(0)
        Assert.Equal({"Turin", "turin", "Verdi", "c2"}, {R("area"), R("gguid_area"), R("customer"), R("gguid_customer")})
        Chiudi(S)
    End Sub

    ''' <summary>The report filter panel keeps its rows' values by key; a sub-table row's picker, searched and confirmed with Enter, gives the chosen record.</summary>
    <Fact>
    Public Sub ReportBase_FiltriESottoTabella()
        Dim S As CSistema = Sistema()
        Dim P As New CReportBase
        Mostra(P)
        Assert.NotNull(P.AggiungiRiga(CReportBase.TipoRiga.Testo, "Name", {"n"}, Errore))
        P.Valore("n") = "Ros"
        Assert.Equal("Ros", P.Valore("n"))
        Assert.Null(P.AggiungiRiga(CReportBase.TipoRiga.Check, "Again", {"n"}, Errore))
        Assert.Equal("E346", Errore.CodiceErrore)
        Dim R As DevExpress.XtraVerticalGrid.Rows.EditorRow = P.AggiungiSottoTabella({"c"}, "places", "customer", Errore)
        Assert.True(R IsNot Nothing, Errore.MessaggioErrore)
        Assert.Null(P.AggiungiSottoTabella({"x"}, "places", "nofield", Errore))

        ' The picker (as BottoneRigaSottoTabella opens it): "Ver" leaves one row, Enter picks it.
        Dim B As CBoxSTReport = CType(GetType(CReportBase).GetField("ListaBOXReport", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(P), Dictionary(Of String, CBoxSTReport))("c")
        B.TextEdit1.Text = "Ver"
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(B.TextEdit1, {New KeyEventArgs(Keys.Enter)})
        Assert.Equal("c2", B.RigaSelezionata("gguid"))
        Assert.Equal("Verdi", R.Properties.Value)
        Assert.EndsWith("c2'", P.ValoreSottoTabella("c"))
        Chiudi(S)
    End Sub

    ''' <summary>The report page opens a script report (filter script), runs it, lists its actions, runs one, prints; a double click on a row with tap and gguid opens the record.</summary>
    <Fact>
    Public Sub ElencoReport_EseguiAzioniStampaEApreIlRecord()
        Dim Corpo As New JObject From {{"REP1", "print('filters ready')"}, {"REP2", "reporttable.VistaGriglia.GridControl.DataSource = database.Sistema.Tabella(""SELECT 'customers' AS tap, gguid, name FROM customers ORDER BY ind"")"}, {"REP3", ""}, {"NAME", "Visits"},
                                       {"ACTIONS", New JArray(New JObject From {{"NAME", "Mark"}, {"REP", "print('marked')"}})}}
        Dim S As CSistema = Sistema(New JObject From {{"BODY", MMain.NT.CRIPTA(Corpo.ToString, "")}}.ToString)
        MMain.LUA.TestoConsole = New TextBox With {.Multiline = True}
        MMain.FM.ApriReport()
        Dim E As CElencoReport = MMain.FM.PaginaReport
        E.ListaReport.SelectedIndex = 0
        Assert.Contains("filters ready", MMain.LUA.TestoConsole.Text)
        Premi(E.SimpleButton2)
        Dim Rep As CReportScript = E.SplitContainer1.Panel2.Controls.OfType(Of CReportScript).Single
        Assert.Equal(2, Rep.VistaGriglia.RowCount)
        Premi(E.SimpleButton1)
        Dim Voci As List(Of DevExpress.XtraBars.BarItem) = MMain.FM.BottoniMenuPop.Cast(Of DevExpress.XtraBars.BarItem).ToList
        Assert.Equal({"Mark", MMain.NT.TR("EXPORT"), MMain.NT.TR("PRINTER")}, Voci.Select(Function(V) V.Caption))
        Rep.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(Voci(0)))
        Assert.Contains("marked", MMain.LUA.TestoConsole.Text)

        ' The results the processing script left printed, and a row opened.
        Rep.PremoBottonePOP(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(Voci(2)))
        Assert.Contains(Application.OpenForms.Cast(Of Form), Function(F) F.Text = "Preview" AndAlso F.Controls.OfType(Of DataGridView).Any)
        Mostra(Rep)
        CliccaRiga(Rep.Griglia, 1, True)
        Assert.Contains(Application.OpenForms.OfType(Of FDettaglioA), Function(F) F.Controls.OfType(Of IDettaglio).Any(Function(D) D.ElencoCampi("name")(False) = "Verdi"))
        Chiudi(S)
    End Sub

    ''' <summary>A printed report's layout, filled with a table, previewed.</summary>
    <Fact>
    Public Sub PrintedReport_AnteprimaConIDati()
        Dim Layout As String = Path.Combine(Cartella, "visits.repx")
        File.WriteAllText(Layout, "<XtraReportsLayoutSerializer Name=""Visits""><Bands><Item1 ControlType=""ReportHeaderBand"" Name=""Header""><Controls><Item1 ControlType=""XRLabel"" Name=""lblTitle"" Text=""Customers"" /></Controls></Item1>" &
                          "<Item2 ControlType=""DetailBand"" Name=""Detail""><Controls><Item1 ControlType=""XRLabel"" Name=""lblName"" Text=""[name]"" /></Controls></Item2></Bands></XtraReportsLayoutSerializer>")
        Dim P As New CPrintedReport(Layout)
        Assert.NotNull(P.CercaOggetto("LBLNAME"))
        P.TabellaDati = New DataTable
        P.TabellaDati.Columns.Add("name")
        P.TabellaDati.Rows.Add("Rossi")
        Dim Testo As String = ""
        QuandoSiApre(Of Form)(Sub(F)
                                  Testo = F.Controls.OfType(Of TextBox).Single.Text
                                  F.Close()
                              End Sub)
        P.Show()
        Assert.Contains("Customers", Testo)
        Assert.Contains("Rossi", Testo)
    End Sub

    ''' <summary>The web module's page shows its HTML with the field placeholder filled; its record link opens the record.</summary>
    <Fact>
    Public Sub WebView_PaginaConCampoELinkAlRecord()
        Dim S As CSistema = Sistema()
        MMain.FM.SelezioneVoceMenu(MMain.FM.VociMenu.Single(Function(V) Not IsNothing(V.Modulo) AndAlso V.Modulo.GGUIDModulo = "m-web"))
        Application.DoEvents()
        Dim W As CWebView = MMain.FM.ContenitoreTAB.SelectedTabPage.Controls.OfType(Of CWebView).Single
        Dim Testo As String = W.CBoxWebView1.WebView21.Controls.OfType(Of RichTextBox).Single.Text
        Assert.Equal("Hello Rossi", Testo.Split(vbLf)(0).Trim)
        ' Only the link's own href is rewritten; a link the user may not see is dropped with its text.
        Assert.Contains("Order #5 Top", Testo)
        Assert.DoesNotContain("Secret", Testo)
        Dim Link As ListBox = W.CBoxWebView1.WebView21.Controls.OfType(Of ListBox).Single
        Link.SelectedIndex = 0
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Link, {EventArgs.Empty})
        Application.DoEvents()
        Assert.Contains(Application.OpenForms.OfType(Of FDettaglioA), Function(F) F.Controls.OfType(Of IDettaglio).Any(Function(D) D.ElencoCampi("name")(False) = "Rossi"))
        Chiudi(S)
    End Sub

    ''' <summary>The map module lists the reports of the whole range, to the last one's end the day after its start (one not yet dated aside), with a callout for each located one; a double click on a callout opens the report.</summary>
    <Fact>
    Public Sub Mappa_RapportiniNelPeriodoEApertura()
        Dim S As CSistema = Sistema()
        Dim Rapportino = Sub(G As String, Inizio As Object, Lat As Object)
                             Dim R As DataRow = MMain.DB.AggiungiRigaVuota(S, S.Tabella("SELECT * FROM rapportini WHERE 1=0"), Errore)
                             R("cliente") = G
                             R("stato") = "open"
                             R("inizio") = Inizio
                             R("fine") = If(IsDBNull(Inizio), DBNull.Value, CDate(Inizio).AddHours(30))
                             R("lat_sede") = Lat
                             R("lng_sede") = Lat
                             R("tid") = MMain.NT.NTID
                             Assert.True(MMain.DB.SalvaDatiRiga("rapportini", R, S, Errore, Nothing, False), Errore.MessaggioErrore)
                         End Sub
        Rapportino("jan", New Date(2024, 1, 28), 45)
        Rapportino("new", DBNull.Value, DBNull.Value)
        Rapportino("mar", New Date(2024, 3, 1), 41)
        S.CaricaSezioniEsterne(Errore)
        MMain.FM.Dispose()
        MMain.FM = New FMain
        MMain.FM.Show()
        MMain.FM.SelezioneVoceMenu(MMain.FM.VociMenu.Single(Function(V) Not IsNothing(V.Modulo) AndAlso V.Modulo.GGUIDModulo = "m-map"))
        Application.DoEvents()
        Dim M As CContenitoreMappa = MMain.FM.ContenitoreTAB.SelectedTabPage.Controls.OfType(Of CContenitoreMappa).Single
        Assert.Equal({"jan", "mar"}, CType(M.GridControl1.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(R) CStr(R("cliente"))))
        Assert.Equal(2, M.ElementiMappa.Items.Count)
        M.MapControl1.Refresh()
        Application.DoEvents()
        Dim Aperte As Integer = Application.OpenForms.OfType(Of FDettaglioA).Count
        For Y As Integer = 0 To M.MapControl1.Height - 1 Step 4
            For X As Integer = 0 To M.MapControl1.Width - 1 Step 8
                If Application.OpenForms.OfType(Of FDettaglioA).Count > Aperte Then Exit For
                GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(M.MapControl1, {New MouseEventArgs(MouseButtons.Left, 2, X, Y, 0)})
            Next
        Next
        Assert.Contains(Application.OpenForms.OfType(Of FDettaglioA), Function(F) F.Controls.OfType(Of IDettaglio).Any(Function(D) D.ElencoCampi.ContainsKey("cliente") AndAlso (D.ElencoCampi("cliente")(False) = "jan" Or D.ElencoCampi("cliente")(False) = "mar")))
        Chiudi(S)
    End Sub

End Class
