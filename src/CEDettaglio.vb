Imports DevExpress.XtraTab

''' <summary>
''' The layout editor of a form schema (the CDettaglio card): pages of rows (CERiga) of cells
''' (CECella) holding the placed fields (IECampo), with move, field and cell menus.
''' </summary>
Partial Friend Class CEDettaglio
    Inherits UserControl

    ''' <summary>One page of the edited form: its tab page, its layout and its rows.</summary>
    Friend Class CETab
        Public Property Pagina As XtraTabPage = Nothing
        Public Property LA As TableLayoutPanel = Nothing
        Public Property Dettaglio As CEDettaglio = Nothing
        Public Righe As New List(Of CERiga)
    End Class

    ''' <summary>The pages of the edited form.</summary>
    Public Tabs As New List(Of CETab)
    ''' <summary>True when the layout was changed and is not saved yet.</summary>
    Public MODATT As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Moves a placed field one place up in its cell.</summary>
    Public Sub SpostaSU(Campo As IECampo)
        Sposta(Campo, -1)
    End Sub

    ''' <summary>Moves a placed field one place down in its cell.</summary>
    Public Sub SpostaGIU(Campo As IECampo)
        Sposta(Campo, 1)
    End Sub

    Private Sub Sposta(Campo As IECampo, Direzione As Integer)
        Dim Cella As CECella = Campo.Cella
        If IsNothing(Cella) Then Exit Sub
        Dim i As Integer = Cella.Controlli.IndexOf(Campo)
        Dim j As Integer = i + Direzione
        If i < 0 Or j < 0 Or j >= Cella.Controlli.Count Then Exit Sub
        Cella.Controlli(i) = Cella.Controlli(j)
        Cella.Controlli(j) = Campo
        Cella.Allinea()
        MODATT = True
    End Sub

    ''' <summary>Opens the menu of a placed field: move up, move down, remove.</summary>
    Public Sub CreaMenuCampo(Campo As CEEtichetta)
        MMain.FM.ResettaPopMenu()
        AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("UP"), {"SU", Campo}, My.Resources.Resources.su_18_black, True).ItemClick, AddressOf PremoBottonePOP
        AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("DOWN"), {"GIU", Campo}, My.Resources.Resources.giu_18_black, True).ItemClick, AddressOf PremoBottonePOP
        AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("DELETE"), {"RIMUOVI", Campo}, My.Resources.Resources.trash_can32, True).ItemClick, AddressOf PremoBottonePOP
        MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
        MMain.FM.PM.ShowPopup(Control.MousePosition)
    End Sub

    ''' <summary>Opens the menu of a cell: its background colour.</summary>
    Public Sub CreaMenuCella(Cella As CECella)
        MMain.FM.ResettaPopMenu()
        AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("BACKCOLORFIELD"), {"SFONDOCELLA", Cella}, My.Resources.Resources.page_color32, True).ItemClick, AddressOf PremoBottonePOP
        MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
        MMain.FM.PM.ShowPopup(Control.MousePosition)
    End Sub

    Public Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Try
            Select Case CStr(e.Item.Tag(0))
                Case "SU"
                    SpostaSU(e.Item.Tag(1))
                Case "GIU"
                    SpostaGIU(e.Item.Tag(1))
                Case "RIMUOVI"
                    Dim Campo As CEEtichetta = e.Item.Tag(1)
                    Dim Cella As CECella = Campo.Cella
                    Cella.Controlli.Remove(Campo)
                    Campo.Parent.Controls.Remove(Campo)
                    Cella.Allinea()
                    MODATT = True
                Case "SFONDOCELLA"
                    Dim Cella As CECella = e.Item.Tag(1)
                    Dim Dialogo As New ColorDialog With {.Color = Cella.ColoreSfondo}
                    If Dialogo.ShowDialog() <> DialogResult.Cancel Then
                        Cella.ColoreSfondo = Dialogo.Color
                        MODATT = True
                    End If
            End Select
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>Writes the edited layout back to the form schema.</summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

End Class
