' Implements a list-selection field. It loads the allowed values of the list named by the field's
' "glist" parameter from the database, shows each value's translated description in a drop-down
' editor, and maps the shown text back to the stored value. Most IControlloCampo members only
' forward to the base control, the editor or the label. Campo should be set before ValoreCampo,
' because ValoreCampo and the text handlers search listavalori, which Campo fills. The _Bloccato
' flag is raised around programmatic updates so the change handlers skip them. After the list
' editor saves, the list is reloaded and open pages using the same list are refreshed.
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Friend Class CElenco
    Implements IControlloCampo

    Private _PaginaTab As DevExpress.XtraTab.XtraTabPage = Nothing
    Public Property PaginaTab() As DevExpress.XtraTab.XtraTabPage Implements IControlloCampo.PaginaTab
        Get
            Return _PaginaTab
        End Get
        Set(ByVal value As DevExpress.XtraTab.XtraTabPage)
            _PaginaTab = value
        End Set
    End Property

    ''' <summary>
    ''' Moves focus to the inner editor rather than to the user control, after NT.TabCampo has been
    ''' called with this control.
    ''' </summary>
    Public Overloads Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        NT.TabCampo(Me)
        Me.TextEdit1.Focus()
    End Sub

    Private _ContenitoreScroll As DevExpress.XtraEditors.XtraScrollableControl = Nothing
    Public Property ContenitoreScroll() As DevExpress.XtraEditors.XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
        Get
            Return _ContenitoreScroll
        End Get
        Set(ByVal value As DevExpress.XtraEditors.XtraScrollableControl)
            _ContenitoreScroll = value
        End Set
    End Property

    Public Event CampoLasciato(ByVal NuovoCampo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato
    ''' <summary>
    ''' Reads the editor's visibility. Only False is acted on; setting True leaves the control as it
    ''' is.
    ''' </summary>
    Public Property Visualizzabile() As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return TextEdit1.Visible
        End Get
        Set(ByVal value As Boolean)
            If Not value Then NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
        End Set
    End Property

    ''' <summary>
    ''' Draws a solid border in _ColoreBordo around the display area on each repaint, so a new
    ''' ColoreBordo shows from the next paint onwards.
    ''' </summary>
    Private Sub BordoControllo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim grafico As Graphics = e.Graphics
        ControlPaint.DrawBorder(grafico, DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Public Property HeightC() As Integer Implements IControlloCampo.HeightC
        Get
            Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            MyBase.Height = value
        End Set
    End Property
    Public Property WidthC() As Integer Implements IControlloCampo.WidthC
        Get
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            MyBase.Width = value
        End Set
    End Property
    Public Property TopC() As Integer Implements IControlloCampo.TopC
        Get
            Return MyBase.Top
        End Get
        Set(ByVal value As Integer)
            MyBase.Top = value
        End Set
    End Property
    Public Property LeftC() As Integer Implements IControlloCampo.LeftC
        Get
            Return MyBase.Left
        End Get
        Set(ByVal value As Integer)
            MyBase.Left = value
        End Set
    End Property
    Public Property AnchorC() As System.Windows.Forms.AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return MyBase.Anchor
        End Get
        Set(ByVal value As System.Windows.Forms.AnchorStyles)
            MyBase.Anchor = value
        End Set
    End Property
    Public Property Margini() As System.Windows.Forms.Padding Implements IControlloCampo.Margini
        Get
            Return MyBase.Margin
        End Get
        Set(ByVal value As System.Windows.Forms.Padding)
            MyBase.Margin = value
        End Set
    End Property
    Public Property DockC() As System.Windows.Forms.DockStyle Implements IControlloCampo.DockC
        Get
            Return MyBase.Dock
        End Get
        Set(ByVal value As System.Windows.Forms.DockStyle)
            MyBase.Dock = value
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
    ''' Only stored and returned here; -1 is the initial value.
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
            Return TextEdit1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            TextEdit1.ForeColor = value
        End Set
    End Property

    Public Property ColoreEtichetta() As System.Drawing.Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            LabelControl1.ForeColor = value
        End Set
    End Property

    Private _ColoreBordo As Color = NT.ColoreBordoControllo
    Public Property ColoreBordo() As System.Drawing.Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ColoreBordo = value
        End Set
    End Property
    Public Property FontEtichetta() As System.Drawing.Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            LabelControl1.Font = value
        End Set
    End Property

    Public Property FontCampo() As System.Drawing.Font Implements IControlloCampo.FontCampo
        Get
            Return TextEdit1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            TextEdit1.Font = value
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
    ''' Sets both the editor and the user control backgrounds. Editabile compares the user control's
    ''' colour with NT.ColoreSfondoCampo, so both must be kept in step.
    ''' </summary>
    Public Property ColoreSfondoCampo As System.Drawing.Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(value As System.Drawing.Color)
            TextEdit1.BackColor = value
            Me.BackColor = value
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

    Public Event CambioValore(ByVal NuovoCampo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore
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
    ''' Holds the stored value, which is the list's "v" entry and not the description the user sees.
    ''' </summary>
    Private _ValoreCampo As Object = Nothing
    ''' <summary>
    ''' The BloccoMODATT argument decides whether setting the text also raises the change handlers.
    ''' </summary>
    Public Property ValoreCampo(ByVal BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(ByVal value As Object)
            ' While BloccoMODATT is True, the TextChanged handler returns early, so no
            ' CambioValore is raised for this assignment. _Bloccato is always reset to False on
            ' the way out, even if it was set beforehand.
            _Bloccato = BloccoMODATT
            ' Example: if the list holds Valore "R" with Descrizione "Red", setting "R" shows
            ' "Red" and stores "R". Setting a value with no match stores it but leaves the shown
            ' text unchanged.
            For Each item As CDati.CValoriElenco In listavalori
                If item.Valore = value Then
                    TextEdit1.Text = item.Descrizione
                    _ValoreCampo = item.Valore
                    _Bloccato = False
                    Exit Property
                End If
            Next
            _ValoreCampo = value
            _Bloccato = False
        End Set
    End Property

    ''' <summary>
    ''' Returns the editor's Enabled state.
    ''' </summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(value As Boolean)
            TextEdit1.Enabled = value
            ' Switches to the disabled colours only while the background is still the standard
            ' field colour, so a custom ColoreSfondoCampo is kept.
            If Not value And Me.BackColor = NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = NT.ColoreDisattivatoCampo
                Me.BackColor = NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds one value/description pair per list entry. The same objects are added to the editor's
    ''' Items, so an item's position matches in both collections.
    ''' </summary>
    Private listavalori As List(Of CDati.CValoriElenco) = New List(Of CDati.CValoriElenco)
    Private _Campo As CDati.CCampoControllo = New CDati.CCampoControllo
    Public Property Campo() As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampoControllo)
            _Campo = value
            ' Without a "glist" parameter there is no list to load. The editor is disabled, its
            ' drop-down, clear and edit-list buttons are turned off, and an error text is shown instead.
            If Not _Campo.Parametri.ContainsKey("glist") Then
                TextEdit1.Enabled = False
                TextEdit1.Properties.Buttons(0).Enabled = False
                TextEdit1.Properties.Buttons(1).Enabled = False
                TextEdit1.Properties.Buttons(2).Enabled = False
                TextEdit1.Text = NT.TR("ERRORKEYLIST")
            Else
                listavalori.Clear()
                ' Raised while items are added, so any text or selection events fired during the
                ' load are ignored.
                _Bloccato = True
                Dim vals As List(Of Dictionary(Of String, Object)) = DB.RecuperaElenco(_Campo.Parametri("glist"), NT.Sistema, Errore)
                For Each item As Dictionary(Of String, Object) In vals
                    ' The value is the entry's "v" converted to text, and the description is
                    ' NT.TRD of that same text.
                    listavalori.Add(New CDati.CValoriElenco With {.Valore = item("v").ToString, .Descrizione = NT.TRD(item("v").ToString)})
                    TextEdit1.Properties.Items.Add(listavalori(listavalori.Count - 1))
                Next
                _Bloccato = False
            End If
            NT.StileControlloCampoMobile(TextEdit1, LabelControl1, _Campo, Me)
            ' Hides the clear button (index 1) when NT.NPER of the field's Editabile is False.
            If Not NT.NPER(_Campo.Editabile) Then TextEdit1.Properties.Buttons(1).Visible = False
        End Set
    End Property

    Private _ElencoCampi As Dictionary(Of String, CDati.CCampoControllo) = New Dictionary(Of String, CDati.CCampoControllo)
    Public Property ElencoCampi() As Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
        Get
            Return _ElencoCampi
        End Get
        Set(ByVal value As Dictionary(Of String, CDati.CCampoControllo))
            _ElencoCampi = value
        End Set
    End Property
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub

    Private _Etichetta As String = ""
    Public Property Etichetta() As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(ByVal value As String)
            _Etichetta = value
            ' Obbligatorio must already be set for the "*" marker to be appended. Setting the
            ' label again appends the marker to the new text only.
            If _Obbligatorio Then _Etichetta += "*"
            LabelControl1.Text = _Etichetta
            ' A blank label hides the label control.
            If Trim(_Etichetta) = "" Then LabelControl1.Visible = False
        End Set
    End Property


    Public Property VisibleC() As Boolean Implements IControlloCampo.VisibleC
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Private Sub CTesto_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub

    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub

    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        ' Clicking the label forwards focus to the editor, but only while the editor is visible.
        If TextEdit1.Visible Then TextEdit1.Focus()
    End Sub

    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        ' When focus leaves, the user control takes the editor's appearance background again.
        Me.BackColor = TextEdit1.Properties.Appearance.BackColor
    End Sub

    ''' <summary>
    ''' A selection is resolved to a value and confirmed through NT.CampoConfermato. The TextChanged
    ''' handler below instead raises CambioValore.
    ''' </summary>
    Private Sub TextEdit1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TextEdit1.SelectedIndexChanged
        If _Bloccato Then Exit Sub
        For Each item As CDati.CValoriElenco In listavalori
            ' Matches by description, the shown text. If two entries translate to the same
            ' description, the first one wins.
            If item.Descrizione = TextEdit1.Text Then
                _ValoreCampo = item.Valore
                Campo(False) = _ValoreCampo
                NT.CampoConfermato(_Dettaglio, Campo, True)
                Exit Sub
            End If
        Next
        ' Text that matches no description is stored as the value itself.
        _ValoreCampo = TextEdit1.Text
        ' The value is passed to Campo(False) before Campo is handed to NT.CampoConfermato.
        Campo(False) = _ValoreCampo
        NT.CampoConfermato(_Dettaglio, Campo, True)
    End Sub

    ''' <summary>
    ''' Runs on every text change not made under _Bloccato, including typing and clearing. It
    ''' resolves the text in the same way as the selection handler.
    ''' </summary>
    Private Sub TextEdit1_TextChanged(sender As Object, e As EventArgs) Handles TextEdit1.TextChanged
        If _Bloccato Then Exit Sub
        For Each item As CDati.CValoriElenco In listavalori
            If item.Descrizione = TextEdit1.Text Then
                _ValoreCampo = item.Valore
                Campo(False) = _ValoreCampo
                RaiseEvent CambioValore(Campo)
                Exit Sub
            End If
        Next
        ' Example: typing "Blu" when no description equals it stores "Blu" and raises CambioValore
        ' with that text.
        _ValoreCampo = TextEdit1.Text
        Campo(False) = _ValoreCampo
        RaiseEvent CambioValore(Campo)
    End Sub

    Private Sub TextEdit1_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        ' Button 1 clears the text. This fires TextChanged, which stores the empty text as the
        ' value unless some description is empty.
        If e.Button.Index = 1 Then
            TextEdit1.Text = ""
        End If
        ' Button 2 opens the list editor for this field. The list is reloaded only when the editor
        ' reports ElencoSalvato.
        If e.Button.Index = 2 Then
            Dim fedit As New FEditorElenco With {.Campo = _Campo}
            fedit.ShowDialog()
            If fedit.ElencoSalvato Then
                ' Remembers the shown text so it can be put back after the reload.
                Dim tmp As String = TextEdit1.Text
                Dim ok As Boolean = False
                TextEdit1.Properties.Items.Clear()
                listavalori.Clear()
                Dim vals As List(Of Dictionary(Of String, Object)) = DB.RecuperaElenco(_Campo.Parametri("glist"), NT.Sistema, Errore)
                For Each item As Dictionary(Of String, Object) In vals
                    ' ok becomes True only when the shown form of a reloaded "v" equals the remembered text.
                    ' Only then is the text restored at the end.
                    If NT.TRD(item("v").ToString) = tmp Then ok = True
                    listavalori.Add(New CDati.CValoriElenco With {.Valore = item("v").ToString, .Descrizione = NT.TRD(item("v").ToString)})
                    TextEdit1.Properties.Items.Add(listavalori(listavalori.Count - 1))
                Next
                ' Looks at the first control of each open tab page. CAnagrafica pages whose table
                ' uses the same list have their data reloaded.
                For Each tab As DevExpress.XtraTab.XtraTabPage In FM.ContenitoreTAB.TabPages
                    If tab.Controls.Count > 0 AndAlso TypeOf (tab.Controls(0)) Is IPagina Then
                        Dim pag As IPagina = tab.Controls(0)
                        If TypeOf pag Is CAnagrafica AndAlso CType(pag, CAnagrafica).CTabella1.GGUIDListaColori = _Campo.Parametri("glist") Then
                            ' Assigning TabellaDB to itself calls its setter again.
                            CType(pag, CAnagrafica).CTabella1.TabellaDB = CType(pag, CAnagrafica).CTabella1.TabellaDB
                            CType(pag, CAnagrafica).CTabella1.VistaGriglia.RefreshData()
                        End If
                    End If
                Next
                ' The options page exists only sometimes. When it does, its list editor is marked
                ' for a first load and reloads its lists.
                If Not IsNothing(FM.PaginaOpzioni) Then
                    FM.PaginaOpzioni.CEditorElenchi1.PrimoCaricamento = True
                    FM.PaginaOpzioni.CEditorElenchi1.CaricaElenchi(Errore)
                End If
                ' Assigning the text fires TextChanged with _Bloccato False, so the value is
                ' resolved again against the reloaded list.
                If ok Then TextEdit1.Text = tmp
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after its result has been read.
            fedit.Dispose()
        End If
    End Sub

End Class
