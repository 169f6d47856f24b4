''' <summary>
''' The VB scripts panel of the options page: the so_scripts rows (name, table, event type); a
''' double click opens the script in the script editor (FEditorScript), which saves its row through
''' SalvaRiga. Added, changed and deleted rows are saved by Salva, which then recompiles the scripts
''' the system runs.
''' </summary>
Partial Friend Class CEditorScript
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

    ''' <summary>Loads the VB scripts (so_scripts) into the grid.</summary>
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
            CTabella1.TabellaDati = MMain.NT.Sistema.Tabella("SELECT * FROM so_scripts WHERE eli=0 ORDER BY tablename, scriptname")
        Catch ex As Exception
            errore.CodiceErrore = "E273L"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Writes the changed rows back to so_scripts, deletes the removed ones and recompiles the scripts.</summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()
        Try
            CTabella1.VistaGriglia.CloseEditor()
            CTabella1.VistaGriglia.PostEditor()
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                If Riga.RowState = DataRowState.Deleted OrElse Riga("NN") <> True Then Continue For
                If Not SalvaRiga(Riga, errore) Then Return False
            Next
            For Each Riga As DataRow In CTabella1.RigheEliminate
                If Not MMain.DB.EliminaDefinitivamenteLight(MMain.NT.Sistema, "so_scripts", CStr(Riga("gguid")), errore) Then Return False
            Next
            CTabella1.RigheEliminate.Clear()
            CTabella1.MODATT = False
            MMain.NT.Sistema.ProcedureInizio(MMain.NT.SuperU, errore)
        Catch ex As Exception
            errore.CodiceErrore = "E273V"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Saves one so_scripts row with a new tid and the current user, and clears its NN flag.</summary>
    Public Function SalvaRiga(Riga As DataRow, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' A row added in the grid (CTabella.AggiungiRiga) gets its key when it is first saved.
            If CStr(Riga("gguid")) = "" Then Riga("gguid") = MMain.DB.GGUIDCORTO()
            Riga("tid") = MMain.NT.NTID()
            Riga("ut") = MMain.NT.Sistema.NomeUtente
            If Not MMain.DB.SalvaDatiRiga("so_scripts", Riga, MMain.NT.Sistema, errore, Nothing, MMain.NT.Sistema.Cloud) Then Return False
            Riga("NN") = False
        Catch ex As Exception
            errore.CodiceErrore = "E273"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A double click opens the row's script in the script editor.</summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        ' A row just added in the grid gets its key before the editor may save it.
        If CStr(Riga("gguid")) = "" Then Riga("gguid") = MMain.DB.GGUIDCORTO()
        Dim F As New FEditorScript
        F.CEditor = Me
        F.Riga = Riga
        F.Show()
    End Sub
End Class
