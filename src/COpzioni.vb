Partial Friend Class COpzioni
    ''' <summary>The panels whose pending changes FMain asks to save when the page is left.</summary>
    Friend ReadOnly PannelliOpzioni As New List(Of IOpzioni)
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    ''' <summary>Set when permissions changed elsewhere: the users panel rebuilds its tree when shown.</summary>
    Friend Property VotoRicaricaNodiPermessi As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        XtraTabPage1.Text = MMain.NT.TR("TABLES")
        XtraTabPage2.Text = MMain.NT.TR("FIELDS")
        XtraTabPage3.Text = MMain.NT.TR("MODULES")
        XtraTabPage4.Text = MMain.NT.TR("LISTS")
        XtraTabPage5.Text = MMain.NT.TR("USERS")
        XtraTabPage6.Text = MMain.NT.TR("USERCATEGORIES")
        XtraTabPage7.Text = MMain.NT.TR("SETTINGS")
        XtraTabPage8.Text = MMain.NT.TR("CONSTANTS")
        XtraTabPage12.Text = MMain.NT.TR("SCRIPT")
        XtraTabPage9.Text = MMain.NT.TR("SCRIPTLUA")
        XtraTabPage10.Text = MMain.NT.TR("PRINTS")
        XtraTabPage11.Text = MMain.NT.TR("DATABASE")
        XtraTabPage15.Text = MMain.NT.TR("INFO")
        XtraTabPage21.Text = MMain.NT.TR("IMPORT")
        PannelliOpzioni.AddRange(New IOpzioni() {CEditorTabelle1, CEditorCampi1, CEditorModuli1, CEditorElenchi1, CEditorUtenti1, CEditorCategorieUtenti1,
                                  CEditorSettaggi1, CEditorCostanti1, CEditorScript1, CEditorScriptLUA1, CEditorDataBase1})
    End Sub

    ''' <summary>The tabs whose panel has been loaded.</summary>
    Private ReadOnly PagineCaricate As New HashSet(Of DevExpress.XtraTab.XtraTabPage)
    ''' <summary>Set by the first CaricaOpzioni: until then a tab change loads nothing.</summary>
    Private Pronta As Boolean = False

    ''' <summary>
    ''' Loads the users, categories, settings and constants panels and the info card, and again every other panel
    ''' already shown. The other panels load when their tab is first shown.
    ''' </summary>
    Friend Function CaricaOpzioni(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            If Not CEditorUtenti1.CaricaUtenti(errore) Then Return False
            If Not CEditorCategorieUtenti1.CaricaCategorieUtenti(errore) Then Return False
            If Not CEditorSettaggi1.CaricaSettaggi(errore) Then Return False
            If Not CEditorCostanti1.CaricaCostanti(errore) Then Return False
            GeneraInfo()
            For Each Pagina As DevExpress.XtraTab.XtraTabPage In New List(Of DevExpress.XtraTab.XtraTabPage)(PagineCaricate)
                If Not CaricaPagina(Pagina, errore) Then Return False
            Next
            Pronta = True
        Catch ex As Exception
            errore.CodiceErrore = "E270"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Loads the panel of one tab and notes it as loaded.</summary>
    Private Function CaricaPagina(Pagina As DevExpress.XtraTab.XtraTabPage, ByRef errore As CPocketSell.CErrore) As Boolean
        Dim Esito As Boolean = True
        If Pagina Is XtraTabPage1 Then Esito = CEditorTabelle1.CaricaTabelle(errore)
        If Pagina Is XtraTabPage2 Then Esito = CEditorCampi1.CaricaCampi(errore)
        If Pagina Is XtraTabPage3 Then Esito = CEditorModuli1.CaricaModuli(errore)
        If Pagina Is XtraTabPage4 Then
            CEditorElenchi1.PrimoCaricamento = True
            Esito = CEditorElenchi1.CaricaElenchi(errore)
        End If
        If Pagina Is XtraTabPage12 Then
            CEditorScript1.PrimoCaricamento = True
            Esito = CEditorScript1.CaricaScript(errore)
        End If
        If Pagina Is XtraTabPage9 Then
            CEditorScriptLUA1.PrimoCaricamento = True
            Esito = CEditorScriptLUA1.CaricaScript(errore)
        End If
        If Pagina Is XtraTabPage10 Then Esito = CElencoStampe1.CaricaStampe(errore)
        If Pagina Is XtraTabPage11 Then Esito = CEditorDataBase1.CaricaDataBase(errore)
        If Esito Then PagineCaricate.Add(Pagina)
        Return Esito
    End Function

    ''' <summary>
    ''' Shows the panels the user may use: administrators see them all, base users their own user
    ''' row, the settings and the info pages.
    ''' </summary>
    Friend Sub ImpostaOpzioni()
        If MMain.NT.Sistema.OpzioniAdmin Then Exit Sub
        For Each Pagina As DevExpress.XtraTab.XtraTabPage In {XtraTabPage1, XtraTabPage2, XtraTabPage3, XtraTabPage4, XtraTabPage6, XtraTabPage8,
                                                              XtraTabPage12, XtraTabPage9, XtraTabPage10, XtraTabPage11, XtraTabPage21}
            ContenitoreTAB.TabPages.Remove(Pagina)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the info card: the database's own "info" record (its latest row) shown as a card,
    ''' as the start window shows it. A database without an info table loses the tab.
    ''' </summary>
    Friend Sub GeneraInfo()
        Try
            Dim TDB As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_fields WHERE tablename='info'")
            If TDB.Rows.Count = 0 Then
                ContenitoreTAB.TabPages.Remove(XtraTabPage15)
                Exit Sub
            End If
            XtraTabPage15.Controls.Remove(Info)
            Info.Dispose()
            Info = New CDettaglioMobile
            Info.SistemaSalva = MMain.NT.Sistema
            Info.SistemaCarica = MMain.NT.Sistema
            Info.LA.RowStyles(0).Height = 0
            Info.NomeTabella = "info"
            Info.LA.RowStyles(3).Height = 0
            Info.Dock = DockStyle.Fill
            XtraTabPage15.Controls.Add(Info)
            Dim tbInfo As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM info ORDER BY tid DESC")
            If tbInfo.Rows.Count > 0 Then Info.GGUID = CStr(tbInfo.Rows(0).Item("gguid"))
            Info.RiallineaCampi()
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>A panel loads when its tab is first shown; the users panel rebuilds its tree when asked.</summary>
    Private Sub ContenitoreTAB_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles ContenitoreTAB.SelectedPageChanged
        If Not Pronta OrElse IsNothing(e.Page) Then Exit Sub
        If Not PagineCaricate.Contains(e.Page) Then
            Try
                If Not CaricaPagina(e.Page, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Catch ex As Exception
                MMain.FM.VisualizzaErrore(ex.Message)
            End Try
        End If
        If VotoRicaricaNodiPermessi AndAlso e.Page Is XtraTabPage5 Then
            VotoRicaricaNodiPermessi = False
            CEditorUtenti1.CaricaNodiPermessi()
            CEditorUtenti1.AggiornaNodiPermessi()
        End If
    End Sub
End Class
