Imports DevExpress.XtraTab

''' <summary>
''' The grid of an additional (or rows) table in the mobile schema editor: one column per
''' visible field of the table, in field order; moving or resizing a column changes the field.
''' </summary>
Partial Friend Class CETabellaMobile
    Inherits UserControl

    ''' <summary>The editor this grid belongs to.</summary>
    Public Dettaglio As CEDettaglioMobile = Nothing
    ''' <summary>The tab page that shows the grid.</summary>
    Public PaginaTAB As XtraTabPage = Nothing
    ''' <summary>The editor page of the table (upper and lower sections around the grid).</summary>
    Public SezioneTabella As CESezioneTabella = Nothing
    ''' <summary>Names of the fields whose column was moved or resized and is not saved yet.</summary>
    Public CampiModificati As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
