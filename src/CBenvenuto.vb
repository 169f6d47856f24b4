Partial Friend Class CBenvenuto
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only the first entry set loads the welcome image; a Nothing entry is ignored and the current
    ''' one kept.
    ''' </summary>
    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(value As FMain.CVoceMenu)
            If IsNothing(value) Then Exit Property
            Dim Primo As Boolean = IsNothing(_VoceMenu)
            _VoceMenu = value
            If Primo Then CaricaDati("", MMain.Errore)
        End Set
    End Property

    Friend Property TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    Friend Property Editabile As Boolean = False

    ''' <summary>Shows the database's welcome image (file "welcome" of "*welcome*"), if it has one.</summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        errore.Reset()
        Try
            Dim Dati() As Byte = MMain.DB.RecuperaFile(MMain.NT.Sistema, "*welcome*", "welcome")
            ' Missing data, Nothing or zero bytes, clears the picture rather than raising an
            ' error.
            If IsNothing(Dati) OrElse Dati.Length = 0 Then
                PictureBox1.Image = Nothing
            Else
                Using ms As New IO.MemoryStream(Dati)
                    ' The image is copied into a new Bitmap so that it stays usable after the
                    ' stream is disposed at End Using.
                    PictureBox1.Image = New Bitmap(Image.FromStream(ms))
                End Using
            End If
        Catch ex As Exception
            ' A read or decode failure returns False with code E101W and the exception's message,
            ' leaving the previous picture shown.
            errore.CodiceErrore = "E101W"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        ' The refresh action reloads the image, passing no SQL; any other tag is ignored.
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                CaricaDati("", MMain.Errore)
        End Select
    End Sub
End Class
