' Stand-in for DevExpress.XtraGrid.Columns: the columns of a grid view.
Namespace DevExpress.XtraGrid.Columns

    Public Class GridColumn
        Inherits System.ComponentModel.Component
    End Class

    Public Class GridColumnSortInfo
    End Class

End Namespace
