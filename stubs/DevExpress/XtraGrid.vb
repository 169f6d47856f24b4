' Stand-in for DevExpress.XtraGrid: a grid control hosting a WinForms DataGridView.
Namespace DevExpress.XtraGrid

    Public Class GridControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
