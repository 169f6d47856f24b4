Imports DevExpress.XtraTab

''' <summary>
''' The grid of an additional (or rows) table in the mobile schema editor: one column per
''' visible field of the table, in field order; the user can move the columns, and Salva stores
''' the new order in the fields.
''' </summary>
Partial Friend Class CETabellaMobile
    Inherits UserControl

    ''' <summary>The editor this grid belongs to.</summary>
    Public Dettaglio As CEDettaglioMobile = Nothing
    ''' <summary>The tab page that shows the grid.</summary>
    Public PaginaTAB As XtraTabPage = Nothing
    ''' <summary>The editor page of the table (upper and lower sections around the grid).</summary>
    Public SezioneTabella As CESezioneTabella = Nothing
    ''' <summary>Names of the fields whose column was moved and is not saved yet.</summary>
    Public CampiModificati As New List(Of String)
    ''' <summary>The caption of the table's page.</summary>
    Public EtichettaTabella As String = ""
    ''' <summary>The definition of the table.</summary>
    Public TabellaDB As CDati.CTabellaDB = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Private _NomeTabella As String = ""
    ''' <summary>The table shown; setting another table loads its definition and builds its columns.</summary>
    Public Property NomeTabella As String
        Get
            Return _NomeTabella
        End Get
        Set(value As String)
            If value = _NomeTabella And Not IsNothing(TabellaDB) Then Exit Property
            _NomeTabella = value
            EtichettaTabella = MMain.NT.TRD(value)
            TabellaDB = MMain.DB.CreaCTabellaDB(MMain.NT.Sistema, value)
            CreaColonne()
        End Set
    End Property

    ''' <summary>
    ''' One column per field the user may see, in the fields' order; the column's Tag holds the
    ''' field.
    ''' </summary>
    Private Sub CreaColonne()
        VistaGriglia.Columns.Clear()
        CampiModificati.Clear()
        If IsNothing(TabellaDB) Then Exit Sub
        Dim Campi As New List(Of CDati.CCampo)
        For Each NomeCampo As String In TabellaDB.ListaCampi
            Dim Campo As CDati.CCampo = TabellaDB.Campi(NomeCampo)
            If Campo.Indice <> -10 AndAlso MMain.NT.NPER(Campo.Visualizzabile, MMain.NT.Sistema) Then Campi.Add(Campo)
        Next
        Campi.Sort(Function(x, y) x.Indice.CompareTo(y.Indice))
        For Each Campo As CDati.CCampo In Campi
            Dim Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, VistaGriglia, Nothing, Campo, False, MMain.Errore)
            If IsNothing(Colonna) Then
                MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the column order as the fields' Indice (10, 20, 30 ...) for every field whose
    ''' column moved, saves those fields and queues them for sync.
    ''' </summary>
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            If IsNothing(TabellaDB) Then Return True
            VistaGriglia.CloseEditor()
            For Each Colonna As DevExpress.XtraGrid.Columns.GridColumn In VistaGriglia.Columns
                ' A column is known by its field (Tag): a file or image column shows file_<field> or thumb_<field>.
                Dim NomeCampo As String = CType(Colonna.Tag, CDati.CCampo).NomeCampo
                If Not TabellaDB.Campi.ContainsKey(NomeCampo) Then Continue For
                If Colonna.VisibleIndex < 0 Then Continue For
                Dim Campo As CDati.CCampo = TabellaDB.Campi(NomeCampo)
                Dim Indice As Integer = (Colonna.VisibleIndex + 1) * 10
                If Campo.Indice <> Indice Then
                    Campo.Indice = Indice
                    If Not CampiModificati.Contains(Campo.NomeCampo) Then CampiModificati.Add(Campo.NomeCampo)
                End If
            Next
            For Each NomeCampo As String In New List(Of String)(CampiModificati)
                Dim Campo As CDati.CCampo = TabellaDB.Campi(NomeCampo)
                If Not MMain.DB.SalvaCampo(Campo, MMain.NT.Sistema, errore, False, False, False) Then Return False
                MMain.DB.SalvainSyncBOX(MMain.NT.Sistema, "so_fields", "*" & Campo.NomeTabella & "|" & Campo.NomeCampo, 0)
                CampiModificati.Remove(NomeCampo)
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E183"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
