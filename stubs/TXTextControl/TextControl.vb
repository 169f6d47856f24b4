' Stand-in for TX TextControl (TXTextControl): a text box holding plain text with named fields and page breaks, in its own document format.
Imports System.Text

Namespace TXTextControl

    Public Enum BinaryStreamType
        ''' <summary>The stand-in's own format: see TextControl.Save.</summary>
        InternalUnicodeFormat
    End Enum

    Public Enum StreamType
        AdobePDF
    End Enum

    Public Enum AppendSettings
        None
        StartWithNewSection
    End Enum

    Public Enum ViewMode
        PageView
        PrintLayout
    End Enum

    Public Enum MeasuringUnit
        Point
    End Enum

    ''' <summary>A document of text, fields and page breaks (character 12), shown read-only as text.</summary>
    Public Class TextControl
        Inherits TextBox

        Friend Const InterruzionePagina As Char = ChrW(12)
        Private Const Intestazione As String = "ZTXDOC1" & vbLf
        Private Const InizioCampo As Char = ChrW(1), SeparatoreCampo As Char = ChrW(2), FineCampo As Char = ChrW(3)

        Private _Testo As String = ""
        Private _Selezione As Selection
        Friend ReadOnly Campi As New List(Of TextField)

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = ScrollBars.Both
            BackColor = Color.White
            _Selezione = New Selection(Me)
            TextFields = New TextFieldCollection(Me)
        End Sub

        Public Property ViewMode As ViewMode = ViewMode.PageView
        Public Property Landscape As Boolean
        Public Property PageUnit As MeasuringUnit = MeasuringUnit.Point
        ''' <summary>The page size in PageUnit (A4 to start with).</summary>
        Public ReadOnly Property PageSize As New PageSize(595, 842)
        Public ReadOnly Property TextFields As TextFieldCollection

        ''' <summary>The document's text; setting it drops every field.</summary>
        Public Overrides Property Text As String
            Get
                Return If(_Testo, "")
            End Get
            Set(value As String)
                _Testo = If(value, "")
                If Campi IsNot Nothing Then Campi.Clear()
                Mostra()
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return _Selezione
            End Get
        End Property

        Public Sub ResetContents()
            Text = ""
            _Selezione.Imposta(0, 0)
        End Sub

        Public Shadows Sub [Select](start As Integer, length As Integer)
            _Selezione.Imposta(start, length)
        End Sub

        Private Sub Mostra()
            MyBase.Text = If(_Testo, "").Replace(InterruzionePagina, vbCrLf & "----------" & vbCrLf)
            MyBase.Select(0, 0)
        End Sub

        ''' <summary>Replaces the text from start (0-based) for length characters; fields after it move,
        ''' a field holding the whole range grows or shrinks, a field the range cuts is dropped.</summary>
        Friend Sub Sostituisci(start As Integer, length As Integer, nuovo As String, Optional campoEscluso As TextField = Nothing)
            nuovo = If(nuovo, "")
            start = Math.Max(0, Math.Min(start, _Testo.Length))
            length = Math.Max(0, Math.Min(length, _Testo.Length - start))
            Dim delta = nuovo.Length - length
            _Testo = _Testo.Substring(0, start) & nuovo & _Testo.Substring(start + length)
            Dim fineRange = start + length
            For Each f In Campi.ToList()
                If f Is campoEscluso Then Continue For
                Dim fine = f.Inizio + f.Lunghezza
                If length = 0 Then
                    ' an insertion: before the field moves it, inside it grows it, at its end stays out of it
                    If start <= f.Inizio Then
                        f.Inizio += delta
                    ElseIf start < fine Then
                        f.Lunghezza += delta
                    End If
                ElseIf fine <= start Then
                    ' field before the range
                ElseIf f.Inizio >= fineRange Then
                    f.Inizio += delta
                ElseIf f.Inizio <= start AndAlso fine >= fineRange Then
                    f.Lunghezza += delta
                Else
                    Campi.Remove(f)
                    f.Controllo = Nothing
                End If
            Next
            Mostra()
        End Sub

        Friend Function Parte(start As Integer, length As Integer) As String
            start = Math.Max(0, Math.Min(start, _Testo.Length))
            length = Math.Max(0, Math.Min(length, _Testo.Length - start))
            Return _Testo.Substring(start, length)
        End Function

        ''' <summary>Loads a document saved by Save; bytes without the format's heading are read as plain text.</summary>
        Public Sub Load(data As Byte(), binaryStreamType As BinaryStreamType)
            Dim testo As String = Nothing, nuovi As List(Of TextField) = Nothing
            Leggi(data, testo, nuovi)
            Text = testo
            Campi.AddRange(nuovi)
            For Each c In nuovi
                c.Controllo = Me
            Next
            _Selezione.Imposta(0, 0)
        End Sub

        ''' <summary>Adds a saved document at the end, on a new page when asked.</summary>
        Public Sub Append(data As Byte(), binaryStreamType As BinaryStreamType, appendSettings As AppendSettings)
            Dim testo As String = Nothing, nuovi As List(Of TextField) = Nothing
            Leggi(data, testo, nuovi)
            If appendSettings = AppendSettings.StartWithNewSection AndAlso _Testo.Length > 0 Then _Testo &= InterruzionePagina
            Dim base = _Testo.Length
            _Testo &= testo
            For Each c In nuovi
                c.Inizio += base
                c.Controllo = Me
                Campi.Add(c)
            Next
            Mostra()
        End Sub

        ''' <summary>The document as UTF-16 text: a heading line, then the text where each field is
        ''' character 1, its name, character 2, its text, character 3.</summary>
        Public Overloads Sub Save(ByRef data As Byte(), binaryStreamType As BinaryStreamType)
            Dim sb As New StringBuilder(Intestazione)
            Dim pos = 0
            For Each f In Campi.OrderBy(Function(c) c.Inizio)
                sb.Append(_Testo, pos, f.Inizio - pos)
                sb.Append(InizioCampo).Append(Pulisci(f.Name)).Append(SeparatoreCampo).Append(Pulisci(f.Text)).Append(FineCampo)
                pos = f.Inizio + f.Lunghezza
            Next
            sb.Append(_Testo, pos, _Testo.Length - pos)
            data = Encoding.Unicode.GetBytes(sb.ToString())
        End Sub

        ''' <summary>Writes the document as a PDF file, page by page as GetPages lays it out.</summary>
        Public Overloads Sub Save(path As String, streamType As StreamType)
            Pdf.Scrivi(Me, path)
        End Sub

        Private Shared Function Pulisci(s As String) As String
            Return If(s, "").Replace(InizioCampo, "").Replace(SeparatoreCampo, "").Replace(FineCampo, "")
        End Function

        Private Shared Sub Leggi(data As Byte(), ByRef testo As String, ByRef campi As List(Of TextField))
            campi = New List(Of TextField)
            Dim s = Encoding.Unicode.GetString(If(data, New Byte() {}))
            If Not s.StartsWith(Intestazione, StringComparison.Ordinal) Then
                Using r As New IO.StreamReader(New IO.MemoryStream(If(data, New Byte() {})), Encoding.UTF8, True)
                    testo = r.ReadToEnd()
                End Using
                Return
            End If
            Dim sb As New StringBuilder
            Dim i = Intestazione.Length
            While i < s.Length
                Dim c = s(i)
                If c = InizioCampo Then
                    Dim sep = s.IndexOf(SeparatoreCampo, i + 1)
                    Dim fine = If(sep < 0, -1, s.IndexOf(FineCampo, sep + 1))
                    If fine < 0 Then Throw New FormatException("Unterminated text field.")
                    Dim testoCampo = s.Substring(sep + 1, fine - sep - 1)
                    campi.Add(New TextField() With {.Name = s.Substring(i + 1, sep - i - 1), .Inizio = sb.Length, .Lunghezza = testoCampo.Length})
                    sb.Append(testoCampo)
                    i = fine + 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            End While
            testo = sb.ToString()
        End Sub

        ''' <summary>The pages as the document lays out on the page size (Landscape puts the long side across).</summary>
        Public Function GetPages() As PageCollection
            Return New PageCollection(Me)
        End Function

        Friend Function DimensioniPagina() As SizeF
            Dim w = PageSize.Width, h = PageSize.Height
            If Landscape = (w < h) Then
                Dim t = w : w = h : h = t
            End If
            Return New SizeF(CSng(w), CSng(h))
        End Function

        Friend Const Margine As Single = 56.7F

        Friend ReadOnly Property AltezzaRiga As Single
            Get
                Return Font.SizeInPoints * 1.2F
            End Get
        End Property

        ''' <summary>Splits the text into pages of visual lines: a line wraps at the page width (about half the
        ''' font size for each character), a page holds as many lines as its height allows, character 12 ends a page.</summary>
        Friend Function Impagina() As List(Of Page)
            Dim dimensioni = DimensioniPagina()
            Dim caratteriRiga = Math.Max(1, CInt(Math.Floor((dimensioni.Width - 2 * Margine) / (Font.SizeInPoints * 0.5F))))
            Dim righePagina = Math.Max(1, CInt(Math.Floor((dimensioni.Height - 2 * Margine) / AltezzaRiga)))
            Dim t = _Testo
            Dim pagine As New List(Of Page)
            Dim inizioPagina = 0
            Dim righe As New List(Of String)
            Dim i = 0
            Dim ultimaInterruzione = False
            While i < t.Length
                If t(i) = InterruzionePagina Then
                    pagine.Add(New Page(inizioPagina, i + 1 - inizioPagina, righe))
                    righe = New List(Of String)
                    inizioPagina = i + 1
                    i += 1
                    ultimaInterruzione = True
                    Continue While
                End If
                ultimaInterruzione = False
                Dim j = t.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf, InterruzionePagina}, i)
                If j < 0 Then j = t.Length
                Dim a_capo = 0
                If j < t.Length AndAlso t(j) = ControlChars.Cr Then
                    a_capo = If(j + 1 < t.Length AndAlso t(j + 1) = ControlChars.Lf, 2, 1)
                ElseIf j < t.Length AndAlso t(j) = ControlChars.Lf Then
                    a_capo = 1
                End If
                For Each pezzo In AndataACapo(t, i, j - i, caratteriRiga)
                    If righe.Count = righePagina Then
                        pagine.Add(New Page(inizioPagina, pezzo.Key - inizioPagina, righe))
                        righe = New List(Of String)
                        inizioPagina = pezzo.Key
                    End If
                    righe.Add(t.Substring(pezzo.Key, pezzo.Value))
                Next
                i = j + a_capo
            End While
            If pagine.Count = 0 OrElse ultimaInterruzione OrElse inizioPagina < t.Length Then
                pagine.Add(New Page(inizioPagina, t.Length - inizioPagina, righe))
            End If
            Return pagine
        End Function

        ''' <summary>(start, length) of each visual line of one paragraph, broken after the last space that fits.</summary>
        Private Shared Function AndataACapo(t As String, inizio As Integer, lunghezza As Integer, massimo As Integer) As List(Of KeyValuePair(Of Integer, Integer))
            Dim pezzi As New List(Of KeyValuePair(Of Integer, Integer))
            Dim fine = inizio + lunghezza
            Dim p = inizio
            Do
                If fine - p <= massimo Then
                    pezzi.Add(New KeyValuePair(Of Integer, Integer)(p, fine - p))
                    Exit Do
                End If
                Dim taglio = t.LastIndexOf(" "c, p + massimo - 1, massimo)
                Dim l = If(taglio > p, taglio + 1 - p, massimo)
                pezzi.Add(New KeyValuePair(Of Integer, Integer)(p, l))
                p += l
            Loop
            Return pezzi
        End Function
    End Class

    ''' <summary>A page size whose sides can be set one at a time.</summary>
    Public Class PageSize
        Public Sub New(width As Double, height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Public Class Selection
        Private ReadOnly _Controllo As TextControl
        Friend Sub New(controllo As TextControl)
            _Controllo = controllo
        End Sub

        Private _Start As Integer
        Private _Length As Integer

        Friend Sub Imposta(inizio As Integer, lunghezza As Integer)
            Dim n = _Controllo.Text.Length
            _Start = Math.Max(0, Math.Min(inizio, n))
            _Length = Math.Max(0, Math.Min(lunghezza, n - _Start))
        End Sub

        ''' <summary>The selected text; setting it replaces the selection and puts the caret after the new text.</summary>
        Public Property Text As String
            Get
                Return _Controllo.Parte(_Start, _Length)
            End Get
            Set(value As String)
                _Controllo.Sostituisci(_Start, _Length, value)
                Imposta(_Start + If(value, "").Length, 0)
            End Set
        End Property
    End Class

    ''' <summary>A named piece of the document's text.</summary>
    Public Class TextField
        Friend Controllo As TextControl
        Friend Inizio As Integer
        Friend Lunghezza As Integer
        Private _TestoLibero As String = ""

        Public Property Name As String = ""

        Public Property Text As String
            Get
                If Controllo Is Nothing Then Return _TestoLibero
                Return Controllo.Parte(Inizio, Lunghezza)
            End Get
            Set(value As String)
                value = If(value, "")
                If Controllo Is Nothing Then
                    _TestoLibero = value
                Else
                    Controllo.Sostituisci(Inizio, Lunghezza, value, Me)
                    Lunghezza = value.Length
                End If
            End Set
        End Property
    End Class

    Public Class TextFieldCollection
        Implements IEnumerable

        Private ReadOnly _Controllo As TextControl
        Friend Sub New(controllo As TextControl)
            _Controllo = controllo
        End Sub

        Private Function Ordinati() As List(Of TextField)
            Return _Controllo.Campi.OrderBy(Function(c) c.Inizio).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _Controllo.Campi.Count
            End Get
        End Property

        ''' <summary>The field at this index, fields taken in document order.</summary>
        Default Public ReadOnly Property Item(index As Integer) As TextField
            Get
                Return Ordinati()(index)
            End Get
        End Property

        ''' <summary>Removes the field; with keepText its text stays in the document as plain text.</summary>
        Public Sub Remove(textField As TextField, keepText As Boolean)
            If Not _Controllo.Campi.Remove(textField) Then Return
            If Not keepText Then _Controllo.Sostituisci(textField.Inizio, textField.Lunghezza, "")
            textField.Controllo = Nothing
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ordinati().GetEnumerator()
        End Function
    End Class

    Public Class Page
        Friend ReadOnly Righe As List(Of String)
        Friend Sub New(inizio As Integer, lunghezza As Integer, righe As List(Of String))
            Start = inizio + 1
            Length = lunghezza
            Me.Righe = righe
        End Sub
        ''' <summary>Position of the page's first character, from 1.</summary>
        Public ReadOnly Property Start As Integer
        ''' <summary>Characters on the page, its closing page break included.</summary>
        Public ReadOnly Property Length As Integer
    End Class

    ''' <summary>The document's pages, laid out anew at each look, so a change to the text shows at once.</summary>
    Public Class PageCollection
        Implements IEnumerable

        Private ReadOnly _Controllo As TextControl
        Friend Sub New(controllo As TextControl)
            _Controllo = controllo
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Controllo.Impagina().Count
            End Get
        End Property

        Public Function GetEnumerator() As PageEnumerator
            Return New PageEnumerator(_Controllo)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Class PageEnumerator
            Implements IEnumerator
            Private ReadOnly _Controllo As TextControl
            Private _Indice As Integer = -1
            Friend Sub New(controllo As TextControl)
                _Controllo = controllo
            End Sub
            ''' <summary>The page at the enumerator's place in the document as it is now (an empty page past the end).</summary>
            Public ReadOnly Property Current As Page
                Get
                    Dim pagine = _Controllo.Impagina()
                    If _Indice >= 0 AndAlso _Indice < pagine.Count Then Return pagine(_Indice)
                    Return New Page(_Controllo.Text.Length, 0, New List(Of String))
                End Get
            End Property
            Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Dim n = _Controllo.Impagina().Count
                If _Indice < n Then _Indice += 1
                Return _Indice < n
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                _Indice = -1
            End Sub
        End Class
    End Class

End Namespace
