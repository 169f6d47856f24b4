' Stand-in for DevExpress.XtraVerticalGrid: a property grid of caption/value rows hosting a WinForms DataGridView.
Namespace DevExpress.XtraVerticalGrid

    Public Class VGridControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Public Event CellValueChanged(sender As Object, e As DevExpress.XtraVerticalGrid.Events.CellValueChangedEventArgs)

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Enum LayoutViewStyle
        BandsView
        SingleRecordView
        MultiRecordView
    End Enum

End Namespace

Namespace DevExpress.XtraVerticalGrid.Events

    Public Class CellValueChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace DevExpress.XtraVerticalGrid.Rows

    Public MustInherit Class BaseRow
        Inherits System.ComponentModel.Component
    End Class

    Public Class EditorRow
        Inherits BaseRow
    End Class

    Public Class CategoryRow
        Inherits BaseRow
    End Class

End Namespace
