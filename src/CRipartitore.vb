' A drop-down field lets the user pick an allocator name from the so_allocators table. Setting
' Campo loads the list, pairing each raw name (Valore) with its NT.TRD description, which is what
' the editor shows. Assigning ValoreCampo maps a stored value to its description.
' SelectedIndexChanged maps the chosen description back to its value and raises CambioValore. The
' _Bloccato flag is shared by these paths so that programmatic loads and assignments are not
' reported as user edits. Most other members forward layout, colour and font settings to the
' container, TextEdit1 or LabelControl1, with styling delegated to NT helpers.
Imports DevExpress.XtraEditors

Class CRipartitore
    Implements IControlloCampo



    Public Property PaginaTab() As DevExpress.XtraTab.XtraTabPage Implements IControlloCampo.PaginaTab

    ''' <summary>
    ''' Calls NT.TabCampo with this control before focusing the editor.
    ''' </summary>
    Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    Public Property ContenitoreScroll() As DevExpress.XtraEditors.XtraScrollableControl Implements IControlloCampo.ContenitoreScroll


    Public Event CampoLasciato(ByVal c As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato

    ''' <summary>
    ''' The getter reflects the editor's visibility. The setter acts only on False, handing the
    ''' editor and label to NT for the non-visible style; setting True changes nothing.
    ''' </summary>
    Public Property Visualizzabile() As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return TextEdit1.Visible
        End Get
        Set(ByVal value As Boolean)
            If value = False Then
                NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts from the NT default. Changing it through ColoreBordo does not repaint, so the new
    ''' colour appears at the next Paint.
    ''' </summary>
    Private _ColoreBordo As Color = NT.ColoreBordoControllo
    ''' <summary>
    ''' Redraws a solid one-pixel border around the display rectangle on every paint, using the
    ''' current _ColoreBordo.
    ''' </summary>
    Private Sub BordoControllo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Public Property HeightC() As Integer Implements IControlloCampo.HeightC
        Get
            Return Me.Height
        End Get
        Set(ByVal value As Integer)
            Me.Height = value
        End Set
    End Property
    Public Property WidthC() As Integer Implements IControlloCampo.WidthC
        Get
            Return Me.Width
        End Get
        Set(ByVal value As Integer)
            Me.Width = value
        End Set
    End Property
    Public Property TopC() As Integer Implements IControlloCampo.TopC
        Get
            Return Me.Top
        End Get
        Set(ByVal value As Integer)
            Me.Top = value
        End Set
    End Property
    Public Property LeftC() As Integer Implements IControlloCampo.LeftC
        Get
            Return Me.Left
        End Get
        Set(ByVal value As Integer)
            Me.Left = value
        End Set
    End Property
    Public Property AnchorC() As System.Windows.Forms.AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return Me.Anchor
        End Get
        Set(ByVal value As System.Windows.Forms.AnchorStyles)
            Me.Anchor = value
        End Set
    End Property
    Public Property Margini As System.Windows.Forms.Padding Implements IControlloCampo.Margini
        Get
            Return Me.Margin
        End Get
        Set(ByVal value As System.Windows.Forms.Padding)
            Me.Margin = value
        End Set
    End Property
    Public Property DockC As System.Windows.Forms.DockStyle Implements IControlloCampo.DockC
        Get
            Return Me.Dock
        End Get
        Set(ByVal value As System.Windows.Forms.DockStyle)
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

    Private _AltezzaControllo As Integer = -1
    Public Property AltezzaControllo() As Integer Implements IControlloCampo.AltezzaControllo
        Get
            Return _AltezzaControllo
        End Get
        Set(ByVal value As Integer)
            _AltezzaControllo = value
        End Set
    End Property

    Public Property ColoreCampo() As Color Implements IControlloCampo.ColoreCampo
        Get
            Return TextEdit1.ForeColor
        End Get
        Set(ByVal value As Color)
            TextEdit1.ForeColor = value
        End Set
    End Property
    Public Property ColoreEtichetta() As Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(ByVal value As Color)
            LabelControl1.ForeColor = value
        End Set
    End Property
    Public Property ColoreBordo() As Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(ByVal value As Color)
            _ColoreBordo = value
        End Set
    End Property
    Public Property FontEtichetta() As Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(ByVal value As Font)
            LabelControl1.Font = value
        End Set
    End Property
    Public Property FontCampo() As Font Implements IControlloCampo.FontCampo
        Get
            Return TextEdit1.Font
        End Get
        Set(ByVal value As Font)
            TextEdit1.Font = value
        End Set
    End Property


    Public Property Dettaglio() As IDettaglio Implements IControlloCampo.Dettaglio


    ''' <summary>
    ''' Colours both the editor and the container, so the area around the editor matches it.
    ''' Editabile compares the container colour against NT.ColoreSfondoCampo.
    ''' </summary>
    Public Property ColoreSfondoCampo() As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(ByVal value As Color)
            TextEdit1.BackColor = value
            MyBase.BackColor = value
        End Set
    End Property

    Private _Chiave As String = ""
    Property Chiave() As String Implements IControlloCampo.Chiave
        Get
            Return _Chiave
        End Get
        Set(ByVal value As String)
            _Chiave = value
        End Set
    End Property

    Private _Bloccato As Boolean = False
    Property Bloccato() As Boolean Implements IControlloCampo.Bloccato
        Get
            Return _Bloccato
        End Get
        Set(ByVal value As Boolean)
            _Bloccato = value
        End Set
    End Property

    ''' <summary>
    ''' Raised only from SelectedIndexChanged while _Bloccato is False, carrying the Campo object.
    ''' </summary>
    Public Event CambioValore(ByVal c As CDati.CCampoControllo) Implements IControlloCampo.CambioValore


    Private _Obbligatorio As Boolean = False
    Public Property Obbligatorio() As Boolean Implements IControlloCampo.Obbligatorio
        Get
            Return _Obbligatorio
        End Get
        Set(ByVal value As Boolean)
            _Obbligatorio = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the raw allocator name, or whatever was assigned when no list entry matches, rather
    ''' than the translated text on screen.
    ''' </summary>
    Private _ValoreCampo
    ''' <summary>
    ''' The getter ignores BloccoMODATT. In the setter, BloccoMODATT sets _Bloccato for the duration
    ''' of the assignment, so True suppresses SelectedIndexChanged handling while the text changes.
    ''' _Bloccato is reset to False on both exit paths.
    ''' </summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            _Bloccato = BloccoMODATT
            ' Linear search by raw value. For example, assigning a loaded allocator name shows its
            ' NT.TRD description but stores the name itself. A value not in the list falls through
            ' and is shown and stored unchanged.
            For Each v As CDati.CValoriElenco In listavalori
                If v.Valore = value Then
                    TextEdit1.Text = v.Descrizione
                    _ValoreCampo = v.Valore

                    _Bloccato = False
                    Exit Property
                End If
            Next
            TextEdit1.Text = value
            _ValoreCampo = value

            _Bloccato = False
        End Set
    End Property


    ''' <summary>
    ''' Disabling repaints to the disabled colour only when the container still has the normal field
    ''' background, so a custom colour set through ColoreSfondoCampo is kept. Re-enabling does not
    ''' restore any colour.
    ''' </summary>
    Public Property Editabile() As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(ByVal value As Boolean)
            TextEdit1.Enabled = value
            If value = False And MyBase.BackColor = NT.ColoreSfondoCampo Then

                TextEdit1.BackColor = NT.ColoreDisattivatoCampo
                MyBase.BackColor = NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled by the Campo setter and read by both ValoreCampo and SelectedIndexChanged to
    ''' translate between value and description.
    ''' </summary>
    Dim listavalori As New List(Of CDati.CValoriElenco)

    Private _Campo As New CDati.CCampoControllo
    ''' <summary>
    ''' The setter stores the field definition and then loads the lookup. It must be set before
    ''' ValoreCampo can match list entries.
    ''' </summary>
    Public Property Campo() As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampoControllo)
            _Campo = value
            ' Raised during loading so that adding items is not handled as a user selection in
            ' SelectedIndexChanged.
            _Bloccato = True

            'LOOKUP
            Dim t As DataTable = NT.Sistema.Tabella("SELECT allocatorname FROM so_allocators WHERE eli=0 ORDER BY allocatorname")
            ' Each row adds the same CValoriElenco object both to listavalori and to the editor's
            ' items, so the two stay in the same order. Rows come sorted by name, and only those
            ' with eli=0 are included.
            For Each r As DataRow In t.Rows
                listavalori.Add(New CDati.CValoriElenco With {.Valore = CStr(r("allocatorname")), .Descrizione = NT.TRD(CStr(r("allocatorname")))})
                TextEdit1.Properties.Items.Add(listavalori(listavalori.Count - 1))
            Next

            _Bloccato = False
            ' Styling is applied after the lookup is loaded and the flag is cleared.
            NT.StileControlloCampoMobile(TextEdit1, LabelControl1, _Campo, Me)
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

    ''' <summary>
    ''' The getter returns the stored text, including any added asterisk.
    ''' </summary>
    Private _Etichetta As String = ""
    Public Property Etichetta() As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(ByVal value As String)
            _Etichetta = value
            ' Obbligatorio is read at this moment, so it must be set before Etichetta for the
            ' required-field asterisk to appear.
            If _Obbligatorio Then _Etichetta &= "*"
            LabelControl1.Text = _Etichetta

            ' An empty or whitespace-only label hides LabelControl1. A later non-empty label does
            ' not make it visible again.
            If Trim(_Etichetta) = "" Then LabelControl1.Visible = False
        End Set
    End Property

    Public Property VisibleC() As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property


    Public Sub New()
        InitializeComponent()

        ' Runs after InitializeComponent, because it needs the designer-created editor and label.
        NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub
    Private Sub CTesto_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Layout of the editor and label is recomputed by NT whenever the container is resized.
        NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub
    Private Sub TextEdit1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEdit1.GotFocus
        NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub

    Private Sub LabelControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelControl1.Click
        ' Clicking the label moves focus to the editor, but only when the editor is visible.
        If TextEdit1.Visible Then Me.TextEdit1.Focus()
    End Sub

    Private Sub TextEdit1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEdit1.Leave
        ' Copies the editor's appearance background to the container, so after focus leaves the
        ' surround matches the editor again.
        MyBase.BackColor = TextEdit1.Properties.Appearance.BackColor
    End Sub


    Private Sub TextEdit1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEdit1.SelectedIndexChanged
        ' Skipped while _Bloccato is True, which covers list loading in the Campo setter and
        ' ValoreCampo assignments with BloccoMODATT True.
        If _Bloccato = False Then

            ' Reverse lookup from the displayed description to the raw value. The first matching
            ' description wins, so two names translating to the same text resolve to the earlier
            ' one. If nothing matches, the typed text itself becomes the value.
            For Each v As CDati.CValoriElenco In listavalori
                If v.Descrizione = TextEdit1.Text Then
                    _ValoreCampo = v.Valore
                    Me.Campo(False) = _ValoreCampo
                    RaiseEvent CambioValore(Me.Campo)
                    Exit Sub
                End If
            Next
            _ValoreCampo = TextEdit1.Text
            Me.Campo(False) = _ValoreCampo
            RaiseEvent CambioValore(Me.Campo)
        End If
    End Sub
End Class
