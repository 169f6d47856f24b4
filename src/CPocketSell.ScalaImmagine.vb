Imports System.Drawing.Drawing2D

Partial Class CPocketSell

    ''' <summary>
    ''' The resizer the other ScalaImmagine overloads and AdattaImmagine end in: the image is fitted
    ''' inside Larghezza x Altezza keeping its ratio (a side of 0 or less follows the other). With
    ''' SfondoBianco the result is exactly Larghezza x Altezza, the image centred on white.
    ''' </summary>
    Public Function ScalaImmagine(ImmagineIniziale As Bitmap, Altezza As Integer, Larghezza As Integer, Optional SfondoBianco As Boolean = False) As Bitmap
        If Altezza <= 0 And Larghezza <= 0 Then Return New Bitmap(ImmagineIniziale)
        If Altezza <= 0 Then Altezza = Math.Max(1, CInt(Larghezza * ImmagineIniziale.Height / ImmagineIniziale.Width))
        If Larghezza <= 0 Then Larghezza = Math.Max(1, CInt(Altezza * ImmagineIniziale.Width / ImmagineIniziale.Height))
        Dim Fattore As Double = Math.Min(Larghezza / ImmagineIniziale.Width, Altezza / ImmagineIniziale.Height)
        Dim W As Integer = Math.Max(1, CInt(Math.Round(ImmagineIniziale.Width * Fattore)))
        Dim H As Integer = Math.Max(1, CInt(Math.Round(ImmagineIniziale.Height * Fattore)))
        Dim Risultato As Bitmap
        If SfondoBianco Then Risultato = New Bitmap(Larghezza, Altezza) Else Risultato = New Bitmap(W, H)
        Using G As Graphics = Graphics.FromImage(Risultato)
            G.InterpolationMode = InterpolationMode.HighQualityBicubic
            G.SmoothingMode = SmoothingMode.HighQuality
            G.PixelOffsetMode = PixelOffsetMode.HighQuality
            If SfondoBianco Then
                G.Clear(Color.White)
                G.DrawImage(ImmagineIniziale, (Larghezza - W) \ 2, (Altezza - H) \ 2, W, H)
            Else
                G.DrawImage(ImmagineIniziale, 0, 0, W, H)
            End If
        End Using
        Return Risultato
    End Function

End Class
