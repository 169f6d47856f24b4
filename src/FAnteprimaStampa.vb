Partial Friend Class FAnteprimaStampa
    ''' <summary>Addresses offered when the print is mailed.</summary>
    Public ElencoMail As New List(Of String)
    ''' <summary>The card printed.</summary>
    Public Dettaglio As IDettaglio = Nothing
    Public NomeTabella As String = ""
    ''' <summary>Whether the document may be changed in the preview.</summary>
    Public Edita As Boolean = False

    Public Sub New()
        InitializeComponent()
        SimpleButtonChiudi.Text = MMain.NT.TR("CLOSE")
        SimpleButtonPDF.Text = "PDF"
        SimpleButtonMail.Text = MMain.NT.TR("SENDMAIL")
    End Sub

    ''' <summary>The document shown: setting it copies the given document into the preview.</summary>
    Public Property Testo As TXTextControl.TextControl
        Get
            Return TextControl1
        End Get
        Set(value As TXTextControl.TextControl)
            Dim Dati() As Byte = Nothing
            value.Save(Dati, TXTextControl.BinaryStreamType.InternalUnicodeFormat)
            TextControl1.Load(Dati, TXTextControl.BinaryStreamType.InternalUnicodeFormat)
        End Set
    End Property

    Private Function NomeFile() As String
        Dim Nome As String = MMain.NT.RimpiazzaCaratteriNomeFile(LabelControl1.Text)
        If Nome = "" Then Nome = NomeTabella
        Return Nome
    End Function

    ''' <summary>Saves the document as a PDF file the user chooses.</summary>
    Private Sub SimpleButtonPDF_Click(sender As Object, e As EventArgs) Handles SimpleButtonPDF.Click
        Using Dialogo As New SaveFileDialog With {.Filter = "PDF|*.pdf", .FileName = NomeFile() & ".pdf"}
            If Dialogo.ShowDialog() <> DialogResult.OK Then Exit Sub
            TextControl1.Save(Dialogo.FileName, TXTextControl.StreamType.AdobePDF)
        End Using
        MMain.FM.VisualizzaConferma(MMain.NT.TR("SAVECOMPLETE"))
    End Sub

    ''' <summary>
    ''' Saves the document as a PDF in the temp folder, shows its path in the status bar and opens a mail to
    ''' the card's addresses, so the file can be attached.
    ''' </summary>
    Private Sub SimpleButtonMail_Click(sender As Object, e As EventArgs) Handles SimpleButtonMail.Click
        Dim Percorso As String = MMain.NT.PercorsoTemp & NomeFile() & ".pdf"
        TextControl1.Save(Percorso, TXTextControl.StreamType.AdobePDF)
        MMain.FM.VisualizzaConferma(Percorso)
        Dim Mail As New CInviaMail
        For Each Indirizzo As String In ElencoMail
            Mail.AddRecipientTo(Indirizzo)
        Next
        Mail.SendMailPopup(LabelControl1.Text, "")
    End Sub

    Private Sub SimpleButtonChiudi_Click(sender As Object, e As EventArgs) Handles SimpleButtonChiudi.Click
        Close()
    End Sub
End Class
