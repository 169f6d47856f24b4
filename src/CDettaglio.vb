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

    ''' <summary>Builds the pages, rows, cells and field controls of the form schema GGUIDSchema, with a new record's values.</summary>
    Private Sub CreaSchema()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Reads the record GGUID of the table into the fields (defaults for a new record).</summary>
    Private Sub CaricaRecord()
        Throw New NotImplementedException()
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

    ''' <summary>True when a row of an additional table was added, changed or deleted.</summary>
    Public Function MODATTTabelleAggiuntive() As Boolean Implements IDettaglio.MODATTTabelleAggiuntive
        For Each Tabella As CTabella In TabelleAggiuntive.Values
            If Tabella.MODATT Or Tabella.RigheEliminate.Count > 0 Then Return True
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

    ''' <summary>Shows an error of the card.</summary>
    Public Sub VisualizzaErrore(Messaggio As String) Implements IDettaglio.VisualizzaErrore
        MMain.FM.VisualizzaErrore(Messaggio)
    End Sub

    ''' <summary>Shows a confirmation of the card.</summary>
    Public Sub VisualizzaConferma(Messaggio As String) Implements IDettaglio.VisualizzaConferma
        MMain.FM.VisualizzaConferma(Messaggio)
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
