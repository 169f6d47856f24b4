' Stand-in for the DevExpress.XtraEditors editors (text, button, combo, check, radio, memo ...): only the members the program calls.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    ''' <summary>An editor: a value (EditValue) shown by inner WinForms controls, with its settings in Properties.</summary>
    Public Class BaseEdit
        Inherits UserControl

        Private mProprieta As RepositoryItem
        Private mValore As Object
        Private mBordo As BorderStyles = BorderStyles.Default
        Protected Aggiornando As Boolean
        Private mFocus As Boolean

        Public Event EditValueChanged As EventHandler

        Public Sub New(proprieta As RepositoryItem)
            mProprieta = proprieta
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            MyBase.BackColor = SystemColors.Window
            AddHandler mProprieta.PropertiesChanged, Sub(s, e) ApplicaProprieta()
        End Sub

        ''' <summary>The settings; each editor shadows this with its own kind.</summary>
        <Browsable(False)>
        Public ReadOnly Property Properties As RepositoryItem
            Get
                Return mProprieta
            End Get
        End Property

        ''' <summary>Shows the settings on the inner controls.</summary>
        Protected Overridable Sub ApplicaProprieta()
            Dim a As AppearanceObject = If(mFocus AndAlso (mProprieta.AppearanceFocused.Options.UseBackColor OrElse mProprieta.AppearanceFocused.Options.UseForeColor), mProprieta.AppearanceFocused, mProprieta.Appearance)
            If mProprieta.Appearance.Options.UseFont AndAlso mProprieta.Appearance.Font IsNot Nothing Then Font = mProprieta.Appearance.Font
            Dim sfondo As Color = If(mProprieta.Appearance.Options.UseBackColor, mProprieta.Appearance.BackColor, SystemColors.Window)
            Dim testo As Color = If(mProprieta.Appearance.Options.UseForeColor, mProprieta.Appearance.ForeColor, SystemColors.WindowText)
            If a Is mProprieta.AppearanceFocused Then
                If a.Options.UseBackColor Then sfondo = a.BackColor
                If a.Options.UseForeColor Then testo = a.ForeColor
            End If
            ImpostaColori(sfondo, testo)
            Dim b As BorderStyles = If(mBordo <> BorderStyles.Default, mBordo, mProprieta.BorderStyle)
            MyBase.BorderStyle = If(b = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
        End Sub

        Protected Overridable Sub ImpostaColori(sfondo As Color, testo As Color)
            MyBase.BackColor = sfondo
            MyBase.ForeColor = testo
        End Sub

        ''' <summary>The editor's colours are those of Properties.Appearance.</summary>
        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(v As Color)
                If mProprieta Is Nothing Then
                    MyBase.BackColor = v
                Else
                    mProprieta.Appearance.BackColor = v
                End If
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(v As Color)
                If mProprieta Is Nothing Then
                    MyBase.ForeColor = v
                Else
                    mProprieta.Appearance.ForeColor = v
                End If
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ApplicaProprieta()
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            mFocus = True
            ApplicaProprieta()
            MyBase.OnEnter(e)
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            mFocus = False
            ApplicaProprieta()
            MyBase.OnLeave(e)
        End Sub

        ''' <summary>Lets an inner control's focus count as the editor's own.</summary>
        Protected Sub InoltraEventi(c As Control)
            AddHandler c.GotFocus, Sub(s, e) OnGotFocus(e)
            AddHandler c.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler c.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler c.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler c.Click, Sub(s, e) OnClick(e)
            AddHandler c.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler c.MouseDown, Sub(s, e) OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, e.X + c.Left, e.Y + c.Top, e.Delta))
            AddHandler c.MouseUp, Sub(s, e) OnMouseUp(New MouseEventArgs(e.Button, e.Clicks, e.X + c.Left, e.Y + c.Top, e.Delta))
        End Sub

        ''' <summary>The edited value.</summary>
        <Bindable(True)>
        Public Overridable Property EditValue As Object
            Get
                Return mValore
            End Get
            Set(v As Object)
                ImpostaValore(v)
            End Set
        End Property

        ''' <summary>Stores the value, shows it, and raises EditValueChanged when it differs.</summary>
        Protected Sub ImpostaValore(v As Object)
            Dim uguale As Boolean = Object.Equals(mValore, v)
            mValore = v
            If Not Aggiornando Then
                Aggiornando = True
                Try
                    MostraValore()
                Finally
                    Aggiornando = False
                End Try
            End If
            If Not uguale Then OnEditValueChanged()
        End Sub

        ''' <summary>Puts the value on the inner controls.</summary>
        Protected Overridable Sub MostraValore()
        End Sub

        Protected Overridable Sub OnEditValueChanged()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            mProprieta.RaiseEditValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return mBordo
            End Get
            Set(v As BorderStyles)
                mBordo = v
                ApplicaProprieta()
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return mProprieta.ReadOnly
            End Get
            Set(v As Boolean)
                mProprieta.ReadOnly = v
            End Set
        End Property
    End Class

    ''' <summary>A one-line text editor (a TextBox inside); masks for dates and numbers.</summary>
    Public Class TextEdit
        Inherits BaseEdit
        Protected ReadOnly Casella As New TextBox

        Public Sub New()
            Me.New(New RepositoryItemTextEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            Casella.BorderStyle = System.Windows.Forms.BorderStyle.None
            Casella.Dock = DockStyle.Fill
            Controls.Add(Casella)
            Size = New Size(100, 20)
            InoltraEventi(Casella)
            AddHandler Casella.TextChanged, AddressOf CasellaCambiata
            AddHandler Casella.KeyPress, AddressOf FiltraTasti
            AddHandler Casella.Leave, Sub(s, e) MostraValoreSeValido()
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemTextEdit)
            End Get
        End Property

        Protected Overrides Sub ApplicaProprieta()
            MyBase.ApplicaProprieta()
            Dim p As RepositoryItemTextEdit = Properties
            Casella.ReadOnly = p.ReadOnly OrElse Not TestoModificabile()
            Casella.BackColor = BackColor
        End Sub

        ''' <summary>Whether the user may type in the text box.</summary>
        Protected Overridable Function TestoModificabile() As Boolean
            Return True
        End Function

        Protected Overrides Sub ImpostaColori(sfondo As Color, testo As Color)
            MyBase.ImpostaColori(sfondo, testo)
            Casella.BackColor = sfondo
            Casella.ForeColor = testo
        End Sub

        Protected Overrides Sub MostraValore()
            Casella.Text = Properties.GetDisplayText(EditValue)
            OnTextChanged(EventArgs.Empty)
        End Sub

        ''' <summary>After typing a date or number, shows it in its format.</summary>
        Private Sub MostraValoreSeValido()
            If Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None Then Return
            If TypeOf EditValue Is String Then Return
            Aggiornando = True
            Try
                MostraValore()
            Finally
                Aggiornando = False
            End Try
        End Sub

        ''' <summary>Typed text becomes the value.</summary>
        Private Sub CasellaCambiata(sender As Object, e As EventArgs)
            If Aggiornando Then Return
            Aggiornando = True
            Try
                ImpostaValore(Properties.ParseText(Casella.Text))
            Finally
                Aggiornando = False
            End Try
            OnTextChanged(e)
        End Sub

        ''' <summary>A numeric mask takes digits, separators and sign; a date mask digits and separators.</summary>
        Private Sub FiltraTasti(sender As Object, e As KeyPressEventArgs)
            If Char.IsControl(e.KeyChar) Then Return
            Select Case Properties.Mask.MaskType
                Case DevExpress.XtraEditors.Mask.MaskType.Numeric
                    ' Here only the kind of each typed character is checked, so any run of digits
                    ' and separators gets through. In DevExpress, masked input keeps the text to
                    ' the mask's pattern as it is typed.
                    If Not (Char.IsDigit(e.KeyChar) OrElse ".,-+".Contains(e.KeyChar)) Then e.Handled = True
                Case DevExpress.XtraEditors.Mask.MaskType.DateTime
                    If Not (Char.IsDigit(e.KeyChar) OrElse "/-.: ".Contains(e.KeyChar)) Then e.Handled = True
            End Select
        End Sub

        ''' <summary>A key typed from outside the text box, over its selected text, as the box takes it.</summary>
        Friend Sub Digita(tasto As Char)
            Dim e As New KeyPressEventArgs(tasto)
            FiltraTasti(Casella, e)
            If Not e.Handled AndAlso Not Casella.ReadOnly Then Casella.SelectedText = tasto
        End Sub

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return Casella.Text
            End Get
            Set(v As String)
                Dim prima As Boolean = Aggiornando
                Aggiornando = True
                Try
                    Casella.Text = If(v, "")
                    ImpostaValore(Properties.ParseText(If(v, "")))
                Finally
                    Aggiornando = prima
                End Try
                OnTextChanged(EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>A text editor with buttons beside the text; a button raises ButtonPressed then ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit
        Private ReadOnly mBottoni As New List(Of Button)

        Public Event ButtonPressed As ButtonPressedEventHandler
        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            Me.New(New RepositoryItemButtonEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            CreaBottoni()
            AddHandler Casella.MouseDown, AddressOf ClicSulTesto
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Protected Overrides Function TestoModificabile() As Boolean
            Return Properties.TextEditStyle = TextEditStyles.Standard
        End Function

        Protected Overrides Sub ApplicaProprieta()
            MyBase.ApplicaProprieta()
            CreaBottoni()
        End Sub

        ''' <summary>One WinForms button for each visible editor button, right (or left) of the text.</summary>
        Private Sub CreaBottoni()
            Dim voluti = Properties.Buttons.Where(Function(b) b.Visible).ToList
            If mBottoni.Count = voluti.Count AndAlso mBottoni.Select(Function(b) b.Tag).SequenceEqual(voluti) Then
                For i As Integer = 0 To voluti.Count - 1
                    AggiornaBottone(mBottoni(i), voluti(i))
                Next
                Return
            End If
            SuspendLayout()
            For Each b In mBottoni
                Controls.Remove(b)
                b.Dispose()
            Next
            mBottoni.Clear()
            For Each eb In voluti
                Dim b As New BottoneEditor With {.Tag = eb, .TabStop = False}
                b.Dock = If(eb.IsLeft, DockStyle.Left, DockStyle.Right)
                AggiornaBottone(b, eb)
                AddHandler b.MouseDown, Sub(s, e)
                                            If e.Button = MouseButtons.Left Then PremiBottone(DirectCast(DirectCast(s, Button).Tag, EditorButton))
                                        End Sub
                AddHandler b.Click, Sub(s, e) CliccaBottone(DirectCast(DirectCast(s, Button).Tag, EditorButton))
                mBottoni.Add(b)
                Controls.Add(b)
            Next
            Casella.BringToFront()
            ResumeLayout()
        End Sub

        Private Sub AggiornaBottone(b As Button, eb As EditorButton)
            b.Enabled = eb.Enabled
            b.Width = If(eb.Width > 0, eb.Width, If(eb.Caption <> "" AndAlso eb.Image Is Nothing, TextRenderer.MeasureText(eb.Caption, Font).Width + 8, 20))
            If eb.Image IsNot Nothing AndAlso eb.Kind = ButtonPredefines.Glyph Then
                b.Image = eb.Image
                DirectCast(b, BottoneEditor).Segno = ""
            Else
                b.Image = Nothing
                DirectCast(b, BottoneEditor).Segno = eb.TestoMostrato()
            End If
            b.Invalidate()
        End Sub

        ''' <summary>A button that draws its sign centred, however small it is.</summary>
        Private Class BottoneEditor
            Inherits Button
            Public Segno As String = ""
            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                MyBase.OnPaint(e)
                TextRenderer.DrawText(e.Graphics, Segno, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText),
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine)
            End Sub
        End Class

        ''' <summary>Clicking the text of an editor that takes no typing works as pressing its first button.</summary>
        Private Sub ClicSulTesto(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse TestoModificabile() Then Return
            Dim primo = Properties.Buttons.FirstOrDefault(Function(b) b.Visible AndAlso b.Enabled)
            If primo IsNot Nothing AndAlso (primo.Kind = ButtonPredefines.Combo OrElse primo.Kind = ButtonPredefines.DropDown) Then
                PremiBottone(primo)
                CliccaBottone(primo)
            End If
        End Sub

        Protected Overridable Sub PremiBottone(eb As EditorButton)
            Dim e As New ButtonPressedEventArgs(eb)
            RaiseEvent ButtonPressed(Me, e)
            Properties.RaiseButtonPressed(Me, e)
        End Sub

        Protected Overridable Sub CliccaBottone(eb As EditorButton)
            Dim e As New ButtonPressedEventArgs(eb)
            RaiseEvent ButtonClick(Me, e)
            Properties.RaiseButtonClick(Me, e)
        End Sub

        ''' <summary>Pops a control up under the editor.</summary>
        Protected Function MostraTendina(contenuto As Control, chiusa As Action) As ToolStripDropDown
            Dim tendina As New ToolStripDropDown With {.Padding = Padding.Empty, .AutoClose = True}
            Dim host As New ToolStripControlHost(contenuto) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = False, .Size = contenuto.Size}
            tendina.Items.Add(host)
            AddHandler tendina.Closed, Sub(s, e)
                                           If chiusa IsNot Nothing Then chiusa()
                                           ' Mono's message loop keeps sending keys to a drop-down closed in code (Application.KeyboardCapture).
                                           Dim cattura = GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                                           If cattura IsNot Nothing AndAlso cattura.GetValue(Nothing) Is tendina Then cattura.SetValue(Nothing, Nothing)
                                           ' The focus comes back to the editor's box before the list goes: a focus left on no window lets no click in the card take it.
                                           Casella.Focus()
                                           tendina.Dispose()
                                       End Sub
            ' Keys but Escape go to the list, not to the drop-down's own item navigation.
            AddHandler tendina.PreviewKeyDown, Sub(s, e) e.IsInputKey = e.KeyCode <> Keys.Escape
            tendina.Show(Me, New Point(0, Height))
            contenuto.Focus()
            Return tendina
        End Function
    End Class

    ''' <summary>A button editor whose combo button drops down the list of Properties.Items.</summary>
    Public Class ComboBoxEdit
        Inherits ButtonEdit
        Private mIndice As Integer = -1

        Public Event SelectedIndexChanged As EventHandler
        Public Event SelectedValueChanged As EventHandler

        Public Sub New()
            Me.New(New RepositoryItemComboBox)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemComboBox)
            End Get
        End Property

        ''' <summary>The voices of the list, as they are shown.</summary>
        Protected Overridable Function Voci() As IList
            Return Properties.Items
        End Function

        Protected Overridable Function TestoVoce(v As Object) As String
            Return If(v Is Nothing, "", v.ToString)
        End Function

        Protected Overridable Function ValoreVoce(v As Object) As Object
            Return v
        End Function

        Public Property SelectedIndex As Integer
            Get
                Return mIndice
            End Get
            Set(v As Integer)
                Dim voci As IList = Me.Voci()
                If v < 0 OrElse v >= voci.Count Then
                    EditValue = Nothing
                Else
                    EditValue = ValoreVoce(voci(v))
                End If
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Dim voci As IList = Me.Voci()
                If mIndice < 0 OrElse mIndice >= voci.Count Then Return EditValue
                Return voci(mIndice)
            End Get
            Set(v As Object)
                EditValue = ValoreVoce(v)
            End Set
        End Property

        ''' <summary>The index follows the value; a new index raises SelectedIndexChanged and SelectedValueChanged.</summary>
        Protected Overrides Sub OnEditValueChanged()
            Dim voci As IList = Me.Voci()
            Dim nuovo As Integer = -1
            For i As Integer = 0 To voci.Count - 1
                Dim val As Object = ValoreVoce(voci(i))
                If Object.Equals(val, EditValue) OrElse (val IsNot Nothing AndAlso EditValue IsNot Nothing AndAlso val.ToString = EditValue.ToString) Then
                    nuovo = i
                    Exit For
                End If
            Next
            Dim cambiato As Boolean = nuovo <> mIndice
            mIndice = nuovo
            If cambiato Then
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
            End If
            MyBase.OnEditValueChanged()
        End Sub

        Protected Overrides Sub MostraValore()
            Dim voci As IList = Me.Voci()
            For i As Integer = 0 To voci.Count - 1
                Dim val As Object = ValoreVoce(voci(i))
                If Object.Equals(val, EditValue) Then
                    Casella.Text = TestoVoce(voci(i))
                    OnTextChanged(EventArgs.Empty)
                    Return
                End If
            Next
            MyBase.MostraValore()
        End Sub

        Protected Overrides Sub PremiBottone(eb As EditorButton)
            MyBase.PremiBottone(eb)
            If (eb.Kind = ButtonPredefines.Combo OrElse eb.Kind = ButtonPredefines.DropDown) AndAlso Not Properties.ReadOnly Then ShowPopup()
        End Sub

        ''' <summary>F4 or Alt+Down drops the list down; Up and Down move the choice.</summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse Properties.ReadOnly Then Return
            If e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down) Then
                ShowPopup()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Down AndAlso mIndice < Voci().Count - 1 Then
                SelectedIndex = mIndice + 1
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up AndAlso mIndice > 0 Then
                SelectedIndex = mIndice - 1
                e.Handled = True
            End If
        End Sub

        ''' <summary>Drops down the list; a click on a voice picks it.</summary>
        Public Overridable Sub ShowPopup()
            Dim voci As IList = Me.Voci()
            Dim lista As New ListBox With {.IntegralHeight = False, .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle}
            If Properties.AppearanceDropDown.Options.UseFont AndAlso Properties.AppearanceDropDown.Font IsNot Nothing Then lista.Font = Properties.AppearanceDropDown.Font Else lista.Font = Font
            For Each v In voci
                lista.Items.Add(TestoVoce(v))
            Next
            lista.SelectedIndex = If(mIndice < lista.Items.Count, mIndice, -1)
            lista.Size = New Size(Math.Max(Width, 60), Math.Max(1, Math.Min(voci.Count, 10)) * lista.ItemHeight + 4)
            Dim tendina As ToolStripDropDown = Nothing
            Dim scegli = Sub()
                             Dim i As Integer = lista.SelectedIndex
                             If tendina IsNot Nothing Then tendina.Close()
                             If i >= 0 Then SelectedIndex = i
                         End Sub
            AddHandler lista.MouseClick, Sub(s, e) scegli()
            AddHandler lista.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then scegli()
                                      End Sub
            tendina = MostraTendina(lista, Nothing)
        End Sub
    End Class

    ''' <summary>A combo box whose voices have a description, a value and an image.</summary>
    Public Class ImageComboBoxEdit
        Inherits ComboBoxEdit

        Public Sub New()
            Me.New(New RepositoryItemImageComboBox)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemImageComboBox
            Get
                Return DirectCast(DirectCast(Me, BaseEdit).Properties, RepositoryItemImageComboBox)
            End Get
        End Property

        Protected Overrides Function Voci() As IList
            Return Properties.Items
        End Function

        Protected Overrides Function ValoreVoce(v As Object) As Object
            If TypeOf v Is ImageComboBoxItem Then Return DirectCast(v, ImageComboBoxItem).Value
            Return v
        End Function
    End Class

    ''' <summary>A combo box with a check box for each voice; the value is the checked values joined by the separator.</summary>
    Public Class CheckedComboBoxEdit
        Inherits ButtonEdit

        Public Sub New()
            Me.New(New RepositoryItemCheckedComboBoxEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckedComboBoxEdit
            Get
                Return DirectCast(DirectCast(Me, BaseEdit).Properties, RepositoryItemCheckedComboBoxEdit)
            End Get
        End Property

        ''' <summary>Checks the voices the value names.</summary>
        Protected Overrides Sub MostraValore()
            Dim parti As New List(Of String)
            If EditValue IsNot Nothing AndAlso Not IsDBNull(EditValue) Then
                parti = EditValue.ToString.Split(Properties.SeparatorChar).Select(Function(p) p.Trim).ToList
            End If
            For Each it In Properties.Items
                it.CheckState = If(parti.Contains(If(it.Value Is Nothing, "", it.Value.ToString)), CheckState.Checked, CheckState.Unchecked)
            Next
            MyBase.MostraValore()
        End Sub

        Protected Overrides Sub PremiBottone(eb As EditorButton)
            MyBase.PremiBottone(eb)
            If (eb.Kind = ButtonPredefines.Combo OrElse eb.Kind = ButtonPredefines.DropDown) AndAlso Not Properties.ReadOnly Then ShowPopup()
        End Sub

        ''' <summary>Drops down the voices with check boxes; on closing, the checked values become the value.</summary>
        Public Sub ShowPopup()
            MostraValore()
            Dim lista As New CheckedListBox With {.CheckOnClick = True, .IntegralHeight = False, .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle}
            If Properties.AppearanceDropDown.Options.UseFont AndAlso Properties.AppearanceDropDown.Font IsNot Nothing Then lista.Font = Properties.AppearanceDropDown.Font Else lista.Font = Font
            For Each it In Properties.Items
                lista.Items.Add(it.ToString, it.CheckState = CheckState.Checked)
            Next
            lista.Size = New Size(Math.Max(Width, 80), Math.Max(1, Math.Min(Properties.Items.Count, 10)) * lista.ItemHeight + 6)
            MostraTendina(lista, Sub()
                                     Dim scelti As New List(Of String)
                                     For i As Integer = 0 To Properties.Items.Count - 1
                                         Dim it = Properties.Items(i)
                                         it.CheckState = If(lista.GetItemChecked(i), CheckState.Checked, CheckState.Unchecked)
                                         If it.CheckState = CheckState.Checked Then scelti.Add(If(it.Value Is Nothing, "", it.Value.ToString))
                                     Next
                                     EditValue = String.Join(Properties.SeparatorChar & " ", scelti)
                                 End Sub)
        End Sub
    End Class

    ''' <summary>A multi-line text editor.</summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Me.New(New RepositoryItemMemoEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            Casella.Multiline = True
            Casella.AcceptsReturn = True
            Casella.WordWrap = True
            Casella.ScrollBars = ScrollBars.Vertical
            Size = New Size(100, 96)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(DirectCast(Me, BaseEdit).Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Protected Overrides Sub ApplicaProprieta()
            MyBase.ApplicaProprieta()
            Casella.ScrollBars = Properties.ScrollBars
            Casella.WordWrap = Properties.Appearance.TextOptions.WordWrap <> DevExpress.Utils.WordWrap.NoWrap
        End Sub
    End Class

    ''' <summary>A check box; its value is ValueChecked or ValueUnchecked.</summary>
    Public Class CheckEdit
        Inherits BaseEdit
        Private ReadOnly Casella As New CheckBox With {.Dock = DockStyle.Fill, .AutoSize = False}

        Public Event CheckedChanged As EventHandler

        Public Sub New()
            Me.New(New RepositoryItemCheckEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            MyBase.BorderStyle = BorderStyles.NoBorder
            Controls.Add(Casella)
            Size = New Size(75, 19)
            InoltraEventi(Casella)
            EditValue = Properties.ValueUnchecked
            AddHandler Casella.CheckedChanged, Sub(s, e)
                                                   If Aggiornando Then Return
                                                   Aggiornando = True
                                                   Try
                                                       ' The box has only two states here, so the value is
                                                       ' always ValueChecked or ValueUnchecked. A
                                                       ' DevExpress CheckEdit with AllowGrayed set also has
                                                       ' an indeterminate state, whose value is
                                                       ' ValueGrayed.
                                                       ImpostaValore(If(Casella.Checked, Properties.ValueChecked, Properties.ValueUnchecked))
                                                   Finally
                                                       Aggiornando = False
                                                   End Try
                                               End Sub
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemCheckEdit)
            End Get
        End Property

        Protected Overrides Sub ApplicaProprieta()
            MyBase.ApplicaProprieta()
            Casella.AutoCheck = Not Properties.ReadOnly
            If Properties.Caption <> "" Then Casella.Text = Properties.Caption
        End Sub

        ''' <summary>Without a colour of its own the check box shows its parent's background.</summary>
        Protected Overrides Sub ImpostaColori(sfondo As Color, testo As Color)
            MyBase.ImpostaColori(If(Properties.Appearance.Options.UseBackColor, sfondo, Color.Transparent), testo)
        End Sub

        Protected Overrides Sub MostraValore()
            Casella.Checked = Properties.IsChecked(EditValue)
        End Sub

        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Sub

        Public Property Checked As Boolean
            Get
                Return Casella.Checked
            End Get
            Set(v As Boolean)
                EditValue = If(v, Properties.ValueChecked, Properties.ValueUnchecked)
            End Set
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return Casella.Text
            End Get
            Set(v As String)
                Casella.Text = v
                Properties.Caption = v
            End Set
        End Property
    End Class

    ''' <summary>A group of radio buttons, one for each item; the value is the chosen item's Value.</summary>
    Public Class RadioGroup
        Inherits BaseEdit
        Private ReadOnly Pannello As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1}
        Private ReadOnly mRadio As New List(Of RadioButton)
        Private mIndice As Integer = -1

        Public Event SelectedIndexChanged As EventHandler

        Public Sub New()
            Me.New(New RepositoryItemRadioGroup)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            Controls.Add(Pannello)
            Size = New Size(100, 96)
            CreaRadio()
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemRadioGroup
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemRadioGroup)
            End Get
        End Property

        Protected Overrides Sub ApplicaProprieta()
            MyBase.ApplicaProprieta()
            CreaRadio()
        End Sub

        Private Sub CreaRadio()
            Dim voci = Properties.Items
            If mRadio.Count = voci.Count Then
                For i As Integer = 0 To voci.Count - 1
                    mRadio(i).Text = voci(i).Description
                    mRadio(i).Enabled = voci(i).Enabled AndAlso Not Properties.ReadOnly
                Next
                Return
            End If
            Pannello.SuspendLayout()
            Pannello.Controls.Clear()
            mRadio.Clear()
            Pannello.RowStyles.Clear()
            Pannello.RowCount = Math.Max(1, voci.Count)
            For i As Integer = 0 To voci.Count - 1
                Dim r As New RadioButton With {.Text = voci(i).Description, .Enabled = voci(i).Enabled, .Dock = DockStyle.Fill, .AutoSize = False, .Checked = (i = mIndice)}
                Dim indice As Integer = i
                AddHandler r.CheckedChanged, Sub(s, e)
                                                 If Aggiornando OrElse Not DirectCast(s, RadioButton).Checked Then Return
                                                 SelectedIndex = indice
                                             End Sub
                InoltraEventi(r)
                Pannello.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F / voci.Count))
                Pannello.Controls.Add(r, 0, i)
                mRadio.Add(r)
            Next
            Pannello.ResumeLayout()
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return mIndice
            End Get
            Set(v As Integer)
                If v < 0 OrElse v >= Properties.Items.Count Then
                    EditValue = Nothing
                Else
                    EditValue = Properties.Items(v).Value
                    If mIndice <> v Then
                        mIndice = v
                        MostraValore()
                        RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                    End If
                End If
            End Set
        End Property

        Protected Overrides Sub OnEditValueChanged()
            Dim nuovo As Integer = -1
            For i As Integer = 0 To Properties.Items.Count - 1
                If Object.Equals(Properties.Items(i).Value, EditValue) Then
                    nuovo = i
                    Exit For
                End If
            Next
            Dim cambiato As Boolean = nuovo <> mIndice
            mIndice = nuovo
            MostraValore()
            MyBase.OnEditValueChanged()
            If cambiato Then RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub MostraValore()
            Dim prima As Boolean = Aggiornando
            Aggiornando = True
            For i As Integer = 0 To mRadio.Count - 1
                mRadio(i).Checked = (i = mIndice)
            Next
            Aggiornando = prima
        End Sub
    End Class

    ''' <summary>A number editor with up and down buttons.</summary>
    Public Class SpinEdit
        Inherits ButtonEdit

        Public Sub New()
            Me.New(New RepositoryItemSpinEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemSpinEdit
            Get
                Return DirectCast(DirectCast(Me, BaseEdit).Properties, RepositoryItemSpinEdit)
            End Get
        End Property

        Private Property Value As Decimal
            Get
                Dim n As Decimal
                If EditValue IsNot Nothing AndAlso Decimal.TryParse(EditValue.ToString, n) Then Return n
                Return 0D
            End Get
            Set(v As Decimal)
                EditValue = v
            End Set
        End Property

        Protected Overrides Sub PremiBottone(eb As EditorButton)
            MyBase.PremiBottone(eb)
            If Properties.ReadOnly Then Return
            ' In this stub the step is always 1 and the result is not held within any limits. In
            ' DevExpress SpinEdit, the step is Properties.Increment and the value stays between
            ' MinValue and MaxValue when limits are set.
            Value += If(eb.Index = 1 OrElse eb.Kind = ButtonPredefines.SpinDown, -1D, 1D)
        End Sub
    End Class

    ''' <summary>A date editor whose combo button drops down a calendar.</summary>
    Public Class DateEdit
        Inherits ButtonEdit

        Public Sub New()
            Me.New(New RepositoryItemDateEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Protected Overrides Sub PremiBottone(eb As EditorButton)
            MyBase.PremiBottone(eb)
            If eb.Kind <> ButtonPredefines.Combo AndAlso eb.Kind <> ButtonPredefines.DropDown OrElse Properties.ReadOnly Then Return
            Dim cal As New MonthCalendar With {.MaxSelectionCount = 1}
            If TypeOf EditValue Is Date Then cal.SetDate(DirectCast(EditValue, Date))
            Dim tendina As ToolStripDropDown = Nothing
            AddHandler cal.DateSelected, Sub(s, e)
                                             EditValue = e.Start.Date
                                             tendina.Close()
                                         End Sub
            tendina = MostraTendina(cal, Nothing)
        End Sub
    End Class

    ''' <summary>A colour editor whose button opens the colour dialog.</summary>
    Public Class ColorEdit
        Inherits ButtonEdit

        Public Sub New()
            Me.New(New RepositoryItemColorEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
        End Sub

        Protected Overrides Sub PremiBottone(eb As EditorButton)
            MyBase.PremiBottone(eb)
            If Properties.ReadOnly Then Return
            ' This stub opens the WinForms ColorDialog as a modal window. DevExpress ColorEdit
            ' instead drops down its own colour picker under the editor.
            Using d As New ColorDialog With {.Color = If(TypeOf EditValue Is Color, DirectCast(EditValue, Color), Color.Black)}
                If d.ShowDialog(Me) = DialogResult.OK Then EditValue = d.Color
            End Using
        End Sub
    End Class

    ''' <summary>A text shown as a link; clicking it raises the item's Click.</summary>
    Public Class HyperLinkEdit
        Inherits TextEdit

        Public Sub New()
            Me.New(New RepositoryItemHyperLinkEdit)
        End Sub

        Public Sub New(proprieta As RepositoryItem)
            MyBase.New(proprieta)
            Casella.Cursor = Cursors.Hand
            Casella.ForeColor = Color.RoyalBlue
            Casella.ReadOnly = True
            ' A click here only raises the item's Click, and no link is ever opened. DevExpress
            ' HyperLinkEdit raises OpenLink and, unless a handler marks it handled, starts the
            ' link itself.
            AddHandler Casella.Click, Sub(s, e) DirectCast(Properties, RepositoryItemHyperLinkEdit).RaiseClick(Me, e)
        End Sub

        Protected Overrides Function TestoModificabile() As Boolean
            Return False
        End Function
    End Class

End Namespace
