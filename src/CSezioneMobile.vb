Imports DevExpress.XtraTab

''' <summary>
''' A section of a mobile card (CDettaglioMobile): the field controls of one panel, laid out by
''' their width (full, half, quarter, eighth) or one per line for a vertical-grid section.
''' </summary>
Partial Friend Class CSezioneMobile
    Inherits UserControl

    ''' <summary>The card this section belongs to.</summary>
    Public Dettaglio As CDettaglioMobile = Nothing
    ''' <summary>The panel name of its fields ("" main, "-2" top of a document, "-4" lower detail, or a name).</summary>
    Public Pannello As String = ""
    ''' <summary>The index of the panel among panels of the same name.</summary>
    Public IndicePannello As Integer = 0
    ''' <summary>True for a section shown as a vertical grid: one field per line.</summary>
    Public GrigliaVerticale As Boolean = False
    ''' <summary>The tab page the section is shown in.</summary>
    Public PaginaTAB As XtraTabPage = Nothing
    ''' <summary>The height the section needs to show all its fields.</summary>
    Public AltezzaMassima As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
