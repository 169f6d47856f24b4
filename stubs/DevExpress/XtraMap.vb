' Stand-in for the DevExpress map control (DevExpress.XtraMap): a plain panel that lists and draws the items it holds, no tiles.
Imports System.ComponentModel

Namespace DevExpress.XtraMap

    Public Class MapControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _Layers As New LayerCollection(Me)
        Private _Area As RectangleF = RectangleF.Empty
        Private ReadOnly _Posizioni As New List(Of KeyValuePair(Of RectangleF, MapItem))

        Public Event MapItemDoubleClick As MapItemClickEventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property Layers As LayerCollection
            Get
                Return _Layers
            End Get
        End Property

        Public Property BorderStyle As DevExpress.XtraEditors.Controls.BorderStyles

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Shows the area that holds every located item of the list.</summary>
        Public Sub ZoomToFit(items As IEnumerable)
            ' Only MapCallout items with a Location are used here. The result is a stored
            ' longitude/latitude box that OnPaint reads, not a zoom level and center as in
            ' DevExpress. An empty or unlocated list clears the box, so painting falls back to the
            ' bounds of every callout in the layers.
            Dim punti = From it In items.OfType(Of MapCallout)() Where it.Location IsNot Nothing Select it.Location
            If punti.Any() Then
                Dim minLng = punti.Min(Function(p) p.Longitude), maxLng = punti.Max(Function(p) p.Longitude)
                Dim minLat = punti.Min(Function(p) p.Latitude), maxLat = punti.Max(Function(p) p.Latitude)
                _Area = RectangleF.FromLTRB(CSng(minLng), CSng(minLat), CSng(maxLng), CSng(maxLat))
            Else
                _Area = RectangleF.Empty
            End If
            Invalidate()
        End Sub

        Friend Function Elementi() As List(Of MapItem)
            Dim l As New List(Of MapItem)
            For Each ly In _Layers.OfType(Of VectorItemsLayer)()
                If ly.Data IsNot Nothing Then l.AddRange(ly.Data.Items)
            Next
            Return l
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            _Posizioni.Clear()
            Dim items = Elementi().OfType(Of MapCallout)().Where(Function(c) c.Location IsNot Nothing).ToList()
            If items.Count = 0 Then Return
            Dim area = _Area
            If area = RectangleF.Empty Then
                area = RectangleF.FromLTRB(CSng(items.Min(Function(c) c.Location.Longitude)), CSng(items.Min(Function(c) c.Location.Latitude)),
                                           CSng(items.Max(Function(c) c.Location.Longitude)), CSng(items.Max(Function(c) c.Location.Latitude)))
            End If
            Dim w = Math.Max(area.Width, 0.0001F), h = Math.Max(area.Height, 0.0001F)
            Dim margine = 40
            Dim larg = Math.Max(ClientSize.Width - 2 * margine, 1), alt = Math.Max(ClientSize.Height - 2 * margine, 1)
            For Each c In items
                ' Points are placed linearly by longitude and latitude between the margins. The
                ' DevExpress map uses a spherical Mercator projection by default, so positions
                ' here differ from it.
                Dim x = margine + CSng((c.Location.Longitude - area.Left) / w * larg)
                Dim y = margine + CSng((area.Bottom - c.Location.Latitude) / h * alt)
                Dim testo = If(c.Text, "").Trim()
                Dim dim1 = e.Graphics.MeasureString(testo, Font)
                Dim r As New RectangleF(x - dim1.Width / 2 - 3, y - dim1.Height - 10, dim1.Width + 6, dim1.Height + 4)
                Using b As New SolidBrush(If(c.Fill.IsEmpty, Color.LightYellow, c.Fill))
                    e.Graphics.FillRectangle(b, r)
                End Using
                e.Graphics.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width, r.Height)
                e.Graphics.DrawLine(Pens.Gray, x, y, x, r.Bottom)
                e.Graphics.DrawString(testo, Font, Brushes.Black, r.X + 3, r.Y + 2)
                _Posizioni.Add(New KeyValuePair(Of RectangleF, MapItem)(r, c))
            Next
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            For i = _Posizioni.Count - 1 To 0 Step -1
                If _Posizioni(i).Key.Contains(e.Location) Then
                    RaiseEvent MapItemDoubleClick(Me, New MapItemClickEventArgs(_Posizioni(i).Value))
                    Exit For
                End If
            Next
        End Sub
    End Class

    Public Delegate Sub MapItemClickEventHandler(sender As Object, e As MapItemClickEventArgs)

    Public Class MapItemClickEventArgs
        Inherits EventArgs
        Public Sub New(item As MapItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As MapItem
    End Class

    Public Class LayerCollection
        Inherits System.Collections.ObjectModel.Collection(Of LayerBase)
        Private ReadOnly _Mappa As MapControl
        Friend Sub New(mappa As MapControl)
            _Mappa = mappa
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As LayerBase)
            MyBase.InsertItem(index, item)
            _Mappa.Invalidate()
        End Sub
    End Class

    Public MustInherit Class LayerBase
    End Class

    Public Class ImageTilesLayer
        Inherits LayerBase
        Public Property DataProvider As MapDataProviderBase
    End Class

    Public Class VectorItemsLayer
        Inherits LayerBase
        Public Property Data As MapItemStorage
    End Class

    Public MustInherit Class MapDataProviderBase
    End Class

    ''' <summary>Tile source settings; the stand-in draws no tiles.</summary>
    Public Class BingMapDataProvider
        Inherits MapDataProviderBase
        Public Property BingKey As String = ""
        Public Property Kind As BingMapKind = BingMapKind.Road
        Public Property TileSource As Object
    End Class

    Public Enum BingMapKind
        Road
        Area
        Hybrid
    End Enum

    Public Class MapItemStorage
        Public ReadOnly Property Items As New List(Of MapItem)
    End Class

    Public MustInherit Class MapItem
        Public ReadOnly Property Attributes As New MapItemAttributeCollection
    End Class

    Public Class MapCallout
        Inherits MapItem
        Public Property Location As GeoPoint
        Public Property Fill As Color = Color.Empty
        Public Property Text As String = ""
    End Class

    Public Class GeoPoint
        Public Sub New()
        End Sub
        Public Sub New(latitude As Double, longitude As Double)
            Me.Latitude = latitude
            Me.Longitude = longitude
        End Sub
        Public Property Latitude As Double
        Public Property Longitude As Double
    End Class

    Public Class MapItemAttribute
        Public Property Name As String = ""
        Public Property Value As Object
    End Class

    Public Class MapItemAttributeCollection
        Inherits List(Of MapItemAttribute)
        ''' <summary>The attribute with this name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(name As String) As MapItemAttribute
            Get
                Return Me.FirstOrDefault(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

End Namespace
