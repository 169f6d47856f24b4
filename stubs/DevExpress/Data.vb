' Stand-in for DevExpress.Data: the sort order of grid columns.
Namespace DevExpress.Data

    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum

End Namespace
