''' <summary>The look of a GesMsgBox window: which buttons it has.</summary>
Friend Enum MsgStyle
    BottoneOK = 0
End Enum

''' <summary>
''' A message with a heading, shown in the program's message box (FMessaggio).
''' </summary>
Friend Module MGesMsgBox

    ''' <summary>
    ''' Shows Titolo above Messaggio, with one button labelled TestoPulsante, in a window whose
    ''' caption is Intestazione. Immagine, when given, replaces the icon. Returns the answer.
    ''' </summary>
    Public Function GesMsgBox(Messaggio As String, Titolo As String, Stile As MsgStyle, TestoPulsante As String, Immagine As Image, Intestazione As String) As FMessaggio.TipoMessaggio
        Dim f As New FMessaggio
        Dim Testo As String = Messaggio
        If Titolo <> "" Then Testo = Titolo & vbCrLf & vbCrLf & Messaggio
        f.Imposta(Testo, FMessaggio.TipoPulsanti.OK, FMessaggio.TipoIcona.Errore, TestoPulsante)
        If Intestazione <> "" Then f.Text = Intestazione
        If Not IsNothing(Immagine) Then f.PictureBox1.Image = Immagine
        f.TopMost = True
        f.ShowDialog()
        Dim res As FMessaggio.TipoMessaggio = f.Valore
        f.Dispose()
        Return res
    End Function

End Module
