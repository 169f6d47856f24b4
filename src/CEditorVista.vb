Partial Friend Class CEditorVista
    ''' <summary>The view page that holds this view.</summary>
    Friend Property Vista As CVista = Nothing
    Friend Property ContenitoreVista As CVista = Nothing
    ''' <summary>The view's identity in the VIEWS list of its module: a new view gets a new one.</summary>
    Friend Property GGUID As String = Guid.NewGuid.ToString
    ''' <summary>The fields shown, as saved in VIEWS.</summary>
    Friend Property Campi As Newtonsoft.Json.Linq.JArray = New Newtonsoft.Json.Linq.JArray
    ''' <summary>The tables read and how they are joined, as saved in VIEWS.</summary>
    Friend Property Tabelle As Newtonsoft.Json.Linq.JArray = New Newtonsoft.Json.Linq.JArray
    ''' <summary>The view opened first.</summary>
    Friend Property VistaDefault As Boolean = False
    Friend Property PaginaTab As DevExpress.XtraTab.XtraTabPage = Nothing
    ''' <summary>The tables the view reads, filled by CreaTabellaPrincipale.</summary>
    Friend ReadOnly Property ElencoTabelle As New List(Of String)

    Private _VistaEditazione As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>In edit mode the grid's columns may be chosen and moved.</summary>
    Friend Property VistaEditazione As Boolean
        Get
            Return _VistaEditazione
        End Get
        Set(value As Boolean)
            _VistaEditazione = value
            CTabella3.VistaGriglia.OptionsCustomization.AllowFilter = value
            CTabella3.VistaGriglia.OptionsCustomization.AllowSort = value
        End Set
    End Property

    ''' <summary>The table the grid reads: the first of Tabelle ("" when none can be read).</summary>
    Private _TabellaPrincipale As String = ""

    ''' <summary>
    ''' Builds the grid's columns from Tabelle and Campi. Only the names are read: each entry of
    ''' Tabelle is a table name and the first one is the table shown; each entry of Campi is a field
    ''' of that table, shown in that order (no entry: every field the user may see). ElencoTabelle
    ''' gets every table named, in lower case, so that a change to any of them refreshes the view.
    ''' </summary>
    Friend Sub CreaTabellaPrincipale()
        ElencoTabelle.Clear()
        _TabellaPrincipale = ""
        CTabella3.VistaGriglia.Columns.Clear()
        If IsNothing(Tabelle) OrElse Tabelle.Count = 0 Then Exit Sub
        For Each T As Newtonsoft.Json.Linq.JToken In Tabelle
            Dim Nome As String = LCase(T.ToString)
            If Nome <> "" AndAlso Not ElencoTabelle.Contains(Nome) Then ElencoTabelle.Add(Nome)
        Next
        Dim Principale As String = Tabelle(0).ToString
        ' Only a table of so_tables is read, so the stored name never reaches the SQL unchecked.
        Dim Trovata As Boolean = False
        For Each K As String In MMain.NT.Sistema.ElencoTabelle().Keys
            If LCase(K) = LCase(Principale) Then
                Principale = K
                Trovata = True
                Exit For
            End If
        Next
        If Not Trovata Then Exit Sub
        Dim TDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, Principale)
        If IsNothing(TDB) OrElse Not MMain.NT.NPER(TDB.Visualizzabile, MMain.NT.Sistema) Then Exit Sub
        CTabella3.NomeTabella = Principale
        _TabellaPrincipale = Principale
        If IsNothing(Campi) OrElse Campi.Count = 0 Then
            If Not MMain.DB.GeneraGrigliaDati(MMain.NT.Sistema, Principale, CTabella3.VistaGriglia, False, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        For Each C As Newtonsoft.Json.Linq.JToken In Campi
            Dim Campo As CDati.CCampo = MMain.DB.CreaCCampo(MMain.NT.Sistema, Principale, C.ToString)
            If IsNothing(Campo) OrElse Not MMain.NT.NPER(Campo.Visualizzabile, MMain.NT.Sistema) Then Continue For
            If IsNothing(MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella3.VistaGriglia, CTabella3, Campo, False, MMain.Errore)) Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>Runs the view's query into the grid: the rows of its table that are neither deleted nor archived.</summary>
    Friend Sub CaricaDati()
        If _TabellaPrincipale = "" Then
            CTabella3.TabellaDati = New DataTable
            Exit Sub
        End If
        Dim T As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM [" & _TabellaPrincipale & "] WHERE eli=0 AND arc<9000 ORDER BY ind")
        If IsNothing(T) Then
            MMain.FM.VisualizzaErrore(MMain.NT.TR("ERRORREADDATA"))
            T = New DataTable
        End If
        CTabella3.TabellaDati = T
    End Sub
End Class
