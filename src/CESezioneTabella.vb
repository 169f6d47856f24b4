Imports DevExpress.XtraTab

''' <summary>
''' The page of an additional table in the mobile schema editor: an upper section, the table's
''' grid (added in row 1 by the editor) and a lower section.
''' </summary>
Partial Friend Class CESezioneTabella
    Inherits UserControl

    ''' <summary>The grid of the table this page shows.</summary>
    Public Tabella As CETabellaMobile = Nothing
    ''' <summary>The tab page that hosts this control.</summary>
    Public PaginaTAB As XtraTabPage = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
