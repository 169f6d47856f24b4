Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab

''' <summary>
''' A text field of a card (text, note, mail, phone, link, numbers, amounts): a caption and the value.
''' </summary>
Partial Friend Class CTesto
    Inherits UserControl
    Implements IControlloCampo

    Public Sub New()
        InitializeComponent()
        ' NT.InizializzaControlloCampo receives the editor, the caption and this control, so it
        ' must come after InitializeComponent, which creates TextEdit1 and LabelControl1.
        MMain.NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub

#Region "Field control"

    Public Property PaginaTab As XtraTabPage Implements IControlloCampo.PaginaTab
    Public Property ContenitoreScroll As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
    Public Property Cella As CCella Implements IControlloCampo.Cella
    Public Property AltezzaControllo As Integer = -1 Implements IControlloCampo.AltezzaControllo
    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
    Public Property Chiave As String = "" Implements IControlloCampo.Chiave
    ''' <summary>
    ''' While True, TextEdit1_EditValueChanged ignores editor changes; the ValoreCampo setter sets
    ''' it through the backing field _Bloccato around its own write and always leaves it False
    ''' afterwards.
    ''' </summary>
    Public Property Bloccato As Boolean = False Implements IControlloCampo.Bloccato
    Public Property Obbligatorio As Boolean = False Implements IControlloCampo.Obbligatorio
    ''' <summary>
    ''' Keyed by field name; the tree button reads the entry "gguid_" plus this field's name to
    ''' preselect a node in the tree it opens.
    ''' </summary>
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato
    Public Event CambioValore(Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    ''' <summary>
    ''' Calls NT.TabCampo with this control before focusing the editor, so the editor's GotFocus
    ''' handler runs after it.
    ''' </summary>
    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Get
            ' Reports the editor's visibility rather than a stored flag; LabelControl1_Click uses
            ' the same test before moving the focus.
            Return TextEdit1.Visible
        End Get
        Set(value As Boolean)
            ' Only False has an effect: the value is hidden and the field greyed.
            If Not value Then
                MMain.NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
            End If
        End Set
    End Property

    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(value As Boolean)
            TextEdit1.Enabled = value
            ' The disabled colour replaces only the plain field background, so a field with any
            ' other background keeps it; setting True re-enables the editor and leaves the colours
            ' as they are.
            If Not value And Me.BackColor = MMain.NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = MMain.NT.ColoreDisattivatoCampo
                Me.BackColor = MMain.NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

    ''' <summary>
    ''' The properties ending in C pass layout straight to the UserControl itself, so the card can
    ''' place any IControlloCampo through the interface alone.
    ''' </summary>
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
            Return Me.Top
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
    Public Property VisibleC As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Public Property ColoreCampo As Color Implements IControlloCampo.ColoreCampo
        Get
            Return TextEdit1.ForeColor
        End Get
        Set(value As Color)
            TextEdit1.ForeColor = value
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
    Public Property ColoreSfondoCampo As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(value As Color)
            ' Both editor and control take the colour; Editabile compares the control's BackColor
            ' with NT.ColoreSfondoCampo, and TextEdit1_Leave resets it from the editor's
            ' appearance.
            TextEdit1.BackColor = value
            Me.BackColor = value
        End Set
    End Property
    Private _ColoreBordo As Color = MMain.NT.ColoreBordoControllo
    Public Property ColoreBordo As Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(value As Color)
            ' The setter does not invalidate the control, so a new colour appears at the next
            ' repaint.
            _ColoreBordo = value
        End Set
    End Property
    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Redrawn on every Paint as a solid one-pixel frame round DisplayRectangle.
        ControlPaint.DrawBorder(e.Graphics, DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub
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
            Return TextEdit1.Font
        End Get
        Set(value As Font)
            TextEdit1.Font = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty CCampoControllo, so Campo is not Nothing before a caller sets it.
    ''' </summary>
    Private _Campo As New CDati.CCampoControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(value As CDati.CCampoControllo)
            _Campo = value
            ' The field is stored before NT.StileControlloCampoMobile styles the editor and
            ' caption with it.
            MMain.NT.StileControlloCampoMobile(TextEdit1, LabelControl1, value, Me)
            ' A tree or sub-table field is written by its picker, a button field runs its actions:
            ' each gets the button that opens or runs them (TextEdit1_ButtonPressed).
            Select Case value.TipoCampo
                Case CDati.TipoCampo.Albero, CDati.TipoCampo.SottoTabella
                    TextEdit1.Properties.Buttons.Add(New EditorButton(ButtonPredefines.DropDown))
                    ' With the text editor disabled the user cannot type, so the value is set from
                    ' code, for instance through ValoreCampo, not from the keyboard.
                    TextEdit1.Properties.TextEditStyle = TextEditStyles.DisableTextEditor
                Case CDati.TipoCampo.Pulsante
                    TextEdit1.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Glyph) With {.Caption = MMain.NT.TRD(value.EtichettaCampo)})
                    TextEdit1.Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            End Select
        End Set
    End Property

    Private _Etichetta As String = ""
    Public Property Etichetta As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(value As String)
            _Etichetta = value
            ' The asterisk marks a required field, so Obbligatorio must be set first.
            If _Obbligatorio Then _Etichetta += "*"
            LabelControl1.Text = _Etichetta
            ' Example: with Obbligatorio True an empty label becomes "*" and stays visible; a
            ' blank label hides the caption, and nothing in this setter shows it again.
            If Trim(_Etichetta) = "" Then LabelControl1.Visible = False
        End Set
    End Property

#End Region

    Private _ValoreCampo As Object = Nothing
    ''' <summary>
    ''' BloccoMODATT True keeps TextEdit1_EditValueChanged from copying the value back into Campo;
    ''' either way CambioValore is raised here.
    ''' </summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            ' The tree box hands its node as a CValoriElenco: the node's name is the value.
            If TypeOf value Is CDati.CValoriElenco Then value = CType(value, CDati.CValoriElenco).Valore
            _Bloccato = BloccoMODATT
            _ValoreCampo = value
            ' DBNull reaches the editor as Nothing while _ValoreCampo keeps DBNull, so the getter
            ' can return DBNull.
            TextEdit1.EditValue = If(IsDBNull(value), Nothing, value)
            ' With BloccoMODATT False and a changed editor value, the change handler has already
            ' raised CambioValore, so one set raises it twice.
            RaiseEvent CambioValore(Campo)
            _Bloccato = False
        End Set
    End Property

    Private Sub TextEdit1_EditValueChanged(sender As Object, e As EventArgs) Handles TextEdit1.EditValueChanged
        If Not _Bloccato Then
            ' An empty text is stored as Nothing.
            If IsNothing(TextEdit1.EditValue) OrElse CStr(TextEdit1.EditValue) = "" Then
                _ValoreCampo = Nothing
            Else
                _ValoreCampo = TextEdit1.EditValue
            End If
            ' Campo follows the editor only when the handler is not blocked: a value set through
            ' ValoreCampo with BloccoMODATT True leaves Campo.ValoreCampo unchanged.
            Me.Campo.ValoreCampo(False) = _ValoreCampo
            RaiseEvent CambioValore(Campo)
        End If
    End Sub

    ''' <summary>
    ''' The field's button: a button field runs its actions; a tree field opens the tree of its
    ''' root (param "TREE") on its node; a sub-table field opens the card's box of the field
    ''' (Dettaglio.SottoTabelleLocali) on the rows its condition allows.
    ''' </summary>
    Private Sub TextEdit1_ButtonPressed(sender As Object, e As ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        Dim Box As Control = Nothing
        ' A new drop-down is made on each press; a button field never shows it, as Box stays
        ' Nothing.
        Dim Contenitore As New ToolStripDropDown
        Select Case Campo.TipoCampo
            Case CDati.TipoCampo.Pulsante
                MMain.NT.PulsanteAzioniPulsante(Dettaglio, Campo)
            Case CDati.TipoCampo.Albero
                Dim Albero As New CBoxAlbero With {.Campo = Campo, .ControlloPadre = Me, .Contenitore = Contenitore}
                ' The root comes from the field's "TREE" parameter, "" when it is missing; a
                ' failed load shows MMain.Errore's message and opens nothing.
                If Not Albero.CaricaAlbero(If(Campo.Parametri.ContainsKey("TREE"), CStr(Campo.Parametri("TREE")), ""), MMain.Errore) Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Exit Sub
                End If
                ' The value to preselect comes from the entry "gguid_" plus the field name;
                ' appending "" turns a Nothing result into an empty string.
                If ElencoCampi.ContainsKey("gguid_" & Campo.NomeCampo) Then Albero.SelezionaGGUID(MMain.NT.CheckStringDBNull(ElencoCampi("gguid_" & Campo.NomeCampo)(False)) & "")
                Box = Albero
            Case CDati.TipoCampo.SottoTabella
                ' Without a card, or when the card holds no local sub-table under this field name,
                ' the press does nothing.
                If IsNothing(Dettaglio) OrElse Not Dettaglio.SottoTabelleLocali.ContainsKey(Campo.NomeCampo) Then Exit Sub
                Dim SottoTabella As CBOXSottoTabella = Dettaglio.SottoTabelleLocali(Campo.NomeCampo)
                If Not SottoTabella.CaricaRighe(MMain.Errore) Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Exit Sub
                End If
                ' The card's box is reused, so it is pointed at this press's drop-down each time.
                SottoTabella.Contenitore = Contenitore
                Box = SottoTabella
        End Select
        ' Reached with Box Nothing for a button field, so only trees and sub-tables are shown.
        If IsNothing(Box) Then Exit Sub
        ' AutoSize off keeps the host at the box's size instead of measuring it; the size is taken
        ' again once the drop-down is shown.
        Dim Ospite As New ToolStripControlHost(Box) With {.AutoSize = False, .Size = Box.Size}
        Contenitore.Items.Add(Ospite)
        ' Closed in code, the drop-down keeps Mono's keys (Application.KeyboardCapture) and leaves the focus on no window: both come back to the field.
        ' The box, kept by the card for the next opening, leaves this drop-down, whose host would still place it.
        AddHandler Contenitore.Closed, Sub()
                                           Dim Cattura = GetType(Application).GetProperty("KeyboardCapture", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                                           ' The capture is cleared only while it still points at
                                           ' this drop-down, and skipped where the runtime has no
                                           ' such property.
                                           If Cattura IsNot Nothing AndAlso Cattura.GetValue(Nothing) Is Contenitore Then Cattura.SetValue(Nothing, Nothing)
                                           TextEdit1.Focus()
                                           Contenitore.Items.Remove(Ospite)
                                       End Sub
        ' The drop-down opens under the editor's bottom-left corner: the point (0, editor height)
        ' converted to screen coordinates.
        Contenitore.Show(TextEdit1.PointToScreen(New Point(0, TextEdit1.Height)))
        ' Shown, the box has its scaled size: the drop-down takes it.
        Ospite.Size = Box.Size
    End Sub

    Private Sub Controllo_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' NT.RidimensionaCampo is called on every size change, including those made through
        ' HeightC and WidthC.
        MMain.NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub
    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        ' Passes the container from ContenitoreScroll, which is Nothing until the card sets it.
        MMain.NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub
    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        If TextEdit1.Visible Then TextEdit1.Focus()
    End Sub
    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        ' The focus colour (NT.FocusCampo) goes when the field is left, as in the date and list fields.
        Me.BackColor = TextEdit1.Properties.Appearance.BackColor
        RaiseEvent CampoLasciato(Campo)
    End Sub

End Class
