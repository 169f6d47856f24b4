Imports System.Data.OleDb
Imports DevExpress.XtraTab
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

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

    ''' <summary>The form schema edited (so_schemes gguid; "" until it is first saved) and its table.</summary>
    Public GGUIDSchema As String = ""
    Public NomeTabella As String = ""

    ''' <summary>
    ''' Writes the edited layout back to the form schema (so_schemes.schemetable), as the field list
    ''' the schema card reads: for each placed field, page by page, row by row and cell by cell,
    ''' {NC, IND (10, 20 ...), PAN (the page's panel: its Tag, or "" for the first page and its
    ''' caption for the others), LAB (the caption), STYLE {H (the height, when set)}}. A schema not
    ''' saved before gets a new row. Then the cloud is synced.
    ''' </summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim Voci As New JArray
            Dim Indice As Integer = 0
            For i As Integer = 0 To Tabs.Count - 1
                Dim Tab As CETab = Tabs(i)
                Dim Pannello As String = ""
                If Not IsNothing(Tab.Pagina) Then
                    If TypeOf Tab.Pagina.Tag Is String Then
                        Pannello = CStr(Tab.Pagina.Tag)
                    ElseIf i > 0 Then
                        Pannello = Tab.Pagina.Text
                    End If
                End If
                For Each Riga As CERiga In Tab.Righe
                    For Each Cella As CECella In Riga.Celle
                        For Each Controllo As IECampo In Cella.Controlli
                            If Not TypeOf Controllo Is CEEtichetta Then Continue For
                            Dim Etichetta As CEEtichetta = Controllo
                            If IsNothing(Etichetta.Campo) Then Continue For
                            Indice += 10
                            Dim Stile As New JObject
                            If Etichetta.AltezzaControllo <> -1 Then Stile.Add("H", Etichetta.AltezzaControllo)
                            Voci.Add(New JObject From {{"NC", Etichetta.Campo.NomeCampo}, {"IND", Indice}, {"PAN", Pannello}, {"LAB", Etichetta.Etichetta}, {"STYLE", Stile}})
                        Next
                    Next
                Next
            Next

            Dim Sistema As CSistema = MMain.NT.Sistema
            If GGUIDSchema = "" Then
                Dim Nuovo As String = Guid.NewGuid.ToString
                Using Cmd As New OleDbCommand("INSERT INTO so_schemes (gguid,ind,utc,tidc,tablename,eli,arc) VALUES (?,?,?,?,?,0,0)", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@p0", Nuovo)
                    Cmd.Parameters.AddWithValue("@p1", MMain.DB.RecuperaIND("so_schemes", Sistema))
                    Cmd.Parameters.AddWithValue("@p2", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@p3", MMain.NT.NTID)
                    Cmd.Parameters.AddWithValue("@p4", NomeTabella)
                    Cmd.ExecuteNonQuery()
                End Using
                GGUIDSchema = Nuovo
            End If
            Using Cmd As New OleDbCommand("UPDATE so_schemes SET tid=?,ut=?,schemetable=?,schemename=? WHERE gguid=?", Sistema.CN)
                Cmd.Parameters.AddWithValue("@p0", MMain.NT.NTID)
                Cmd.Parameters.AddWithValue("@p1", Sistema.NomeUtente)
                Cmd.Parameters.AddWithValue("@p2", JsonConvert.SerializeObject(Voci))
                Cmd.Parameters.AddWithValue("@p3", Label1.Text)
                Cmd.Parameters.AddWithValue("@p4", GGUIDSchema)
                Cmd.ExecuteNonQuery()
            End Using

            MMain.FM.SincronizzaSilenzioso()
            MODATT = False
        Catch ex As Exception
            errore.CodiceErrore = "E182"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
