' Stand-in for the DevExpress chart control (DevExpress.XtraCharts): an empty panel keeping its designer settings.
Imports System.ComponentModel

Namespace DevExpress.XtraCharts

    ''' <summary>
    ''' Draws no chart in this stub, unlike DevExpress; the series are only stored.
    ''' </summary>
    Public Class ChartControl
        Inherits Control
        Implements ISupportInitialize

        Public Property AppearanceNameSerializable As String = ""
        Public Property PaletteName As String = ""
        Public Property SeriesSerializable As Series() = New Series() {}
        Public ReadOnly Property BorderOptions As New BorderOptions
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class Series
    End Class

    Public Class BorderOptions
        Public Property Color As Color = Color.Empty
    End Class

End Namespace
