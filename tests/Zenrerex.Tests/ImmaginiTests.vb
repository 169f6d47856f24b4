''' <summary>ScalaImmagine and AdattaImmagine: the thumbnails fit the size asked, on white when asked.</summary>
Public Class ImmaginiTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a fresh CPocketSell in
    ''' MMain.NT rather than one an earlier test changed.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
    End Sub

    ''' <summary>
    ''' A solid red rectangle lets a scaled result tell image pixels apart from white fill.
    ''' </summary>
    Private Function Rettangolo(Larghezza As Integer, Altezza As Integer) As Bitmap
        Dim B As New Bitmap(Larghezza, Altezza)
        Using G As Graphics = Graphics.FromImage(B)
            G.Clear(Color.Red)
        End Using
        Return B
    End Function

    <Fact>
    Public Sub AdattaImmagine_RimpicciolisceTenendoLeProporzioni()
        ' A 200x100 image in a 50x50 box is reduced by the smaller ratio, 50/200 = 0.25, which
        ' gives 50x25 and keeps the 2:1 shape.
        Dim Risultato As Bitmap = MMain.NT.AdattaImmagine(Rettangolo(200, 100), 50, 50)
        Assert.Equal(New Size(50, 25), Risultato.Size)
        Dim Piccola As Bitmap = Rettangolo(20, 10)
        ' An image that already fits the box comes back as the same object and is not enlarged.
        Assert.Same(Piccola, MMain.NT.AdattaImmagine(Piccola, 50, 50))
    End Sub

    <Fact>
    Public Sub ScalaImmagine_DaUnImmagineSuSfondoBianco()
        ' With True the result fills the whole 40x40 box: the pixel at (20,20) falls on the scaled
        ' picture and the corner (0,0) on the white fill.
        Dim Risultato As Bitmap = MMain.NT.ScalaImmagine(CType(Rettangolo(200, 100), Image), 40, 40, True)
        Assert.Equal(New Size(40, 40), Risultato.Size)
        Assert.Equal(Color.White.ToArgb, Risultato.GetPixel(0, 0).ToArgb)
        Assert.Equal(Color.Red.ToArgb, Risultato.GetPixel(20, 20).ToArgb)
    End Sub

End Class
