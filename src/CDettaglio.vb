Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The record card laid out by a form schema (so_forms): one tab per schema page, each page a
''' stack of rows (CRiga) of cells (CCella) holding the field controls.
''' </summary>
Partial Friend Class CDettaglio
    Inherits UserControl

    ''' <summary>One page of the card: its tab page, its layout and its rows.</summary>
    Friend Class CTab
        Public Property Pagina As XtraTabPage = Nothing
        Public Property LA As TableLayoutPanel = Nothing
        Public Property Dettaglio As CDettaglio = Nothing
        Public Righe As New List(Of CRiga)
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
