Imports DevExpress.XtraTab

''' <summary>
''' The layout editor of a form schema (the CDettaglio card): pages of rows (CERiga) of cells
''' (CECella) holding the placed fields (IECampo), with move, field and cell menus.
''' </summary>
Partial Friend Class CEDettaglio
    Inherits UserControl

    ''' <summary>One page of the edited form: its tab page, its layout and its rows.</summary>
    Friend Class CETab
        Public Property Pagina As XtraTabPage = Nothing
        Public Property LA As TableLayoutPanel = Nothing
        Public Property Dettaglio As CEDettaglio = Nothing
        Public Righe As New List(Of CERiga)
    End Class

    ''' <summary>True when the layout was changed and is not saved yet.</summary>
    Public MODATT As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
