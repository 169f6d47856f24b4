Imports DevExpress.XtraTab

''' <summary>
''' A section of the mobile schema editor: the fields (CCampoMobileDummy) of one panel, laid out
''' by their width (full, half, quarter, eighth) or one per line for a vertical-grid section.
''' </summary>
Partial Friend Class CESezioneMobile
    Inherits UserControl

    ''' <summary>The editor this section belongs to.</summary>
    Public Dettaglio As CEDettaglioMobile = Nothing
    ''' <summary>The panel name of its fields ("" main, "-2" top of a document, "-4" lower detail, or a name).</summary>
    Public Pannello As String = ""
    ''' <summary>The index of the panel among panels of the same name.</summary>
    Public IndicePannello As Integer = 0
    ''' <summary>The first field index of this section.</summary>
    Public IndicePartenza As Integer = 0
    ''' <summary>True for a section shown as a vertical grid: one field per line.</summary>
    Public GrigliaVerticale As Boolean = False
    ''' <summary>The tab page the section is shown in.</summary>
    Public PaginaTAB As XtraTabPage = Nothing
    ''' <summary>All fields of the editor, by name.</summary>
    Public ElencoCampiTotali As Dictionary(Of String, CCampoMobileDummy) = Nothing
    ''' <summary>The fields of this section from index 1 on; slot 0 stays empty.</summary>
    Public ElencoCampiLocali(0) As CCampoMobileDummy
    ''' <summary>The height the section needs to show all its fields.</summary>
    Public AltezzaMassima As Integer = 0

    Private Const AltezzaCampo As Integer = 55
    Private Const AltezzaRigaGriglia As Integer = 28
    Private Const Spazio As Integer = 4

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sorts the fields (slots 1 on) by their Indice, once each, puts their controls in that order
    ''' and lays them out.
    ''' </summary>
    Public Sub RiallineaIndiciCampi()
        Dim Lista As New List(Of CCampoMobileDummy)
        For i = 1 To UBound(ElencoCampiLocali)
            If Not IsNothing(ElencoCampiLocali(i)) AndAlso Not Lista.Contains(ElencoCampiLocali(i)) Then Lista.Add(ElencoCampiLocali(i))
        Next
        ' A stable sort keeps fields with the same Indice in the order they were added.
        Dim Ordinati As List(Of CCampoMobileDummy) = Lista.OrderBy(Function(c) c.Campo.Indice).ToList
        ReDim ElencoCampiLocali(Ordinati.Count)
        For i = 0 To Ordinati.Count - 1
            ElencoCampiLocali(i + 1) = Ordinati(i)
            PannelloContenitore.Controls.SetChildIndex(Ordinati(i), i)
        Next
        AllineaCampi()
    End Sub

    ''' <summary>
    ''' Places the fields left to right, wrapping to a new line when the width is used up, and
    ''' sets AltezzaMassima to the height they take.
    ''' </summary>
    Public Sub AllineaCampi()
        Dim Larghezza As Integer = Contenitore.ClientSize.Width - Spazio * 2
        If Larghezza < 100 Then Larghezza = 100
        Dim X As Integer = Spazio
        Dim Y As Integer = Spazio
        Dim AltezzaRiga As Integer = 0
        PannelloContenitore.SuspendLayout()
        For i = 1 To UBound(ElencoCampiLocali)
            Dim c As CCampoMobileDummy = ElencoCampiLocali(i)
            If IsNothing(c) Then Continue For
            Dim W As Integer
            Dim H As Integer
            If GrigliaVerticale Then
                W = Larghezza
                H = AltezzaRigaGriglia
            Else
                Select Case c.Campo.Larghezza
                    Case CDati.CCampo.TipLarghezza.Mezzo
                        W = Larghezza \ 2
                    Case CDati.CCampo.TipLarghezza.Quarto
                        W = Larghezza \ 4
                    Case CDati.CCampo.TipLarghezza.Ottavo
                        W = Larghezza \ 8
                    Case Else
                        W = Larghezza
                End Select
                H = If(c.Campo.Altezza > 0, c.Campo.Altezza, AltezzaCampo)
            End If
            ' A field that does not fit in what is left of the line starts a new line.
            If X > Spazio AndAlso X + W > Spazio + Larghezza + 1 Then
                X = Spazio
                Y += AltezzaRiga + Spazio
                AltezzaRiga = 0
            End If
            c.SetBounds(X, Y, W - Spazio, H)
            X += W
            If H > AltezzaRiga Then AltezzaRiga = H
        Next
        AltezzaMassima = Y + AltezzaRiga + Spazio * 2
        PannelloContenitore.Height = AltezzaMassima
        PannelloContenitore.Width = Larghezza + Spazio * 2
        PannelloContenitore.ResumeLayout()
    End Sub

    Private Sub Contenitore_Resize(sender As Object, e As EventArgs) Handles Contenitore.Resize
        If UBound(ElencoCampiLocali) > 0 Then AllineaCampi()
    End Sub

End Class
