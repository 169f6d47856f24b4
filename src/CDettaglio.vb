Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The record card laid out by a form schema (so_forms): one tab per schema page, each page a
''' stack of rows (CRiga) of cells (CCella) holding the field controls, with the Save, Actions
''' and Close buttons.
''' </summary>
Partial Friend Class CDettaglio
    Inherits UserControl
    Implements IDettaglio

    ''' <summary>One page of the card: its tab page, its layout and its rows.</summary>
    Friend Class CTab
        Public Property Pagina As XtraTabPage = Nothing
        Public Property LA As TableLayoutPanel = Nothing
        Public Property Dettaglio As CDettaglio = Nothing
        Public Righe As New List(Of CRiga)
    End Class

    ''' <summary>The pages of the card.</summary>
    Public Tabs As New List(Of CTab)

    Public Sub New()
        InitializeComponent()
        SimpleButton1.Text = MMain.NT.TR("SAVE")
        SimpleButton2.Text = MMain.NT.TR("ACTIONS")
        SimpleButton3.Text = MMain.NT.TR("CLOSE")
    End Sub

    Private _NomeTabella As String = ""
    ''' <summary>The table of the record; setting it loads the table's definition.</summary>
    Public Property NomeTabella As String Implements IDettaglio.NomeTabella
        Get
            Return _NomeTabella
        End Get
        Set(value As String)
            _NomeTabella = value
            TabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, value)
        End Set
    End Property

    Private _TabellaDB As CDati.CTabellaDB = Nothing
    ''' <summary>The table definition; the card is built from it when GGUIDSchema is set.</summary>
    Public Property TabellaDB As CDati.CTabellaDB Implements IDettaglio.TabellaDB
        Get
            Return _TabellaDB
        End Get
        Set(value As CDati.CTabellaDB)
            _TabellaDB = value
            If Not IsNothing(value) Then _NomeTabella = value.NomeTabella
        End Set
    End Property

    Private _GGUIDSchema As String = ""
    ''' <summary>The form schema (so_forms gguid) the card is laid out by; setting it builds the pages.</summary>
    Public Property GGUIDSchema As String
        Get
            Return _GGUIDSchema
        End Get
        Set(value As String)
            _GGUIDSchema = value
            If Not IsNothing(_TabellaDB) Then CreaSchema()
        End Set
    End Property

    ''' <summary>A card that opens on a new record runs the table's new-card scripts.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If _GGUID = "" AndAlso Not IsNothing(_TabellaDB) AndAlso Not MMain.NT.AperturaNuovaScheda(Me, MMain.Errore) Then VisualizzaErrore(MMain.Errore.MessaggioErrore)
    End Sub

    Private _GGUID As String = ""
    ''' <summary>The record shown ("" for a new one); setting it reads the record into the fields.</summary>
    Public Property GGUID As String Implements IDettaglio.GGUID
        Get
            Return _GGUID
        End Get
        Set(value As String)
            _GGUID = value
            CaricaRecord()
        End Set
    End Property

    ''' <summary>
    ''' Builds the card from the form schema GGUIDSchema (so_schemes). Its schemetable is read as
    ''' the field list the schemas share ({NC, IND, PAN, LAB, PARA, STYLE{H}}, as the mobile schema
    ''' editor writes it): one page per panel (PAN; the unnamed panel is the main page), on each
    ''' page the fields in IND order, one row of one cell each, with the schema's caption and
    ''' height (STYLE H). Fields with IND -10, or that the user may not see, get no control; every
    ''' column of the table is still a field of the card. A document's rows table and the table's
    ''' additional tables follow, one page each.
    ''' </summary>
    Private Sub CreaSchema()
        ContenitoreTAB.SuspendLayout()
        Try
            ContenitoreTAB.TabPages.Clear()
            Tabs.Clear()
            ElencoCampi.Clear()
            ElencoMail.Clear()
            ' The table's mail templates, as the e-mail menu offers them: name, gguid, mailwindows (so_mails).
            Dim Modelli As DataTable = MMain.NT.Sistema.Tabella("SELECT mailname, gguid, mailwindows FROM so_mails WHERE tablename=? AND eli=0 ORDER BY mailname", _NomeTabella)
            ElencoTemplateMail = If(IsNothing(Modelli), New List(Of Object()), Modelli.Rows.Cast(Of DataRow).Select(Function(R) New Object() {R("mailname"), R("gguid"), R("mailwindows")}).ToList)
            TabelleAggiuntive.Clear()
            SottoTabelleLocali.Clear()
            ChiaviEspressioni.Clear()
            ControlloUTA = Nothing
            Editabile = MMain.NT.NPER(_TabellaDB.Editabile)

            ' The table's fields, with the layout the schema gives them.
            Dim Campi As New List(Of CDati.CCampoControllo)
            For Each NomeCampo As String In _TabellaDB.ListaCampi
                Campi.Add(CopiaCampo(_TabellaDB.Campi(NomeCampo)))
            Next
            Dim Schema As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_schemes WHERE gguid=?", _GGUIDSchema)
            If Not IsNothing(Schema) AndAlso Schema.Rows.Count > 0 AndAlso Not IsDBNull(Schema.Rows(0)("schemetable")) AndAlso CStr(Schema.Rows(0)("schemetable")) <> "" Then
                Dim Voci As JArray = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JArray)(CStr(Schema.Rows(0)("schemetable")))
                Dim NelloSchema As New List(Of String)
                For Each Voce As JObject In Voci
                    If Not Voce.ContainsKey("NC") Then Continue For
                    Dim Campo As CDati.CCampoControllo = Campi.Find(Function(x) x.NomeCampo = Voce("NC").ToString)
                    If IsNothing(Campo) Then Continue For
                    NelloSchema.Add(Campo.NomeCampo)
                    If Voce.ContainsKey("IND") Then Campo.Indice = Voce("IND").ToObject(Of Integer)
                    If Voce.ContainsKey("PAN") Then Campo.Pannello = Voce("PAN").ToString
                    If Voce.ContainsKey("LAB") Then Campo.EtichettaCampo = Voce("LAB").ToString
                    If Voce.ContainsKey("PARA") AndAlso Voce("PARA").Type = JTokenType.Object Then Campo.Parametri = Voce("PARA").ToObject(Of Dictionary(Of String, Object))
                    If Voce.ContainsKey("STYLE") AndAlso Voce("STYLE").Type = JTokenType.Object Then
                        Campo.Stile = Voce("STYLE").ToObject(Of Dictionary(Of String, Object))
                        If Campo.Stile.ContainsKey("H") Then Campo.Altezza = CInt(Campo.Stile("H"))
                    End If
                Next
                ' A field the schema does not place is not shown.
                For Each Campo As CDati.CCampoControllo In Campi
                    If Not NelloSchema.Contains(Campo.NomeCampo) Then Campo.Indice = -10
                Next
            End If
            Campi.Sort(Function(x, y) x.Indice.CompareTo(y.Indice))

            For Each Campo As CDati.CCampoControllo In Campi
                ElencoCampi(Campo.NomeCampo) = Campo
                If Campo.TipoCampo = CDati.TipoCampo.Email Then ElencoMail.Add(Campo.NomeCampo)
                If Campo.Indice = -10 OrElse Not MMain.NT.NPER(Campo.Visualizzabile) Then Continue For
                Dim Tab As CTab = TrovaTab(If(Campo.Pannello = "0", "", Campo.Pannello))
                AggiungiCampo(Tab, Campo)
            Next

            ' Every other column of the table (gguid_, file_, dat_ ... companions and the
            ' base columns) is a field too, without a control, so it is read and saved with the record.
            Dim Colonne As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM " & _NomeTabella & " WHERE 1=0")
            If Not IsNothing(Colonne) Then
                For Each Colonna As DataColumn In Colonne.Columns
                    ' The creation and derivation columns stay off the card: the lists fill them for a new row themselves (FMain.AggiornaAnagrafiche); so do the thumbnails (thumb_), written from the pictures (CDati.SalvaDettaglio).
                    If Not ElencoCampi.ContainsKey(Colonna.ColumnName) AndAlso Not {"utc", "tidc", "tap", "dsp", "dsc", "dsq1", "dsq2"}.Contains(Colonna.ColumnName) AndAlso Not Colonna.ColumnName.StartsWith("thumb_") Then
                        ElencoCampi.Add(Colonna.ColumnName, New CDati.CCampoControllo With {.NomeCampo = Colonna.ColumnName, .NomeTabella = _NomeTabella, .Indice = -10})
                    End If
                Next
            End If

            ' The tokens of the card's expressions ([field], {field}, [table.field]): a change of one
            ' of them recalculates the card.
            Dim Espressioni As New List(Of JObject)
            For Each Campo As CDati.CCampoControllo In ElencoCampi.Values
                If MMain.CE.TestoEspressione(Campo) <> "" Then Espressioni.Add(New JObject From {{"exp", MMain.CE.TestoEspressione(Campo)}})
            Next
            For Each Chiave As String In MMain.NT.EstraiCampiDaEspressioni(Espressioni)
                ChiaviEspressioni(Chiave) = Nothing
            Next

            ' A document's rows table comes first, then the additional tables of so_tables.param.
            Dim Tabelle As New List(Of String)
            Dim TabellaRighe As String = _NomeTabella & MMain.NT.SuffissoRighe
            If _TabellaDB.TipoTabella = CDati.TipoModulo.Documento AndAlso MMain.DB.EsisteTabella(TabellaRighe, MMain.NT.Sistema) Then Tabelle.Add(TabellaRighe)
            If _TabellaDB.Parametri.ContainsKey("additionals_tables") Then
                For Each T As JToken In CType(_TabellaDB.Parametri("additionals_tables"), JArray)
                    If Not Tabelle.Contains(T.ToString) Then Tabelle.Add(T.ToString)
                Next
            End If
            For Each NomeTabellaAggiuntiva As String In Tabelle
                If Not TabelleAggiuntive.ContainsKey(LCase(NomeTabellaAggiuntiva)) Then CreaTabellaAggiuntiva(NomeTabellaAggiuntiva)
            Next

            For Each Tab As CTab In Tabs
                For Each Riga As CRiga In Tab.Righe
                    Riga.Allinea()
                Next
            Next
            If ContenitoreTAB.TabPages.Count > 0 Then ContenitoreTAB.SelectedTabPage = ContenitoreTAB.TabPages(0)
        Finally
            ContenitoreTAB.ResumeLayout()
        End Try
    End Sub

    ''' <summary>The page of a panel, made the first time it is needed: a scrolling stack of rows.</summary>
    Private Function TrovaTab(Pannello As String) As CTab
        For Each Esistente As CTab In Tabs
            If CStr(Esistente.Pagina.Tag) = Pannello Then Return Esistente
        Next
        Dim Pagina As XtraTabPage = ContenitoreTAB.TabPages.Add
        Pagina.Text = If(Pannello = "", MMain.NT.TR("MAIN"), MMain.NT.TRD(Pannello))
        Pagina.Tag = Pannello
        Dim Scorrimento As New DevExpress.XtraEditors.XtraScrollableControl With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Dim Griglia As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 1, .RowCount = 0, .Margin = New Padding(0)}
        Griglia.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Scorrimento.Controls.Add(Griglia)
        Pagina.Controls.Add(Scorrimento)
        Dim Tab As New CTab With {.Pagina = Pagina, .LA = Griglia, .Dettaglio = Me}
        Tabs.Add(Tab)
        Return Tab
    End Function

    ''' <summary>Adds a field to a page: a new row with one cell holding the field's control.</summary>
    Private Sub AggiungiCampo(Tab As CTab, Campo As CDati.CCampoControllo)
        Dim Riga As New CRiga With {.Dettaglio = Me, .TABPadre = Tab, .LAPadre = Tab.LA, .IndiceRiga = Tab.Righe.Count, .Dock = DockStyle.Fill, .Margin = New Padding(0)}
        Dim Cella As New CCella With {.Dettaglio = Me, .Riga = Riga, .TABPadre = Tab, .LAPadre = Riga.LA, .IndiceColonna = 0, .Dock = DockStyle.Fill, .Margin = New Padding(0)}
        Riga.LA.Controls.Add(Cella, 0, 0)
        Riga.Celle.Add(Cella)

        Dim Controllo As IControlloCampo = CreaControllo(Campo.TipoCampo)
        Controllo.Cella = Cella
        Controllo.Dettaglio = Me
        Controllo.PaginaTab = Tab.Pagina
        Controllo.ContenitoreScroll = CType(Tab.LA.Parent, DevExpress.XtraEditors.XtraScrollableControl)
        Controllo.ElencoCampi = ElencoCampi
        Controllo.Chiave = Campo.NomeCampo
        Controllo.Obbligatorio = Campo.Obbligatorio
        Controllo.Campo = Campo
        Controllo.Etichetta = MMain.NT.TRD(Campo.EtichettaCampo)
        Controllo.Editabile = Editabile And MMain.NT.NPER(Campo.Editabile)
        If Campo.Altezza > 0 Then Controllo.AltezzaControllo = Campo.Altezza
        Campo.Controllo = Controllo
        If Campo.NomeCampo = "uta" Then ControlloUTA = Controllo
        AddHandler Controllo.CambioValore, AddressOf ControlloCambioValore
        AddHandler Controllo.CampoLasciato, AddressOf ControlloCampoLasciato
        Cella.Controlli.Add(Controllo)
        ' A sub-table field has its box on the card, whose conditions follow the card's fields;
        ' an additional-table field hosts the grid of the table its param "ntab" names.
        If Campo.TipoCampo = CDati.TipoCampo.SottoTabella Then
            SottoTabelleLocali(Campo.NomeCampo) = New CBOXSottoTabella With {.Campo = Campo, .ControlloPadre = Controllo, .Condizioni = MMain.NT.EstraiDizionarioCondizioni(If(Campo.Parametri.ContainsKey("cond"), CStr(Campo.Parametri("cond")), ""))}
        End If
        If Campo.TipoCampo = CDati.TipoCampo.TabellaAggiuntiva AndAlso Campo.Parametri.ContainsKey("ntab") Then
            CreaTabellaAggiuntiva(CStr(Campo.Parametri("ntab")), Controllo)
        End If

        ' The row is as tall as its control with the gaps around it.
        Dim Altezza As Integer = If(Controllo.AltezzaControllo <> -1, Controllo.AltezzaControllo, CType(Controllo, Control).Height)
        Tab.LA.RowStyles.Add(New RowStyle(SizeType.Absolute, Altezza + GapControlloH * 4))
        Tab.LA.RowCount += 1
        Tab.LA.Controls.Add(Riga, 0, Tab.Righe.Count)
        Tab.Righe.Add(Riga)
    End Sub

    ''' <summary>The field control of a field type.</summary>
    Private Function CreaControllo(Tipo As CDati.TipoCampo) As IControlloCampo
        Select Case Tipo
            Case CDati.TipoCampo.Data
                Return New CDataV
            Case CDati.TipoCampo.Elenco, CDati.TipoCampo.ElencoStati
                Return New CElenco
            Case CDati.TipoCampo.ElencoCheck
                Return New CElencoCheck
            Case CDati.TipoCampo.RipartitoreValore
                Return New CRipartitore
            Case CDati.TipoCampo.TabellaAggiuntiva
                Return New CTabellaAggiuntiva
            Case CDati.TipoCampo.PosizioneGeografica
                Return New CPosizioneGeografica
            Case CDati.TipoCampo.Check
                Return New CCheck
            Case CDati.TipoCampo.Immagine
                Return New CImmagine
            Case CDati.TipoCampo.File
                Return New CFile
            Case CDati.TipoCampo.Firma
                Return New CFirma
            Case Else
                Return New CTesto
        End Select
    End Function

    ''' <summary>A card field with the definition of a table field.</summary>
    Private Function CopiaCampo(C As CDati.CCampo) As CDati.CCampoControllo
        Return New CDati.CCampoControllo With {
            .GGUID = C.GGUID, .NomeCampo = C.NomeCampo, .NomeTabella = C.NomeTabella,
            .EtichettaCampo = C.EtichettaCampo, .EtichettaCampo2 = C.EtichettaCampo2, .TipoCampo = C.TipoCampo,
            .Obbligatorio = C.Obbligatorio, .Altezza = C.Altezza, .ToolTip = C.ToolTip,
            .Visualizzabile = C.Visualizzabile, .Editabile = C.Editabile, .Eliminabile = C.Eliminabile,
            .Indice = C.Indice, .Pannello = C.Pannello, .IndicePannello = C.IndicePannello, .Larghezza = C.Larghezza,
            .Parametri = New Dictionary(Of String, Object)(C.Parametri), .Stile = New Dictionary(Of String, Object)(C.Stile),
            .LarghezzaColonna = C.LarghezzaColonna, .ColoreTesto = C.ColoreTesto, .ColoreSfondo = C.ColoreSfondo}
    End Function

    ''' <summary>
    ''' The grid of an additional table, its columns the fields the user may see: in the control
    ''' of an additional-table field if given, else on a page of its own.
    ''' </summary>
    Private Sub CreaTabellaAggiuntiva(NomeTabellaAggiuntiva As String, Optional Controllo As CTabellaAggiuntiva = Nothing)
        Dim TDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, NomeTabellaAggiuntiva)
        If IsNothing(TDB) Then Exit Sub
        Dim Tabella As New CTabella With {.Dettaglio = Me, .Dock = DockStyle.Fill}
        Tabella.TabellaDB = TDB
        Tabella.Editabile = Editabile And MMain.NT.NPER(TDB.Editabile)
        Dim Campi As New List(Of CDati.CCampo)
        For Each NomeCampo As String In TDB.ListaCampi
            Campi.Add(TDB.Campi(NomeCampo))
        Next
        Campi.Sort(Function(x, y) x.Indice.CompareTo(y.Indice))
        For Each C As CDati.CCampo In Campi
            Dim Campo As CDati.CCampoControllo = CopiaCampo(C)
            If Campo.Indice <> -10 AndAlso MMain.NT.NPER(Campo.Visualizzabile) Then
                If IsNothing(MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, Tabella.VistaGriglia, Tabella, Campo, Tabella.Editabile And MMain.NT.NPER(Campo.Editabile), MMain.Errore)) Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                End If
            End If
            Tabella.ElencoCampi(Campo.NomeCampo) = Campo
        Next
        ' The tokens of the row expressions make the grid recalculate; the card gets them too, a
        ' column of the row ([field]) as [table.field], the key a change of that column is sought by.
        Dim Espressioni As New List(Of JObject)
        For Each Campo As CDati.CCampoControllo In Tabella.ElencoCampi.Values
            If MMain.CE.TestoEspressione(Campo) <> "" Then Espressioni.Add(New JObject From {{"exp", MMain.CE.TestoEspressione(Campo)}})
        Next
        For Each Chiave As String In MMain.NT.EstraiCampiDaEspressioni(Espressioni)
            Tabella.ChiaviEspressioni(Chiave) = Nothing
            ChiaviEspressioni(If(Chiave.StartsWith("[") And Not Chiave.Contains("."), "[" & Tabella.NomeTabella & "." & Chiave.Substring(1), Chiave)) = Nothing
        Next
        AddHandler Tabella.CambioValoriTabella, AddressOf TabellaCambioValori
        If Not IsNothing(Controllo) Then
            Tabella.PaginaTab = Controllo.PaginaTab
            Controllo.Tabella = Tabella
        Else
            Dim Pagina As XtraTabPage = ContenitoreTAB.TabPages.Add
            Pagina.Text = MMain.NT.TRD(If(TDB.Etichetta <> "", TDB.Etichetta, NomeTabellaAggiuntiva))
            Tabella.PaginaTab = Pagina
            Pagina.Controls.Add(Tabella)
        End If
        TabelleAggiuntive(LCase(NomeTabellaAggiuntiva)) = Tabella
    End Sub

    ''' <summary>
    ''' Reads the record GGUID into the fields and the rows of the additional tables (child rows
    ''' point at the record through gguidp); a new record gets empty values and the new-record
    ''' caption.
    ''' </summary>
    Private Sub CaricaRecord()
        If IsNothing(_TabellaDB) Then Exit Sub
        BLOCCAMODATT = True
        Try
            Dim Dati As DataTable = Nothing
            Dim Riga As DataRow = Nothing
            Dati = MMain.NT.Sistema.Tabella("SELECT * FROM " & _NomeTabella & " WHERE gguid=?", _GGUID)
            If Not IsNothing(Dati) AndAlso Dati.Rows.Count > 0 Then Riga = Dati.Rows(0)
            For Each Campo As CDati.CCampoControllo In ElencoCampi.Values
                ' A field without a column (a button, an additional table) has no value.
                Dim Valore As Object = Nothing
                ' A new record, and an empty column of a saved one, start from the column's default, which the field checks compare against (CampoConfermato).
                If Not IsNothing(Dati) AndAlso Dati.Columns.Contains(Campo.NomeCampo) Then Valore = If(IsNothing(Riga) OrElse IsDBNull(Riga(Campo.NomeCampo)), MMain.DB.ValoreDefaultRiga(Dati.Columns(Campo.NomeCampo)), Riga(Campo.NomeCampo))
                If IsNothing(Riga) And Campo.NomeCampo = "gguid" Then Valore = ""
                Campo(False) = Valore
                Campo.ValoreCampoOLD = Valore
                If Not IsNothing(Campo.Controllo) Then Campo.Controllo(True) = Valore
            Next
            ' Images and signatures are shown from the file store.
            For Each Campo As CDati.CCampoControllo In ElencoCampi.Values
                If Campo.TipoCampo <> CDati.TipoCampo.Immagine And Campo.TipoCampo <> CDati.TipoCampo.Firma Then Continue For
                If IsNothing(Campo.Controllo) Then Continue For
                Dim Immagine As Bitmap = Nothing
                If Not IsNothing(Riga) Then Immagine = MMain.DB.RecuperaEScaricaImmagine(MMain.NT.Sistema, _NomeTabella, Campo.NomeCampo, _GGUID, Campo(False), "")
                If TypeOf Campo.Controllo Is CImmagine Then CType(Campo.Controllo, CImmagine).TextEdit1.Image = Immagine
                If TypeOf Campo.Controllo Is CFirma Then CType(Campo.Controllo, CFirma).TextEdit1.Image = Immagine
            Next
            ElencoTEMPFile.Clear()
            For Each Tabella As CTabella In TabelleAggiuntive.Values
                If IsNothing(Riga) Then
                    Tabella.TabellaDati = MMain.NT.Sistema.Tabella("SELECT * FROM " & Tabella.NomeTabella & " WHERE 1=0")
                Else
                    Tabella.TabellaDati = MMain.NT.Sistema.Tabella("SELECT * FROM " & Tabella.NomeTabella & " WHERE gguidp=? AND eli=0 ORDER BY ind", _GGUID)
                End If
                ' A row added in the grid is saved live, so it is read again with the record.
                For Each Colonna As String In {"eli", "arc"}
                    If Not IsNothing(Tabella.TabellaDati) AndAlso Tabella.TabellaDati.Columns.Contains(Colonna) Then Tabella.TabellaDati.Columns(Colonna).DefaultValue = 0
                Next
            Next
            If IsNothing(Riga) Then
                Etichetta = _TabellaDB.EtichettaNuovo
            Else
                Etichetta = MMain.DB.CreaTitolo(MMain.NT.Sistema, Me)
            End If
            MODATT = False
        Finally
            BLOCCAMODATT = False
        End Try
    End Sub

    Private Sub ControlloCambioValore(Campo As CDati.CCampoControllo)
        If BLOCCAMODATT Then Exit Sub
        CambioValoreCampo(Campo)
    End Sub

    Private Sub ControlloCampoLasciato(Campo As CDati.CCampoControllo)
        If BLOCCAMODATT Then Exit Sub
        MMain.NT.CampoLasciato(Me, Campo)
        MMain.NT.CampoConfermato(Me, Campo)
        Campo.ValoreCampoOLD = Campo(False)
    End Sub

    Private Sub TabellaCambioValori(Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As DataRow, CalcolaEspressioni As Boolean)
        MMain.NT.CambioValoriTabellaDettaglio(Me, Tabella, Campo, Riga, CalcolaEspressioni)
    End Sub

    ''' <summary>Saves the record (and its additional tables).</summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IDettaglio.Salva
        If Not MMain.DB.SalvaDettaglio(MMain.NT.Sistema, Me, errore, True) Then Return False
        ' A new record has its gguid once saved.
        If ElencoCampi.ContainsKey("gguid") Then _GGUID = CStr(ElencoCampi("gguid")(False))
        Return True
    End Function

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If Not Salva(MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        MMain.NT.PulsanteAzioniDettaglio(Me, SimpleButton2)
    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        MMain.NT.PulsanteChiudiDettaglio(Me, SimpleButton3)
    End Sub

#Region "Card state"

    Private _Etichetta As String = ""
    ''' <summary>The card's caption: shown as title, on its menu entry and on its window or tab.</summary>
    Public Property Etichetta As String Implements IDettaglio.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(value As String)
            _Etichetta = value
            Label1.Text = value
            If Not IsNothing(VoceMenu) Then VoceMenu.Text = value
            If Not IsNothing(FORMD) Then FORMD.Text = value
            If Not IsNothing(PaginaTAB) Then PaginaTAB.Text = value
        End Set
    End Property

    ''' <summary>The entry of the card in the main window's open-cards menu.</summary>
    Public Property VoceMenu As AccordionControlElement = Nothing Implements IDettaglio.VoceMenu
    ''' <summary>The white icon of the card's module, shown on its menu entry.</summary>
    Public Property IconaBianca As Image = Nothing Implements IDettaglio.IconaBianca
    ''' <summary>The window that hosts the card, if it has its own.</summary>
    Public Property FORMD As Form = Nothing Implements IDettaglio.FORMD
    ''' <summary>The main window's tab page that hosts the card, if it is in a tab.</summary>
    Public Property PaginaTAB As XtraTabPage = Nothing Implements IDettaglio.PaginaTAB
    ''' <summary>The tab that was selected when the card opened; selected again when it closes.</summary>
    Public Property TABPrecedente As XtraTabPage = Nothing Implements IDettaglio.TABPrecedente

    ''' <summary>The fields of the card, by field name.</summary>
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IDettaglio.ElencoCampi
    ''' <summary>The grids of the card's additional tables, by table name.</summary>
    Public Property TabelleAggiuntive As New Dictionary(Of String, CTabella) Implements IDettaglio.TabelleAggiuntive
    ''' <summary>The sub-table (lookup) boxes of the card's fields, by field name.</summary>
    Public Property SottoTabelleLocali As New Dictionary(Of String, CBOXSottoTabella) Implements IDettaglio.SottoTabelleLocali
    ''' <summary>The instalment panels of the card.</summary>
    Public Property Ripartitori As New List(Of CLRipartitore) Implements IDettaglio.Ripartitori
    ''' <summary>Expression keys ("[field]", "{field}", "[table.field]") that make the card recalculate.</summary>
    Public Property ChiaviEspressioni As New Dictionary(Of String, Object) Implements IDettaglio.ChiaviEspressioni
    ''' <summary>The read triggers of the card ({key, cond}).</summary>
    Public Property TriggerLettura As New List(Of JObject) Implements IDettaglio.TriggerLettura
    ''' <summary>The tracker of the documents still open for this record, if the table has one.</summary>
    Public Property DocumentiInSospeso As Object = Nothing Implements IDettaglio.DocumentiInSospeso
    ''' <summary>Names of the card's e-mail fields.</summary>
    Public Property ElencoMail As New List(Of String) Implements IDettaglio.ElencoMail
    ''' <summary>The mail templates of the table: {label, ...}.</summary>
    Public Property ElencoTemplateMail As New List(Of Object()) Implements IDettaglio.ElencoTemplateMail
    ''' <summary>The tables the record can be copied into: {label, table}.</summary>
    Public Property TabelleDuplicazioni As New List(Of Object()) Implements IDettaglio.TabelleDuplicazioni
    ''' <summary>Files and images attached since the last save, stored with the record when it is saved.</summary>
    Public Property ElencoTEMPFile As New List(Of CDati.CTEMPFile) Implements IDettaglio.ElencoTEMPFile
    ''' <summary>The outside panels shown on the card.</summary>
    Public Property ListaPannelli As New List(Of IPanelE) Implements IDettaglio.ListaPannelli
    ''' <summary>The field control of "uta" (the user the record is assigned to), if the card shows it.</summary>
    Public Property ControlloUTA As Object = Nothing Implements IDettaglio.ControlloUTA
    ''' <summary>Reminder templates of the table ({DES, CDATA, CTITLE, CDESC}).</summary>
    Public Property TemplatePromemoria As New JArray

    ''' <summary>True when a field was changed since the record was loaded or saved.</summary>
    Public Property MODATT As Boolean = False Implements IDettaglio.MODATT
    ''' <summary>True while values are written by code, so change handlers do nothing.</summary>
    Public Property BLOCCAMODATT As Boolean = False Implements IDettaglio.BLOCCAMODATT
    ''' <summary>False shows the record read-only.</summary>
    Public Property Editabile As Boolean = True Implements IDettaglio.Editabile
    ''' <summary>False offers no save.</summary>
    Public Property AbilitaSalva As Boolean = True Implements IDettaglio.AbilitaSalva
    ''' <summary>True when the table has expressions the user can recalculate by hand.</summary>
    Public Property EspressioniDiverse As Boolean = False Implements IDettaglio.EspressioniDiverse
    ''' <summary>True offers no reminders for the record.</summary>
    Public Property BloccaPromemoria As Boolean = False Implements IDettaglio.BloccaPromemoria

    ''' <summary>True when a row of an additional table is marked changed (NN); deleting a row marks the card itself (MODATT).</summary>
    Public Function MODATTTabelleAggiuntive() As Boolean Implements IDettaglio.MODATTTabelleAggiuntive
        For Each Tabella As CTabella In TabelleAggiuntive.Values
            If Not IsNothing(Tabella.TabellaDati) AndAlso Tabella.TabellaDati.Columns.Contains("NN") Then
                For Each Riga As DataRow In Tabella.TabellaDati.Rows
                    If Riga.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(Riga("NN")) AndAlso CBool(Riga("NN")) Then Return True
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the current user may change the record: its "uta" field (the user the record is
    ''' assigned to) is empty, "0", or the current user.
    ''' </summary>
    Public Function MODATTUTA() As Boolean Implements IDettaglio.MODATTUTA
        If IsNothing(ControlloUTA) Then Return True
        Dim Utente As Object = ControlloUTA.ValoreCampo(False)
        If IsNothing(Utente) OrElse IsDBNull(Utente) OrElse CStr(Utente) = "" OrElse CStr(Utente) = "0" Then Return True
        Return CStr(Utente) = MMain.NT.Sistema.IDUtente.ToString Or CStr(Utente) = MMain.NT.Sistema.NomeUtente
    End Function

    ''' <summary>Shows an error of the card on the main window's bar, which hands its messages on to the current card: that call ends here.</summary>
    Public Sub VisualizzaErrore(Messaggio As String) Implements IDettaglio.VisualizzaErrore
        If Mostrando Then Exit Sub
        Mostrando = True
        MMain.FM.VisualizzaErrore(Messaggio)
        Mostrando = False
    End Sub

    Private Mostrando As Boolean

    ''' <summary>Shows a confirmation of the card as an error is shown.</summary>
    Public Sub VisualizzaConferma(Messaggio As String) Implements IDettaglio.VisualizzaConferma
        If Mostrando Then Exit Sub
        Mostrando = True
        MMain.FM.VisualizzaConferma(Messaggio)
        Mostrando = False
    End Sub

    ''' <summary>A field's value was changed: runs the field-change work of the card (scripts, conditions, triggers, expressions).</summary>
    Public Sub CambioValoreCampo(Campo As CDati.CCampoControllo) Implements IDettaglio.CambioValoreCampo
        MMain.NT.CambioValoreCampoDettaglio(Me, Campo)
    End Sub

    Private Promemoria As CPromemoria = Nothing
    ''' <summary>Shows the reminders of the record on a page of the card.</summary>
    Public Sub VisualizzaPromemoria() Implements IDettaglio.VisualizzaPromemoria
        If IsNothing(Promemoria) OrElse Promemoria.IsDisposed Then
            Dim Pagina As XtraTabPage = ContenitoreTAB.TabPages.Add
            Pagina.Text = MMain.NT.TR("REMINDER")
            Promemoria = New CPromemoria With {.Dock = DockStyle.Fill, .TemplatePromemoria = TemplatePromemoria}
            Pagina.Controls.Add(Promemoria)
        End If
        Promemoria.Dettaglio = Me
        ContenitoreTAB.SelectedTabPage = Promemoria.Parent
    End Sub

    ''' <summary>Closes the card: closing scripts, menu entry, tab or window.</summary>
    Public Function ChiudiDettaglio(ByRef errore As CPocketSell.CErrore) As Boolean Implements IDettaglio.ChiudiDettaglio
        Return MMain.NT.ChiusuraDettaglio(Me, errore)
    End Function

#End Region

End Class
