' A field control that pairs a DevExpress text editor with a label to edit date, time or
' date-and-time values, and plugs into the form through IControlloCampo. Layout, styling and focus
' behaviour are handed to shared helpers on MMain.NT. Values arrive through ValoreCampo, which can
' suppress the editor's change handler with the Bloccato flag. User edits travel from that handler
' into _ValoreCampo and the bound Campo, then out through CambioValore. Assigning Campo sets the
' input mask from its "dtype" style, and the editor's button opens a calendar drop-down configured
' from that same mask.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTab

Class CDataV
    Inherits UserControl
    Implements IControlloCampo

    ''' <summary>
    ''' InitializeComponent must run first, because the shared initialiser receives TextEdit1 and
    ''' LabelControl1, which exist only after it.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        MMain.NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub

#Region "Proprietà controllo"

    Public Property [PaginaTab] As XtraTabPage Implements IControlloCampo.PaginaTab
    ''' <summary>
    ''' TabCampo receives this control before the editor takes focus, so its work is done before
    ''' focus moves.
    ''' </summary>
    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub
    Public Property [ContenitoreScroll] As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
    Public Event [CampoLasciato] As IControlloCampo.CampoLasciatoEventHandler Implements IControlloCampo.CampoLasciato
    ''' <summary>
    ''' The getter reads the editor's visibility. The setter acts only on False, so assigning True
    ''' changes nothing.
    ''' </summary>
    Public Property [Visualizzabile] As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return TextEdit1.Visible
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                Call MMain.NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
            End If
        End Set
    End Property
#Region "Getsion Proprietà Grafiche Controllo"
    ''' <summary>
    ''' Starts from the shared default border colour and is read by the Paint handler.
    ''' </summary>
    Private _ColoreBordo As Color = MMain.NT.ColoreBordoControllo
    ''' <summary>
    ''' The border is redrawn on every paint, so a new ColoreBordo shows only at the next repaint.
    ''' </summary>
    Private Sub BordoControllo_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub
    Public Property [HeightC] As Integer Implements IControlloCampo.HeightC
        Get
            Return Me.Height
        End Get
        Set(value As Integer)
            Me.Height = value
        End Set
    End Property
    Public Property [WidthC] As Integer Implements IControlloCampo.WidthC
        Get
            Return Me.Width
        End Get
        Set(value As Integer)
            Me.Width = value
        End Set
    End Property
    Public Property [TopC] As Integer Implements IControlloCampo.TopC
        Get
            Return Me.Top
        End Get
        Set(value As Integer)
            Me.Top = value
        End Set
    End Property
    Public Property [LeftC] As Integer Implements IControlloCampo.LeftC
        Get
            Return Me.Left
        End Get
        Set(value As Integer)
            Me.Left = value
        End Set
    End Property
    Public Property [AnchorC] As AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return Me.Anchor
        End Get
        Set(val As AnchorStyles)
            Me.Anchor = val
        End Set
    End Property
    Public Property [Margini] As Padding Implements IControlloCampo.Margini
        Get
            Return Me.Margin
        End Get
        Set(val As Padding)
            Me.Margin = val
        End Set
    End Property
    Public Property [DockC] As DockStyle Implements IControlloCampo.DockC
        Get
            Return Me.Dock
        End Get
        Set(value As DockStyle)
            Me.Dock = value
        End Set
    End Property
    Public Property [Cella] As CCella Implements IControlloCampo.Cella
    Public Property [AltezzaControllo] As Integer = -1 Implements IControlloCampo.AltezzaControllo
    Public Property [ColoreCampo] As Color Implements IControlloCampo.ColoreCampo
        Get
            Return TextEdit1.ForeColor
        End Get
        Set(value As Color)
            TextEdit1.ForeColor = value
        End Set
    End Property
    Public Property [ColoreEtichetta] As Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(value As Color)
            LabelControl1.ForeColor = value
        End Set
    End Property
    Public Property [ColoreBordo] As Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(value As Color)
            _ColoreBordo = value
        End Set
    End Property
    Public Property [FontEtichetta] As Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(value As Font)
            LabelControl1.Font = value
        End Set
    End Property
    Public Property [FontCampo] As Font Implements IControlloCampo.FontCampo
        Get
            Return TextEdit1.Font
        End Get
        Set(value As Font)
            TextEdit1.Font = value
        End Set
    End Property
    Public Property [Dettaglio] As IDettaglio Implements IControlloCampo.Dettaglio
    ''' <summary>
    ''' Both the editor and the control itself are recoloured, so the area around the editor inside
    ''' the border matches.
    ''' </summary>
    Public Property [ColoreSfondoCampo] As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(value As Color)
            TextEdit1.BackColor = value
            Me.BackColor = value
        End Set
    End Property
#End Region
    Public Property [Chiave] As String = "" Implements IControlloCampo.Chiave
    ''' <summary>
    ''' The backing field _Bloccato acts as the guard that stops EditValueChanged from processing
    ''' programmatic writes.
    ''' </summary>
    Public Property [Bloccato] As Boolean = False Implements IControlloCampo.Bloccato
    Public Event [CambioValore] As IControlloCampo.CambioValoreEventHandler Implements IControlloCampo.CambioValore
    Public Property [Obbligatorio] As Boolean = False Implements IControlloCampo.Obbligatorio
#End Region

    ''' <summary>
    ''' The getter returns the stored value and does not read the editor. The setter raises
    ''' _Bloccato to BloccoMODATT before writing the editor. With True, the change handler skips, so
    ''' Campo is not updated and CambioValore fires once. With False and a changed value, the
    ''' handler also runs, so CambioValore fires twice. Bloccato is always False afterwards,
    ''' whatever it was before.
    ''' </summary>
    Public Property [ValoreCampo](BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            _Bloccato = BloccoMODATT
            _ValoreCampo = value
            TextEdit1.EditValue = _ValoreCampo
            RaiseEvent CambioValore(Campo)
            _Bloccato = False
        End Set
    End Property

    Private Sub TextEdit1_EditValueChanged(sender As Object, e As EventArgs) Handles TextEdit1.EditValueChanged
        If Not _Bloccato Then
            ' A DateTime is stored as it is, and a cleared field (Nothing or an empty string)
            ' becomes Nothing. Any other value leaves the stored value unchanged, yet it is still
            ' written to Campo and the event still fires.
            If TypeOf TextEdit1.EditValue Is DateTime Then
                _ValoreCampo = TextEdit1.EditValue
            ElseIf IsNothing(TextEdit1.EditValue) Then
                _ValoreCampo = Nothing
            ElseIf TypeOf TextEdit1.EditValue Is String Then
                If TextEdit1.EditValue = "" Then
                    _ValoreCampo = Nothing
                Else
                    _ValoreCampo = TextEdit1.EditValue
                End If
            End If
            ' Pushes the accepted value into the bound data field, with False passed as the
            ' indexer argument.
            Me.Campo.ValoreCampo(False) = _ValoreCampo
            RaiseEvent CambioValore(Campo)
        End If
    End Sub
    ''' <summary>
    ''' Holds the last accepted value. User edits leave it a DateTime, a non-empty string or
    ''' Nothing, but the ValoreCampo setter stores any object.
    ''' </summary>
    Private _ValoreCampo As Object
    ''' <summary>
    ''' Disabling recolours only while the background still equals the default field colour, so
    ''' custom colours survive. Re-enabling does not restore any colour.
    ''' </summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Set(value As Boolean)
            Me.TextEdit1.Enabled = value
            If Not value And Me.BackColor = MMain.NT.ColoreSfondoCampo Then
                Me.TextEdit1.BackColor = MMain.NT.ColoreDisattivatoCampo
                Me.BackColor = MMain.NT.ColoreDisattivatoCampo
            End If
        End Set
        Get
            Return Me.TextEdit1.Enabled
        End Get
    End Property
    ''' <summary>
    ''' Starts as a fresh instance, so the getter and the change handler have an object before any
    ''' Campo is assigned.
    ''' </summary>
    Private _Campo As New CDati.CCampoControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return Me._Campo
        End Get
        Set(value As CDati.CCampoControllo)
            ' The field is stored before Stile is read below, so the mask follows the newly
            ' assigned field.
            _Campo = value
            MMain.NT.StileControlloCampoMobile(TextEdit1, LabelControl1, value, Me)
            ' Only the recognised dtype values change the mask. A missing key or any other value
            ' keeps the designer's mask. For example, "time" gives EditMask "t", the short-time
            ' pattern, and "dataora" gives "g", short date plus short time.
            If Campo.Stile.ContainsKey("dtype") Then
                Dim DTYPE As Object = Campo.Stile.Item("dtype")
                If DTYPE = "data" OrElse DTYPE = "date" Then
                    Me.TextEdit1.Properties.Mask.MaskType = MaskType.DateTime
                    Me.TextEdit1.Properties.Mask.EditMask = "d"
                    ' With this flag, the displayed text uses the same pattern as editing.
                    Me.TextEdit1.Properties.Mask.UseMaskAsDisplayFormat = True
                ElseIf DTYPE = "ora" OrElse DTYPE = "time" Then
                    Me.TextEdit1.Properties.Mask.MaskType = MaskType.DateTime
                    Me.TextEdit1.Properties.Mask.EditMask = "t"
                    Me.TextEdit1.Properties.Mask.UseMaskAsDisplayFormat = True
                ElseIf DTYPE = "dataora" Then
                    Me.TextEdit1.Properties.Mask.MaskType = MaskType.DateTime
                    Me.TextEdit1.Properties.Mask.EditMask = "g"
                    Me.TextEdit1.Properties.Mask.UseMaskAsDisplayFormat = True
                End If
            End If
        End Set
    End Property
    Public Property [ElencoCampi] As New Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
    Private _Etichetta As String = ""
    Public Property [Etichetta] As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(value As String)
            _Etichetta = value
            ' The asterisk is appended only if Obbligatorio is already True, so Obbligatorio must
            ' be set before Etichetta. The getter then returns the text with the asterisk.
            If _Obbligatorio Then _Etichetta += "*"
            Me.LabelControl1.Text = _Etichetta
            ' A blank label hides the label control. A later non-blank value does not make it
            ' visible again.
            If Trim(_Etichetta) = "" Then Me.LabelControl1.Visible = False
        End Set
    End Property
    Public Property [VisibleC] As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Every resize re-runs the shared layout for the editor and label.
    ''' </summary>
    Private Sub CTesto_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        MMain.NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub
    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        ' The scroll container is passed along with the control and editor.
        MMain.NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub
    ''' <summary>
    ''' Clicking the label gives focus to the editor, but only while the editor is visible.
    ''' </summary>
    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        If Me.TextEdit1.Visible Then
            TextEdit1.Focus()
        End If
    End Sub
    Private Sub TextEdit1_Leave(sender As Object, e As System.EventArgs) Handles TextEdit1.Leave
        ' After focus leaves, the control's background is set back to the editor's configured
        ' appearance colour.
        Me.BackColor = Me.TextEdit1.Properties.Appearance.BackColor
    End Sub

    ''' <summary>
    ''' Each press builds a new calendar box hosted in a new drop-down. The mask ("d", "t" or "g")
    ''' is passed as the calendar type so the picker matches the field. The calendar starts at the
    ''' stored value, or at the current time when nothing is stored.
    ''' </summary>
    Private Sub TextEdit1_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        Dim Box As New CBoxData
        Dim Contenitore As New ToolStripDropDown
        Box.Contenitore = Contenitore
        Box.TipoCalendario = TextEdit1.Properties.Mask.EditMask
        Box.ControlloPadre = Me
        If IsNothing(_ValoreCampo) Then
            Box.CalendarControl1.EditValue = Now()
        Else
            Box.CalendarControl1.EditValue = _ValoreCampo
        End If
        Dim ToolStrip As New ToolStripControlHost(Box)
        Contenitore.Items.Add(ToolStrip)
        ' The point (0, editor height) is converted to screen coordinates, so the drop-down opens
        ' just below the editor's bottom-left corner.
        Box.Contenitore.Show(TextEdit1.PointToScreen(New Point(0, TextEdit1.Height)))
    End Sub

End Class
