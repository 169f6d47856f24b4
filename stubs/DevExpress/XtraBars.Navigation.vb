' Stand-in for DevExpress.XtraBars.Navigation: a bar of clickable nav buttons and an accordion side menu, drawn with WinForms.
Imports System.ComponentModel

Namespace DevExpress.XtraBars.Navigation

    ''' <summary>
    ''' Both controls are drawn by hand with WinForms rather than from DevExpress skins. TileNavPane
    ''' paints and hit-tests its own buttons. AccordionControl throws away and recreates one child
    ''' control per visible row on every change, and places any expanded ContentContainer below its
    ''' row. Property setters and collection changes call back into the owning control to repaint or
    ''' rebuild, and BeginUpdate and EndUpdate hold those calls back. Several DevExpress options
    ''' kept here, such as the pane's category, the drop-down options, look and feel and scroll bar
    ''' mode, are stored and never read.
    ''' </summary>
    Public Enum NavButtonAlignment
        [Default]
        Left
        Right
    End Enum

    Public Enum TileBarItemSize
        [Default]
        Medium
        Wide
        Large
    End Enum

    Public Enum ScrollBarMode
        [Default]
        Auto
        Touch
        Hidden
    End Enum

    Public Enum ImageLayoutMode
        [Default]
        Stretch
        Squeeze
    End Enum

    Public Enum ElementStyle
        Group
        Item
    End Enum

    ' ---------------------------------------------------------------- nav buttons

    Public Class NavElement
        Inherits Component

        Public Event ElementClick As NavElementClickEventHandler

        Friend Pannello As TileNavPane
        Private _Caption As String = ""
        Private _Glyph As Image
        Private _Visible As Boolean = True
        Private _Enabled As Boolean = True
        Private _Alignment As NavButtonAlignment

        Public Property Name As String
        Public Property Tag As Object
        Public Property GlyphAlignment As NavButtonAlignment
        Public Property Padding As Padding
        Public Property SuperTip As DevExpress.Utils.SuperToolTip
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceHovered As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceSelected As New DevExpress.Utils.AppearanceObject

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Aggiorna()
        End Sub

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = If(value, "")
                Aggiorna()
            End Set
        End Property

        Public Property Glyph As Image
            Get
                Return _Glyph
            End Get
            Set(value As Image)
                _Glyph = value
                Aggiorna()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                Aggiorna()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                Aggiorna()
            End Set
        End Property

        Public Property Alignment As NavButtonAlignment
            Get
                Return _Alignment
            End Get
            Set(value As NavButtonAlignment)
                _Alignment = value
                Aggiorna()
            End Set
        End Property

        Friend Sub Aggiorna()
            If Pannello IsNot Nothing Then Pannello.Ridisegna()
        End Sub

        Friend Sub Premuto()
            RaiseEvent ElementClick(Me, New NavElementEventArgs(Me))
        End Sub
    End Class

    Public Class NavButton
        Inherits NavElement
    End Class

    Public Class NavElementEventArgs
        Inherits EventArgs

        Public Sub New(element As NavElement)
            Me.Element = element
        End Sub

        Public ReadOnly Property Element As NavElement
    End Class

    Public Delegate Sub NavElementClickEventHandler(sender As Object, e As NavElementEventArgs)

    Public Class NavButtonCollection
        Implements IEnumerable

        Private ReadOnly Owner As TileNavPane
        Private ReadOnly Elenco As New List(Of NavElement)

        Friend Sub New(owner As TileNavPane)
            Me.Owner = owner
        End Sub

        Public Sub Add(button As NavElement)
            If Elenco.Contains(button) Then Return
            button.Pannello = Owner
            Elenco.Add(button)
            Owner.Ridisegna()
        End Sub

        Public Sub Clear()
            For Each b As NavElement In Elenco
                b.Pannello = Nothing
            Next
            Elenco.Clear()
            Owner.Ridisegna()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Elenco.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Elenco.GetEnumerator()
        End Function

        Friend Function Lista() As List(Of NavElement)
            Return Elenco
        End Function
    End Class

    Public Class NavButtonInfo
        Public Sub New(button As NavElement, bounds As Rectangle)
            Me.Button = button
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Button As NavElement
        Public ReadOnly Property Bounds As Rectangle
    End Class

    Public Class TileNavPaneHitInfo
        Public Sub New(buttonInfo As NavButtonInfo)
            Me.ButtonInfo = buttonInfo
        End Sub

        Public ReadOnly Property ButtonInfo As NavButtonInfo

        Public ReadOnly Property InButton As Boolean
            Get
                Return ButtonInfo IsNot Nothing
            End Get
        End Property
    End Class

    Public Class TileNavPaneViewInfo
        Private ReadOnly Owner As TileNavPane

        Friend Sub New(owner As TileNavPane)
            Me.Owner = owner
        End Sub

        Public Function CalcHitInfo(pt As Point) As TileNavPaneHitInfo
            For Each info As NavButtonInfo In Owner.Disposizione()
                If info.Bounds.Contains(pt) Then Return New TileNavPaneHitInfo(info)
            Next
            Return New TileNavPaneHitInfo(Nothing)
        End Function
    End Class

    Public Class TileNavDropDownOptions
        Public Property BackColor As Color
        Public Property BeakColor As Color
    End Class

    Public Class TileNavTile
        Public ReadOnly Property DropDownOptions As New TileNavDropDownOptions
        Public Property ItemSize As TileBarItemSize
    End Class

    Public Class TileNavCategory
        Public Property Name As String
        Public Property OwnerCollection As Object
        Public ReadOnly Property OptionsDropDown As New TileNavDropDownOptions
        Public ReadOnly Property Tile As New TileNavTile
    End Class

    ' A bar that draws its buttons (left-aligned ones from the left, right-aligned ones from the right) and
    ' raises a button's ElementClick when the user clicks it.
    Public Class TileNavPane
        Inherits Control

        Private Aggiornamenti As Integer
        Private Sopra As NavElement

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            Buttons = New NavButtonCollection(Me)
            ViewInfo = New TileNavPaneViewInfo(Me)
            ' These starting colours are fixed here, while DevExpress takes the pane's colours
            ' from the active skin.
            MyBase.BackColor = Color.FromArgb(70, 73, 88)
            MyBase.ForeColor = Color.White
            AddHandler Appearance.Changed, Sub() Ridisegna()
        End Sub

        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Private ReadOnly Suggerimento As New ToolTip

        Public ReadOnly Property Buttons As NavButtonCollection
        Public ReadOnly Property ViewInfo As TileNavPaneViewInfo
        Public Property ButtonPadding As Padding = New Padding(12)
        ''' <summary>
        ''' DefaultCategory and the two drop-down option sets are only stored, so no category
        ''' drop-down or tiles ever open in this stub, unlike DevExpress, where categories show a
        ''' tile drop-down.
        ''' </summary>
        Public ReadOnly Property DefaultCategory As New TileNavCategory
        Public ReadOnly Property OptionsPrimaryDropDown As New TileNavDropDownOptions
        Public ReadOnly Property OptionsSecondaryDropDown As New TileNavDropDownOptions

        Public Sub BeginUpdate()
            Aggiornamenti += 1
        End Sub

        Public Sub EndUpdate()
            Aggiornamenti = Math.Max(0, Aggiornamenti - 1)
            Ridisegna()
            ' Drawn at once, so progress texts show while the caller keeps the thread busy.
            If Aggiornamenti = 0 AndAlso IsHandleCreated AndAlso Not InvokeRequired Then Update()
        End Sub

        Friend Sub Ridisegna()
            If Aggiornamenti = 0 Then Invalidate()
        End Sub

        Private Function ColoreSfondo() As Color
            Return Aspetto.Sfondo(BackColor, Appearance)
        End Function

        Private Function ColoreTesto(b As NavElement) As Color
            Dim c As Color = Aspetto.Testo(Aspetto.Contrasto(ColoreSfondo()), Appearance, b.Appearance)
            If b Is Sopra AndAlso b.Enabled Then c = Aspetto.Testo(c, b.AppearanceHovered)
            Return c
        End Function

        Private Function CarattereTesto(b As NavElement) As Font
            Dim f As Font = Aspetto.Carattere(Font, Appearance, b.Appearance)
            If b Is Sopra AndAlso b.Enabled Then f = Aspetto.Carattere(f, b.AppearanceHovered)
            Return f
        End Function

        Private Function DimensioneGlifo(g As Image) As Size
            If g Is Nothing Then Return Size.Empty
            Dim massimo As Integer = Math.Max(16, Height - 8)
            If g.Height <= massimo Then Return g.Size
            Return New Size(CInt(g.Width * massimo / g.Height), massimo)
        End Function

        ' Where each visible button lies, in client coordinates.
        Friend Function Disposizione() As List(Of NavButtonInfo)
            Dim risultato As New List(Of NavButtonInfo)
            Dim larghezze As New Dictionary(Of NavElement, Integer)
            For Each b As NavElement In Buttons.Lista()
                If Not b.Visible Then Continue For
                Dim w As Integer = ButtonPadding.Horizontal
                Dim gs As Size = DimensioneGlifo(b.Glyph)
                w += gs.Width
                If b.Caption <> "" Then
                    If gs.Width > 0 Then w += 6
                    w += TextRenderer.MeasureText(b.Caption, CarattereTesto(b)).Width
                End If
                larghezze(b) = w
            Next
            Dim x As Integer = 0
            For Each b As NavElement In Buttons.Lista()
                If larghezze.ContainsKey(b) AndAlso b.Alignment <> NavButtonAlignment.Right Then
                    risultato.Add(New NavButtonInfo(b, New Rectangle(x, 0, larghezze(b), Height)))
                    x += larghezze(b)
                End If
            Next
            Dim totaleDestra As Integer = 0
            For Each b As NavElement In Buttons.Lista()
                If larghezze.ContainsKey(b) AndAlso b.Alignment = NavButtonAlignment.Right Then totaleDestra += larghezze(b)
            Next
            x = Width - totaleDestra
            For Each b As NavElement In Buttons.Lista()
                If larghezze.ContainsKey(b) AndAlso b.Alignment = NavButtonAlignment.Right Then
                    risultato.Add(New NavButtonInfo(b, New Rectangle(x, 0, larghezze(b), Height)))
                    x += larghezze(b)
                End If
            Next
            Return risultato
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim sfondo As Color = ColoreSfondo()
            e.Graphics.Clear(sfondo)
            For Each info As NavButtonInfo In Disposizione()
                Dim b As NavElement = info.Button
                Dim r As Rectangle = info.Bounds
                Dim proprio As Color = Aspetto.Sfondo(Color.Empty, b.Appearance)
                If b Is Sopra AndAlso b.Enabled Then proprio = ControlPaint.Light(If(proprio.IsEmpty, sfondo, proprio), 0.3F)
                If Not proprio.IsEmpty Then
                    Using pennello As New SolidBrush(proprio)
                        e.Graphics.FillRectangle(pennello, r)
                    End Using
                End If
                Dim x As Integer = r.X + ButtonPadding.Left
                Dim gs As Size = DimensioneGlifo(b.Glyph)
                If b.Glyph IsNot Nothing Then
                    e.Graphics.DrawImage(b.Glyph, New Rectangle(x, r.Y + (r.Height - gs.Height) \ 2, gs.Width, gs.Height))
                    x += gs.Width + 6
                End If
                If b.Caption <> "" Then
                    Dim testo As New Rectangle(x, r.Y, r.Right - ButtonPadding.Right - x + 2, r.Height)
                    TextRenderer.DrawText(e.Graphics, b.Caption, CarattereTesto(b), testo, ColoreTesto(b),
                                          TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix)
                End If
            Next
            MyBase.OnPaint(e)
        End Sub

        Private Function BottoneIn(pt As Point) As NavElement
            Dim hit As TileNavPaneHitInfo = ViewInfo.CalcHitInfo(pt)
            If hit.InButton Then Return hit.ButtonInfo.Button
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim b As NavElement = BottoneIn(e.Location)
            If b IsNot Sopra Then
                Sopra = b
                Cursor = If(b IsNot Nothing AndAlso b.Enabled, Cursors.Hand, Cursors.Default)
                Dim tip As String = ""
                If b IsNot Nothing AndAlso b.SuperTip IsNot Nothing Then tip = String.Join(vbCrLf, b.SuperTip.Items.Select(Function(i) i.Text))
                Suggerimento.SetToolTip(Me, tip)
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            Sopra = Nothing
            Cursor = Cursors.Default
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim b As NavElement = BottoneIn(e.Location)
            If b IsNot Nothing AndAlso b.Enabled Then b.Premuto()
        End Sub
    End Class

    ' ---------------------------------------------------------------- accordion

    Public Class ElementClickEventArgs
        Inherits EventArgs

        Public Sub New(element As AccordionControlElement)
            Me.Element = element
        End Sub

        Public ReadOnly Property Element As AccordionControlElement
    End Class

    Public Delegate Sub ElementClickEventHandler(sender As Object, e As ElementClickEventArgs)

    Public Class AccordionControlElementCollection
        Implements IEnumerable

        Friend ReadOnly Controllo As AccordionControl
        Friend ReadOnly Padre As AccordionControlElement
        Private ReadOnly Elenco As New List(Of AccordionControlElement)

        Friend Sub New(controllo As AccordionControl, padre As AccordionControlElement)
            Me.Controllo = controllo
            Me.Padre = padre
        End Sub

        Friend ReadOnly Property Proprietario As AccordionControl
            Get
                If Controllo IsNot Nothing Then Return Controllo
                If Padre IsNot Nothing Then Return Padre.Proprietario
                Return Nothing
            End Get
        End Property

        Public Function Add() As AccordionControlElement
            Dim el As New AccordionControlElement
            Add(el)
            Return el
        End Function

        Public Sub Add(element As AccordionControlElement)
            If element.Collezione IsNot Nothing Then element.Collezione.Remove(element)
            element.Collezione = Me
            Elenco.Add(element)
            Cambiato()
        End Sub

        Public Sub AddRange(elements As AccordionControlElement())
            For Each el As AccordionControlElement In elements
                Add(el)
            Next
        End Sub

        Public Sub Remove(element As AccordionControlElement)
            If element Is Nothing Then Return
            If Elenco.Remove(element) Then
                element.Collezione = Nothing
                Dim c As AccordionControl = Proprietario
                If c IsNot Nothing Then c.ElementoTolto(element)
                Cambiato()
            End If
        End Sub

        Public Sub Clear()
            Dim c As AccordionControl = Proprietario
            For Each el As AccordionControlElement In Elenco
                el.Collezione = Nothing
                If c IsNot Nothing Then c.ElementoTolto(el)
            Next
            Elenco.Clear()
            Cambiato()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Elenco.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' A copy, so a loop may remove elements while it runs.
            Return New List(Of AccordionControlElement)(Elenco).GetEnumerator()
        End Function

        Friend Function Lista() As List(Of AccordionControlElement)
            Return Elenco
        End Function

        Private Sub Cambiato()
            Dim c As AccordionControl = Proprietario
            If c IsNot Nothing Then c.Ricostruisci()
        End Sub
    End Class

    Public Class AccordionContextButton
        Inherits Component

        Public Property Glyph As Image
        Public Property Tag As Object
        Public Property Name As String
        Public Property Id As Guid
        Public Property Visibility As DevExpress.Utils.ContextItemVisibility
    End Class

    Public Class AccordionContextButtonCollection
        Inherits List(Of AccordionContextButton)
    End Class

    ' The panel an element shows below itself while expanded.
    Public Class AccordionContentContainer
        Inherits Panel
    End Class

    Public Class AccordionControlElement
        Inherits Component

        Public Event Click As EventHandler

        Friend Collezione As AccordionControlElementCollection
        Private _Text As String = ""
        Private _Image As Image
        Private _Expanded As Boolean
        Private _Visible As Boolean = True
        Private _Enabled As Boolean = True
        Private _Style As ElementStyle = ElementStyle.Group
        Private _Height As Integer
        Private _ContentContainer As AccordionContentContainer

        Public Sub New()
            Elements = New AccordionControlElementCollection(Nothing, Me)
            For Each a In {Appearance.Normal, Appearance.Hovered, Appearance.Pressed, Appearance.Disabled}
                AddHandler a.Changed, Sub() Ridisegna()
            Next
        End Sub

        Private Sub Ridisegna()
            Dim c As AccordionControl = Proprietario
            If c IsNot Nothing Then c.Invalidate(True)
        End Sub

        Public ReadOnly Property Elements As AccordionControlElementCollection
        Public ReadOnly Property ContextButtons As New AccordionContextButtonCollection
        Public Property Name As String
        Public Property Tag As Object
        Public Property ImageLayoutMode As ImageLayoutMode
        Public ReadOnly Property Appearance As New DevExpress.XtraBars.StateAppearances

        Friend ReadOnly Property Proprietario As AccordionControl
            Get
                If Collezione Is Nothing Then Return Nothing
                Return Collezione.Proprietario
            End Get
        End Property

        Friend ReadOnly Property Livello As Integer
            Get
                If Collezione Is Nothing OrElse Collezione.Padre Is Nothing Then Return 0
                Return Collezione.Padre.Livello + 1
            End Get
        End Property

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = If(value, "")
                Cambiato()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value
                Cambiato()
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return _Expanded
            End Get
            Set(value As Boolean)
                _Expanded = value
                Cambiato()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                Cambiato()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                Cambiato()
            End Set
        End Property

        Public Property Style As ElementStyle
            Get
                Return _Style
            End Get
            Set(value As ElementStyle)
                _Style = value
                Cambiato()
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return _Height
            End Get
            Set(value As Integer)
                _Height = value
                Cambiato()
            End Set
        End Property

        Public Property ContentContainer As AccordionContentContainer
            Get
                Return _ContentContainer
            End Get
            Set(value As AccordionContentContainer)
                _ContentContainer = value
                If value IsNot Nothing Then AddHandler value.Resize, Sub() Cambiato()
                Cambiato()
            End Set
        End Property

        Friend Sub Cambiato()
            Dim c As AccordionControl = Proprietario
            If c IsNot Nothing Then c.Ricostruisci()
        End Sub

        Friend Sub Premuto()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Collezione IsNot Nothing Then Collezione.Remove(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class AccordionControlAppearances
        Public ReadOnly Property AccordionControl As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property Group As New DevExpress.XtraBars.StateAppearances
        Public ReadOnly Property Item As New DevExpress.XtraBars.StateAppearances
        Public ReadOnly Property ItemWithContainer As New DevExpress.XtraBars.StateAppearances
        Public ReadOnly Property Hint As New DevExpress.Utils.AppearanceObject
    End Class

    ' Picks colours and fonts from appearances: the last one in force wins.
    Friend Module Aspetto
        Function Sfondo(predefinito As Color, ParamArray elenco As DevExpress.Utils.AppearanceObject()) As Color
            Dim c As Color = predefinito
            For Each a In elenco
                If a.Options.UseBackColor AndAlso Not a.BackColor.IsEmpty Then c = a.BackColor
            Next
            Return c
        End Function

        Function Testo(predefinito As Color, ParamArray elenco As DevExpress.Utils.AppearanceObject()) As Color
            Dim c As Color = predefinito
            For Each a In elenco
                If a.Options.UseForeColor AndAlso Not a.ForeColor.IsEmpty Then c = a.ForeColor
            Next
            Return c
        End Function

        Function Carattere(predefinito As Font, ParamArray elenco As DevExpress.Utils.AppearanceObject()) As Font
            Dim f As Font = predefinito
            For Each a In elenco
                If a.Options.UseFont AndAlso a.Font IsNot Nothing Then f = a.Font
            Next
            Return f
        End Function

        ' Black or white, whichever reads better on the given background.
        Function Contrasto(sfondo As Color) As Color
            Dim luce As Double = 0.299 * sfondo.R + 0.587 * sfondo.G + 0.114 * sfondo.B
            Return If(luce < 140, Color.White, Color.Black)
        End Function
    End Module

    Public Class AccordionElementBaseViewInfo
        Public Sub New(element As AccordionControlElement)
            Me.Element = element
        End Sub

        Public ReadOnly Property Element As AccordionControlElement
    End Class

    Public Class AccordionControlHitInfo
        Public Sub New(element As AccordionControlElement)
            If element IsNot Nothing Then ItemInfo = New AccordionElementBaseViewInfo(element)
        End Sub

        Public ReadOnly Property ItemInfo As AccordionElementBaseViewInfo

        Public ReadOnly Property IsInElement As Boolean
            Get
                Return ItemInfo IsNot Nothing
            End Get
        End Property
    End Class

    ' The side menu: one row per visible element (groups, then their items while expanded), in a scrolling panel.
    Public Class AccordionControl
        Inherits ScrollableControl
        Implements ISupportInitialize

        Public Event ElementClick As ElementClickEventHandler
        Public Event ContextButtonClick As DevExpress.Utils.ContextItemClickEventHandler

        Private Aggiornamenti As Integer
        Private _SelectedElement As AccordionControlElement

        Public Sub New()
            Elements = New AccordionControlElementCollection(Me, Nothing)
            AutoScroll = True
            BackColor = Color.White
            AddHandler Appearance.AccordionControl.Changed, Sub() Appearance.AccordionControl.Applica(Me)
        End Sub

        Public ReadOnly Property Appearance As New AccordionControlAppearances
        ''' <summary>
        ''' This is only stored: the stub never applies a skin or style from it, while DevExpress
        ''' paints the control with the look and feel's skin.
        ''' </summary>
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public ReadOnly Property Elements As AccordionControlElementCollection
        Public Property AllowItemSelection As Boolean
        Public Property GroupHeight As Integer = 36
        Public Property ItemHeight As Integer = 36
        ''' <summary>
        ''' This is stored but never applied: scrolling always uses the standard WinForms bars that
        ''' AutoScroll gives, while DevExpress uses this setting to choose the kind of scroll bar,
        ''' such as the thin touch bar.
        ''' </summary>
        Public Property ScrollBarMode As ScrollBarMode

        Public Property SelectedElement As AccordionControlElement
            Get
                Return _SelectedElement
            End Get
            Set(value As AccordionControlElement)
                _SelectedElement = value
                For Each r As Control In Controls
                    If TypeOf r Is RigaAccordion Then r.Invalidate()
                Next
            End Set
        End Property

        Public Function AddGroup() As AccordionControlElement
            Dim el As New AccordionControlElement With {.Style = ElementStyle.Group}
            Elements.Add(el)
            Return el
        End Function

        Public Sub BeginUpdate()
            Aggiornamenti += 1
        End Sub

        Public Sub EndUpdate()
            Aggiornamenti = Math.Max(0, Aggiornamenti - 1)
            Ricostruisci()
        End Sub

        Public Function CalcHitInfo(pt As Point) As AccordionControlHitInfo
            For Each c As Control In Controls
                Dim r As RigaAccordion = TryCast(c, RigaAccordion)
                If r IsNot Nothing AndAlso r.Bounds.Contains(pt) Then Return New AccordionControlHitInfo(r.Elemento)
            Next
            Return New AccordionControlHitInfo(Nothing)
        End Function

        Friend Sub ElementoTolto(el As AccordionControlElement)
            If el Is _SelectedElement Then _SelectedElement = Nothing
        End Sub

        ' Lays the rows out again from the elements.
        Friend Sub Ricostruisci()
            If Aggiornamenti > 0 OrElse IsDisposed OrElse InCostruzione Then Return
            InCostruzione = True
            Try
                Disponi()
            Finally
                InCostruzione = False
            End Try
        End Sub

        Private InCostruzione As Boolean

        Private Sub Disponi()
            SuspendLayout()
            Dim vecchi As New List(Of Control)
            For Each c As Control In Controls
                vecchi.Add(c)
            Next
            Controls.Clear()
            For Each c As Control In vecchi
                If TypeOf c Is RigaAccordion Then c.Dispose()
            Next
            Dim y As Integer = AutoScrollPosition.Y
            Dim larghezza As Integer = ClientSize.Width
            AggiungiRighe(Elements, y, larghezza)
            ResumeLayout()
        End Sub

        Private Sub AggiungiRighe(elenco As AccordionControlElementCollection, ByRef y As Integer, larghezza As Integer)
            For Each el As AccordionControlElement In elenco.Lista()
                If Not el.Visible Then Continue For
                Dim riga As New RigaAccordion(Me, el)
                riga.SetBounds(0, y, larghezza, riga.AltezzaRiga())
                riga.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                Controls.Add(riga)
                y += riga.Height
                If el.Expanded Then
                    If el.ContentContainer IsNot Nothing Then
                        Dim cc As AccordionContentContainer = el.ContentContainer
                        cc.SetBounds(0, y, larghezza, cc.Height)
                        cc.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                        Controls.Add(cc)
                        y += cc.Height
                    End If
                    AggiungiRighe(el.Elements, y, larghezza)
                End If
            Next
        End Sub

        Friend Sub RigaPremuta(el As AccordionControlElement)
            If Not el.Enabled Then Return
            RaiseEvent ElementClick(Me, New ElementClickEventArgs(el))
            If el.Style = ElementStyle.Group OrElse el.Elements.Count > 0 OrElse el.ContentContainer IsNot Nothing Then
                el.Expanded = Not el.Expanded
            ElseIf AllowItemSelection Then
                SelectedElement = el
            End If
            el.Premuto()
        End Sub

        Friend Sub BottoneContestoPremuto(b As AccordionContextButton, schermo As Rectangle)
            OnContextButtonClick(b, schermo)
        End Sub

        Protected Overridable Sub OnContextButtonClick(b As AccordionContextButton, schermo As Rectangle)
            RaiseEvent ContextButtonClick(Me, New DevExpress.Utils.ContextItemClickEventArgs(b, Nothing) With {.ScreenBounds = schermo})
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Ricostruisci()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub
    End Class

    ' One row of the accordion: the element's image, text and context buttons.
    Friend Class RigaAccordion
        Inherits Control

        Friend ReadOnly Controllo As AccordionControl
        Friend ReadOnly Elemento As AccordionControlElement
        Private Sopra As Boolean
        Private Const LatoBottone As Integer = 28

        Public Sub New(controllo As AccordionControl, elemento As AccordionControlElement)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            Me.Controllo = controllo
            Me.Elemento = elemento
            Me.Font = controllo.Font
            Me.Cursor = If(elemento.Enabled, Cursors.Hand, Cursors.Default)
        End Sub

        Friend Shared Function TestoSemplice(testo As String) As String
            ' The element text may hold simple markup (<br>, <size=9>, <color=gray>): line breaks are kept, tags dropped.
            Dim t As String = System.Text.RegularExpressions.Regex.Replace(testo, "<br\s*/?>", vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' DevExpress can render such tags as formatting when HTML text is allowed. Here sizes
            ' and colours are lost, and only the line breaks change the drawn text and the row
            ' height.
            Return System.Text.RegularExpressions.Regex.Replace(t, "<[^>]*>", "")
        End Function

        Friend Function AltezzaRiga() As Integer
            Dim h As Integer = Elemento.Height
            If h <= 0 Then h = If(Elemento.Style = ElementStyle.Group, Controllo.GroupHeight, Controllo.ItemHeight)
            Dim testo As String = TestoSemplice(Elemento.Text)
            If testo.Contains(vbLf) Then
                Dim misura As Size = TextRenderer.MeasureText(testo, CarattereTesto())
                h = Math.Max(h, misura.Height + 12)
            End If
            Return h
        End Function

        ' The appearances in force for this row, from the most general to the element's own.
        Private Function Aspetti(stato As Func(Of DevExpress.XtraBars.StateAppearances, DevExpress.Utils.AppearanceObject)) As DevExpress.Utils.AppearanceObject()
            Dim tipo As DevExpress.XtraBars.StateAppearances
            If Elemento.ContentContainer IsNot Nothing Then
                tipo = Controllo.Appearance.ItemWithContainer
            ElseIf Elemento.Style = ElementStyle.Group Then
                tipo = Controllo.Appearance.Group
            Else
                tipo = Controllo.Appearance.Item
            End If
            Return {Controllo.Appearance.AccordionControl, tipo.Normal, stato(tipo), Elemento.Appearance.Normal, stato(Elemento.Appearance)}
        End Function

        Private Function AspettiAttuali() As DevExpress.Utils.AppearanceObject()
            If Not Elemento.Enabled Then Return Aspetti(Function(a) a.Disabled)
            If Elemento Is Controllo.SelectedElement Then Return Aspetti(Function(a) a.Pressed)
            If Sopra Then Return Aspetti(Function(a) a.Hovered)
            Return Aspetti(Function(a) a.Normal)
        End Function

        Protected Overridable Function CarattereTesto() As Font
            Return Aspetto.Carattere(Font, AspettiAttuali())
        End Function

        Private Function RettangoliBottoni() As List(Of KeyValuePair(Of AccordionContextButton, Rectangle))
            Dim risultato As New List(Of KeyValuePair(Of AccordionContextButton, Rectangle))
            Dim x As Integer = Width - 4
            For i As Integer = Elemento.ContextButtons.Count - 1 To 0 Step -1
                x -= LatoBottone
                risultato.Add(New KeyValuePair(Of AccordionContextButton, Rectangle)(Elemento.ContextButtons(i), New Rectangle(x, (Height - LatoBottone) \ 2, LatoBottone, LatoBottone)))
            Next
            Return risultato
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim selezionato As Boolean = Elemento Is Controllo.SelectedElement
            Dim normale As Color = Aspetto.Sfondo(Controllo.BackColor, Aspetti(Function(a) a.Normal))
            Dim sfondo As Color = Aspetto.Sfondo(Color.Empty, AspettiAttuali())
            If selezionato AndAlso (sfondo.IsEmpty OrElse sfondo = normale) Then
                sfondo = SystemColors.Highlight
            ElseIf Sopra AndAlso Elemento.Enabled AndAlso (sfondo.IsEmpty OrElse sfondo = normale) AndAlso Elemento.Style = ElementStyle.Item Then
                sfondo = If(Aspetto.Contrasto(normale) = Color.White, ControlPaint.Light(normale, 0.2F), ControlPaint.Dark(normale, 0.05F))
            End If
            If sfondo.IsEmpty Then sfondo = normale
            e.Graphics.Clear(sfondo)
            Dim testoColore As Color = Aspetto.Testo(Aspetto.Contrasto(sfondo), AspettiAttuali())
            If Not Elemento.Enabled Then testoColore = ControlPaint.Dark(testoColore, 0.3F)
            Dim x As Integer = 8 + Elemento.Livello * 16
            If Elemento.Image IsNot Nothing Then
                Dim lato As Integer = Math.Min(Elemento.Image.Height, Height - 8)
                Dim larg As Integer = CInt(Elemento.Image.Width * lato / Math.Max(1, Elemento.Image.Height))
                e.Graphics.DrawImage(Elemento.Image, New Rectangle(x, (Height - lato) \ 2, larg, lato))
                x += larg + 8
            End If
            Dim destra As Integer = Width - 4 - Elemento.ContextButtons.Count * LatoBottone
            If Elemento.Style = ElementStyle.Group OrElse Elemento.Elements.Count > 0 Then destra -= 16
            TextRenderer.DrawText(e.Graphics, TestoSemplice(Elemento.Text), CarattereTesto(), New Rectangle(x, 0, Math.Max(0, destra - x), Height), testoColore,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            If Elemento.Style = ElementStyle.Group OrElse Elemento.Elements.Count > 0 Then
                TextRenderer.DrawText(e.Graphics, If(Elemento.Expanded, "˄", "˅"), CarattereTesto(), New Rectangle(destra, 0, 16, Height), testoColore,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
            End If
            ' The Hidden test below differs from DevExpress. There, Hidden keeps a context item
            ' out of sight, and Auto is the value that shows it only while the pointer is over the
            ' item.
            For Each kv In RettangoliBottoni()
                ' A hidden context button shows while the pointer is on its row.
                If kv.Key.Visibility = DevExpress.Utils.ContextItemVisibility.Hidden AndAlso Not Sopra Then Continue For
                If kv.Key.Glyph IsNot Nothing Then
                    Dim g As Image = kv.Key.Glyph
                    Dim lato As Integer = Math.Min(Math.Max(g.Width, g.Height), LatoBottone - 4)
                    e.Graphics.DrawImage(g, New Rectangle(kv.Value.X + (kv.Value.Width - lato) \ 2, kv.Value.Y + (kv.Value.Height - lato) \ 2, lato, lato))
                Else
                    TextRenderer.DrawText(e.Graphics, "…", CarattereTesto(), kv.Value, testoColore, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
                End If
            Next
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            Sopra = True
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            Sopra = False
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            For Each kv In RettangoliBottoni()
                If kv.Value.Contains(e.Location) Then
                    Controllo.BottoneContestoPremuto(kv.Key, RectangleToScreen(kv.Value))
                    Return
                End If
            Next
            ' Later, so the rows can be laid out again once this one has finished its click.
            If Controllo.IsHandleCreated Then
                ' Because of this, ElementClick and the element's Click reach handlers only after
                ' this mouse event has returned, while DevExpress raises them during the click
                ' itself. When the control has no handle yet, they run at once instead.
                Controllo.BeginInvoke(New Action(Sub() Controllo.RigaPremuta(Elemento)))
            Else
                Controllo.RigaPremuta(Elemento)
            End If
        End Sub
    End Class

End Namespace
