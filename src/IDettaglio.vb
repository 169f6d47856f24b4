Imports Newtonsoft.Json.Linq

''' <summary>
''' A record card (CDettaglio, CDettaglioMobile): its table, fields, state and the window it lives in.
''' </summary>
Friend Interface IDettaglio
    Property NomeTabella As String
    Property GGUID As String
    Property Etichetta As String
    Property TabellaDB As CDati.CTabellaDB
    Property ElencoCampi As Dictionary(Of String, CDati.CCampoControllo)
    Property TabelleAggiuntive As Dictionary(Of String, CTabella)
    Property SottoTabelleLocali As Dictionary(Of String, CBOXSottoTabella)
    Property Ripartitori As List(Of CLRipartitore)
    Property ListaPannelli As List(Of IPanelE)
    ''' <summary>Expression keys "[field]" / "{field}" the card's expressions depend on.</summary>
    Property ChiaviEspressioni As Dictionary(Of String, Object)
    ''' <summary>Read triggers {key, cond}.</summary>
    Property TriggerLettura As List(Of JObject)
    ''' <summary>The pending-documents tracker of the card (DatiCaricati, CPCOL, ControlloRigaEliminata, ModificatoValoreTabella), or Nothing.</summary>
    Property DocumentiInSospeso As Object
    ''' <summary>The editor of the card's "uta" field, or Nothing.</summary>
    Property ControlloUTA As Object
    Property ElencoMail As List(Of String)
    Property ElencoTemplateMail As List(Of Object())
    ''' <summary>Tables a card may be duplicated into: {label, table}.</summary>
    Property TabelleDuplicazioni As List(Of Object())
    Property ElencoTEMPFile As List(Of CDati.CTEMPFile)

    Property MODATT As Boolean
    Property BLOCCAMODATT As Boolean
    Property Editabile As Boolean
    Property AbilitaSalva As Boolean
    Property EspressioniDiverse As Boolean
    Property BloccaPromemoria As Boolean
    Function MODATTUTA() As Boolean
    Function MODATTTabelleAggiuntive() As Boolean

    Property VoceMenu As DevExpress.XtraBars.Navigation.AccordionControlElement
    Property PaginaTAB As DevExpress.XtraTab.XtraTabPage
    Property TABPrecedente As DevExpress.XtraTab.XtraTabPage
    Property FORMD As Form
    Property IconaBianca As Image

    Sub VisualizzaErrore(Messaggio As String)
    Sub VisualizzaConferma(Messaggio As String)
    Sub VisualizzaPromemoria()
    Sub CambioValoreCampo(Campo As CDati.CCampoControllo)
    Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
    Function ChiudiDettaglio(ByRef errore As CPocketSell.CErrore) As Boolean
End Interface
