' Builds and tears down a mobile detail view: tables, field sections and tab pages are assembled
' from the table definition and the field formatter list, then placed into tabs of ContenitoreTAB.
' InserisciCampi rebuilds everything in a fixed order. First it detaches old table pages, removes
' every tab except TABPrincipale and drops every section except the four fixed schemas. Then it
' creates pages for tables and panels, places each formatter into its section, realigns the
' sections, sizes the sub-schemas and restores the tab that was selected. ChiudiDettaglio undoes
' the hosting of this control in the main form, and the close button reaches it after an optional
' save.
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports DevExpress.XtraTab

Partial Friend Class CEDettaglioMobile
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SimpleButton4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ContenitoreTAB As DevExpress.XtraTab.XtraTabControl

    Public Visualizzazione As TipoVisualizzazione = TipoVisualizzazione.Base
    Public GGUIDSchemaMobile As String = ""
    Public NomeSchemaMobile As String = ""
    ''' <summary>
    ''' Caption of the selected tab, saved at the start of InserisciCampi and used at its end to
    ''' reselect a tab with the same text after the pages are rebuilt.
    ''' </summary>
    Public NomeTABAttuale As String = ""

    Public Permesso As Integer = 1

    Private _MODATT As Boolean = False

    ''' <summary>
    ''' Backing store for Tabelle, keyed by the same strings that InserisciCampi iterates over.
    ''' </summary>
    Private _Tabelle As Dictionary(Of String, CETabellaMobile) = New Dictionary(Of String, CETabellaMobile)

    Private _NomeTabella As String = ""

    ''' <summary>
    ''' Field formatters keyed by name; InserisciCampi distributes each one, except those with
    ''' Indice -10, into the ElencoCampiLocali array of one section.
    ''' </summary>
    Private _ElencoCampi As Dictionary(Of String, CCampoMobileDummy) = New Dictionary(Of String, CCampoMobileDummy)

    Public TabelleAggiuntive As Dictionary(Of String, CETabellaMobile) = New Dictionary(Of String, CETabellaMobile)
    ''' <summary>
    ''' Every section currently shown: the four fixed schemas plus the ones created by
    ''' InserisciCampi for tables and field panels.
    ''' </summary>
    Public Sezioni As List(Of CESezioneMobile) = New List(Of CESezioneMobile)
    ''' <summary>
    ''' Receives only the sections created for field panels, not the upper and lower schemas of
    ''' tables.
    ''' </summary>
    Public SezioniOrdinabili As List(Of CESezioneMobile) = New List(Of CESezioneMobile)

    Private _PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    Private _TABPrecedente As DevExpress.XtraTab.XtraTabPage = Nothing
    Public Contenitore As FContenitore = Nothing

    Public Sub InserisciCampi()
        ContenitoreTAB.SuspendLayout()

        ' The caption is captured before any page is removed, because the selected page object
        ' itself is discarded by the rebuild.
        NomeTABAttuale = ContenitoreTAB.SelectedTabPage.Text
        Dim Elenco As List(Of String) = New List(Of String)(Tabelle.Keys)

        For Each _Stringa As String In Elenco

            ' A table page other than TABPrincipale is detached here so that the loop below builds
            ' it a fresh CESezioneTabella and page; a table whose page is TABPrincipale keeps it
            ' and is skipped there.
            If Not IsNothing(Tabelle(_Stringa).PaginaTAB) AndAlso Tabelle(_Stringa).PaginaTAB.Equals(TABPrincipale) = False Then
                Tabelle(_Stringa).PaginaTAB = Nothing
            End If
        Next


        Dim _Stop As Boolean

        _Stop = False


        ' Removing a page inside For Each would invalidate the enumeration, so one page is removed
        ' per pass and the scan restarts, until only TABPrincipale is left.
        While _Stop = False 'Questo ciclo serve a ricevere informazioni aggiornate ad ogni ciclo
            _Stop = True
            'Pulizia necessaria prima di evitare di riaggiungere sezioni al ricaricamento del dettaglio
            For Each _pagina As XtraTabPage In ContenitoreTAB.TabPages
                If Not _pagina.Equals(TABPrincipale) Then
                    _Stop = False
                    ContenitoreTAB.TabPages.Remove(_pagina)
                    Exit For
                End If
            Next
        End While

        _Stop = False

        While _Stop = False 'Questo ciclo serve a ricevere informazioni aggiornate ad ogni ciclo
            _Stop = True
            ' The four fixed schemas are never removed; their panels are cleared and their
            ' ElencoCampiLocali reset to one empty slot, possibly several times while the loop
            ' restarts. Any other section is removed from both lists, one per pass.
            For Each _sezione As CESezioneMobile In Sezioni
                If Not _sezione.Equals(CeSchemaMobile1) And Not _sezione.Equals(CeSchemaMobile2) _
                    And Not _sezione.Equals(CeSchemaMobile3) And Not _sezione.Equals(CeSchemaMobile4) Then
                    Sezioni.Remove(_sezione)
                    SezioniOrdinabili.Remove(_sezione)
                    _Stop = False
                    Exit For
                End If  'Quando si incontra una sezione aggiunta dopo, viene rimossa

                _sezione.PannelloContenitore.Controls.Clear()
                ReDim _sezione.ElencoCampiLocali(0)
            Next
            'Questo è l'unico modo di rimuovere i controlli in runtime senza dover gestire gli eventi
        End While

        ' Fixed schemas start at 1000 to 4000 (set in the constructor), so new sections start at
        ' 5000 and each takes the next block of 1000: a first table gets 5000 for its upper schema
        ' and 6000 for its lower one, and a following field panel gets 7000.
        Dim IndiceSezioni As Integer = 5000

        Dim ElencoCampiOrdinato As List(Of CDati.CCampo) = New List(Of CDati.CCampo)

        For Each _Stringa As String In _TabellaDB.ListaCampi
            ElencoCampiOrdinato.Add(_TabellaDB.Campi(_Stringa))
        Next

        ' Fields are ordered by Indice so sections are created in the order their first field
        ' appears.
        ElencoCampiOrdinato.Sort(Function(x, y) x.Indice.CompareTo(y.Indice))

        For Each _Stringa As String In Elenco
            If IsNothing(Tabelle(_Stringa).PaginaTAB) Then 'Verifichiamo che la tabella non abbia già una pagina dedicata

                Dim _SezioneTabella As CESezioneTabella = New CESezioneTabella
                _SezioneTabella.Tabella = Tabelle(_Stringa)

                _SezioneTabella.PaginaTAB = New XtraTabPage
                _SezioneTabella.PaginaTAB.Text = Tabelle(_Stringa).EtichettaTabella
                _SezioneTabella.Margin = New Padding(0)
                _SezioneTabella.Dock = DockStyle.Fill
                ' The new page is not yet added to ContenitoreTAB; that happens near the end,
                ' after the field panel pages, so table tabs follow the panel tabs.
                _SezioneTabella.PaginaTAB.Controls.Add(_SezioneTabella)
                'SENZA PAGINA DEDICATA

                If Not Sezioni.Contains(_SezioneTabella.SchemaSuperiore) Then

                    _SezioneTabella.SchemaSuperiore.IndicePartenza = IndiceSezioni
                    IndiceSezioni += 1000
                    ' Both schemas of a table use the table name as their Pannello, which ties
                    ' them to that table rather than to a field panel.
                    _SezioneTabella.SchemaSuperiore.Pannello = Tabelle(_Stringa).NomeTabella
                    _SezioneTabella.SchemaSuperiore.Dettaglio = Me
                    _SezioneTabella.SchemaSuperiore.ElencoCampiTotali = ElencoCampi

                    Sezioni.Add(_SezioneTabella.SchemaSuperiore)

                End If

                If Not Sezioni.Contains(_SezioneTabella.SchemaInferiore) Then

                    _SezioneTabella.SchemaInferiore.IndicePartenza = IndiceSezioni
                    IndiceSezioni += 1000
                    _SezioneTabella.SchemaInferiore.Pannello = Tabelle(_Stringa).NomeTabella
                    _SezioneTabella.SchemaInferiore.Dettaglio = Me
                    _SezioneTabella.SchemaInferiore.ElencoCampiTotali = ElencoCampi

                    Sezioni.Add(_SezioneTabella.SchemaInferiore)

                End If

                Tabelle(_Stringa).PaginaTAB = _SezioneTabella.PaginaTAB
                Tabelle(_Stringa).SezioneTabella = _SezioneTabella
                Tabelle(_Stringa).Margin = New Padding(0)
                Tabelle(_Stringa).NomeTabella = _Tabelle(_Stringa).NomeTabella

                Tabelle(_Stringa).VistaGriglia.OptionsCustomization.AllowFilter = False
                Tabelle(_Stringa).VistaGriglia.OptionsCustomization.AllowSort = False

                ' The entry is added if missing and then overwritten, so TabelleAggiuntive always
                ' points to the current table object for that name.
                If TabelleAggiuntive.ContainsKey(Tabelle(_Stringa).NomeTabella) = False Then TabelleAggiuntive.Add(Tabelle(_Stringa).NomeTabella, Tabelle(_Stringa))

                TabelleAggiuntive(Tabelle(_Stringa).NomeTabella) = Tabelle(_Stringa)

                ' The grid goes into row 1; rows 0 and 2 are sized later from the upper and lower
                ' schemas.
                _SezioneTabella.TableLayoutPanel1.Controls.Add(Tabelle(_Stringa), 0, 1)

                Tabelle(_Stringa).Dock = DockStyle.Fill

            End If
        Next

        For Each _Campo As CDati.CCampo In ElencoCampiOrdinato

            Select Case _Campo.NomeCampo
                Case "piva"

            End Select

            ' Only fields for which NT.NPER returns True, whose Indice is not -10 and whose
            ' Pannello is neither "-2" nor "-4" get a section here; the excluded ones go to the
            ' fixed schemas later.
            If NT.NPER(_Campo.Visualizzabile, NT.Sistema) = True And _Campo.Indice <> -10 _
                    And _Campo.Pannello <> "-2" And _Campo.Pannello <> "-4" Then 'Escludiamo il campo GGUID, l'Elenco Tabelle, il Riassunto Campi


                'Scansioniamo l'elenco dei pannelli gà aggiunti
                Dim _Esisteimo As Boolean = False

                Dim NomePannello As String = ""

                '"0" per il database significative "MAIN" per l'utente, quindi i campi con pannello 0 NON fanno parte del pannello generico 0, ma di un pannello chiamato MAIN, allo scopo di agevolare l'utente si è deciso di chiamarlo MAIN, ma ciò va contro la compatibilità con il database
                'Alcuni potrebbero voler aggiungere sezioni con nome MAIN scatenando problemi, inoltre il nuovo sistema di Layout non prevede sezioni generiche
                'Lasciare 0 come nome sezione mantiene la compatibilità con il database e facilita la gestione interna

                NomePannello = _Campo.Pannello
                ' Normalising "0" to "" on the field itself matters because the placement loop
                ' later compares the field's Pannello directly with each section's Pannello.
                If NomePannello = "0" Then
                    NomePannello = ""
                    _Campo.Pannello = ""
                End If


                _Esisteimo = False

                'Aggiorniamo, se necessario l'indice del pannello del campo
                If _Campo.Pannello <> "-2" And _Campo.Pannello <> "-4" Then
                    ' Index 1 is folded into 0, so both end up in the same section. New sections
                    ' are created with the field's IndicePannello.
                    If _Campo.IndicePannello = 1 Then _Campo.IndicePannello = 0
                End If

                ' A section is identified by the pair Pannello and IndicePannello, so a panel name
                ' with two different indices yields two sections and two tabs.
                For Each _sezione As CESezioneMobile In Sezioni
                    If _sezione.Pannello = NomePannello And _sezione.IndicePannello = _Campo.IndicePannello Then
                        _Esisteimo = True
                        Exit For
                    End If
                Next

                If _Esisteimo = False Then


                    Dim _Pannello As New CESezioneMobile()
                    SezioniOrdinabili.Add(_Pannello)
                    _Pannello.IndicePartenza = IndiceSezioni
                    IndiceSezioni += 1000
                    _Pannello.IndicePannello = _Campo.IndicePannello
                    _Pannello.Pannello = _Campo.Pannello
                    _Pannello.Dettaglio = Me
                    _Pannello.ElencoCampiTotali = ElencoCampi


                    Sezioni.Add(_Pannello)

                    ' TabPages.Add creates and appends a new page, so field panel tabs appear in
                    ' the order the sorted fields first reach them.
                    _Pannello.PaginaTAB = ContenitoreTAB.TabPages.Add


                    ' After the normalisation above only "" can occur here; an unnamed panel is
                    ' captioned by table type, and a named panel by its own name.
                    If _Campo.Pannello = "0" Or _Campo.Pannello = "" Then
                        If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then
                            _Pannello.PaginaTAB.Text = NT.TR("DETAIL")
                        Else
                            _Pannello.PaginaTAB.Text = NT.TR("MAIN")
                        End If
                    Else
                        _Pannello.PaginaTAB.Text = _Campo.Pannello
                    End If

                    _Pannello.Dock = DockStyle.Fill
                    _Pannello.PaginaTAB.Controls.Add(_Pannello)

                End If

            End If
        Next

        Dim ElencoCampiDummy As List(Of String) = New List(Of String)
        Dim IndiceElencoCampiDummy As Integer = 0

        ' A copy of the keys is iterated so the dictionary is not enumerated directly while
        ' sections are filled.
        ElencoCampiDummy = New List(Of String)(_ElencoCampi.Keys)

        For Each _Stringa As String In ElencoCampiDummy
            Dim _Formatore As CCampoMobileDummy = _ElencoCampi(_Stringa)

            If _Formatore.Campo.Indice <> -10 Then

                IndiceElencoCampiDummy += 1

                If _Formatore.Campo.Pannello = "-2" Then
                    ' Each array grows by one slot and the formatter goes at the end. After the
                    ' reset to ReDim (0) the slot at index 0 stays empty, so the first formatter
                    ' lands at index 1 and the second at 2.
                    Dim _Indice As Integer = UBound(CeSchemaMobile1.ElencoCampiLocali) + 1

                    ReDim Preserve CeSchemaMobile1.ElencoCampiLocali(_Indice)
                    CeSchemaMobile1.ElencoCampiLocali(_Indice) = _Formatore
                    _Formatore.Schema = CeSchemaMobile1
                    CeSchemaMobile1.PannelloContenitore.Controls.Add(_Formatore)


                ElseIf _Formatore.Campo.Pannello = "-4" Then
                    ' Fields of panel "-4" are split by IndicePannello into CeSchemaMobile2, 3 or
                    ' 4; any other index matches no case and the formatter is placed nowhere.
                    Select Case _Formatore.Campo.IndicePannello
                        Case 0
                            Dim _Indice As Integer = UBound(CeSchemaMobile2.ElencoCampiLocali) + 1
                            ReDim Preserve CeSchemaMobile2.ElencoCampiLocali(_Indice)
                            CeSchemaMobile2.ElencoCampiLocali(_Indice) = _Formatore
                            _Formatore.Schema = CeSchemaMobile2
                            CeSchemaMobile2.PannelloContenitore.Controls.Add(_Formatore)
                        Case 1
                            Dim _Indice As Integer = UBound(CeSchemaMobile3.ElencoCampiLocali) + 1
                            ReDim Preserve CeSchemaMobile3.ElencoCampiLocali(_Indice)
                            CeSchemaMobile3.ElencoCampiLocali(_Indice) = _Formatore
                            _Formatore.Schema = CeSchemaMobile3
                            CeSchemaMobile3.PannelloContenitore.Controls.Add(_Formatore)
                        Case 2
                            Dim _Indice As Integer = UBound(CeSchemaMobile4.ElencoCampiLocali) + 1
                            ReDim Preserve CeSchemaMobile4.ElencoCampiLocali(_Indice)
                            CeSchemaMobile4.ElencoCampiLocali(_Indice) = _Formatore
                            _Formatore.Schema = CeSchemaMobile4
                            CeSchemaMobile4.PannelloContenitore.Controls.Add(_Formatore)
                    End Select
                Else
                    'Devo cercare la sezione in Sezioni e non in SezioniOrdinate
                    'L'obiettivo è di evitare di dover manipolare gli indici dell'ElencoCampi, che rimarrà sempre ordinato

                    For Each _Sezione As CESezioneMobile In Sezioni
                        ' Matching by name and index reaches the same section created above for
                        ' this pair, since Pannello was already normalised to "".
                        If _Sezione.Pannello = _Formatore.Campo.Pannello And _Sezione.IndicePannello = _Formatore.Campo.IndicePannello Then
                            Dim _Indice As Integer = UBound(_Sezione.ElencoCampiLocali) + 1

                            ReDim Preserve _Sezione.ElencoCampiLocali(_Indice)
                            _Sezione.ElencoCampiLocali(_Indice) = _Formatore
                            _Formatore.Schema = _Sezione
                            _Sezione.PannelloContenitore.Controls.Add(_Formatore)
                            'il numero di elemento dev'essere un collegamento diretto con l'indice
                        End If
                    Next
                End If
            End If

        Next

        ' Realignment runs only after every formatter is placed, so each section works on its
        ' complete ElencoCampiLocali.
        For Each _Sezione As CESezioneMobile In Sezioni
            _Sezione.RiallineaIndiciCampi()
            _Sezione.AllineaCampi()
        Next


        'Adegguamento altezza sottoschemi
        For Each _Stringa As String In Elenco
            If Not IsNothing(Tabelle(_Stringa).SezioneTabella) Then

                ' Row heights follow the tallest content of each sub-schema, and those heights are
                ' only known after AllineaCampi has run.
                Tabelle(_Stringa).SezioneTabella.TableLayoutPanel1.RowStyles(0).Height = Tabelle(_Stringa).SezioneTabella.SchemaSuperiore.AltezzaMassima
                Tabelle(_Stringa).SezioneTabella.TableLayoutPanel1.RowStyles(2).Height = Tabelle(_Stringa).SezioneTabella.SchemaInferiore.AltezzaMassima


            End If
            ' Table pages removed by the cleanup at the start are added back here, except a table
            ' hosted on TABPrincipale, which was never removed.
            If Not Tabelle(_Stringa).PaginaTAB.Equals(TABPrincipale) Then ContenitoreTAB.TabPages.Add(Tabelle(_Stringa).PaginaTAB)
        Next

        ' If no rebuilt page has the saved caption, the selection is left as the tab control sets
        ' it.
        For Each _pannello As XtraTabPage In ContenitoreTAB.TabPages
            If _pannello.Text = NomeTABAttuale Then
                ContenitoreTAB.SelectedTabPage = _pannello
                Exit For
            End If
        Next

        ' Layout is recalculated before ResumeLayout so the tab control redraws once with final
        ' heights.
        RicalcolaLayout()
        ContenitoreTAB.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Only documents use the fixed schemas as header and footer rows: row 0 takes
    ''' CeSchemaMobile1's height and row 2 the largest of schemas 2, 3 and 4. With heights 80, 120
    ''' and 200 row 2 becomes 200. Other table types leave the rows unchanged.
    ''' </summary>
    Public Sub RicalcolaLayout()
        If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento Then
            TableLayoutPanel2.RowStyles(0).Height = CeSchemaMobile1.AltezzaMassima
            Dim NAltezza As Integer = CeSchemaMobile2.AltezzaMassima
            If NAltezza < CeSchemaMobile3.AltezzaMassima Then NAltezza = CeSchemaMobile3.AltezzaMassima
            If NAltezza < CeSchemaMobile4.AltezzaMassima Then NAltezza = CeSchemaMobile4.AltezzaMassima
            TableLayoutPanel2.RowStyles(2).Height = NAltezza
        End If
    End Sub


    ''' <summary>
    ''' Page of the main form's tab control that hosts this detail; ChiudiDettaglio removes and
    ''' disposes it.
    ''' </summary>
    Public Property PaginaTAB As DevExpress.XtraTab.XtraTabPage
        Get
            Return _PaginaTAB
        End Get
        Set(ByVal value As DevExpress.XtraTab.XtraTabPage)
            _PaginaTAB = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the translated captions and the starting indices 1000 to 4000 of the fixed schemas,
    ''' which InserisciCampi relies on when it numbers new sections from 5000.
    ''' </summary>
    Public Sub New()

        ' La chiamata è richiesta da Progettazione.
        Me.InitializeComponent()

        ' Traduzione
        SimpleButton4.Text = NT.TR("SAVE")
        SimpleButton1.Text = NT.TR("ACTIONS")
        SimpleButton2.Text = NT.TR("CLOSE")
        TABPrincipale.Text = NT.TR("MAIN")


        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        CeSchemaMobile1.IndicePartenza = 1000
        CeSchemaMobile2.IndicePartenza = 2000
        CeSchemaMobile3.IndicePartenza = 3000
        CeSchemaMobile4.IndicePartenza = 4000

        ' Schemas 2 to 4 sit side by side in one row, so their vertical scrolling is turned off
        ' and RicalcolaLayout sizes that row to the tallest of them instead.
        CeSchemaMobile2.GrigliaVerticale = True
        CeSchemaMobile3.GrigliaVerticale = True
        CeSchemaMobile4.GrigliaVerticale = True

        CeSchemaMobile2.Contenitore.VerticalScroll.Visible = False
        CeSchemaMobile3.Contenitore.VerticalScroll.Visible = False
        CeSchemaMobile4.Contenitore.VerticalScroll.Visible = False

        CeSchemaMobile2.Contenitore.AutoScroll = False
        CeSchemaMobile3.Contenitore.AutoScroll = False
        CeSchemaMobile4.Contenitore.AutoScroll = False

    End Sub

    ''' <summary>
    ''' Page to reselect in the main form once this detail is closed.
    ''' </summary>
    Public Property TABPrecedente As DevExpress.XtraTab.XtraTabPage
        Get
            Return _TABPrecedente
        End Get
        Set(ByVal value As DevExpress.XtraTab.XtraTabPage)
            _TABPrecedente = value
        End Set
    End Property

    ''' <summary>
    ''' When MODATT is set the user chooses: Annulla keeps the view open, Si saves first and a
    ''' failed save aborts the close with its error shown, and any other answer closes without
    ''' saving.
    ''' </summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click

        If MODATT = True Then
            Dim _Risposta As FMessaggio.TipoMessaggio = MMain.NT.CBOX(MMain.NT.TR("SAVESCHEMA"), FMessaggio.TipoPulsanti.SINOAnnulla, FMessaggio.TipoIcona.Domanda, "OK")


            If _Risposta = FMessaggio.TipoMessaggio.Annulla Then Exit Sub
            If _Risposta = FMessaggio.TipoMessaggio.Si Then

                If Salva(MMain.Errore) = False Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Exit Sub
                End If
            End If
        End If

        If ChiudiDettaglio(MMain.Errore) = False Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)

    End Sub

    ''' <summary>
    ''' Teardown runs in order: remove and dispose the hosting page, go back to the previous tab,
    ''' evict the cached table and close the container form. An exception stops at the failing step,
    ''' leaving earlier steps done, and returns False with code E181 and the exception message.
    ''' </summary>
    Public Function ChiudiDettaglio(ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()

        Try


            If Not IsNothing(_PaginaTAB) Then
                MMain.FM.ContenitoreTAB.TabPages.Remove(_PaginaTAB)
                _PaginaTAB.Dispose()
                _PaginaTAB = Nothing
            End If

            If Not IsNothing(_TABPrecedente) Then
                MMain.FM.ContenitoreTAB.SelectedTabPage = _TABPrecedente
            End If

            ' The cache key is the system name and table name joined by "|" and lower-cased, so
            ' system "Shop" and table "Clienti" give "shop|clienti".
            If MMain.DB.ElencoTabelleDB.ContainsKey(LCase(MMain.NT.Sistema.NomeSistema & "|" & _NomeTabella)) Then
                MMain.DB.ElencoTabelleDB.Remove(LCase(MMain.NT.Sistema.NomeSistema & "|" & _NomeTabella))
            End If

            If Not IsNothing(Contenitore) Then
                Contenitore.Close()
            End If

        Catch ex As Exception
            errore.CodiceErrore = "E181"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True

    End Function

End Class
