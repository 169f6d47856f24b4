Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The record card laid out automatically from the table's fields (mobile schema): a title, a
''' tab control with one page per field panel, each page a CSezioneMobile of field controls.
''' </summary>
Partial Friend Class CDettaglioMobile
    Inherits UserControl

    ''' <summary>The sections of the card (one per field panel).</summary>
    Public Sezioni As New List(Of CSezioneMobile)

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
