''' <summary>
''' Hosts a list-backed field editor for a form. It shows stored comma-separated codes as their
''' translated descriptions and turns edited descriptions back into codes. Setting Campo loads the
''' code list named by the field's "glist" parameter into listavalori and the editor's items, so it
''' must happen before ValoreCampo is set if codes are to be translated. ValoreCampo's setter fills
''' the text, and TextChanged then rebuilds the code string, stores it and raises CambioValore,
''' unless the shared _Bloccato flag is set. The editor's second button opens a list editor dialog
''' and reloads the items after a save, while most other IControlloCampo members pass straight
''' through to the control, its label or its editor.
''' </summary>
Friend Class CElencoCheck
    Implements IControlloCampo

    Public Property PaginaTab As DevExpress.XtraTab.XtraTabPage Implements IControlloCampo.PaginaTab
        Get
            Return _PaginaTab
        End Get
        Set(ByVal value As DevExpress.XtraTab.XtraTabPage)
            _PaginaTab = value
        End Set
    End Property

    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    Public Property ContenitoreScroll As DevExpress.XtraEditors.XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
        Get
            Return _ContenitoreScroll
        End Get
        Set(ByVal value As DevExpress.XtraEditors.XtraScrollableControl)
            _ContenitoreScroll = value
        End Set
    End Property
    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato

    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Get
            Return TextEdit1.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Only a False value changes anything: it applies NT's not-visible styling, and
            ' setting True afterwards does not undo it.
            If value = False Then
                NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
            End If
        End Set
    End Property

    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Paints a solid border in _ColoreBordo around the display area. Changing ColoreBordo does
        ' not invalidate the control, so a new colour shows on the next repaint.
        ControlPaint.DrawBorder(e.Graphics, Me.DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Public Property HeightC As Integer Implements IControlloCampo.HeightC
        Get
            Return Me.Height
        End Get
        Set(ByVal value As Integer)
            Me.Height = value
        End Set
    End Property

    Public Property WidthC As Integer Implements IControlloCampo.WidthC
        Get
            Return Me.Width
        End Get
        Set(ByVal value As Integer)
            Me.Width = value
        End Set
    End Property

    Public Property TopC As Integer Implements IControlloCampo.TopC
        Get
            Return Me.Top
        End Get
        Set(ByVal value As Integer)
            Me.Top = value
        End Set
    End Property

    Public Property LeftC As Integer Implements IControlloCampo.LeftC
        Get
            Return Me.Left
        End Get
        Set(ByVal value As Integer)
            Me.Left = value
        End Set
    End Property

    Public Property AnchorC As AnchorStyles Implements IControlloCampo.AnchorC
        Get
            Return Me.Anchor
        End Get
        Set(ByVal value As AnchorStyles)
            Me.Anchor = value
        End Set
    End Property

    Public Property Margini As Padding Implements IControlloCampo.Margini
        Get
            Return Me.Margin
        End Get
        Set(ByVal value As Padding)
            Me.Margin = value
        End Set
    End Property

    Public Property DockC As DockStyle Implements IControlloCampo.DockC
        Get
            Return Me.Dock
        End Get
        Set(ByVal value As DockStyle)
            Me.Dock = value
        End Set
    End Property

    Public Property Cella As CCella Implements IControlloCampo.Cella
        Get
            Return _Cella
        End Get
        Set(ByVal value As CCella)
            _Cella = value
        End Set
    End Property

    Public Property AltezzaControllo As Integer Implements IControlloCampo.AltezzaControllo
        Get
            Return _AltezzaControllo
        End Get
        Set(ByVal value As Integer)
            _AltezzaControllo = value
        End Set
    End Property

    Public Property ColoreCampo As System.Drawing.Color Implements IControlloCampo.ColoreCampo
        Get
            Return TextEdit1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            TextEdit1.ForeColor = Value
        End Set
    End Property

    Public Property ColoreEtichetta As System.Drawing.Color Implements IControlloCampo.ColoreEtichetta
        Get
            Return LabelControl1.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            LabelControl1.ForeColor = Value
        End Set
    End Property

    Public Property ColoreBordo As System.Drawing.Color Implements IControlloCampo.ColoreBordo
        Get
            Return _ColoreBordo
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ColoreBordo = value
        End Set
    End Property

    Public Property FontEtichetta As System.Drawing.Font Implements IControlloCampo.FontEtichetta
        Get
            Return LabelControl1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            LabelControl1.Font = Value
        End Set
    End Property

    Public Property FontCampo As System.Drawing.Font Implements IControlloCampo.FontCampo
        Get
            Return TextEdit1.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            TextEdit1.Font = value
        End Set
    End Property

    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
        Get
            Return _Dettaglio
        End Get
        Set(ByVal value As IDettaglio)
            _Dettaglio = value
        End Set
    End Property

    Public Property ColoreSfondoCampo As System.Drawing.Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Both the editor and the control itself take the colour, so the area around the
            ' editor inside the painted border matches it. Editabile later compares the control's
            ' BackColor against NT.ColoreSfondoCampo.
            TextEdit1.BackColor = value
            BackColor = value
        End Set
    End Property

    Public Property Chiave As String Implements IControlloCampo.Chiave
        Get
            Return _Chiave
        End Get
        Set(ByVal value As String)
            _Chiave = value
        End Set
    End Property

    Public Property Bloccato As Boolean Implements IControlloCampo.Bloccato
        Get
            Return _Bloccato
        End Get
        Set(ByVal value As Boolean)
            _Bloccato = value
        End Set
    End Property

    Public Event CambioValore(campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    Public Property Obbligatorio As Boolean Implements IControlloCampo.Obbligatorio
        Get
            Return _Obbligatorio
        End Get
        Set(ByVal value As Boolean)
            _Obbligatorio = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the stored code string, not the displayed descriptions. The ValoreCampo setter and
    ''' TextChanged are its only writers.
    ''' </summary>
    Private _ValoreCampo As Object

    ''' <summary>
    ''' The BloccoMODATT argument matters only to the setter. The getter returns the last stored
    ''' codes whatever is passed.
    ''' </summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(ByVal value As Object)
            ' With BloccoMODATT True, a text change below runs TextChanged with _Bloccato set, so
            ' no code string is rebuilt and no CambioValore is raised. With False, TextChanged
            ' re-derives the codes from the new text and raises the event.
            _Bloccato = BloccoMODATT
            Dim testo As String
            testo = ""
            Dim trov As Boolean
            trov = False
            ' Worked example: listavalori holds code "a" described "Alpha", and value is "a,b".
            ' The pieces are "a" and "b"; "a" matches and "b" does not, so testo becomes "Alpha,
            ' b, " and then "Alpha, b".
            If value <> "" Then
                Dim elenco() As String
                elenco = Split(value, ",")

                For Each v As String In elenco

                    trov = False
                    v = Trim(v)

                    For Each vd As CDati.CValoriElenco In listavalori
                        ' The first entry with a matching code wins. A code with no entry is shown
                        ' as is, so unknown codes survive a round trip through the text.
                        If vd.Valore = v Then
                            testo = testo & vd.Descrizione & ", "
                            trov = True
                            Exit For
                        End If
                    Next

                    If Not trov Then
                        testo = testo & v & ", "
                    End If

                Next
                ' Drops the trailing ", " left by the loop.
                If testo <> "" Then testo = testo.Substring(0, Len(testo) - 2)
            End If

            TextEdit1.Text = testo
            _ValoreCampo = value
            ' The flag is cleared on exit whatever it was before the call, so a block set by a
            ' caller does not outlast this setter.
            _Bloccato = False
        End Set
    End Property

    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(ByVal value As Boolean)
            TextEdit1.Enabled = value
            ' Recolouring happens only when the background is still NT's standard field colour, so
            ' a custom colour set through ColoreSfondoCampo is kept. Enabling again does not
            ' restore the colour.
            If Not value And BackColor = NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = NT.ColoreDisattivatoCampo
                BackColor = NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pairs of code and translated description, filled by the Campo setter and by the reload after
    ''' a save in the list editor. Both translation loops search it in order.
    ''' </summary>
    Private listavalori As New List(Of CDati.CValoriElenco)

    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(ByVal value As CDati.CCampoControllo)
            _Campo = value

            ' Without a "glist" parameter there is no list to load. The editor and both of its
            ' buttons are disabled, and a translated error message is shown instead of a value.
            If Not _Campo.Parametri.ContainsKey("glist") Then
                TextEdit1.Enabled = False
                TextEdit1.Properties.Buttons(0).Enabled = False
                TextEdit1.Properties.Buttons(1).Enabled = False
                TextEdit1.Text = NT.TR("ERRORKEYLIST")
            Else

                ' _Bloccato stays set while the items are added, so any TextChanged raised during
                ' loading neither rewrites _ValoreCampo nor raises CambioValore.
                _Bloccato = True

                listavalori.Clear()

                Dim elencovalori As List(Of Dictionary(Of String, Object))
                elencovalori = DB.RecuperaElenco(_Campo.Parametri("glist"), NT.Sistema, Errore)

                For Each dv As Dictionary(Of String, Object) In elencovalori
                    ' The description is NT.TRD applied to the code itself; only the "v" entry of
                    ' each row returned by DB.RecuperaElenco is read.
                    listavalori.Add(New CDati.CValoriElenco With {.Valore = dv("v").ToString, .Descrizione = NT.TRD(dv("v").ToString)})
                    TextEdit1.Properties.Items.Add(listavalori(listavalori.Count - 1))
                Next

                _Bloccato = False

            End If

            NT.StileControlloCampoMobile(TextEdit1, LabelControl1, _Campo, Me)

            ' When NT.NPER reports the field as not editable, the button that opens the list
            ' editor (index 1 in TextEdit1_ButtonPressed) is hidden. The other button stays.
            If Not NT.NPER(_Campo.Editabile) Then
                TextEdit1.Properties.Buttons(1).Visible = False
            End If

        End Set
    End Property

    Public Property ElencoCampi As Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
        Get
            Return _ElencoCampi
        End Get
        Set(ByVal value As Dictionary(Of String, CDati.CCampoControllo))
            _ElencoCampi = value
        End Set
    End Property

    Public Sub New()

        InitializeComponent()

        NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)

        ' The editor starts with an empty value and empty text until ValoreCampo fills it.
        TextEdit1.EditValue = ""
        TextEdit1.Text = ""

    End Sub

    Dim _PaginaTab As DevExpress.XtraTab.XtraTabPage = Nothing
    Dim _ContenitoreScroll As DevExpress.XtraEditors.XtraScrollableControl = Nothing
    Dim _Cella As CCella = Nothing
    ''' <summary>
    ''' -1 is the initial height; this class only stores and returns it.
    ''' </summary>
    Dim _AltezzaControllo As Integer = -1
    Dim _ColoreBordo As System.Drawing.Color = NT.ColoreBordoControllo
    Dim _Dettaglio As IDettaglio = Nothing
    Dim _Chiave As String = ""
    Dim _Bloccato As Boolean = False
    Dim _Obbligatorio As Boolean = False
    ''' <summary>
    ''' Created up front so the Campo getter has an object to return before the Campo setter runs.
    ''' </summary>
    Dim _Campo As New CDati.CCampoControllo
    Dim _ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo)

    Dim _Etichetta As String = ""
    Public Property Etichetta As String Implements IControlloCampo.Etichetta
        Get
            Return _Etichetta
        End Get
        Set(ByVal value As String)
            _Etichetta = value
            ' The asterisk is added from _Obbligatorio at the time of this call, so Obbligatorio
            ' must be set first. Setting it later does not update the label.
            If _Obbligatorio Then _Etichetta = _Etichetta & "*"
            LabelControl1.Text = _Etichetta

            ' A blank label is hidden, and nothing here shows it again if a non-blank label is set
            ' later.
            If Trim(_Etichetta) = "" Then
                LabelControl1.Visible = False
            End If
        End Set
    End Property

    Public Property VisibleC As Boolean Implements IControlloCampo.VisibleC
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Private Sub CTesto_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub

    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub

    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        ' Clicking the label moves focus to the editor, but only while the editor is visible.
        If TextEdit1.Visible Then TextEdit1.Focus()
    End Sub

    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        ' On leaving, the control's background goes back to the editor's appearance colour.
        BackColor = TextEdit1.Properties.Appearance.BackColor
    End Sub

    Private Sub TextEdit1_TextChanged(sender As Object, e As EventArgs) Handles TextEdit1.TextChanged

        ' Skipped while _Bloccato is set, which the Campo and ValoreCampo setters use around their
        ' own text changes.
        If Not _Bloccato Then
            Dim valore As String
            valore = ""

            ' Worked example: code "a" is described "Alpha", and the text is "Alpha, b". It splits
            ' into "Alpha" and " b", trims to "Alpha" and "b", and yields "a, b" after the
            ' trailing separator is cut. Codes are always rejoined with ", ", so "a,b" set through
            ' ValoreCampo comes back as "a, b".
            If TextEdit1.Text <> "" Then
                Dim elenco() As String
                elenco = Split(TextEdit1.Text, ",")

                Dim trov As Boolean
                trov = False

                For Each v As String In elenco

                    trov = False
                    v = Trim(v)

                    For Each vd As CDati.CValoriElenco In listavalori
                        ' The first entry with a matching description wins. Text that matches no
                        ' description is kept as a code as is.
                        If vd.Descrizione = v Then
                            valore = valore & vd.Valore & ", "
                            trov = True
                            Exit For
                        End If
                    Next

                    If Not trov Then
                        valore = valore & v & ", "
                    End If

                Next
                ' The split always yields at least one piece, and each piece adds a separator, so
                ' there are always at least two characters to cut.
                valore = valore.Substring(0, Len(valore) - 2)
            Else
                valore = TextEdit1.Text
            End If

            _ValoreCampo = valore

            ' The new value is handed to the field object before CambioValore is raised with that
            ' same object.
            Campo(False) = _ValoreCampo

            RaiseEvent CambioValore(Campo)

        End If
    End Sub

    Private Sub TextEdit1_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        ' Only button index 1 is handled here.
        If e.Button.Index = 1 Then

            Using editor As New FEditorElenco

            editor.Campo = _Campo
            ' The dialog edits the list for this field. The items are rebuilt only when it reports
            ' a save; otherwise nothing changes.
            editor.ShowDialog()

            If editor.ElencoSalvato Then

                Dim ElementoSelezionato As String
                ' The current text is captured before the items are cleared, so it can be put back
                ' after the reload.
                ElementoSelezionato = TextEdit1.Text
                Dim trovato As Boolean
                trovato = False

                TextEdit1.Properties.Items.Clear()
                listavalori.Clear()

                Dim elencovalori As List(Of Dictionary(Of String, Object))
                ' Same reload as in the Campo setter, keyed by the field's "glist" parameter. This
                ' path is reached only through button 1, which the Campo setter disables when that
                ' parameter is absent.
                elencovalori = DB.RecuperaElenco(_Campo.Parametri("glist"), NT.Sistema, Errore)

                For Each dv As Dictionary(Of String, Object) In elencovalori
                    ' The previous text is restored only if it matches one of the reloaded
                    ' descriptions exactly. Otherwise the text set by clearing the items stays.
                    listavalori.Add(New CDati.CValoriElenco With {.Valore = dv("v").ToString, .Descrizione = NT.TRD(dv("v").ToString)})
                    If listavalori(listavalori.Count - 1).Descrizione = ElementoSelezionato Then trovato = True
                    TextEdit1.Properties.Items.Add(listavalori(listavalori.Count - 1))
                Next

                ' If the options page is open, its list editor is marked for a first load and
                ' reloaded, so it shows the saved list too.
                If Not IsNothing(FM.PaginaOpzioni) Then
                    FM.PaginaOpzioni.CEditorElenchi1.PrimoCaricamento = True
                    FM.PaginaOpzioni.CEditorElenchi1.CaricaElenchi(Errore)
                End If

                If trovato Then TextEdit1.Text = ElementoSelezionato

            End If
            End Using

        End If


    End Sub

End Class
