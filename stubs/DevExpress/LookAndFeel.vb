' Stand-in for DevExpress.LookAndFeel (skins and paint styles): appearance only, kept as plain settings.
Namespace DevExpress.LookAndFeel

    Public Enum LookAndFeelStyle
        Flat
        UltraFlat
        Style3D
        Office2003
        WindowsXP
        Skin
    End Enum

    ''' <summary>The skin and paint style of one control; WinForms draws its own way, so these are only kept.</summary>
    Public Class UserLookAndFeel
        Public Property SkinName As String = ""
        Public Property Style As LookAndFeelStyle = LookAndFeelStyle.Skin
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property SkinMaskColor As Color = Color.Empty
        Public Property SkinMaskColor2 As Color = Color.Empty

        Public Sub SetUltraFlatStyle()
            Style = LookAndFeelStyle.UltraFlat
            UseDefaultLookAndFeel = False
        End Sub
    End Class

End Namespace
