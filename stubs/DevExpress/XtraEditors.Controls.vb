' Stand-in for DevExpress.XtraEditors.Controls (editor buttons, item lists, editor enums): only the members the program calls.
Imports System.Collections.ObjectModel

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph
        Close
        Right
        Left
        Up
        Down
        OK
        Plus
        Minus
        Undo
        Redo
        Delete
        Search
        Clear
        Ellipsis
        DropDown
        Combo = -5
        SpinUp
        SpinDown
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
        HideTextEditor
    End Enum

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
    End Enum

    Public Enum StyleIndeterminate
        Unchecked
        Checked
        Grayed
        Inactive
    End Enum

    Public Enum FilterButtonShowMode
        [Default]
        Button
        SmartTag
    End Enum

    ''' <summary>A button shown beside the text of a button editor.</summary>
    Public Class EditorButton
        Private mKind As ButtonPredefines = ButtonPredefines.Ellipsis
        Private mCaption As String = ""
        Private mEnabled As Boolean = True
        Private mVisible As Boolean = True
        Private mImage As Image
        Friend Collezione As EditorButtonCollection

        Public Sub New()
        End Sub

        Public Sub New(kind As ButtonPredefines)
            mKind = kind
        End Sub

        Public Sub New(kind As ButtonPredefines, caption As String, width As Integer, enabled As Boolean, visible As Boolean,
                       isLeft As Boolean, imageLocation As ImageLocation, image As Image, shortcut As DevExpress.Utils.KeyShortcut,
                       appearance As DevExpress.Utils.AppearanceObject, appearanceHovered As DevExpress.Utils.AppearanceObject,
                       appearancePressed As DevExpress.Utils.AppearanceObject, appearanceDisabled As DevExpress.Utils.AppearanceObject,
                       toolTip As String, tag As Object, superTip As DevExpress.Utils.SuperToolTip, enableImageTransparency As Boolean)
            ' The four appearance arguments and enableImageTransparency are ignored in this stub,
            ' whereas DevExpress keeps them on the button and uses them when drawing it.
            mKind = kind
            mCaption = If(caption, "")
            Me.Width = width
            mEnabled = enabled
            mVisible = visible
            Me.IsLeft = isLeft
            Me.ImageLocation = imageLocation
            mImage = image
            Me.Shortcut = shortcut
            Me.ToolTip = If(toolTip, "")
            Me.Tag = tag
            Me.SuperTip = superTip
        End Sub

        Private Sub Cambiato()
            If Collezione IsNot Nothing Then Collezione.Cambiato()
        End Sub

        Public Property Kind As ButtonPredefines
            Get
                Return mKind
            End Get
            Set(v As ButtonPredefines)
                mKind = v
                Cambiato()
            End Set
        End Property
        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(v As String)
                mCaption = If(v, "")
                Cambiato()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(v As Boolean)
                mEnabled = v
                Cambiato()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(v As Boolean)
                mVisible = v
                Cambiato()
            End Set
        End Property
        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(v As Image)
                mImage = v
                Cambiato()
            End Set
        End Property
        ''' <summary>
        ''' Setting Width or IsLeft raises no Changed event in this stub, so the editor holding the
        ''' button is not told to lay out again. The real EditorButton notifies its editor of such
        ''' changes.
        ''' </summary>
        Public Property Width As Integer = -1
        Public Property IsLeft As Boolean
        Public Property ImageLocation As ImageLocation = ImageLocation.MiddleCenter
        Public Property Shortcut As DevExpress.Utils.KeyShortcut
        Public Property ToolTip As String = ""
        Public Property Tag As Object
        Public Property SuperTip As DevExpress.Utils.SuperToolTip

        ''' <summary>Position of the button in its editor's collection.</summary>
        Public ReadOnly Property Index As Integer
            Get
                If Collezione Is Nothing Then Return -1
                Return Collezione.IndexOf(Me)
            End Get
        End Property

        ''' <summary>What the button shows when it has no image: its caption, or a sign for its kind.</summary>
        Friend Function TestoMostrato() As String
            ' DevExpress paints a skin glyph for each predefined kind. This stub instead returns a
            ' text sign or a fixed string for the kind, and only when the caption is empty.
            If mCaption <> "" Then Return mCaption
            Select Case mKind
                Case ButtonPredefines.Combo, ButtonPredefines.DropDown, ButtonPredefines.Down, ButtonPredefines.SpinDown : Return ChrW(&H25BE)
                Case ButtonPredefines.Up, ButtonPredefines.SpinUp : Return ChrW(&H25B4)
                Case ButtonPredefines.Close, ButtonPredefines.Delete, ButtonPredefines.Clear : Return ChrW(&H2715)
                Case ButtonPredefines.Right : Return ChrW(&H203A)
                Case ButtonPredefines.Left : Return ChrW(&H2039)
                Case ButtonPredefines.OK : Return ChrW(&H2713)
                Case ButtonPredefines.Plus : Return "+"
                Case ButtonPredefines.Minus : Return "-"
                Case ButtonPredefines.Search : Return "?"
                Case ButtonPredefines.Undo : Return ChrW(&H21B6)
                Case ButtonPredefines.Redo : Return ChrW(&H21B7)
                Case Else : Return "..."
            End Select
        End Function
    End Class

    ''' <summary>The buttons of a button editor; tells its editor when it changes.</summary>
    Public Class EditorButtonCollection
        Inherits Collection(Of EditorButton)
        Public Event Changed As EventHandler

        Friend Sub Cambiato()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub AddRange(bottoni() As EditorButton)
            For Each b In bottoni
                MyBase.Add(b)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As EditorButton)
            item.Collezione = Me
            MyBase.InsertItem(index, item)
            Cambiato()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As EditorButton)
            item.Collezione = Me
            MyBase.SetItem(index, item)
            Cambiato()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Collezione = Nothing
            MyBase.RemoveItem(index)
            Cambiato()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each b In Me
                b.Collezione = Nothing
            Next
            MyBase.ClearItems()
            Cambiato()
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As EditorButton
        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub
    End Class
    Public Delegate Sub ButtonPressedEventHandler(sender As Object, e As ButtonPressedEventArgs)

    ''' <summary>A list of items that tells its editor when it changes.</summary>
    Public Class ElencoVoci(Of T)
        Inherits Collection(Of T)
        Public Event Changed As EventHandler

        Friend Sub Cambiato()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Public Sub AddRange(voci As IEnumerable(Of T))
            For Each v In voci
                MyBase.Add(v)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Cambiato()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            Cambiato()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Cambiato()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Cambiato()
        End Sub
    End Class

    ''' <summary>The choices of a combo box.</summary>
    Public Class ComboBoxItemCollection
        Inherits ElencoVoci(Of Object)
    End Class

    ''' <summary>A choice of a radio group.</summary>
    Public Class RadioGroupItem
        Private mEnabled As Boolean = True
        Private mDescription As String = ""
        Friend Collezione As RadioGroupItemCollection
        Public Property Value As Object
        Public Sub New()
        End Sub
        Public Sub New(value As Object, description As String)
            Me.Value = value
            mDescription = If(description, "")
        End Sub
        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(v As String)
                mDescription = If(v, "")
                If Collezione IsNot Nothing Then Collezione.Cambiato()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(v As Boolean)
                mEnabled = v
                If Collezione IsNot Nothing Then Collezione.Cambiato()
            End Set
        End Property
    End Class

    Public Class RadioGroupItemCollection
        Inherits ElencoVoci(Of RadioGroupItem)
        Protected Overrides Sub InsertItem(index As Integer, item As RadioGroupItem)
            item.Collezione = Me
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    ''' <summary>A choice of an image combo box: text, value and image index.</summary>
    Public Class ImageComboBoxItem
        Public Property Description As String = ""
        Public Property Value As Object
        Public Property ImageIndex As Integer = -1
        Public Sub New()
        End Sub
        Public Sub New(description As String, value As Object, imageIndex As Integer)
            Me.Description = If(description, "")
            Me.Value = value
            Me.ImageIndex = imageIndex
        End Sub
        Public Sub New(description As String, value As Object)
            Me.New(description, value, -1)
        End Sub
        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

    Public Class ImageComboBoxItemCollection
        Inherits ElencoVoci(Of ImageComboBoxItem)
    End Class

    ''' <summary>A choice of a checked combo box: value, text and whether it is checked.</summary>
    Public Class CheckedListBoxItem
        Public Property Value As Object
        Public Property Description As String = ""
        Public Property CheckState As CheckState = CheckState.Unchecked
        Public Sub New()
        End Sub
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = If(description, "")
        End Sub
        Public Overrides Function ToString() As String
            If Description <> "" Then Return Description
            Return If(Value Is Nothing, "", Value.ToString)
        End Function
    End Class

    Public Class CheckedListBoxItemCollection
        Inherits ElencoVoci(Of CheckedListBoxItem)
        Public Overloads Sub Add(value As Object)
            If TypeOf value Is CheckedListBoxItem Then
                MyBase.Add(DirectCast(value, CheckedListBoxItem))
            Else
                MyBase.Add(New CheckedListBoxItem(value))
            End If
        End Sub
    End Class

    ''' <summary>A month calendar whose EditValue is the chosen date (keeping the time of day it was given).</summary>
    Public Class CalendarControl
        Inherits MonthCalendar
        Private mOra As TimeSpan
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            MaxSelectionCount = 1
        End Sub

        Public Property EditValue As Object
            Get
                Return SelectionStart.Date + mOra
            End Get
            Set(v As Object)
                If v Is Nothing OrElse IsDBNull(v) Then Return
                Dim d As Date = CDate(v)
                mOra = d.TimeOfDay
                SetDate(d.Date)
            End Set
        End Property

        Protected Overrides Sub OnDateChanged(e As DateRangeEventArgs)
            MyBase.OnDateChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
