''' <summary>
''' Exposes a map screen as an ISectionE section through the section interface. It holds a
''' CContenitoreMappa as its panel, the fixed name "Mappa" and the identifier "MAPPAPR". Initialize
''' prepares that container: it builds the report grid, selects the "Tutti" data range, loads the
''' data and zooms the map to fit the loaded items. N4 and TableName are only stored here for
''' whoever hosts the section. Name and identifier can be overwritten through their setters.
''' </summary>
Friend Class CSezioneMappa
    Implements ISectionE
    Dim _N4 As Zenrerex.CZenrerex
    Private _Contenitore As New CContenitoreMappa

    Private _NomeSezione As String = "Mappa"

    Private _IDUnivoco As String = "MAPPAPR"

    Private _nometabella As String = ""

    Public Property LabelAdd As String Implements ISectionE.LabelAdd
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property SEED As String Implements ISectionE.SEED
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property UseAdd As Boolean Implements ISectionE.UseAdd
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property N4 As Zenrerex.CZenrerex Implements ISectionE.N4
        Get
            Return _N4
        End Get
        Set(ByVal value As Zenrerex.CZenrerex)
            _N4 = value
        End Set
    End Property

    Public Function Refresh(errore As CZenrerex.CError) As Boolean Implements ISectionE.Refresh

    End Function
    Public Function Add(errore As CZenrerex.CError) As Boolean Implements ISectionE.Add

    End Function
    Public Function Initialize(errore As CZenrerex.CError) As Boolean Implements ISectionE.Initialize
        ' The grid has to exist before data is loaded into it.
        _Contenitore.CreaGrigliaRapportini()

        ' The range is set before AggiornaDati so that the refresh uses "Tutti" as its selection.
        _Contenitore.RangeDati("Tutti")
        _Contenitore.AggiornaDati()
        ' Zooming runs after the refresh so that the fit covers the items just loaded rather than
        ' an empty map.
        _Contenitore.MapControl1.ZoomToFit(_Contenitore.ElementiMappa.Items)
        Return True
    End Function
    Public Property Panel As Control Implements ISectionE.Panel
        Get
            Return _Contenitore
        End Get
        Set(ByVal value As Control)
            ' The value is converted implicitly to CContenitoreMappa, so assigning any other kind
            ' of Control throws an InvalidCastException.
            _Contenitore = value
        End Set
    End Property
    Public Property SectionName As String Implements ISectionE.SectionName
        Get
            Return _NomeSezione
        End Get
        Set(ByVal value As String)
            _NomeSezione = value
        End Set
    End Property
    Public Property GGUID As String Implements ISectionE.GGUID
        Get
            Return _IDUnivoco
        End Get
        Set(ByVal value As String)
            _IDUnivoco = value
        End Set
    End Property

    Public Property TableName As String Implements ISectionE.TableName
        Get
            Return Me._nometabella
        End Get
        Set(ByVal value As String)
            Me._nometabella = value
        End Set
    End Property

End Class
