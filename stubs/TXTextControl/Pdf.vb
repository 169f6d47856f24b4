' Stand-in for TX TextControl's PDF export: writes the laid-out pages through PDFsharp.
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace TXTextControl

    Friend Module Pdf

        Friend Sub Scrivi(tc As TextControl, percorso As String)
            PreparaCaratteri()
            Dim dimensioni = tc.DimensioniPagina()
            Dim stile = If(tc.Font.Bold, XFontStyleEx.Bold, XFontStyleEx.Regular) Or If(tc.Font.Italic, XFontStyleEx.Italic, XFontStyleEx.Regular)
            Dim carattere As New XFont(tc.Font.Name, tc.Font.SizeInPoints, stile)
            Using doc As New PdfDocument()
                For Each pagina In tc.Impagina()
                    Dim p = doc.AddPage()
                    p.Width = XUnit.FromPoint(dimensioni.Width)
                    p.Height = XUnit.FromPoint(dimensioni.Height)
                    Using g = XGraphics.FromPdfPage(p)
                        Dim y = TextControl.Margine
                        For Each riga In pagina.Righe
                            ' Each line is drawn in the control's one font, in black, at a fixed
                            ' line height, with page breaks turned into spaces; the real TX Text
                            ' Control PDF export keeps the document's own formatting.
                            g.DrawString(riga.Replace(TextControl.InterruzionePagina, " "c), carattere, XBrushes.Black, TextControl.Margine, y, XStringFormats.TopLeft)
                            y += tc.AltezzaRiga
                        Next
                    End Using
                Next
                doc.Save(percorso)
            End Using
        End Sub

        Private Sub PreparaCaratteri()
            If GlobalFontSettings.FontResolver Is Nothing AndAlso Environment.OSVersion.Platform <> PlatformID.Win32NT Then
                GlobalFontSettings.FontResolver = New CercaCaratteri()
            End If
        End Sub

        ''' <summary>Finds font files in the system's font folders: a file named after the family, else a common sans font.</summary>
        Private Class CercaCaratteri
            Implements IFontResolver

            Private Shared ReadOnly Elenco As Lazy(Of List(Of String)) = New Lazy(Of List(Of String))(AddressOf Elenca)

            Private Shared Function Elenca() As List(Of String)
                Dim cartelle = {"/usr/share/fonts", "/usr/local/share/fonts", System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts"),
                                Environment.GetFolderPath(Environment.SpecialFolder.Fonts)}
                Dim l As New List(Of String)
                For Each c In cartelle
                    If Not String.IsNullOrEmpty(c) AndAlso System.IO.Directory.Exists(c) Then
                        l.AddRange(System.IO.Directory.GetFiles(c, "*.ttf", System.IO.SearchOption.AllDirectories))
                    End If
                Next
                Return l
            End Function

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Dim nome = familyName.Replace(" ", "").ToLowerInvariant()
                Dim suffissi = If(bold AndAlso italic, {"-bolditalic", "-boldoblique", "bi", "z"}, If(bold, {"-bold", "bd", "b"}, If(italic, {"-italic", "-oblique", "i"}, {"", "-regular", "-book"})))
                Dim candidati = {nome, "dejavusans", "liberationsans", "freesans"}
                For Each c In candidati
                    For Each s In suffissi
                        Dim f = Elenco.Value.FirstOrDefault(Function(x) System.IO.Path.GetFileNameWithoutExtension(x).ToLowerInvariant() = c & s)
                        If f IsNot Nothing Then Return New FontResolverInfo(f)
                    Next
                    Dim semplice = Elenco.Value.FirstOrDefault(Function(x) System.IO.Path.GetFileNameWithoutExtension(x).ToLowerInvariant() = c OrElse System.IO.Path.GetFileNameWithoutExtension(x).ToLowerInvariant() = c & "-regular")
                    If semplice IsNot Nothing Then Return New FontResolverInfo(semplice, bold, italic)
                Next
                Dim qualsiasi = Elenco.Value.FirstOrDefault()
                If qualsiasi Is Nothing Then Throw New InvalidOperationException("No TrueType font found for the PDF.")
                Return New FontResolverInfo(qualsiasi, bold, italic)
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(faceName)
            End Function
        End Class

    End Module

End Namespace
