''' <summary>
''' A field as the mobile schema editor shows it: caption, a sample of the value, the placeholder
''' and an edit button that opens the field menu of the editor (CEDettaglioMobile.CreaMenuCampo).
''' </summary>
Partial Friend Class CCampoMobileDummy
    Inherits UserControl

    ''' <summary>The section that shows this field.</summary>
    Public Schema As CESezioneMobile = Nothing
    ''' <summary>True when the field's layout or style was changed and is not saved yet.</summary>
    Public MODATT As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private _Campo As CDati.CCampo = Nothing
    ''' <summary>The field shown; its caption, name and placeholder fill the labels.</summary>
    Public Property Campo As CDati.CCampo
        Get
            Return _Campo
        End Get
        Set(value As CDati.CCampo)
            _Campo = value
            If IsNothing(value) Then Exit Property
            Etichetta = value.EtichettaCampo
            LabelControl2.Text = value.NomeCampo
            If Not IsNothing(value.Stile) AndAlso value.Stile.ContainsKey("pho") Then
                LabelControl3.Text = CStr(value.Stile("pho"))
            Else
                LabelControl3.Text = ""
            End If
            If Not IsNothing(value.Stile) AndAlso value.Stile.ContainsKey("cpho") Then
                LabelControl3.ForeColor = MMain.NT.COLORE(value.Stile("cpho"))
            End If
            If Not IsNothing(value.Stile) AndAlso value.Stile.ContainsKey("CBO") Then
                _ColoreBordo = MMain.NT.COLORE(value.Stile("CBO"))
            End If
        End Set
    End Property

    Public Property Etichetta As String
        Get
            Return LabelControl1.Text
        End Get
        Set(value As String)
            LabelControl1.Text = value
        End Set
    End Property

    Private _ColoreBordo As Color = Color.Silver
    Public Property ColoreBordo As Color
        Get
            Return _ColoreBordo
        End Get
        Set(value As Color)
            _ColoreBordo = value
        End Set
    End Property

    Private Sub CCampoMobileDummy_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, DisplayRectangle, _ColoreBordo, ButtonBorderStyle.Solid)
    End Sub

    Private Sub PictureBox3_Click(sender As Object, e As EventArgs) Handles PictureBox3.Click
        If Not IsNothing(Schema) AndAlso Not IsNothing(Schema.Dettaglio) Then
            Schema.Dettaglio.CreaMenuCampo(Me)
        End If
    End Sub

End Class
