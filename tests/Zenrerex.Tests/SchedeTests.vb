Imports System.IO

''' <summary>The main window on a database made from the basic template, as a new account gets it: its module's list page and a record card.</summary>
Public Class SchedeTests

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-card-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore

    <Fact>
    Public Sub NuovaScheda_SalvataEntraNellElenco_NelCestinoNeEsce()
        NuovoProgramma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        ' The template package as the replacement server serves it.
        Dim Pacchetto As String = Path.Combine(Cartella, "BASICEN.zenrerex")
        Using Z As New Ionic.Zip.ZipFile
            Z.AddEntry("estrazione.txt", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template", "BASICEN.json")))
            Z.Save(Pacchetto)
        End Using
        Dim F As New FStart With {.SAccount = Account}
        F.CTestone7.TestoInserito = "Shop"
        Assert.True(F.CreaDBDaTemplate(Pacchetto, False, Errore), Errore.MessaggioErrore)
        Assert.True(F.SSistema.ApriSistema("", "", Errore, True, True), Errore.MessaggioErrore)
        MMain.NT.AccountAttuale = Account.NomeAccount
        MMain.NT.Sistema = F.SSistema
        MMain.FM = New FMain
        MMain.FM.Show()
        Application.DoEvents()

        ' The side menu's module opens its list page; the quick-add button opens a new card.
        Dim Modulo As CDati.CModulo = MMain.FM.Moduli.Single(Function(M) M.NomeTabella = "contacts")
        Dim Elenco = Function() CType(MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CAnagrafica).Single.Tabella.Griglia.DataSource, DataTable)
        ' A record leaves the list through its card: the list page has no Delete button.
        Assert.False(MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CAnagrafica).Single.Tabella.VisualizzaBottone(CTabella.TipoBottone.Elimina))
        Dim Scheda As IDettaglio = MMain.FM.AggiungiDettaglio(Nothing, "", Modulo, Nothing, Nothing, Errore)
        Assert.True(Scheda IsNot Nothing, Errore.MessaggioErrore)
        Scheda.ElencoCampi("name")(False) = "Anna Bianchi"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal(1, Elenco().Select("name='Anna Bianchi'").Length)
        ' With a record in the list, the list page's Add opens a new card too, on a module that is not a Tabella.
        Dim Aperte As Integer = MMain.FormAttivi.Count
        MMain.FM.ContenitoreTAB.TabPages.Cast(Of DevExpress.XtraTab.XtraTabPage).Select(Function(P) P.Controls(0)).OfType(Of CAnagrafica).Single.Tabella.PannelloBottoni.Controls.OfType(Of Button).Single(Function(B) CStr(B.Tag) = "AGGIUNGI").PerformClick()
        Assert.Equal(Aperte + 1, MMain.FormAttivi.Count)

        ' Moved to the trash from the card's actions, it leaves the list.
        MMain.NT.PremoBottonePOPDettaglio(Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = New Object() {Scheda, "METTIINCESTINO"}}))
        Assert.Empty(Elenco().Select("name='Anna Bianchi'"))
        Assert.Equal(1L, MMain.NT.Sistema.Tabella("SELECT eli FROM contacts WHERE name='Anna Bianchi'").Rows(0)("eli"))
        MMain.FM.Close()
        MMain.FM = Nothing
    End Sub

    <Fact>
    Public Sub SchedaSchema_OgniCellaImpilaIlSuoCampoConIMarginiDelBordo()
        NuovoProgramma(Cartella)
        SistemaConClienti(New CPocketSell.CSettaggi With {.NomeAccount = "sara@mail.example", .PasswordAccount = "Strong-Pass-123"}, "Strong-Pass-123", Errore)
        ' The fields take their table's permissions, as the field window gives them.
        Assert.True(MMain.NT.Sistema.EseguiSQL("UPDATE so_fields SET displayable=-1, editable=-1", Errore, "", False), Errore.MessaggioErrore)
        MMain.FM = New FMain
        ' A card opened with a form schema lays its fields out one cell each (CCella.Allinea).
        Dim Scheda As CDettaglio = MMain.FM.CaricaDettaglioSchema("clienti", "", "", Errore)
        Dim F As New Form
        F.Controls.Add(Scheda)
        F.Show()
        Dim G As Integer = MMain.GapControlloH
        Assert.Equal(New Padding(2 * G, 2 * G, 2 * G, G), Scheda.ElencoCampi("nome").Controllo.Margini)
        Assert.Equal(New Padding(2 * G, G, 2 * G, 2 * G), Scheda.ElencoCampi("prezzo").Controllo.Margini)
        Assert.Equal(DockStyle.Fill, Scheda.ElencoCampi("prezzo").Controllo.DockC)
        F.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

    <Fact>
    Public Sub GuidaAI_IlLinkDiUnRecordNellaChatApreLaSuaScheda()
        NuovoProgramma(Cartella)
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "luca@mail.example", .PasswordAccount = "Strong-Pass-123", .TokenAccount = "t"}
        SistemaConClienti(Account, "Strong-Pass-123", Errore)
        MMain.NT.AccountMCP(Account.NomeAccount) = Account
        MMain.NT.AccountAttuale = Account.NomeAccount
        Dim Cliente As DataRow = SalvaCliente(MMain.NT.Sistema, Nothing, "Rossi", Errore)
        MMain.FM = New FMain
        MMain.FM.ApriGuidaAI()
        Application.DoEvents()
        MMain.FM.ContenitoreGuidaAI.WebView21.CoreWebView2.Navigate("https://assistant.example/chat/open_record/" & CStr(Cliente("gguid")) & "?tablename=clienti")
        Dim Finestra As FDettaglioA = Application.OpenForms.OfType(Of FDettaglioA).Single(Function(F) CType(F.Controls(0), CDettaglioMobile).GGUID = CStr(Cliente("gguid")))
        Finestra.Close()
        MMain.FM.Dispose()
        MMain.FM = Nothing
        MMain.NT.Sistema.CN.Close()
    End Sub

End Class
