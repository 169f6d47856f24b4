' Stand-in for DevExpress.XtraEditors (forms, labels, buttons, panels): only the members the program calls.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors

    Public Enum ImageLocation
        [Default]
        MiddleCenter
        MiddleLeft
        MiddleRight
        TopCenter
        BottomCenter
    End Enum

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    ''' <summary>A form with a look and feel; its Appearance sets its colours and font.</summary>
    Public Class XtraForm
        Inherits Form
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) Appearance.Applica(Me)
        End Sub
    End Class

    ''' <summary>A label whose Appearance sets colours, font and text alignment.</summary>
    Public Class LabelControl
        Inherits Label
        Private mModo As LabelAutoSizeMode = LabelAutoSizeMode.Default
        Private Shared ReadOnly Suggerimenti As New System.Windows.Forms.ToolTip
        Private mToolTip As String = ""

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, AddressOf ApplicaAspetto
        End Sub

        Private Sub ApplicaAspetto(sender As Object, e As EventArgs)
            Appearance.Applica(Me)
            TextAlign = Appearance.TextOptions.Allineamento()
            AdattaAltezza()
        End Sub

        Public Property ToolTip As String
            Get
                Return mToolTip
            End Get
            Set(v As String)
                mToolTip = If(v, "")
                Suggerimenti.SetToolTip(Me, mToolTip)
            End Set
        End Property

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return mModo
            End Get
            Set(v As LabelAutoSizeMode)
                mModo = v
                AutoSize = (v = LabelAutoSizeMode.Default OrElse v = LabelAutoSizeMode.Horizontal)
                AdattaAltezza()
            End Set
        End Property

        ''' <summary>In Vertical mode the height follows the text wrapped to the width.</summary>
        Private Sub AdattaAltezza()
            If mModo <> LabelAutoSizeMode.Vertical OrElse Width <= 0 Then Return
            ' A label whose height its container sets (filled, or stretched in a table cell) keeps that height.
            If Dock = DockStyle.Fill OrElse Dock = DockStyle.Left OrElse Dock = DockStyle.Right Then Return
            If TypeOf Parent Is TableLayoutPanel AndAlso (Anchor And (AnchorStyles.Top Or AnchorStyles.Bottom)) = (AnchorStyles.Top Or AnchorStyles.Bottom) Then Return
            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak
            If Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap Then flags = TextFormatFlags.SingleLine
            Dim h As Integer = TextRenderer.MeasureText(Text, Font, New Size(Width - Padding.Horizontal, Integer.MaxValue), flags).Height + Padding.Vertical
            If Height <> h Then Height = h
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            AdattaAltezza()
        End Sub
        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            AdattaAltezza()
        End Sub
        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            AdattaAltezza()
        End Sub
    End Class

    ''' <summary>A label drawn as a link: hand cursor, underlined, raises Click.</summary>
    Public Class HyperlinkLabelControl
        Inherits LabelControl
        Public Sub New()
            Cursor = Cursors.Hand
            ForeColor = Color.RoyalBlue
            AddHandler Appearance.Changed, Sub(s, e)
                                               If Not Appearance.LinkColor.IsEmpty Then ForeColor = Appearance.LinkColor
                                           End Sub
        End Sub
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If Not Font.Underline Then Font = New Font(Font, Font.Style Or FontStyle.Underline)
        End Sub
    End Class

    ''' <summary>A button with an Appearance and an image placement.</summary>
    Public Class SimpleButton
        Inherits Button
        Private mPosizione As ImageLocation = ImageLocation.Default
        Private mAllowFocus As Boolean = True

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearanceDisabled As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) Appearance.Applica(Me)
        End Sub

        Public Property AllowFocus As Boolean
            Get
                Return mAllowFocus
            End Get
            Set(v As Boolean)
                mAllowFocus = v
                SetStyle(ControlStyles.Selectable, v)
            End Set
        End Property

        Public Property ImageLocation As ImageLocation
            Get
                Return mPosizione
            End Get
            Set(v As ImageLocation)
                mPosizione = v
                Select Case v
                    Case ImageLocation.MiddleLeft
                        ImageAlign = ContentAlignment.MiddleLeft
                        TextImageRelation = TextImageRelation.ImageBeforeText
                    Case ImageLocation.MiddleRight
                        ImageAlign = ContentAlignment.MiddleRight
                        TextImageRelation = TextImageRelation.TextBeforeImage
                    Case ImageLocation.TopCenter
                        ImageAlign = ContentAlignment.TopCenter
                        TextImageRelation = TextImageRelation.ImageAboveText
                    Case ImageLocation.BottomCenter
                        ImageAlign = ContentAlignment.BottomCenter
                        TextImageRelation = TextImageRelation.TextAboveImage
                    Case Else
                        ImageAlign = ContentAlignment.MiddleCenter
                        TextImageRelation = TextImageRelation.Overlay
                End Select
            End Set
        End Property
    End Class

    ''' <summary>A panel with a border style and an Appearance.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize
        Private mBordo As BorderStyles = BorderStyles.Default

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub New()
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler Appearance.Changed, Sub(s, e) Appearance.Applica(Me)
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return mBordo
            End Get
            Set(v As BorderStyles)
                mBordo = v
                ' Here every style except NoBorder gives the same single-line Windows Forms
                ' border, while DevExpress draws the border that matches the chosen style or skin.
                MyBase.BorderStyle = If(v = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

    ''' <summary>A panel that scrolls its children.</summary>
    Public Class XtraScrollableControl
        Inherits Panel

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub New()
            AutoScroll = True
            AddHandler Appearance.Changed, Sub(s, e) Appearance.Applica(Me)
        End Sub
    End Class

End Namespace
