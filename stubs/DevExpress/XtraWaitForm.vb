' Stand-in for DevExpress.XtraWaitForm (the small "please wait" window): a form with a caption and a description.
Namespace DevExpress.XtraWaitForm

    ''' <summary>A panel showing a caption over a description.</summary>
    Public Class ProgressPanel
        Inherits Panel
        Private ReadOnly mCaption As New Label With {.Dock = DockStyle.Top, .Height = 24, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 10, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleLeft}
        Private ReadOnly mDescription As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.TopLeft}

        Public Sub New()
            Controls.Add(mDescription)
            Controls.Add(mCaption)
            Padding = New Padding(12)
        End Sub

        Public Property Caption As String
            Get
                Return mCaption.Text
            End Get
            Set(v As String)
                mCaption.Text = v
            End Set
        End Property

        Public Property Description As String
            Get
                Return mDescription.Text
            End Get
            Set(v As String)
                mDescription.Text = v
            End Set
        End Property
    End Class

    ''' <summary>The wait window; a derived form may override SetCaption and SetDescription.</summary>
    Public Class WaitForm
        Inherits DevExpress.XtraEditors.XtraForm

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedSingle
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(260, 80)
        End Sub

        ''' <summary>The progress panel on the form, made when the form has none.</summary>
        Protected Function Pannello() As ProgressPanel
            For Each c As Control In Controls
                If TypeOf c Is ProgressPanel Then Return DirectCast(c, ProgressPanel)
            Next
            Dim p As New ProgressPanel With {.Dock = DockStyle.Fill}
            Controls.Add(p)
            Return p
        End Function

        Public Overridable Sub SetCaption(caption As String)
            Pannello().Caption = caption
        End Sub

        Public Overridable Sub SetDescription(description As String)
            Pannello().Description = description
        End Sub

        Public Overridable Sub ProcessCommand(cmd As [Enum], arg As Object)
        End Sub
    End Class

End Namespace
