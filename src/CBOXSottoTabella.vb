''' <summary>
''' The drop-down of a sub-table (lookup) field: a grid of the rows of the linked table, filtered
''' by the field's conditions; choosing a row copies its paired values ("ABBI") into the card or
''' the grid row.
''' </summary>
Partial Friend Class CBOXSottoTabella
    Inherits UserControl

    ''' <summary>The drop-down that hosts this box.</summary>
    Public Contenitore As ToolStripDropDown = Nothing
    ''' <summary>The lookup field.</summary>
    Public Property Campo As CDati.CCampoControllo = Nothing
    ''' <summary>The field control the choice is written to (a card field), if any.</summary>
    Public Property ControlloPadre As IControlloCampo = Nothing
    ''' <summary>The grid and row the choice is written to (a sub-table cell), if any.</summary>
    Public Property TabellaPadre As CTabella = Nothing
    Public Property RigaAttuale As DataRow = Nothing
    ''' <summary>Names of the fields already written by the current choice.</summary>
    Public CampiFatti As New List(Of String)
    ''' <summary>The conditions of the field by key ("[field]" or "{field}"), with their values ready for SQL.</summary>
    Public Condizioni As New Dictionary(Of String, String)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Writes the chosen row to the card or the grid row: the linked record's gguid into
    ''' "gguid_field", the first pairing of Abbinamenti (ABBI: JArray of {FROM template, TO field})
    ''' into the field itself, and every other pairing into its TO field, skipping the fields
    ''' already in CampiFatti. AggiornaCampi also shows the values in the card's field controls;
    ''' Conferma then runs the field-confirmed scripts of the card.
    ''' </summary>
    Public Sub SelezionataRiga(Riga As DataRow, Abbinamenti As Object, Tabella As DataTable, AggiornaCampi As Boolean, Conferma As Boolean)
        If IsNothing(Riga) Or IsNothing(Campo) Then Exit Sub
        ScriviValore("gguid_" & Campo.NomeCampo, Riga("gguid"), AggiornaCampi)
        Dim Elenco As Newtonsoft.Json.Linq.JArray = TryCast(Abbinamenti, Newtonsoft.Json.Linq.JArray)
        If Not IsNothing(Elenco) Then
            Dim Primo As Boolean = True
            For Each Abbinamento As Newtonsoft.Json.Linq.JToken In Elenco
                Dim Verso As String = Campo.NomeCampo
                If Not Primo AndAlso Not IsNothing(Abbinamento("TO")) Then Verso = MMain.NT.NPAR(Abbinamento("TO").ToString)
                Primo = False
                If CampiFatti.Contains(Verso) Then Continue For
                ScriviValore(Verso, MMain.DB.CreaAbbinamenti(MMain.NT.Sistema, Riga, Abbinamento("FROM").ToString, True), AggiornaCampi)
                CampiFatti.Add(Verso)
            Next
        End If
        If Conferma AndAlso Not IsNothing(ControlloPadre) AndAlso Not IsNothing(ControlloPadre.Dettaglio) Then
            MMain.NT.CampoConfermato(ControlloPadre.Dettaglio, ControlloPadre.ElencoCampi(Campo.NomeCampo))
        End If
    End Sub

    Private Sub ScriviValore(NomeCampo As String, Valore As Object, AggiornaCampi As Boolean)
        If Not IsNothing(ControlloPadre) AndAlso ControlloPadre.ElencoCampi.ContainsKey(NomeCampo) Then
            ControlloPadre.ElencoCampi(NomeCampo)(False) = Valore
            If AggiornaCampi AndAlso Not IsNothing(ControlloPadre.ElencoCampi(NomeCampo).Controllo) Then
                ControlloPadre.ElencoCampi(NomeCampo).Controllo(False) = Valore
            End If
        End If
        If Not IsNothing(TabellaPadre) AndAlso Not IsNothing(RigaAttuale) AndAlso RigaAttuale.Table.Columns.Contains(NomeCampo) Then
            TabellaPadre.VistaGriglia.BeginDataUpdate()
            RigaAttuale(NomeCampo) = Valore
            If RigaAttuale.Table.Columns.Contains("NN") Then RigaAttuale("NN") = True
            TabellaPadre.VistaGriglia.EndDataUpdate()
            TabellaPadre.ValoreScelto(RigaAttuale, NomeCampo)
        End If
    End Sub

    ''' <summary>
    ''' Reads into the grid the rows of the linked table (param "ntab") that meet the field's
    ''' condition (param "cond"), its [field] keys taking the current values of the card's fields
    ''' and its other keys their values in Condizioni.
    ''' </summary>
    Public Function CaricaRighe(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim NomeTabella As String = CStr(Campo.Parametri("ntab"))
            Dim SQL As String = "SELECT * FROM " & NomeTabella & " WHERE eli=0 AND arc<9000"
            If Campo.Parametri.ContainsKey("cond") AndAlso CStr(Campo.Parametri("cond")) <> "" Then
                Dim Cond As String = CStr(Campo.Parametri("cond"))
                For Each Chiave As String In New List(Of String)(Condizioni.Keys)
                    Dim NomeCampo As String = Chiave.Trim("["c, "]"c)
                    If Chiave.StartsWith("[") AndAlso Not IsNothing(ControlloPadre) AndAlso ControlloPadre.ElencoCampi.ContainsKey(NomeCampo) Then
                        Condizioni(Chiave) = MMain.DB.PreparaCampoXSQL(ControlloPadre.ElencoCampi(NomeCampo).TipoCampo, MMain.NT.Sistema.TipoDB, ControlloPadre.ElencoCampi(NomeCampo)(False))
                    End If
                    If Not IsNothing(Condizioni(Chiave)) Then Cond = Replace(Cond, Chiave, Condizioni(Chiave))
                Next
                SQL &= " AND (" & Cond & ")"
            End If
            Dim Righe As DataTable = MMain.NT.Sistema.Tabella(SQL & " ORDER BY ind")
            If IsNothing(Righe) Then Throw New Exception(MMain.NT.TR("NOTABLE") & " " & NomeTabella)
            If IsNothing(Griglia.DataSource) AndAlso Not MMain.DB.GeneraGrigliaDati(MMain.NT.Sistema, NomeTabella, VistaGriglia, False, errore) Then Return False
            Griglia.DataSource = Righe
        Catch ex As Exception
            errore.CodiceErrore = "E394"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A left click on a row chooses it: its values go to the card or the grid row, and the box closes.</summary>
    Private Sub VistaGriglia_MouseDown(sender As Object, e As MouseEventArgs) Handles VistaGriglia.MouseDown
        Dim Info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = VistaGriglia.CalcHitInfo(New Point(e.X, e.Y))
        If e.Button <> MouseButtons.Left OrElse Not Info.InRowCell OrElse VistaGriglia.IsFilterRow(Info.RowHandle) Then Exit Sub
        CampiFatti.Clear()
        SelezionataRiga(VistaGriglia.GetDataRow(Info.RowHandle), If(Campo.Parametri.ContainsKey("ABBI"), Campo.Parametri("ABBI"), Nothing), Griglia.DataSource, True, True)
        If Not IsNothing(Contenitore) Then Contenitore.Close()
    End Sub

    ''' <summary>
    ''' Forgets the rows read with the old conditions, so the next opening reads them again.
    ''' </summary>
    Public Sub ResetAbbinamenti()
        Griglia.DataSource = Nothing
        CampiFatti.Clear()
    End Sub

End Class
