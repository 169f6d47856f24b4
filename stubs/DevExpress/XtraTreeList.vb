' Stand-in for DevExpress.XtraTreeList: a tree of nodes with columns, hosting a WinForms DataGridView.
Namespace DevExpress.XtraTreeList

    Public Class TreeList
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Public Event NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs)

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class GetCustomNodeCellStyleEventArgs
        Inherits EventArgs
    End Class

    Public Class TreeListHitInfo
    End Class

    Public Enum DrawFocusRectStyle
        None
        CellFocus
        RowFocus
    End Enum

    Public Enum LineStyle
        None
        Percent50
        Dark
        Solid
    End Enum

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    Public Class TreeListNode
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    Public Class TreeListColumn
        Inherits System.ComponentModel.Component
    End Class

End Namespace
