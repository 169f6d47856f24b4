' Stand-in for the FastColoredTextBox code editor (FastColoredTextBoxNS): a WinForms text box keeping the editor's settings.
Imports System.ComponentModel

Namespace FastColoredTextBoxNS

    Public Class FastColoredTextBox
        Inherits TextBox
        Implements ISupportInitialize

        Public Sub New()
            Multiline = True
            AcceptsTab = True
            AcceptsReturn = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            MaxLength = 0
        End Sub

        Public Property AutoCompleteBracketsList As Char() = New Char() {}
        Public Property AutoScrollMinSize As Size
        Public Property BackBrush As Brush
        Public Property CharHeight As Integer
        Public Property CharWidth As Integer
        Public Property DisabledColor As Color
        Public Property IsReplaceMode As Boolean
        ''' <summary>
        ''' Language is only stored and turns on no highlighting; in FastColoredTextBox, CSharp
        ''' switches on its built-in C# syntax highlighting.
        ''' </summary>
        Public Property Language As Language = Language.Custom
        Public Property Paddings As Padding
        Public Property SelectionColor As Color
        Public Property ServiceColors As ServiceColors = New ServiceColors()
        ''' <summary>
        ''' Zoom is only stored and leaves the font size as it is, whereas FastColoredTextBox scales
        ''' the shown text by it.
        ''' </summary>
        Public Property Zoom As Integer = 100
        Public ReadOnly Property SyntaxHighlighter As New SyntaxHighlighter

        ''' <summary>Writes the text with Windows line ends in the given encoding.</summary>
        Public Sub SaveToFile(fileName As String, enc As System.Text.Encoding)
            Dim testo = Text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            IO.File.WriteAllText(fileName, testo, enc)
        End Sub

        ''' <summary>The text as an RTF document, in plain text style (the stand-in keeps no colours).</summary>
        Public ReadOnly Property Rtf As String
            Get
                Dim Documento As New System.Text.StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0\fmodern Consolas;}}\f0 ")
                For Each c As Char In Text.Replace(vbCrLf, vbLf)
                    Select Case c
                        Case "\"c, "{"c, "}"c : Documento.Append("\"c).Append(c)
                        Case vbLf(0) : Documento.Append("\par" & vbCrLf)
                        Case vbTab(0) : Documento.Append("\tab ")
                        Case Else
                            Dim Codice As Integer = AscW(c)
                            If Codice < 128 Then Documento.Append(c) Else Documento.Append("\u" & If(Codice > 32767, Codice - 65536, Codice) & "?")
                    End Select
                Next
                Return Documento.Append("}"c).ToString()
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Enum Language
        Custom
        CSharp
    End Enum

    ''' <summary>Colours of the editor's markers, kept as the designer sets them.</summary>
    <Serializable>
    Public Class ServiceColors
    End Class

    ''' <summary>The styles the highlighter would give each kind of word; the stand-in shows plain text.</summary>
    Public Class SyntaxHighlighter
        Public Property CommentStyle As Style
        Public Property ClassNameStyle As Style
        Public Property StringStyle As Style
        Public Property FunctionsStyle As Style
        Public Property KeywordStyle As Style
        Public Property KeywordStyle2 As Style
    End Class

    Public MustInherit Class Style
    End Class

    Public Class TextStyle
        Inherits Style
        Public Sub New(foreBrush As Brush, backgroundBrush As Brush, fontStyle As FontStyle)
            Me.ForeBrush = foreBrush
            Me.BackgroundBrush = backgroundBrush
            Me.FontStyle = fontStyle
        End Sub
        Friend ReadOnly ForeBrush As Brush
        Friend ReadOnly BackgroundBrush As Brush
        Friend ReadOnly FontStyle As FontStyle
    End Class

End Namespace
