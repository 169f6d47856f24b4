''' <summary>
''' The drop-down of a sub-table (lookup) field: a grid of the rows of the linked table, filtered
''' by the field's conditions; choosing a row copies its paired values ("ABBI") into the card or
''' the grid row.
''' </summary>
Partial Friend Class CBOXSottoTabella
    Inherits UserControl

    ''' <summary>The drop-down that hosts this box.</summary>
    Public Contenitore As ToolStripDropDown = Nothing
    ''' <summary>The lookup field.</summary>
    Public Property Campo As CDati.CCampoControllo = Nothing
    ''' <summary>The field control the choice is written to (a card field), if any.</summary>
    Public Property ControlloPadre As IControlloCampo = Nothing
    ''' <summary>The grid and row the choice is written to (a sub-table cell), if any.</summary>
    Public Property TabellaPadre As CTabella = Nothing
    Public Property RigaAttuale As DataRow = Nothing
    ''' <summary>Names of the fields already written by the current choice.</summary>
    Public CampiFatti As New List(Of String)
    ''' <summary>The conditions of the field by key ("[field]" or "{field}"), with their values ready for SQL.</summary>
    Public Condizioni As New Dictionary(Of String, String)

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
