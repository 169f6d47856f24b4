' Stand-in for DevExpress.XtraGrid.Views: the grid view that shows and edits the grid control's data.
Namespace DevExpress.XtraGrid.Views.Base

    Public Class BaseView
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ColumnView
        Inherits BaseView
        Public Event CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        Public Event FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class GridView
        Inherits DevExpress.XtraGrid.Views.Base.ColumnView
        Public Event RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        Public Event RowStyle(sender As Object, e As RowStyleEventArgs)
        Public Event MouseDown(sender As Object, e As MouseEventArgs)
        Public Event MouseMove(sender As Object, e As MouseEventArgs)
        Public Event MouseLeave(sender As Object, e As EventArgs)
        Public Event DoubleClick(sender As Object, e As EventArgs)
        Public Event Click(sender As Object, e As EventArgs)
        Public Event RowClick(sender As Object, e As RowClickEventArgs)
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs
    End Class

    Public Class RowStyleEventArgs
        Inherits EventArgs
    End Class

    Public Class RowClickEventArgs
        Inherits MouseEventArgs
        Public Sub New(e As MouseEventArgs)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        End Sub
    End Class

    Public Enum DrawFocusRectStyle
        None
        CellFocus
        RowFocus
    End Enum

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
    End Class

End Namespace
