' A row of the detail layout that owns its cells in Celle. Dettaglio and TABPadre must be set
' before Inizializza, because that method copies them into the cell it creates. Allinea then
' realigns every cell in the row.
Imports System.Windows.Forms

Friend Class CERiga
    Inherits System.Windows.Forms.UserControl
    Public Dettaglio As CEDettaglio = Nothing
    Private _TABpadre As CEDettaglio.CETab = Nothing
    Private _LAPadre As TableLayoutPanel = Nothing
    Private _IndiceRiga As Integer = 0
    Public Celle As New List(Of CECella)


    Public Property TABPadre() As CEDettaglio.CETab
        Get
            Return _TABpadre
        End Get
        Set(ByVal Value As CEDettaglio.CETab)
            _TABpadre = Value
        End Set
    End Property
    Public Property LAPadre() As TableLayoutPanel
        Get
            Return _LAPadre
        End Get
        Set(ByVal Value As TableLayoutPanel)
            _LAPadre = Value

        End Set
    End Property
    Public Property IndiceRiga() As Integer
        Get
            Return _IndiceRiga
        End Get
        Set(ByVal Value As Integer)
            _IndiceRiga = Value
        End Set
    End Property

    ''' <summary>
    ''' Each call creates a new cell at column 0, row 0 of LA and appends it to Celle, with
    ''' back-references to this row, the detail view and the tab.
    ''' </summary>
    Public Sub Inizializza()
        LA.BackColor = Color.Silver

        Dim x As New CECella
        ' The 1-pixel right margin lets the silver background of LA show as a divider beside the
        ' cell.
        x.Margin = New Padding(0, 0, 1, 0)
        x.Riga = Me
        x.Dettaglio = Dettaglio
        x.IndiceColonna = 0
        x.LAPadre = LA
        x.TabPadre = _TABpadre
        LA.Controls.Add(x, 0, 0)
        x.Dock = DockStyle.Fill

        Celle.Add(x)

    End Sub

    Public Sub Allinea()
        For Each c As CECella In Celle
            c.Allinea()
        Next
    End Sub

End Class
