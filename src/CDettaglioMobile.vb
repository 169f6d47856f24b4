Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The record card laid out automatically from the table's fields (mobile schema): a title, a
''' tab control with one page per field panel, each page a CSezioneMobile of field controls, and
''' the Save and Actions buttons.
''' </summary>
Partial Friend Class CDettaglioMobile
    Inherits UserControl
    Implements IDettaglio

    ''' <summary>The sections of the card (one per field panel).</summary>
    Public Sezioni As New List(Of CSezioneMobile)
    ''' <summary>The database the record is read from (the open one unless set).</summary>
    Public Property SistemaCarica As CSistema = MMain.NT.Sistema
    ''' <summary>The database the record is saved to (the open one unless set).</summary>
    Public Property SistemaSalva As CSistema = MMain.NT.Sistema

    Public Sub New()
        InitializeComponent()
        SimpleButton1.Text = MMain.NT.TR("SAVE")
        SimpleButton2.Text = MMain.NT.TR("ACTIONS")
        TABPrincipale.Text = MMain.NT.TR("MAIN")
    End Sub

    Private _NomeTabella As String = ""
    ''' <summary>The table of the record; setting it loads the table's definition and builds the card.</summary>
    Public Property NomeTabella As String Implements IDettaglio.NomeTabella
        Get
            Return _NomeTabella
        End Get
        Set(value As String)
            _NomeTabella = value
            TabellaDB = MMain.DB.CreaCTabellaDB(SistemaCarica, value)
        End Set
    End Property

    Private _TabellaDB As CDati.CTabellaDB = Nothing
    ''' <summary>The table definition; setting it builds the sections and field controls of the card.</summary>
    Public Property TabellaDB As CDati.CTabellaDB Implements IDettaglio.TabellaDB
        Get
            Return _TabellaDB
        End Get
        Set(value As CDati.CTabellaDB)
            _TabellaDB = value
            If IsNothing(value) Then Exit Property
            _NomeTabella = value.NomeTabella
            CreaCampi()
            CaricaRecord()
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

    ''' <summary>How the card fills its host.</summary>
    Public Property Aggancio As DockStyle
        Get
            Return Me.Dock
        End Get
        Set(value As DockStyle)
            Me.Dock = value
        End Set
    End Property

    ''' <summary>Builds the sections and the field controls of the table's fields.</summary>
    Private Sub CreaCampi()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Reads the record GGUID of the table into the fields (defaults for a new record).</summary>
    Private Sub CaricaRecord()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Lays the field controls of every section out again for the current width.</summary>
    Public Sub RiallineaCampi()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Saves the record (and its additional tables) to SistemaSalva.</summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
        Return MMain.DB.SalvaDettaglio(SistemaSalva, Me, errore, True)
    End Function

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If Not Salva(MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        MMain.NT.PulsanteAzioniDettaglio(Me, SimpleButton2)
    End Sub

#Region "Card state"

    Private _Etichetta As String = ""
    ''' <summary>The card's caption: shown as title, on its menu entry and on its window or tab.</summary>
    Public Property Etichetta As String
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
    Public Property VoceMenu As AccordionControlElement = Nothing
    ''' <summary>The white icon of the card's module, shown on its menu entry.</summary>
    Public Property IconaBianca As Image = Nothing
    ''' <summary>The window that hosts the card, if it has its own.</summary>
    Public Property FORMD As Form = Nothing
    ''' <summary>The main window's tab page that hosts the card, if it is in a tab.</summary>
    Public Property PaginaTAB As XtraTabPage = Nothing
    ''' <summary>The tab that was selected when the card opened; selected again when it closes.</summary>
    Public Property TABPrecedente As XtraTabPage = Nothing

    ''' <summary>The fields of the card, by field name.</summary>
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IDettaglio.ElencoCampi
    ''' <summary>The grids of the card's additional tables, by table name.</summary>
    Public Property TabelleAggiuntive As New Dictionary(Of String, CTabella)
    ''' <summary>The sub-table (lookup) boxes of the card's fields, by field name.</summary>
    Public Property SottoTabelleLocali As New Dictionary(Of String, CBOXSottoTabella)
    ''' <summary>The instalment panels of the card.</summary>
    Public Property Ripartitori As New List(Of CLRipartitore)
    ''' <summary>Expression keys ("[field]", "{field}", "[table.field]") that make the card recalculate.</summary>
    Public Property ChiaviEspressioni As New Dictionary(Of String, Object)
    ''' <summary>The read triggers of the card ({key, cond}).</summary>
    Public Property TriggerLettura As New List(Of JObject)
    ''' <summary>The tracker of the documents still open for this record, if the table has one.</summary>
    Public Property DocumentiInSospeso As Object = Nothing
    ''' <summary>Names of the card's e-mail fields.</summary>
    Public Property ElencoMail As New List(Of String)
    ''' <summary>The mail templates of the table: {label, ...}.</summary>
    Public Property ElencoTemplateMail As New List(Of Object())
    ''' <summary>The tables the record can be copied into: {label, table}.</summary>
    Public Property TabelleDuplicazioni As New List(Of Object())
    ''' <summary>Files and images attached since the last save, stored with the record when it is saved.</summary>
    Public Property ElencoTEMPFile As New List(Of CDati.CTEMPFile)
    ''' <summary>The outside panels shown on the card.</summary>
    Public Property ListaPannelli As New List(Of IPanelE)
    ''' <summary>The field control of "uta" (the user who holds the record), if the card shows it.</summary>
    Public Property ControlloUTA As IControlloCampo = Nothing
    ''' <summary>Reminder templates of the table ({DES, CDATA, CTITLE, CDESC}).</summary>
    Public Property TemplatePromemoria As New JArray

    ''' <summary>True when a field was changed since the record was loaded or saved.</summary>
    Public Property MODATT As Boolean = False
    ''' <summary>True while values are written by code, so change handlers do nothing.</summary>
    Public Property BLOCCAMODATT As Boolean = False
    ''' <summary>False shows the record read-only.</summary>
    Public Property Editabile As Boolean = True
    ''' <summary>False offers no save.</summary>
    Public Property AbilitaSalva As Boolean = True
    ''' <summary>True when the table has expressions the user can recalculate by hand.</summary>
    Public Property EspressioniDiverse As Boolean = False
    ''' <summary>True offers no reminders for the record.</summary>
    Public Property BloccaPromemoria As Boolean = False

    ''' <summary>True when a row of an additional table was added, changed or deleted.</summary>
    Public Function MODATTTabelleAggiuntive() As Boolean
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
    ''' True when the current user may change the record: nobody else holds it (the "uta" field is
    ''' empty or names the current user).
    ''' </summary>
    Public Function MODATTUTA() As Boolean
        If IsNothing(ControlloUTA) Then Return True
        Dim Utente As Object = ControlloUTA.ValoreCampo(False)
        If IsNothing(Utente) OrElse IsDBNull(Utente) OrElse CStr(Utente) = "" Then Return True
        Return CStr(Utente) = MMain.NT.Sistema.NomeUtente
    End Function

    ''' <summary>Shows an error of the card.</summary>
    Public Sub VisualizzaErrore(Messaggio As String)
        MMain.FM.VisualizzaErrore(Messaggio)
    End Sub

    ''' <summary>A field's value was changed: runs the field-change work of the card (scripts, conditions, triggers, expressions).</summary>
    Public Sub CambioValoreCampo(Campo As CDati.CCampoControllo)
        MMain.NT.CambioValoreCampoDettaglio(Me, Campo)
    End Sub

    Private Promemoria As CPromemoria = Nothing
    ''' <summary>Shows the reminders of the record on a page of the card.</summary>
    Public Sub VisualizzaPromemoria()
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
    Public Function ChiudiDettaglio(ByRef errore As CPocketSell.CErrore) As Boolean
        Return MMain.NT.ChiusuraDettaglio(Me, errore)
    End Function

#End Region

End Class
