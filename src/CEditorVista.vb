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

    ''' <summary>Builds the query and the grid's columns from Tabelle and Campi.</summary>
    Friend Sub CreaTabellaPrincipale()
        ElencoTabelle.Clear()
        If Tabelle.Count = 0 Then
            ' A view with no table yet shows an empty grid.
            CTabella3.VistaGriglia.Columns.Clear()
            Exit Sub
        End If
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Runs the view's query into the grid.</summary>
    Friend Sub CaricaDati()
        If Tabelle.Count = 0 Then
            CTabella3.TabellaDati = New DataTable
            Exit Sub
        End If
        Throw New NotImplementedException()
    End Sub
End Class
