' Stand-in for DevExpress.XtraBars: bar manager, bar items and a popup menu shown through a ContextMenuStrip.
Imports System.ComponentModel

Namespace DevExpress.XtraBars

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ' The appearance of an item in each state.
    Public Class StateAppearances
        Public ReadOnly Property Normal As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property Hovered As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property Pressed As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property Disabled As New DevExpress.Utils.AppearanceObject

        Public Sub SetFont(font As Font)
            Normal.Font = font
            Hovered.Font = font
            Pressed.Font = font
            Disabled.Font = font
        End Sub
    End Class

    Public Class BarItemAppearances
        Inherits StateAppearances
    End Class

    Public Class BarItem
        Inherits Component

        Public Event ItemClick As ItemClickEventHandler

        Public Property Caption As String = ""
        Public Property Glyph As Image
        Public Property Tag As Object
        Public Property Enabled As Boolean = True
        Public Property Manager As BarManager
        Public ReadOnly Property ItemAppearance As New BarItemAppearances
        Public ReadOnly Property ItemInMenuAppearance As New BarItemAppearances

        Friend Sub PerformClick()
            If Enabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        ' Builds the menu entry that shows this item.
        Friend Overridable Function CreaVoceMenu() As ToolStripItem
            Dim voce As New ToolStripMenuItem(Caption, Glyph)
            voce.Enabled = Enabled
            voce.ImageScaling = ToolStripItemImageScaling.None
            ' Only the Normal state of the two appearances is read, and only its font, fore color
            ' and in-menu back color. The Hovered, Pressed and Disabled appearances, which
            ' DevExpress applies in those states, have no effect in this stub.
            For Each a As DevExpress.Utils.AppearanceObject In {ItemAppearance.Normal, ItemInMenuAppearance.Normal}
                If a.Options.UseFont AndAlso a.Font IsNot Nothing Then voce.Font = a.Font
                If a.Options.UseForeColor AndAlso Not a.ForeColor.IsEmpty Then voce.ForeColor = a.ForeColor
            Next
            If ItemInMenuAppearance.Normal.Options.UseBackColor AndAlso Not ItemInMenuAppearance.Normal.BackColor.IsEmpty Then voce.BackColor = ItemInMenuAppearance.Normal.BackColor
            AddHandler voce.Click, Sub() PerformClick()
            Return voce
        End Function
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        Friend Overrides Function CreaVoceMenu() As ToolStripItem
            Dim voce As ToolStripItem = MyBase.CreaVoceMenu()
            If Not ItemAppearance.Normal.Options.UseFont Then voce.Font = New Font(voce.Font, FontStyle.Bold)
            Return voce
        End Function
    End Class

    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property Items As New List(Of BarItem)

        Friend Overrides Function CreaVoceMenu() As ToolStripItem
            Dim voce As ToolStripMenuItem = CType(MyBase.CreaVoceMenu(), ToolStripMenuItem)
            For Each figlio As BarItem In Items
                voce.DropDownItems.Add(figlio.CreaVoceMenu())
            Next
            Return voce
        End Function
    End Class

    Public Class BarItems
        Implements IEnumerable

        Private ReadOnly Owner As BarManager
        Private ReadOnly Elenco As New List(Of BarItem)

        Friend Sub New(owner As BarManager)
            Me.Owner = owner
        End Sub

        Public Function CreateButton(caption As String) As BarButtonItem
            Dim b As New BarButtonItem With {.Caption = caption}
            Add(b)
            Return b
        End Function

        Public Function CreateMenu(caption As String, items As BarItem()) As BarSubItem
            Dim s As New BarSubItem With {.Caption = caption}
            If items IsNot Nothing Then s.Items.AddRange(items)
            Add(s)
            Return s
        End Function

        Public Sub Add(item As BarItem)
            If Elenco.Contains(item) Then Return
            item.Manager = Owner
            Elenco.Add(item)
        End Sub

        Public Sub Remove(item As BarItem)
            If Elenco.Remove(item) Then item.Manager = Nothing
        End Sub

        Public Function Contains(item As BarItem) As Boolean
            Return Elenco.Contains(item)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Elenco.GetEnumerator()
        End Function
    End Class

    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
            Items = New BarItems(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Items As BarItems
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public Property Controller As BarAndDockingController
        Public Property Form As Control
        Public Property MaxItemId As Integer

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, unlike the real BarManager, which uses
        ''' them to hold back its setup until the designer code has set all its properties.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class BarAndDockingController
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property PropertiesBar As New BarManagerProperties
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class BarManagerProperties
        Public Property AllowLinkLighting As Boolean = True
        Public Property DefaultGlyphSize As Size = New Size(16, 16)
        Public Property DefaultLargeGlyphSize As Size = New Size(32, 32)
    End Class

    ' The docked bar areas of a form: empty here, as the program puts no bar in them.
    Public Class BarDockControl
        Inherits Control

        Public Sub New()
            Me.Size = Size.Empty
        End Sub
    End Class

    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly Voci As New List(Of BarItem)
        Private Menu As ContextMenuStrip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Manager As BarManager
        Public Property Name As String

        Public Sub AddItems(items As BarItem())
            For Each i As BarItem In items
                If Manager IsNot Nothing Then Manager.Items.Add(i)
                If Not Voci.Contains(i) Then Voci.Add(i)
            Next
        End Sub

        Public Sub ShowPopup(p As Point)
            ' An item removed from the manager leaves every menu too.
            If Manager IsNot Nothing Then Voci.RemoveAll(Function(i) Not Manager.Items.Contains(i))
            ' Here the popup is a WinForms ContextMenuStrip rebuilt from the items at each call,
            ' unlike DevExpress, which draws its own skinned popup. An item changed between calls
            ' therefore shows its new caption, glyph or state the next time.
            If Menu IsNot Nothing Then Menu.Dispose()
            Menu = New ContextMenuStrip()
            Menu.ShowImageMargin = True
            For Each i As BarItem In Voci
                Menu.Items.Add(i.CreaVoceMenu())
            Next
            If Menu.Items.Count = 0 Then Return
            Menu.Show(p)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
