' Stand-in for DevExpress.XtraEditors.Repository (editor settings shared by editors and grid cells): only the members the program calls.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The settings of an editor; a grid column or row uses one to make its cell editor (CreateEditor).</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private mReadOnly As Boolean
        Private mBorder As BorderStyles = BorderStyles.Default
        Private mInit As Integer

        ''' <summary>Raised when a setting that the editor shows changes.</summary>
        Public Event PropertiesChanged As EventHandler
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            AddHandler Appearance.Changed, AddressOf SottoCambiato
            AddHandler AppearanceFocused.Changed, AddressOf SottoCambiato
        End Sub

        Protected Sub SottoCambiato(sender As Object, e As EventArgs)
            Cambiato()
        End Sub

        Friend Sub Cambiato()
            If mInit = 0 Then RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property AutoHeight As Boolean = True
        Public Property AllowMouseWheel As Boolean = True
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceFocused As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Property [ReadOnly] As Boolean
            Get
                Return mReadOnly
            End Get
            Set(v As Boolean)
                mReadOnly = v
                Cambiato()
            End Set
        End Property

        Public Property BorderStyle As BorderStyles
            Get
                Return mBorder
            End Get
            Set(v As BorderStyles)
                mBorder = v
                Cambiato()
            End Set
        End Property

        ''' <summary>A new editor control that uses these settings (the cell editor of a grid).</summary>
        Public Overridable Function CreateEditor() As BaseEdit
            Return New TextEdit(Me)
        End Function

        Friend Sub RaiseEditValueChanged(sender As Object, e As EventArgs)
            RaiseEvent EditValueChanged(sender, e)
        End Sub

        ''' <summary>The text a cell shows for a value.</summary>
        Public Overridable Function GetDisplayText(valore As Object) As String
            If valore Is Nothing OrElse IsDBNull(valore) Then Return ""
            Return valore.ToString
        End Function

        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInit += 1
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            If mInit > 0 Then mInit -= 1
            Cambiato()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public ReadOnly Property Mask As New DevExpress.XtraEditors.Mask.MaskProperties

        Public Overrides Function CreateEditor() As BaseEdit
            Return New TextEdit(Me)
        End Function

        ''' <summary>The value formatted as the mask asks (dates and numbers), else its plain text.</summary>
        Public Overrides Function GetDisplayText(valore As Object) As String
            If valore Is Nothing OrElse IsDBNull(valore) Then Return ""
            ' The mask formats the shown text here whether or not UseMaskAsDisplayFormat is set,
            ' and only for dates and for numbers under a Numeric mask; in DevExpress the edit mask
            ' shapes the displayed text only when UseMaskAsDisplayFormat is true, and otherwise
            ' the DisplayFormat settings do.
            If Mask.EditMask <> "" Then
                Try
                    If TypeOf valore Is Date Then Return DirectCast(valore, Date).ToString(Mask.EditMask)
                    If TypeOf valore Is IFormattable AndAlso Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric Then
                        Return DirectCast(valore, IFormattable).ToString(Mask.EditMask, Nothing)
                    End If
                Catch ex As FormatException
                End Try
            End If
            Return valore.ToString
        End Function

        ''' <summary>The value typed text stands for: a date or a number where the mask asks (Nothing while the text is none), else the text.</summary>
        Public Overridable Function ParseText(testo As String) As Object
            Select Case Mask.MaskType
                Case DevExpress.XtraEditors.Mask.MaskType.DateTime
                    Dim d As Date
                    If testo.Trim = "" Then Return Nothing
                    If Date.TryParse(testo, d) Then Return d
                    If Mask.EditMask <> "" AndAlso Date.TryParseExact(testo, Mask.EditMask, Nothing, Globalization.DateTimeStyles.None, d) Then Return d
                    Return Nothing
                Case DevExpress.XtraEditors.Mask.MaskType.Numeric
                    Dim n As Decimal
                    If testo.Trim = "" Then Return Nothing
                    If Decimal.TryParse(testo, n) Then Return n
                    Return Nothing
                Case Else
                    Return testo
            End Select
        End Function
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit
        Private mStile As TextEditStyles = TextEditStyles.Standard
        Private mDefault As Boolean

        Public ReadOnly Property Buttons As New EditorButtonCollection
        Public Event ButtonPressed As ButtonPressedEventHandler
        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            AddHandler Buttons.Changed, Sub(s, e)
                                            mDefault = False
                                            Cambiato()
                                        End Sub
            For Each k In BottoniDefault()
                Buttons.Add(New EditorButton(k))
            Next
            mDefault = True
        End Sub

        ''' <summary>The buttons a new editor of this kind shows.</summary>
        Protected Overridable Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.Ellipsis}
        End Function

        ''' <summary>A designer lists every button itself: the default one goes.</summary>
        Public Overrides Sub BeginInit()
            If mDefault Then Buttons.Clear()
            MyBase.BeginInit()
        End Sub

        Public Property TextEditStyle As TextEditStyles
            Get
                Return mStile
            End Get
            Set(v As TextEditStyles)
                mStile = v
                Cambiato()
            End Set
        End Property

        Public Sub RaiseButtonPressed(sender As Object, e As ButtonPressedEventArgs)
            RaiseEvent ButtonPressed(sender, e)
        End Sub

        Public Sub RaiseButtonClick(sender As Object, e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub

        Public Overrides Function CreateEditor() As BaseEdit
            Return New ButtonEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New ComboBoxItemCollection
        Public ReadOnly Property AppearanceDropDown As New DevExpress.Utils.AppearanceObject
        Public Property ImmediatePopup As Boolean

        Public Sub New()
            AddHandler Items.Changed, AddressOf SottoCambiato
        End Sub

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.Combo}
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New ComboBoxEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemCheckedComboBoxEdit
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New CheckedListBoxItemCollection
        Public ReadOnly Property AppearanceDropDown As New DevExpress.Utils.AppearanceObject
        ''' <summary>
        ''' The separator is fixed at a comma in this stub, while DevExpress offers SeparatorChar as
        ''' a property that can be set.
        ''' </summary>
        Friend ReadOnly SeparatorChar As Char = ","c

        Public Sub New()
            AddHandler Items.Changed, AddressOf SottoCambiato
        End Sub

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.Combo}
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New CheckedComboBoxEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemImageComboBox
        Inherits RepositoryItemComboBox

        Public Shadows ReadOnly Property Items As New ImageComboBoxItemCollection
        Public Property SmallImages As Object
        Public Property LargeImages As Object

        Public Sub New()
            AddHandler Items.Changed, AddressOf SottoCambiato
        End Sub

        ''' <summary>The description of the item holding the value.</summary>
        Public Overrides Function GetDisplayText(valore As Object) As String
            For Each it In Items
                If Object.Equals(it.Value, valore) OrElse (it.Value IsNot Nothing AndAlso valore IsNot Nothing AndAlso it.Value.ToString = valore.ToString) Then Return it.Description
            Next
            Return MyBase.GetDisplayText(valore)
        End Function

        ''' <summary>The image of the item holding the value, from SmallImages.</summary>
        Public Function GetImage(valore As Object) As Image
            Dim immagini As DevExpress.Utils.ImageCollection = TryCast(SmallImages, DevExpress.Utils.ImageCollection)
            If immagini Is Nothing Then Return Nothing
            For Each it In Items
                If Object.Equals(it.Value, valore) OrElse (it.Value IsNot Nothing AndAlso valore IsNot Nothing AndAlso it.Value.ToString = valore.ToString) Then
                    If it.ImageIndex >= 0 AndAlso it.ImageIndex < immagini.Images.Count Then Return immagini.Images(it.ImageIndex)
                    Return Nothing
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New ImageComboBoxEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False
        Public Property NullStyle As StyleIndeterminate = StyleIndeterminate.Grayed
        Private mCaption As String = ""

        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(v As String)
                mCaption = If(v, "")
                Cambiato()
            End Set
        End Property

        ''' <summary>Whether a value stands for checked.</summary>
        Public Function IsChecked(valore As Object) As Boolean
            If valore Is Nothing OrElse IsDBNull(valore) Then Return False
            If Object.Equals(valore, ValueChecked) Then Return True
            If ValueChecked IsNot Nothing AndAlso valore.ToString = ValueChecked.ToString Then Return True
            If TypeOf valore Is Boolean AndAlso TypeOf ValueChecked IsNot Boolean Then Return CBool(valore) AndAlso Not Object.Equals(valore, ValueUnchecked)
            If TypeOf ValueChecked Is Boolean AndAlso IsNumeric(valore) Then Return (CDbl(valore) <> 0) = CBool(ValueChecked)
            Return False
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New CheckEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemHyperLinkEdit
        Inherits RepositoryItemTextEdit
        Public Event Click As EventHandler

        Public Sub RaiseClick(sender As Object, e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub

        Public Overrides Function CreateEditor() As BaseEdit
            Return New HyperLinkEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit
        Public Property IsFloatValue As Boolean = True

        Public Sub New()
            Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        End Sub

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.SpinUp, ButtonPredefines.SpinDown}
        End Function

        ''' <summary>A designer adds one combo-kind button for the spin pair: keep the pair.</summary>
        Public Overrides Sub EndInit()
            If Buttons.Count = 1 Then
                Buttons.Clear()
                Buttons.Add(New EditorButton(ButtonPredefines.SpinUp))
                Buttons.Add(New EditorButton(ButtonPredefines.SpinDown))
            End If
            MyBase.EndInit()
        End Sub

        Public Overrides Function ParseText(testo As String) As Object
            Dim n As Decimal
            If testo.Trim = "" Then Return 0D
            If Decimal.TryParse(testo, n) Then Return If(IsFloatValue, n, Math.Round(n))
            Return 0D
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New SpinEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemButtonEdit

        Public Sub New()
            Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime
            Mask.EditMask = "d"
        End Sub

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.Combo}
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New DateEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemTimeEdit
        Inherits RepositoryItemButtonEdit

        Public Sub New()
            Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime
            Mask.EditMask = "T"
        End Sub

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {}
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            ' Here the editor is a plain ButtonEdit, and BottoniDefault gives it no buttons;
            ' DevExpress makes a TimeEdit for this repository item.
            Return New ButtonEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemColorEdit
        Inherits RepositoryItemButtonEdit

        Protected Overrides Function BottoniDefault() As ButtonPredefines()
            Return {ButtonPredefines.Combo}
        End Function

        Public Overrides Function GetDisplayText(valore As Object) As String
            If TypeOf valore Is Color Then Return DirectCast(valore, Color).Name
            Return MyBase.GetDisplayText(valore)
        End Function

        Public Overrides Function CreateEditor() As BaseEdit
            Return New ColorEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit
        Public Property ScrollBars As ScrollBars = ScrollBars.Vertical

        Public Overrides Function CreateEditor() As BaseEdit
            Return New MemoEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem
        Public ReadOnly Property Items As New RadioGroupItemCollection

        Public Sub New()
            AddHandler Items.Changed, AddressOf SottoCambiato
        End Sub

        Public Overrides Function CreateEditor() As BaseEdit
            Return New RadioGroup(Me)
        End Function
    End Class

    ''' <summary>The repository items of a grid.</summary>
    Public Class RepositoryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RepositoryItem)
        Public Sub AddRange(items() As RepositoryItem)
            For Each it In items
                Add(it)
            Next
        End Sub
    End Class

End Namespace
