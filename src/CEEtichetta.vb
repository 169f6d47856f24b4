' Hosts a field label with a settings button and two arrow buttons, implementing IECampo so that a
' CECella can size and place it. Most appearance properties write straight through to the child
' label, Panel1 or the control itself. The assigned Cella and its Dettaglio handle the arrow
' clicks, the left-click menu and height changes, so Cella must be set before any of these are
' used. A right click opens an in-place editor in a drop-down that is bound back to this control.
Imports System.Windows.Forms

Friend Class CEEtichetta
    Inherits System.Windows.Forms.UserControl
    Implements IECampo
    Public Property Margini As Padding Implements IECampo.Margini
        Get
            Return Margin
        End Get
        Set(value As Padding)
            Margin = value
        End Set
    End Property

    Public Property DockC As DockStyle Implements IECampo.DockC
        Get
            Return Dock
        End Get
        Set(value As DockStyle)
            Dock = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1 until the owning cell or caller assigns a height.
    ''' </summary>
    Private _AltezzaControllo As Integer = -1
    Public Property AltezzaControllo As Integer Implements IECampo.AltezzaControllo
        Set(ByVal value As Integer)
            _AltezzaControllo = value
            _Cella.Allinea()
        End Set
        Get
            Return _AltezzaControllo
        End Get
    End Property

    ''' <summary>
    ''' FontCampo and FontEtichetta both read and write LabelControl2.Font, so setting one also
    ''' changes the other.
    ''' </summary>
    Public Property FontCampo As Font
        Set(ByVal value As Font)
            LabelControl2.Font = value
        End Set
        Get
            Return LabelControl2.Font
        End Get
    End Property

    ''' <summary>
    ''' BordoCampo and ColoreSfondoCampo share Panel1.BackColor, so the last one set wins for both.
    ''' </summary>
    Public Property BordoCampo As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            Panel1.BackColor = value
        End Set
        Get
            Return Panel1.BackColor
        End Get
    End Property

    Public Property ColoreSfondoCampo As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            Panel1.BackColor = value
        End Set
        Get
            Return Panel1.BackColor
        End Get
    End Property

    ''' <summary>
    ''' Shares LabelControl2.ForeColor with ColoreEtichetta.
    ''' </summary>
    Public Property ColoreCampo As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            LabelControl2.ForeColor = value
        End Set
        Get
            Return LabelControl2.ForeColor
        End Get
    End Property

    Public Property FontEtichetta As Font
        Set(ByVal value As Font)
            LabelControl2.Font = value
        End Set
        Get
            Return LabelControl2.Font
        End Get
    End Property
    Public Property ColoreEtichetta As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            LabelControl2.ForeColor = value
        End Set
        Get
            Return LabelControl2.ForeColor
        End Get
    End Property

    Public Property ColoreSfondoEtichetta As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            BackColor = value
        End Set
        Get
            Return BackColor
        End Get
    End Property

    ''' <summary>
    ''' Exposes the settings button so callers can change its image or attach handlers.
    ''' </summary>
    Public ReadOnly Property Pulsante() As PictureBox
        Get
            Return PictureBox3
        End Get
    End Property

    Private _Letichetta As Integer = 300
    Public Property LEtichetta() As Integer
        Set(ByVal value As Integer)
            _Letichetta = value
        End Set
        Get
            Return _Letichetta
        End Get
    End Property

    Private _Cella As CECella = Nothing
    Public Property Cella() As CECella Implements IECampo.Cella
        Set(ByVal value As CECella)
            _Cella = value
        End Set
        Get
            Return _Cella
        End Get
    End Property

    Private _Etichetta As String = ""
    Public Property Etichetta As String
        Set(ByVal value As String)
            _Etichetta = value
            LabelControl2.Text = _Etichetta
        End Set
        Get
            Return _Etichetta
        End Get
    End Property

    Private Sub CEEtichetta_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Ridimensiona()
    End Sub

    Private Sub Ridimensiona() Implements IECampo.Ridimensiona
        ' Any failing assignment is skipped and the next line still runs, so a partial layout is
        ' possible during early resizes.
        On Error Resume Next

        LabelControl2.Left = MargineControlloW
        LabelControl2.Top = PictureBox2.Top
        ' The label spans from the left margin up to the settings button, leaving one margin on
        ' each side. With a margin of 4 and PictureBox3.Left at 200, the width is 192.
        LabelControl2.Width = PictureBox3.Left - MargineControlloW * 2
    End Sub

    Public Sub New()

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Padding = New Padding(MargineControlloW, MargineControlloH, MargineControlloW, MargineControlloH)

    End Sub

    Private _Campo As CDati.CCampo = Nothing
    Public Property Campo() As CDati.CCampo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampo)
            _Campo = value
        End Set
    End Property

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        ' Moving the field is delegated to the detail view through the cell, which needs Cella
        ' set.
        Cella.Dettaglio.SpostaSU(Me)
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Cella.Dettaglio.SpostaGIU(Me)
    End Sub

    Private Sub PictureBox3_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Cella.Dettaglio.CreaMenuCampo(Me)
        End If
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim b As New CBoxEditaCampo
            b.Campo = Me
            Dim DropDown = New ToolStripDropDown()
            DropDown.BackColor = Color.White

            b.Contenitore = DropDown
            Dim Host = New ToolStripControlHost(b)
            DropDown.Items.Add(Host)

            ' Contenitore is assigned before this call because Show is invoked through it.
            ' Subtracting b.Width puts the editor's right edge at the cursor.
            b.Contenitore.Show(New System.Drawing.Point(MousePosition.X - b.Width, MousePosition.Y))

        End If
    End Sub

End Class
