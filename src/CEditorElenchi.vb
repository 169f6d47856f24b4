''' <summary>
''' The lists panel of the options page: one row per so_lists row, with its name (which can be
''' changed) and its values. The values are edited with the list editor of the list fields, which
''' reloads this panel afterwards.
''' </summary>
Partial Friend Class CEditorElenchi
    Implements IOpzioni

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        CTabella1.Sfondo = MMain.NT.ColoreSfondo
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

    ''' <summary>When True the next load also rebuilds the grid's columns.</summary>
    Friend Property PrimoCaricamento As Boolean = True

    ''' <summary>Loads the value lists (so_lists) into the grid.</summary>
    Friend Function CaricaElenchi(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            If PrimoCaricamento OrElse CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.Columns.Clear()
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowFilter = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowSort = False

                ' Lists are made with the fields that use them, not here.
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Su) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Giu) = False
                CTabella1.SelezioneMultipla = False

                Dim Colonna As DevExpress.XtraGrid.Columns.GridColumn
                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "listname", MMain.NT.TR("LIST"), 200, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""
                Colonna.OptionsColumn.FixedWidth = True

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tvalori", MMain.NT.TR("VALUE"), 400, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo), False, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""
                PrimoCaricamento = False
            End If

            Dim Tabella As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_lists WHERE eli=0 ORDER BY listname")
            If IsNothing(Tabella) Then Throw New Exception(MMain.NT.TR("NODBCORRECT"))

            ' The values ("v" of each item of the param "values" array, as the list fields read
            ' them) are shown in an unbound text column, separated by commas.
            Tabella.Columns.Add("tvalori", GetType(String))
            For Each Riga As DataRow In Tabella.Rows
                Dim Valori As New List(Of String)
                For Each Voce As Dictionary(Of String, Object) In MMain.DB.RecuperaElenco(CStr(Riga("gguid")), MMain.NT.Sistema, errore)
                    If Voce.ContainsKey("v") AndAlso Not IsNothing(Voce("v")) Then Valori.Add(Voce("v").ToString)
                Next
                If errore.CodiceErrore <> "" Then Return False
                Riga("tvalori") = Join(Valori.ToArray, ", ")
            Next
            CTabella1.TabellaDati = Tabella
        Catch ex As Exception
            errore.CodiceErrore = "E282"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the changed names back to so_lists (only the name, so values saved meanwhile by the
    ''' list editor are kept), queuing each list for sync on a cloud database.
    ''' </summary>
    Friend Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva
        errore.Reset()
        Try
            ' Close and post the active editor so the value being typed reaches the DataTable.
            CTabella1.VistaGriglia.CloseEditor()
            CTabella1.VistaGriglia.PostEditor()
            If IsNothing(CTabella1.TabellaDati) Then Return True

            Dim Sistema As CSistema = MMain.NT.Sistema
            For Each Riga As DataRow In CTabella1.TabellaDati.Rows
                If Riga.RowState = DataRowState.Deleted OrElse Riga("NN") <> True Then Continue For
                Riga("tid") = MMain.NT.NTID()
                Using Cmd As New OleDb.OleDbCommand("UPDATE so_lists SET listname=?, tid=?, ut=? WHERE gguid=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@n", Riga("listname").ToString)
                    Cmd.Parameters.AddWithValue("@tid", Riga("tid"))
                    Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@g", Riga("gguid").ToString)
                    Cmd.ExecuteNonQuery()
                End Using
                If Sistema.Cloud Then MMain.DB.SalvainSyncBOX(Sistema, "so_lists", Riga("gguid").ToString, 0)
                ' Cleared only after the UPDATE succeeds, so a failing row stays flagged.
                Riga("NN") = False
            Next
            CTabella1.MODATT = False
        Catch ex As Exception
            errore.CodiceErrore = "E283"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
End Class
