' A user control that shows a caption label above a CTabella grid and exposes both through
' IControlloCampo, so the form layout code can handle it like any other field control. Geometry
' properties map directly onto the control's own Height, Width, Top, Left, Anchor, Dock and
' Margin. Caption text and colours come from the Campo and Etichetta setters. Visualizzabile,
' Editabile and ColoreSfondoCampo act on the grid, so Tabella should be assigned first. The Paint
' handler draws the border in the colour held by ColoreBordo.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Friend Class CTabellaAggiuntiva
    Implements IControlloCampo

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Holds the grid placed in the layout panel; stays Nothing until Tabella is assigned.
    ''' </summary>
    Private _Tabella As CTabella = Nothing
    Public Property Tabella As CTabella
        Get
            Return _Tabella
        End Get
        Set(value As CTabella)
            _Tabella = value
            ' Places the grid at column 0, row 1 of the layout panel, beneath the label row. Fill
            ' docking and a zero margin make it occupy that whole cell. The setter dereferences
            ' the value, so Nothing cannot be assigned here.
            TableLayoutPanel1.Controls.Add(_Tabella, 0, 1)
            _Tabella.Dock = DockStyle.Fill
            _Tabella.Margin = New Padding(0)
        End Set
    End Property

    Private _PaginaTab As XtraTabPage = Nothing
    Public Property PaginaTab() As XtraTabPage Implements IControlloCampo.PaginaTab
        Get
            Return _PaginaTab
        End Get
        Set(ByVal value As XtraTabPage)
            _PaginaTab = value
        End Set
    End Property

    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
    End Sub

    Private _ContenitoreScroll As XtraScrollableControl = Nothing
    Public Property ContenitoreScroll() As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
        Get
            Return _ContenitoreScroll
        End Get
        Set(ByVal value As XtraScrollableControl)
            _ContenitoreScroll = value
        End Set
    End Property

    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato

    ''' <summary>
    ''' The getter reports only the label's visibility. The setter toggles the label and also the
    ''' grid when one is assigned, leaving the control itself and its border in place.
    ''' </summary>
    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return LabelControl1.Visible
        End Get
        Set(ByVal value As Boolean)
            LabelControl1.Visible = value
            ' Guard needed because Visualizzabile may be set before Tabella has been assigned.
            If Not IsNothing(Tabella) Then
                Tabella.Visible = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Draws a one-pixel solid border around DisplayRectangle on every repaint. Setting ColoreBordo
    ''' does not invalidate the control, so a new colour appears at the next repaint.
    ''' </summary>
    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Public Property HeightC As Integer Implements IControlloCampo.HeightC
        Get
            Return Me.Height
        End Get
        Set(value As Integer)
            Me.Height = value
        End Set
    End Property

    Public Property WidthC As Integer Implements IControlloCampo.WidthC
        Get
            Return Me.Width
        End Get
        Set(value As Integer)
            Me.Width = value
        End Set
    End Property

    Public Property TopC As Integer Implements IControlloCampo.TopC
        Get
            Return Top
        End Get
        Set(value As Integer)
            Me.Top = value
        End Set
    End Property

    Public Property LeftC As Integer Implements IControlloCampo.LeftC
        Get
            Return Me.Left
        End Get
        Set(value As Integer)
            Me.Left = value
        End Set
    End Property

    Public Property AnchorC As AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return Me.Anchor
        End Get
        Set(value As AnchorStyles)
            Me.Anchor = value
        End Set
    End Property

    Public Property Margini As Padding Implements IControlloCampo.Margini
        Get
            Return Me.Margin
        End Get
        Set(value As Padding)
            Me.Margin = value
        End Set
    End Property

    Public Property DockC As DockStyle Implements IControlloCampo.DockC
        Get
            Return Me.Dock
        End Get
        Set(value As DockStyle)
            Me.Dock = value
        End Set
    End Property

    Private _Cella As CCella = Nothing
    Public Property Cella() As CCella Implements IControlloCampo.Cella
        Get
            Return _Cella
        End Get
        Set(ByVal value As CCella)
            _Cella = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1 and is only stored and returned here.
    ''' </summary>
    Private _AltezzaControllo As Integer = -1
    Public Property AltezzaControllo() As Integer Implements IControlloCampo.AltezzaControllo
        Get
            Return _AltezzaControllo
        End Get
        Set(ByVal value As Integer)
            _AltezzaControllo = value
        End Set
    End Property

    Public Property ColoreCampo() As System.Drawing.Color Implements IControlloCampo.ColoreCampo
        Get

        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Property ColoreEtichetta As Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(value As Color)
            LabelControl1.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Starts from the same default colour that the Campo setter falls back to when the style has
    ''' no "CBO" key.
    ''' </summary>
    Private _ColoreBordo As Color = MMain.NT.ColoreBordoControllo
    Public Property ColoreBordo As Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(value As Color)
            _ColoreBordo = value
        End Set
    End Property

    Public Property FontEtichetta As Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(value As Font)
            LabelControl1.Font = value
        End Set
    End Property

    Public Property FontCampo As Font Implements IControlloCampo.FontCampo
        Get

        End Get
        Set(value As Font)
        End Set
    End Property

    Private _Dettaglio As IDettaglio = Nothing
    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
        Get
            Return _Dettaglio
        End Get
        Set(value As IDettaglio)
            _Dettaglio = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the control's BackColor. The setter sets the label and panel to
    ''' transparent and paints the control and grid white, so white always results whatever colour
    ''' is passed. Tabella must be assigned first, because it is used without a check.
    ''' </summary>
    Public Property ColoreSfondoCampo As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return BackColor
        End Get
        Set(value As Color)
            LabelControl1.BackColor = Color.Transparent
            TableLayoutPanel1.BackColor = Color.Transparent
            BackColor = Color.White
            Tabella.ColoreSfondoCampo = Color.White
        End Set
    End Property

    Private _Chiave As String = ""
    Public Property Chiave() As String Implements IControlloCampo.Chiave
        Get
            Return _Chiave
        End Get
        Set(ByVal value As String)
            _Chiave = value
        End Set
    End Property

    Private _Bloccato As Boolean = False
    Public Property Bloccato() As Boolean Implements IControlloCampo.Bloccato
        Get
            Return _Bloccato
        End Get
        Set(ByVal value As Boolean)
            _Bloccato = value
        End Set
    End Property

    Public Event CambioValore(Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    Private _Obbligatorio As Boolean = False
    Public Property Obbligatorio() As Boolean Implements IControlloCampo.Obbligatorio
        Get
            Return _Obbligatorio
        End Get
        Set(ByVal value As Boolean)
            _Obbligatorio = value
        End Set
    End Property

    Private _ValoreCampo As Object = Nothing
    ''' <summary>
    ''' The value is stored and returned as is. The BloccoMODATT argument is not consulted in either
    ''' accessor.
    ''' </summary>
    Public Property ValoreCampo(ByVal BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(ByVal value As Object)
            _ValoreCampo = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns False regardless of the grid's state. The setter only forwards the flag
    ''' to the grid when one is present.
    ''' </summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            If Not IsNothing(Tabella) Then
                Tabella.Editabile = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new instance rather than Nothing, so Campo can be read before it is ever
    ''' assigned.
    ''' </summary>
    Private _Campo As New CDati.CCampoControllo
    Public Property Campo() As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampoControllo)
            _Campo = value
            ' Style entries are indexes into MMain.NT.COLORE, converted with CInt. For example,
            ' Stile("CTE") = "5" gives a label colour of NT.COLORE(5). A non-numeric entry makes
            ' CInt throw, and a missing key falls back to the NT default colour.
            If Campo.Stile.ContainsKey("CTE") Then
                LabelControl1.ForeColor = MMain.NT.COLORE(CInt(Campo.Stile("CTE")))
            Else
                LabelControl1.ForeColor = MMain.NT.ColoreEtichettaCampo
            End If
            If Campo.Stile.ContainsKey("CBO") Then
                ' Goes through the ColoreBordo property, which stores the colour used by the Paint
                ' handler.
                ColoreBordo = MMain.NT.COLORE(CInt(Campo.Stile("CBO")))
            Else
                ColoreBordo = MMain.NT.ColoreBordoControllo
            End If
            ' Sets the caption from the field's EtichettaCampo passed through NT.TRD. A later
            ' Etichetta assignment overwrites this text, and the reverse is also true.
            LabelControl1.Text = MMain.NT.TRD(Campo.EtichettaCampo)
        End Set
    End Property

    Private _ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo)
    Public Property ElencoCampi() As Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
        Get
            Return _ElencoCampi
        End Get
        Set(ByVal value As Dictionary(Of String, CDati.CCampoControllo))
            _ElencoCampi = value
        End Set
    End Property

    Private _Etichetta As String = ""
    Public Property Etichetta() As String Implements IControlloCampo.Etichetta
        Get
            Return Trim(_Etichetta)
        End Get
        Set(ByVal value As String)
            ' The asterisk is appended only if Obbligatorio is already True at assignment time, so
            ' Obbligatorio must be set before Etichetta. For example, with Obbligatorio True,
            ' assigning "Note" stores and shows "Note*", and the getter returns the trimmed
            ' "Note*".
            _Etichetta = value
            If _Obbligatorio Then
                _Etichetta &= "*"
            End If
            LabelControl1.Text = _Etichetta
            ' A blank or whitespace caption hides the label. A later non-blank caption does not
            ' make it visible again, so Visualizzabile must be set to restore it.
            If Trim(_Etichetta) = "" Then
                LabelControl1.Visible = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shows or hides the whole user control, border included, unlike Visualizzabile, which affects
    ''' only the label and grid.
    ''' </summary>
    Public Property VisibleC As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property
End Class
