''' <summary>
''' The Lua scripts panel of the options page: the so_scriptslua rows (name, table, event type),
''' a double click opens the script in the Lua editor; added, changed and deleted rows are saved
''' by Salva, which then reloads the scripts the system runs.
''' </summary>
Partial Friend Class CEditorScriptLUA
    Implements IOpzioni

    ''' <summary>When True the next load also rebuilds the grid's columns.</summary>
    Friend Property PrimoCaricamento As Boolean = True

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        AddHandler CTabella1.VistaGriglia.DoubleClick, AddressOf VistaGriglia_DoubleClick
    End Sub

    ''' <summary>True when a row is flagged NN or the grid reports changes.</summary>
    Friend ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            If IsNothing(CTabella1.TabellaDati) Then Return False
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                If Riga.RowState <> DataRowState.Deleted AndAlso Riga("NN") = True Then Return True
            Next
            Return CTabella1.MODATT
        End Get
    End Property

    ''' <summary>Loads the Lua scripts (so_scriptslua) into the grid.</summary>
    Friend Function CaricaScript(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            If PrimoCaricamento OrElse CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.Columns.Clear()
                For Each Colonna As Object() In {New Object() {CDati.TipoCampo.Testo, "scriptname", "NAME", 200},
                                                 New Object() {CDati.TipoCampo.Testo, "tablename", "TABLE", 150},
                                                 New Object() {CDati.TipoCampo.NumeroIntero, "scripttype", "TYPE", 80}}
                    Dim Campo As New CDati.CCampo(CType(Colonna(0), CDati.TipoCampo), CStr(Colonna(1)), MMain.NT.TR(CStr(Colonna(2))), CInt(Colonna(3)), MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna)
                    If IsNothing(MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, Campo, True, errore, False)) Then Return False
                Next
                PrimoCaricamento = False
            End If
            CTabella1.TabellaDati = MMain.NT.Sistema.Tabella("SELECT * FROM so_scriptslua WHERE eli=0 ORDER BY tablename, scriptname")
            ' A new script runs on this client (scriptclient bit 1) for every user category, as the start loads them (CSistema.ProcedureInizio).
            CTabella1.TabellaDati.Columns("scriptclient").DefaultValue = 1
            CTabella1.TabellaDati.Columns("scriptenable").DefaultValue = -1
        Catch ex As Exception
            errore.CodiceErrore = "E274"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Writes the changed rows back to so_scriptslua, deletes the removed ones and reloads the scripts.</summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()
        Try
            CTabella1.VistaGriglia.CloseEditor()
            CTabella1.VistaGriglia.PostEditor()
            Dim Sistema As CSistema = MMain.NT.Sistema
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                If Riga.RowState = DataRowState.Deleted OrElse Riga("NN") <> True Then Continue For
                ' A row added in the grid (CTabella.AggiungiRiga) gets its key when it is first saved.
                If CStr(Riga("gguid")) = "" Then Riga("gguid") = MMain.DB.GGUIDCORTO()
                Riga("tid") = MMain.NT.NTID()
                Riga("ut") = Sistema.NomeUtente
                If Not MMain.DB.SalvaDatiRiga("so_scriptslua", Riga, Sistema, errore, Nothing, Sistema.Cloud) Then Return False
                Riga("NN") = False
            Next
            For Each Riga As DataRow In CTabella1.RigheEliminate
                If Not MMain.DB.EliminaDefinitivamenteLight(Sistema, "so_scriptslua", CStr(Riga("gguid")), errore) Then Return False
            Next
            CTabella1.RigheEliminate.Clear()
            CTabella1.MODATT = False
            Sistema.ProcedureInizio(MMain.NT.SuperU, errore)
        Catch ex As Exception
            errore.CodiceErrore = "E275"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A double click opens the row's script in the Lua editor.</summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        ' A row just added in the grid gets its key before the editor may save it.
        If CStr(Riga("gguid")) = "" Then Riga("gguid") = MMain.DB.GGUIDCORTO()
        Dim F As New FEditorScriptLUA
        F.Riga = Riga
        F.Show()
        F.aggiorna()
    End Sub
End Class
