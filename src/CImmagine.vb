Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

''' <summary>
''' An image field of a card: a caption and the picture; a double click picks an image file.
''' </summary>
Partial Friend Class CImmagine
    Inherits UserControl
    Implements IControlloCampo

    ''' <summary>
    ''' Colour applied after InitializeComponent so the designer value is overridden; a CTE style in
    ''' Campo may replace it later.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        LabelControl1.ForeColor = MMain.NT.ColoreEtichettaCampo
    End Sub

#Region "Field control"

    Public Property PaginaTab As XtraTabPage Implements IControlloCampo.PaginaTab
    Public Property ContenitoreScroll As XtraScrollableControl Implements IControlloCampo.ContenitoreScroll
    Public Property Cella As CCella Implements IControlloCampo.Cella
    Public Property AltezzaControllo As Integer = -1 Implements IControlloCampo.AltezzaControllo
    Public Property Dettaglio As IDettaglio Implements IControlloCampo.Dettaglio
    Public Property Chiave As String = "" Implements IControlloCampo.Chiave
    ''' <summary>
    ''' ValoreCampo's setter holds this at its BloccoMODATT argument only while CambioValore
    ''' handlers run, then sets it to False.
    ''' </summary>
    Public Property Bloccato As Boolean = False Implements IControlloCampo.Bloccato
    Public Property Obbligatorio As Boolean = False Implements IControlloCampo.Obbligatorio
    Public Property ElencoCampi As New Dictionary(Of String, CDati.CCampoControllo) Implements IControlloCampo.ElencoCampi
    Public Event CampoLasciato(Campo As CDati.CCampoControllo) Implements IControlloCampo.CampoLasciato
    Public Event CambioValore(Campo As CDati.CCampoControllo) Implements IControlloCampo.CambioValore

    Public Sub ImpostaFocus() Implements IControlloCampo.ImpostaFocus
        MMain.NT.TabCampo(Me)
        TextEdit1.Focus()
    End Sub

    ''' <summary>
    ''' The getter reads TextEdit1.Visible, so it reports what the non-viewable styling left on the
    ''' picture, not the last value assigned.
    ''' </summary>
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

    ''' <summary>
    ''' Greying happens only when disabling while the background still equals the default field
    ''' colour; a custom ColoreSfondoCampo survives, and re-enabling restores nothing.
    ''' </summary>
    Public Property Editabile As Boolean Implements IControlloCampo.Editabile
        Get
            Return TextEdit1.Enabled
        End Get
        Set(value As Boolean)
            TextEdit1.Enabled = value
            If Not value And Me.BackColor = MMain.NT.ColoreSfondoCampo Then
                TextEdit1.BackColor = MMain.NT.ColoreDisattivatoCampo
                Me.BackColor = MMain.NT.ColoreDisattivatoCampo
            End If
        End Set
    End Property

    ''' <summary>
    ''' These layout wrappers act on the UserControl itself; a new Height or Width raises Resize and
    ''' thus RidimensionaCampo.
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
    ''' <summary>
    ''' The colour goes to both picture and control, and Editabile compares the control's BackColor
    ''' with the default before greying.
    ''' </summary>
    Public Property ColoreSfondoCampo As Color Implements IControlloCampo.ColoreSfondoCampo
        Get
            Return TextEdit1.BackColor
        End Get
        Set(value As Color)
            TextEdit1.BackColor = value
            Me.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' Stored only; BordoControllo_Paint draws it as a solid frame at the next repaint, which this
    ''' setter does not request.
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
    Private Sub BordoControllo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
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
    ''' A fresh CCampoControllo gives a usable Campo before the host assigns one; assigning Nothing
    ''' would fail on value.EtichettaCampo.
    ''' </summary>
    Private _Campo As New CDati.CCampoControllo
    Public Property Campo As CDati.CCampoControllo Implements IControlloCampo.Campo
        Get
            Return _Campo
        End Get
        Set(value As CDati.CCampoControllo)
            _Campo = value
            LabelControl1.Text = MMain.NT.TRD(value.EtichettaCampo)
            ' Only CTE and CBO are read from Stile here; the caption text set above is overwritten
            ' by any later Etichetta assignment.
            If value.Stile.ContainsKey("CTE") Then LabelControl1.ForeColor = MMain.NT.COLORE(value.Stile("CTE"))
            If value.Stile.ContainsKey("CBO") Then ColoreBordo = MMain.NT.COLORE(value.Stile("CBO"))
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
            ' Once hidden by a blank caption the label is not shown again here; if Obbligatorio is
            ' True, "" becomes "*" and stays visible.
            If Trim(_Etichetta) = "" Then LabelControl1.Visible = False
        End Set
    End Property

#End Region

    Private _ValoreCampo As Object = Nothing
    ''' <summary>The image: JSON {gguidfile, nomefile} of the stored file.</summary>
    Public Property ValoreCampo(BloccoMODATT As Boolean) As Object Implements IControlloCampo.ValoreCampo
        Get
            Return _ValoreCampo
        End Get
        Set(value As Object)
            _Bloccato = BloccoMODATT
            _ValoreCampo = value
            ' An empty value removes the picture; a non-empty one is only kept as the stored value
            ' and loads no picture here.
            If IsNothing(value) OrElse IsDBNull(value) OrElse CStr(value) = "" Then TextEdit1.Image = Nothing
            RaiseEvent CambioValore(Campo)
            _Bloccato = False
        End Set
    End Property

    ''' <summary>
    ''' Only an editable field opens the file dialog; cancelling it leaves picture and value
    ''' unchanged.
    ''' </summary>
    Private Sub TextEdit1_DoubleClick(sender As Object, e As EventArgs) Handles TextEdit1.DoubleClick
        If Not Editabile Then Exit Sub
        Dim Dialogo As New OpenFileDialog With {.Filter = "Images|*.jpg;*.jpeg;*.png;*.bmp;*.gif"}
        If Dialogo.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' The file is read once; the same bytes feed both the preview and the stored attachment,
        ' so the stored file is the original, not a re-encoded copy.
        Dim Dati As Byte() = IO.File.ReadAllBytes(Dialogo.FileName)
        Using Flusso As New IO.MemoryStream(Dati)
            ' Copying into a new Bitmap frees the picture from the stream, which GDI+ otherwise
            ' needs open for the image's lifetime; a file that is not a readable image makes
            ' Image.FromStream throw before any value is stored.
            TextEdit1.Image = New Bitmap(Image.FromStream(Flusso))
        End Using
        ' The attachment keeps the picked file's name without its folder, e.g. C:\foto\logo.png
        ' gives logo.png.
        _ValoreCampo = CFile.Allega(Me, Dati, IO.Path.GetFileName(Dialogo.FileName), CDati.CTEMPFile.TipoFile.Immagine)
        ' The new value goes to Campo with False and CambioValore is raised directly, bypassing
        ' this control's ValoreCampo setter, so Bloccato is not changed.
        Me.Campo.ValoreCampo(False) = _ValoreCampo
        RaiseEvent CambioValore(Campo)
    End Sub

    ''' <summary>
    ''' Every size change, including one made through HeightC or WidthC, re-runs RidimensionaCampo
    ''' on picture, label and control.
    ''' </summary>
    Private Sub Controllo_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        MMain.NT.RidimensionaCampo(TextEdit1, LabelControl1, Me)
    End Sub
    ''' <summary>
    ''' A click on the caption focuses the picture only if it is visible.
    ''' </summary>
    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click
        If TextEdit1.Visible Then TextEdit1.Focus()
    End Sub
    ''' <summary>
    ''' Leaving the picture raises CampoLasciato with the current Campo, the one most recently
    ''' assigned or the initial empty one.
    ''' </summary>
    Private Sub TextEdit1_Leave(sender As Object, e As EventArgs) Handles TextEdit1.Leave
        RaiseEvent CampoLasciato(Campo)
    End Sub

End Class
