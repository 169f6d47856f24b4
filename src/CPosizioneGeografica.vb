''' <summary>
''' Holds an address as text and, through a button on its editor, resolves that address to GPS
''' coordinates or opens it on a map. The IControlloCampo members pass layout, colour and font
''' straight to the user control, TextEdit1 and LabelControl1, and leave styling to MMain.NT
''' helpers. The text lives in _ValoreCampo and in the bound Campo. Sibling entries in ElencoCampi
''' hold the coordinates and the record key, under "dat_", "lat_" and "lng_" plus the field name,
''' and "gguid". Typing clears the "dat_" entry, and the button menu reads it to offer either a
''' lookup or a map view. Campo and ElencoCampi must be set before the user edits or presses the
''' button.
''' </summary>
Friend Class CPosizioneGeografica : Implements IControlloCampo
    Private _PaginaTab As DevExpress.XtraTab.XtraTabPage = Nothing
    Public Property PaginaTab() As DevExpress.XtraTab.XtraTabPage Implements IControlloCampo.PaginaTab
        Set(value As DevExpress.XtraTab.XtraTabPage)
            _PaginaTab = value
        End Set
        Get
            Return _PaginaTab
        End Get
    End Property

    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    Private _ContenitoreScroll As DevExpress.XtraEditors.XtraScrollableControl = Nothing
    Public Property ContenitoreScroll() As DevExpress.XtraEditors.XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
        Get
            Return _ContenitoreScroll
        End Get
        Set(value As DevExpress.XtraEditors.XtraScrollableControl)
            _ContenitoreScroll = value
        End Set
    End Property

    Public Event CampoLasciato(ByVal Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato

    ''' <summary>
    ''' Only False has an effect: it applies the non-visualizable style, and setting True afterwards
    ''' does nothing. The getter reports the editor's visibility rather than a stored flag.
    ''' </summary>
    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Set(value As Boolean)
            If Not value Then
                MMain.NT.StileControlloCampoNONVisualizzabile(TextEdit1, LabelControl1, Me)
            End If
        End Set
        Get
            Return TextEdit1.Visible
        End Get
    End Property

    ''' <summary>
    ''' Read on every Paint, so a change through ColoreBordo shows at the next repaint; the initial
    ''' value is taken from MMain.NT when the control is created.
    ''' </summary>
    Private _ColoreBordo As Color = MMain.NT.ColoreBordoControllo
    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.DisplayRectangle,
                                _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Public Property HeightC As Integer Implements IControlloCampo.HeightC
        Set(value As Integer)
            Me.Height = value
        End Set
        Get
            Return Me.Height
        End Get
    End Property

    Public Property WidthC As Integer Implements IControlloCampo.WidthC
        Set(value As Integer)
            Me.Width = value
        End Set
        Get
            Return Me.Width
        End Get
    End Property

    Public Property TopC As Integer Implements IControlloCampo.TopC
        Set(value As Integer)
            Me.Top = value
        End Set
        Get
            Return Me.Top
        End Get
    End Property

    Public Property LeftC As Integer Implements IControlloCampo.LeftC
        Set(value As Integer)
            Me.Left = value
        End Set
        Get
            Return Me.Left
        End Get
    End Property

    Public Property AnchorC As AnchorStyles Implements IControlloCampo.AnchorC
        Set(value As AnchorStyles)
            Me.Anchor = value
        End Set
        Get
            Return Me.Anchor
        End Get
    End Property

    Public Property Margini As Padding Implements IControlloCampo.Margini
        Set(value As Padding)
            Me.Margin = value
        End Set
        Get
            Return Me.Margin
        End Get
    End Property

    Public Property DockC As DockStyle Implements IControlloCampo.DockC
        Set(value As DockStyle)
            Me.Dock = value
        End Set
        Get
            Return Me.Dock
        End Get
    End Property

    Private _Cella As CCella = Nothing
    Public Property Cella As CCella Implements IControllo.Cella
        Set(value As CCella)
            _Cella = value
        End Set
        Get
            Return _Cella
        End Get
    End Property

    ''' <summary>
    ''' Stored only; the -1 default is passed through unchanged, since no code here reads it.
    ''' </summary>
    Private _AltezzaControllo As Integer = -1
    Public Property AltezzaControllo As Integer Implements IControllo.AltezzaControllo
        Set(value As Integer)
            _AltezzaControllo = value
        End Set
        Get
            Return _AltezzaControllo
        End Get
    End Property

    Public Property ColoreCampo As Color Implements IControlloCampo.ColoreCampo
        Set(value As Color)
            TextEdit1.ForeColor = value
        End Set
        Get
            Return TextEdit1.ForeColor
        End Get
    End Property

    Public Property ColoreEtichetta As Color Implements IControlloCampo.ColoreEtichetta
        Set(value As Color)
            LabelControl1.ForeColor = value
        End Set
        Get
            Return LabelControl1.ForeColor
        End Get
    End Property

    Public Property ColoreBordo As Color Implements IControlloCampo.ColoreBordo
        Set(value As Color)
            _ColoreBordo = value
        End Set
        Get
            Return _ColoreBordo
        End Get
    End Property

    Public Property FontEtichetta As Font Implements IControlloCampo.FontEtichetta
        Set(value As Font)
            LabelControl1.Font = value
        End Set
        Get
            Return LabelControl1.Font
        End Get
    End Property

    Public Property FontCampo As Font Implements IControlloCampo.FontCampo
        Set(value As Font)
            TextEdit1.Font = value
        End Set
        Get
            Return TextEdit1.Font
        End Get
    End Property

    Private _Dettaglio As IDettaglio = Nothing
    Public Property Dettaglio As IDettaglio Implements IControllo.Dettaglio
        Set(value As IDettaglio)
            _Dettaglio = value
        End Set
        Get
            Return _Dettaglio
        End Get
    End Property
    ''' <summary>
    ''' Both the editor and the control are painted so the margin around the editor matches; the
    ''' getter reports only the editor's colour.
    ''' </summary>
    Public Property ColoreSfondoCampo As Color Implements IControlloCampo.ColoreSfondoCampo
        Set(value As Color)
            TextEdit1.BackColor = value
            Me.BackColor = value
        End Set
        Get
            Return TextEdit1.BackColor
        End Get
    End Property

    Private _Chiave As String = ""
    Public Property Chiave As String Implements IControlloCampo.Chiave
        Set(value As String)
            _Chiave = value
        End Set
        Get
            Return _Chiave
        End Get
    End Property

    ''' <summary>
    ''' While True, EditValueChanged skips copying text into Campo, clearing "dat_" and raising
    ''' CambioValore.
    ''' </summary>
    Private _Bloccato As Boolean = False
    Public Property Bloccato As Boolean Implements IControlloCampo.Bloccato
        Set(value As Boolean)
            _Bloccato = value
        End Set
        Get
            Return _Bloccato
        End Get
    End Property

    Public Event CambioValore(ByVal Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    Private _Obbligatorio As Boolean = False
    Public Property Obbligatorio As Boolean Implements IControlloCampo.Obbligatorio
        Set(value As Boolean)
            _Obbligatorio = value
        End Set
        Get
            Return _Obbligatorio
        End Get
    End Property

    Private _ValoreCampo
    ''' <summary>
    ''' BloccoMODATT decides whether the text assignment counts as a user edit. With True, the
    ''' editor shows the value without touching the other fields. With False, the assignment runs
    ''' the EditValueChanged handler, which updates Campo, clears "dat_" and raises CambioValore.
    ''' _Bloccato is reset to False afterwards in both cases, which also drops any earlier Bloccato
    ''' = True.
    ''' </summary>
    Public Property ValoreCampo(ByVal BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Set(value)
            _Bloccato = BloccoMODATT
            _ValoreCampo = value
            TextEdit1.Text = _ValoreCampo
            _Bloccato = False
        End Set
        Get
            Return _ValoreCampo
        End Get
    End Property

    ''' <summary>
    ''' Any accepted edit makes the stored coordinates stale, so the "dat_" entry is cleared; "lat_"
    ''' and "lng_" keep their values. ElencoCampi must contain the "dat_" key, or the dictionary
    ''' lookup throws.
    ''' </summary>
    Private Sub TextEdit1_EditValueChanged(sender As Object, e As EventArgs) Handles TextEdit1.EditValueChanged
        If Not _Bloccato Then
            _ValoreCampo = TextEdit1.Text
            Campo.ValoreCampo(False) = _ValoreCampo
            _ElencoCampi("dat_" & Campo.NomeCampo).ValoreCampo(False) = ""
            RaiseEvent CambioValore(Campo)
        End If
    End Sub

    ''' <summary>
    ''' Enter reports the field as left while focus stays put; Leave raises the same event, so one
    ''' visit can raise it twice.
    ''' </summary>
    Private Sub TextEdit1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextEdit1.KeyUp
        If e.KeyCode = Keys.Enter Then
            RaiseEvent CampoLasciato(_Campo)
        End If
    End Sub

    ''' <summary>
    ''' Enabling never restores the colour that disabling may have changed.
    ''' </summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(value As Boolean)
            TextEdit1.Enabled = value
            ' The disabled colour replaces the background only when it is still the default field
            ' colour, so a custom background set through ColoreSfondoCampo survives.
            If Not value And Me.BackColor = MMain.NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = MMain.NT.ColoreDisattivatoCampo
                Me.BackColor = MMain.NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property


    Private _Campo As New CDati.CCampoControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Set(value As CDati.CCampoControllo)
            ' Each assignment reapplies the style from the new field definition, so the look
            ' always matches the latest Campo.
            _Campo = value
            MMain.NT.StileControlloCampoMobile(TextEdit1, LabelControl1, _Campo, Me)
        End Set
        Get
            Return _Campo
        End Get
    End Property

    Private _ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo)
    Public Property ElencoCampi As Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
        Set(value As Dictionary(Of String, CDati.CCampoControllo))
            _ElencoCampi = value
        End Set
        Get
            Return _ElencoCampi
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

        ' Questa chiamata è richiesta dalla finestra di progettazione.
        ' Aggiungere eventuali inizializzazioni dopo la chiamata a InitializeComponent().
        MMain.NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub

    ''' <summary>
    ''' The getter returns the text with any appended asterisk.
    ''' </summary>
    Private _Etichetta As String = ""
    Public Property Etichetta As String Implements IControlloCampo.Etichetta
        Set(value As String)
            _Etichetta = value
            ' The asterisk depends on Obbligatorio at the moment of assignment, so set
            ' Obbligatorio first; for example "Indirizzo" becomes "Indirizzo*".
            If _Obbligatorio Then _Etichetta &= "*"
            LabelControl1.Text = _Etichetta
            ' A blank label is hidden, but a later non-blank value does not show it again.
            If Trim(_Etichetta) = "" Then
                LabelControl1.Visible = False
            End If
        End Set
        Get
            Return _Etichetta
        End Get
    End Property

    Public Property VisibleC As Boolean Implements IControlloCampo.VisibleC
        Set(value As Boolean)
            Me.Visible = value
        End Set
        Get
            Return Me.Visible
        End Get
    End Property

    Private Sub CTesto_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        MMain.NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub

    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        MMain.NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub

    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        If TextEdit1.Visible Then
            TextEdit1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Resets the control background to the editor's appearance colour before reporting that the
    ''' field was left.
    ''' </summary>
    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        Me.BackColor = TextEdit1.Properties.Appearance.BackColor
        RaiseEvent CampoLasciato(_Campo)
    End Sub

    ''' <summary>
    ''' Handles both pop-up menu actions; Tag is the object array given to AggiungiVocePopMenu, and
    ''' its first element is the action code.
    ''' </summary>
    Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Select Case e.Item.Tag(0)
            Case "VISMAPPA"
                ' Opens Google Maps centred on the "lat_" and "lng_" values at zoom 15. Commas
                ' become dots because ToString may use a decimal comma, so 45,46 is sent as 45.46.
                Process.Start("https://www.google.com/maps/@" & Replace(_ElencoCampi("lat_" & _Campo.NomeCampo).ValoreCampo(False).ToString, ",", ".") & "," & Replace(_ElencoCampi("lng_" & _Campo.NomeCampo).ValoreCampo(False).ToString, ",", ".") & ",15z")
            Case "PUNTOGPS"
                Dim CSincro As New CSincro
                ' Geocodes the editor's text. Nothing means failure, with the details left in
                ' MMain.Errore; code "401" gets its own translated message instead of the raw one.
                Dim Risultato = CSincro.RecuperaGPS(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), MMain.NT.Sistema, TextEdit1.Text, MMain.Errore)
                If IsNothing(Risultato) Then
                    If MMain.Errore.CodiceErrore = "401" Then
                        MMain.FM.VisualizzaErrore(MMain.NT.TR("LOGFORGPS")) : Exit Sub
                    Else
                        MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore) : Exit Sub
                    End If
                End If
                ' With no match, the coordinates are cleared in memory only: "dat_" becomes empty
                ' and lat/lng become 0. Nothing is written to the database in this case.
                If Risultato.Count = 0 Then
                    _ElencoCampi("dat_" & _Campo.NomeCampo).ValoreCampo(False) = ""
                    _ElencoCampi("lat_" & _Campo.NomeCampo).ValoreCampo(False) = 0
                    _ElencoCampi("lng_" & _Campo.NomeCampo).ValoreCampo(False) = 0
                    MMain.FM.VisualizzaErrore(MMain.NT.TR("ERRORGPS1")) : Exit Sub
                ElseIf Risultato.Count = 1 Then
                    Dim PosZer As New Dictionary(Of String, Object)
                    PosZer.Add("lat", Risultato(0)("location")("lat"))
                    PosZer.Add("lng", Risultato(0)("location")("lng"))
                    ' This must run before "dat_" is written, because the assignment fires
                    ' EditValueChanged, which clears "dat_"; reversing the order would lose the
                    ' new JSON.
                    ValoreCampo(False) = Risultato(0)("formatted").ToString
                    _ElencoCampi(_Campo.NomeCampo).ValoreCampo(False) = _ValoreCampo
                    ' "dat_" holds a JSON object with lat and lng keys; a non-empty "dat_" is what
                    ' later makes the button offer a reset and a map view.
                    _ElencoCampi("dat_" & _Campo.NomeCampo).ValoreCampo(False) = Newtonsoft.Json.JsonConvert.SerializeObject(PosZer)
                    _ElencoCampi("lat_" & _Campo.NomeCampo).ValoreCampo(False) = Risultato(0)("location")("lat").ToObject(Of Double)
                    _ElencoCampi("lng_" & _Campo.NomeCampo).ValoreCampo(False) = Risultato(0)("location")("lng").ToObject(Of Double)
                    ' The record is updated at once only when "gguid" is not empty; otherwise the
                    ' new values stay only in ElencoCampi.
                    If _ElencoCampi("gguid").ValoreCampo(False) <> "" Then
                        ' Writes the text, the coordinates and the JSON in one UPDATE, together
                        ' with a new tid from NTID and the current user name. Text values pass
                        ' through CONVAP and numbers through CONVI before being joined into the
                        ' statement.
                        Dim SQL = "UPDATE " & _Campo.NomeTabella & " SET tid=" & MMain.NT.NTID() & ","
                        SQL &= "ut='" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "',"
                        SQL &= _Campo.NomeCampo & "='" & MMain.NT.CONVAP(_ElencoCampi(_Campo.NomeCampo).ValoreCampo(False)) & "',"
                        SQL &= "lat_" & _Campo.NomeCampo & "=" & MMain.NT.CONVI(_ElencoCampi("lat_" & _Campo.NomeCampo).ValoreCampo(False)) & ","
                        SQL &= "lng_" & _Campo.NomeCampo & "=" & MMain.NT.CONVI(_ElencoCampi("lng_" & _Campo.NomeCampo).ValoreCampo(False)) & ","
                        SQL &= "dat_" & _Campo.NomeCampo & "='" & MMain.NT.CONVAP(_ElencoCampi("dat_" & _Campo.NomeCampo).ValoreCampo(False)) & "' WHERE gguid='" & MMain.NT.CONVAP(CStr(_ElencoCampi("gguid").ValoreCampo(False))) & "'"
                        ' On failure the error is shown and the confirmation is skipped.
                        If Not MMain.NT.Sistema.EseguiSQL(SQL, MMain.Errore, "246", False) Then
                            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore) : Exit Sub
                        End If
                    End If
                    MMain.FM.VisualizzaConferma(MMain.NT.TR("GPSACQUIRED")) : Exit Sub
                Else
                    ' With several matches, a CBoxGPS list is shown in a drop-down just below the
                    ' editor. The list receives the results, its container and this control as
                    ' ControlloPadre, and the choice is handled from there.
                    Dim Lista As New CBoxGPS
                    Dim Contenitore As New ToolStripDropDown
                    Lista.Elenco = Risultato
                    Lista.Contenitore = Contenitore
                    Lista.ControlloPadre = Me
                    Dim TSCH As New ToolStripControlHost(Lista)
                    Contenitore.Items.Add(TSCH)
                    Lista.Contenitore.Show(TextEdit1.PointToScreen(New Point(0, TextEdit1.Height)))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the shared pop-up menu from scratch on each button press, using whether "dat_" is
    ''' empty to pick the items. Without coordinates, an enabled editor gets either a hint to type
    ''' an address first or a lookup item. With coordinates, it gets a lookup-again item when
    ''' enabled and a map item in every case. A disabled editor without coordinates gets no items,
    ''' so no menu appears, and any exception is shown as a message.
    ''' </summary>
    Private Sub TextEdit1_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        Try
            MMain.FM.ResettaPopMenu()
            If _ElencoCampi("dat_" & _Campo.NomeCampo).ValoreCampo(False) = "" Then
                If TextEdit1.Enabled Then
                    If TextEdit1.Text = "" Then
                        MMain.FM.AggiungiTestoPopMenu(MMain.NT.TR("REQUESTIGP"), My.Resources.Resources.close32, True)
                    Else
                        AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("RECOVERGPS"), New Object() {"PUNTOGPS"}, My.Resources.Resources.round32, True).ItemClick, AddressOf PremoBottonePOP
                    End If
                End If
            Else
                If TextEdit1.Enabled Then
                    AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("RECOVERGPSRESET"), New Object() {"PUNTOGPS"}, My.Resources.Resources.round32, True).ItemClick, AddressOf PremoBottonePOP
                End If
                AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("VIEWONMAP"), New Object() {"VISMAPPA"}, My.Resources.Resources.world32, True).ItemClick, AddressOf PremoBottonePOP
            End If
            If MMain.FM.BottoniMenuPop.Count > 0 Then
                MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
                MMain.FM.PM.ShowPopup(MousePosition)
            End If
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
End Class
