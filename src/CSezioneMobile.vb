Imports DevExpress.XtraTab

''' <summary>
''' A section of a mobile card (CDettaglioMobile): the field controls of one panel, laid out by
''' their width (full, half, quarter, eighth) or one per line for a vertical-grid section.
''' </summary>
Partial Friend Class CSezioneMobile
    Inherits UserControl

    ''' <summary>The card this section belongs to.</summary>
    Public Dettaglio As CDettaglioMobile = Nothing
    ''' <summary>The panel name of its fields ("" main, "-2" top of a document, "-4" lower detail, or a name).</summary>
    Public Pannello As String = ""
    ''' <summary>The index of the panel among panels of the same name.</summary>
    Public IndicePannello As Integer = 0
    ''' <summary>True for a section shown as a vertical grid: one field per line.</summary>
    Public GrigliaVerticale As Boolean = False
    ''' <summary>The tab page the section is shown in.</summary>
    Public PaginaTAB As XtraTabPage = Nothing
    ''' <summary>The fields of the section, in their order.</summary>
    Public Campi As New List(Of CDati.CCampoControllo)
    ''' <summary>The height the section needs to show all its fields.</summary>
    Public AltezzaMassima As Integer = 0

    Private Const AltezzaCampo As Integer = 55
    Private Const AltezzaImmagine As Integer = 150
    Private Const AltezzaRigaGriglia As Integer = 28
    Private Const Spazio As Integer = 4

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Places the field controls left to right by their width, wrapping to a new line when the
    ''' width is used up, and sets AltezzaMassima to the height they take.
    ''' </summary>
    Public Sub AllineaCampi()
        Dim Larghezza As Integer = Contenitore.ClientSize.Width - Spazio * 2
        If Larghezza < 100 Then Larghezza = 100
        Dim X As Integer = Spazio
        Dim Y As Integer = Spazio
        Dim AltezzaRiga As Integer = 0
        PannelloContenitore.SuspendLayout()
        For Each Campo As CDati.CCampoControllo In Campi
            Dim c As Control = TryCast(Campo.Controllo, Control)
            ' A control hidden on purpose takes no room; while the section itself is hidden (a page
            ' not shown) every control reads as hidden, so none is skipped then.
            If IsNothing(c) OrElse (Me.Visible AndAlso Not c.Visible) Then Continue For
            Dim W As Integer
            Dim H As Integer
            If GrigliaVerticale Then
                W = Larghezza
                H = AltezzaRigaGriglia
            Else
                Select Case Campo.Larghezza
                    Case CDati.CCampo.TipLarghezza.Mezzo
                        W = Larghezza \ 2
                    Case CDati.CCampo.TipLarghezza.Quarto
                        W = Larghezza \ 4
                    Case CDati.CCampo.TipLarghezza.Ottavo
                        W = Larghezza \ 8
                    Case Else
                        W = Larghezza
                End Select
                If Campo.Altezza > 0 Then
                    H = Campo.Altezza
                ElseIf Campo.TipoCampo = CDati.TipoCampo.Immagine Or Campo.TipoCampo = CDati.TipoCampo.Firma Or Campo.TipoCampo = CDati.TipoCampo.TabellaAggiuntiva Then
                    H = AltezzaImmagine
                Else
                    H = AltezzaCampo
                End If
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

    Private Sub Contenitore_Resize(sender As Object, e As EventArgs) Handles Contenitore.Resize, Me.VisibleChanged
        If Campi.Count > 0 Then AllineaCampi()
    End Sub

End Class
