''' <summary>
''' One row of a CDettaglio page: a layout of cells (CCella) side by side.
''' </summary>
Partial Friend Class CRiga
    Inherits UserControl

    Public Dettaglio As CDettaglio = Nothing
    Public Property TABPadre As CDettaglio.CTab = Nothing
    Public Property LAPadre As TableLayoutPanel = Nothing
    Public Property IndiceRiga As Integer = 0
    Public Celle As New List(Of CCella)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lays out every cell of the row.
    ''' </summary>
    Public Sub Allinea()
        For Each c As CCella In Celle
            c.Allinea()
        Next
    End Sub

End Class
