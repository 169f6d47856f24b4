Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

''' <summary>
''' A file field of a card: a caption and the name of the attached file; the button picks a file to attach.
''' </summary>
Partial Friend Class CFile
    Inherits UserControl
    Implements IControlloCampo

    Public Sub New()
        InitializeComponent()
        ' The shared field setup from MMain.NT runs here, in the constructor, so it always comes
        ' before the card assigns Campo or Etichetta, whose setters restyle the same editor and
        ' label.
        MMain.NT.InizializzaControlloCampo(TextEdit1, LabelControl1, Me)
    End Sub

#Region "Field control"

    Public Property PaginaTab As XtraTabPage Implements IControlloCampo.PaginaTab
    Public Property ContenitoreScroll As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
    Public Property Cella As CCella Implements IControlloCampo.Cella
    Public Property AltezzaControllo As Integer = -1 Implements IControlloCampo.AltezzaControllo
    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
    Public Property Chiave As String = "" Implements IControlloCampo.Chiave
    Public Property Bloccato As Boolean = False Implements IControlloCampo.Bloccato
    Public Property Obbligatorio As Boolean = False Implements IControlloCampo.Obbligatorio
    ''' <summary>
    ''' The card's fields by name, where the picker and NomeAllegato look for the companion field
    ''' file_&lt;field&gt;; until the card assigns its own dictionary this empty one makes those
    ''' lookups find nothing.
    ''' </summary>
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato
    Public Event CambioValore(Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    ''' <summary>
    ''' MMain.NT.TabCampo gets this control before the editor takes the focus.
    ''' </summary>
    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    Public Property Visualizzabile As Boolean Implements IControlloCampo.Visualizzabile
        Get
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
            ' The greyed colour is applied only when disabling a field whose background still has
            ' the standard field colour, so a colour set through ColoreSfondoCampo survives;
            ' enabling again changes only Enabled, not the colours.
            If Not value And Me.BackColor = MMain.NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = MMain.NT.ColoreDisattivatoCampo
                Me.BackColor = MMain.NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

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
            ' The control's own background is set too, and that is the colour Editabile compares
            ' with ColoreSfondoCampo of MMain.NT before greying.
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
            _ColoreBordo = value
        End Set
    End Property
    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' A one-pixel solid border in _ColoreBordo is drawn on every paint; setting ColoreBordo
        ' does not invalidate the control, so a new colour appears at the next repaint.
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

    Private _Campo As New CDati.CCampoControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(value As CDati.CCampoControllo)
            _Campo = value
            ' A new Campo restyles the editor and label through
            ' MMain.NT.StileControlloCampoMobile; until then _Campo is a fresh empty
            ' CCampoControllo.
            MMain.NT.StileControlloCampoMobile(TextEdit1, LabelControl1, value, Me)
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
            If Trim(_Etichetta) = "" Then LabelControl1.Visible = False
        End Set
    End Property

#End Region

    Private _ValoreCampo As Object = Nothing
    ''' <summary>The attached file: JSON {gguidfile, nomefile}; its name is also kept in the field file_&lt;field&gt;.</summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            ' Bloccato takes BloccoMODATT only while CambioValore is raised and is reset to False
            ' afterwards, so handlers can tell a value loaded with BloccoMODATT True from other
            ' changes; the getter ignores the argument.
            _Bloccato = BloccoMODATT
            _ValoreCampo = value
            ' The display is rebuilt from the new value through NomeAllegato, which can fall back
            ' to the file_<field> field when the value has no file name.
            TextEdit1.Text = NomeAllegato()
            RaiseEvent CambioValore(Campo)
            _Bloccato = False
        End Set
    End Property

    ''' <summary>The full path of the file picked since the record was loaded ("" if none).</summary>
    Public Property PercorsoFile As String = ""

    Private Sub TextEdit1_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TextEdit1.ButtonPressed
        ' A disabled field ignores the button, and a cancelled dialog leaves the value,
        ' PercorsoFile and the pending files untouched.
        If Not Editabile Then Exit Sub
        Dim Dialogo As New OpenFileDialog
        If Dialogo.ShowDialog() <> DialogResult.OK Then Exit Sub
        PercorsoFile = Dialogo.FileName
        Dim Nome As String = IO.Path.GetFileName(Dialogo.FileName)
        ' Allega reads this control's current value to reuse its gguidfile, so it must run before
        ' _ValoreCampo is overwritten; the whole file is read into memory and kept in the card's
        ' ElencoTEMPFile until the card is saved.
        _ValoreCampo = Allega(Me, IO.File.ReadAllBytes(Dialogo.FileName), Nome, CDati.CTEMPFile.TipoFile.File)
        ' The plain file name is also written to the companion field, the same one NomeAllegato
        ' falls back on.
        If ElencoCampi.ContainsKey("file_" & Campo.NomeCampo) Then ElencoCampi("file_" & Campo.NomeCampo)(False) = Nome
        TextEdit1.Text = Nome
        ' Unlike the ValoreCampo setter, the picker leaves Bloccato as it is, so CambioValore here
        ' looks like a user edit.
        Me.Campo.ValoreCampo(False) = _ValoreCampo
        RaiseEvent CambioValore(Campo)
    End Sub

    ''' <summary>The name of the attached file: the name in the value, or the field file_&lt;field&gt;.</summary>
    Private Function NomeAllegato() As String
        ' The value's own nomefile wins over the companion field; for example the value
        ' {"gguidfile":…, "nomefile":"a.pdf"} shows "a.pdf", while DBNull with file_<field>
        ' holding "b.txt" shows "b.txt", and with neither the text is "".
        Dim Valore As Dictionary(Of String, Object) = Nothing
        If Not IsNothing(_ValoreCampo) AndAlso Not IsDBNull(_ValoreCampo) Then Valore = MMain.NT.ConvertiInDizionario(_ValoreCampo)
        If Not IsNothing(Valore) AndAlso Valore.ContainsKey("nomefile") Then Return CStr(Valore("nomefile"))
        If ElencoCampi.ContainsKey("file_" & Campo.NomeCampo) Then
            Dim Nome As Object = ElencoCampi("file_" & Campo.NomeCampo)(False)
            If Not IsNothing(Nome) AndAlso Not IsDBNull(Nome) Then Return CStr(Nome)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Keeps a file picked or drawn in a field until the card is saved: a new file key, the file in
    ''' the card's ElencoTEMPFile (replacing an unsaved one of the same key), and the field value
    ''' JSON {gguidfile, nomefile} returned.
    ''' </summary>
    Friend Shared Function Allega(Controllo As IControlloCampo, Dati As Byte(), NomeFile As String, Tipo As CDati.CTEMPFile.TipoFile) As String
        Dim Chiave As String = ""
        Dim Valore As Dictionary(Of String, Object) = Nothing
        Dim Attuale As Object = Controllo.ValoreCampo(False)
        ' Only a non-empty current value is parsed, so an empty string, Nothing or DBNull leave
        ' Valore Nothing and lead to a new key.
        If Not IsNothing(Attuale) AndAlso Not IsDBNull(Attuale) AndAlso CStr(Attuale) <> "" Then Valore = MMain.NT.ConvertiInDizionario(Attuale)
        If Not IsNothing(Valore) AndAlso Valore.ContainsKey("gguidfile") Then Chiave = CStr(Valore("gguidfile"))
        ' A field that already holds a file keeps its key, so picking again replaces that
        ' attachment instead of adding a second one.
        If Chiave = "" Then Chiave = MMain.DB.GGUIDCORTO()
        ' With no Dettaglio nothing is stored as pending, yet the JSON is still returned and
        ' becomes the field value.
        If Not IsNothing(Controllo.Dettaglio) Then
            ' Any pending file with the same key is removed before the new one is added, so the
            ' card holds at most one unsaved file per key; for example two picks in a row leave
            ' only the second file.
            Controllo.Dettaglio.ElencoTEMPFile.RemoveAll(Function(f) f.GGUIDRif = Chiave)
            Controllo.Dettaglio.ElencoTEMPFile.Add(New CDati.CTEMPFile With {.NomeTabella = Controllo.Campo.NomeTabella, .GGUIDRif = Chiave, .NomeFile = NomeFile, .Tipo = Tipo, .Dati = Dati})
        End If
        Return Newtonsoft.Json.JsonConvert.SerializeObject(New Dictionary(Of String, Object) From {{"gguidfile", Chiave}, {"nomefile", NomeFile}})
    End Function

    Private Sub Controllo_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Every resize lays the editor and label out again through MMain.NT.RidimensionaCampo.
        MMain.NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub
    Private Sub TextEdit1_GotFocus(sender As Object, e As EventArgs) Handles TextEdit1.GotFocus
        ' The scroll container is passed along with the editor, so MMain.NT.FocusCampo works with
        ' the container that holds the field.
        MMain.NT.FocusCampo(Me, TextEdit1, _ContenitoreScroll)
    End Sub
    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        ' A click on the caption focuses the editor only while the value is shown, that is, unless
        ' the field was made not viewable.
        If TextEdit1.Visible Then TextEdit1.Focus()
    End Sub
    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        ' The focus colour (NT.FocusCampo) goes when the field is left, as in the date and list fields.
        Me.BackColor = TextEdit1.Properties.Appearance.BackColor
        ' CampoLasciato is raised after the background is restored, so handlers see the field with
        ' its normal colour.
        RaiseEvent CampoLasciato(Campo)
    End Sub

End Class
