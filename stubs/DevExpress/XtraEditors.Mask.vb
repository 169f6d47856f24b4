' Stand-in for DevExpress.XtraEditors.Mask (edit masks): only the members the program calls.
Namespace DevExpress.XtraEditors.Mask

    Public Enum MaskType
        None
        DateTime
        Numeric
        RegEx
        Simple
    End Enum

    ''' <summary>The mask of a text editor: its kind and format string.</summary>
    Public Class MaskProperties
        Public Property MaskType As MaskType = MaskType.None
        Public Property EditMask As String = ""
        Public Property UseMaskAsDisplayFormat As Boolean
    End Class

End Namespace
