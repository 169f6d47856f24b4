''' <summary>
''' The tables panel of the options page: one row per so_tables row, whose label can be changed.
''' The permission masks are shown as category names; they are edited in the users panel's
''' permission tree, which reloads this panel afterwards.
''' </summary>
Partial Friend Class CEditorTabelle
    Implements IOpzioni

    ''' <summary>The permission columns of so_tables with their caption keys, in grid order.</summary>
    Private Shared ReadOnly ColonnePermessi As String()() = {({"displayable", "DISPLAYABLE"}), ({"editable", "EDITABLE"}), ({"eliminable", "ELIMINATED"}),
                                                             ({"syncyes", "SYNCFORALL"}), ({"syncsel", "TABLESYNCSEL"})}

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        CTabella1.Sfondo = MMain.NT.ColoreSfondo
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

    ''' <summary>Loads the tables (so_tables) into the grid.</summary>
    Friend Function CaricaTabelle(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Columns and buttons are built only on the first call; later calls only reload the data.
            If CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowFilter = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowSort = False

                ' Tables are made and removed with their structure (templates, packets), not here.
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Su) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Giu) = False
                CTabella1.SelezioneMultipla = False

                Dim Colonna As DevExpress.XtraGrid.Columns.GridColumn
                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablename", MMain.NT.TR("TABLE"), 200, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo), False, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""
                Colonna.OptionsColumn.FixedWidth = True

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablelabel", MMain.NT.TR("LABEL"), 250, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""

                For Each Permesso As String() In ColonnePermessi
                    Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.CategorieUtenti, "t" & Permesso(0), MMain.NT.TR(Permesso(1)), 120, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo), False, errore, False)
                    If IsNothing(Colonna) Then Return False
                    Colonna.ToolTip = ""
                Next
            End If

            Dim Tabella As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_tables WHERE eli=0 ORDER BY tablename")
            If IsNothing(Tabella) Then Throw New Exception(MMain.NT.TR("NODBCORRECT"))

            ' The masks are shown as the names of their categories, in unbound text columns.
            For Each Permesso As String() In ColonnePermessi
                Tabella.Columns.Add("t" & Permesso(0), GetType(String))
            Next
            For Each Riga As DataRow In Tabella.Rows
                For Each Permesso As String() In ColonnePermessi
                    Riga("t" & Permesso(0)) = MMain.DB.GeneraStringaCategorieUtenti(MMain.NT.Sistema, MMain.DB.ControllaNull(Tabella.Columns(Permesso(0)), Riga(Permesso(0))))
                Next
            Next
            CTabella1.TabellaDati = Tabella
        Catch ex As Exception
            errore.CodiceErrore = "E276"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the changed labels back to so_tables (only the label, so permissions set meanwhile
    ''' in the tree are kept), queues each table for sync, then reloads the table cache and the menu.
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
                Using Cmd As New OleDb.OleDbCommand("UPDATE so_tables SET tablelabel=?, tid=?, ut=? WHERE gguid=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@l", Riga("tablelabel").ToString)
                    Cmd.Parameters.AddWithValue("@tid", Riga("tid"))
                    Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@g", Riga("gguid").ToString)
                    Cmd.ExecuteNonQuery()
                End Using
                ' Tables are queued by name with a "*" prefix, as the permission tree does.
                MMain.DB.SalvainSyncBOX(Sistema, "so_tables", "*" & Riga("tablename").ToString, 0)
                ' Cleared only after the UPDATE succeeds, so a failing row stays flagged.
                Riga("NN") = False
            Next

            MMain.DB.ElencoTabelleDB.Clear()
            If Not MMain.DB.CaricaTabelleBase(Sistema, errore) Then Return False

            ' Errors from the silent sync are swallowed, so the menu is still rebuilt.
            Try
                MMain.FM.SincronizzaSilenzioso()
            Catch ex As Exception

            End Try

            If Not MMain.FM.GeneraMenu(False, errore) Then Return False
            CTabella1.MODATT = False
        Catch ex As Exception
            errore.CodiceErrore = "E277"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A double click on a table opens the mobile schema editor of that table as a page of the main window; closing it comes back here.</summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) Then Exit Sub
        Dim Editor As New CEDettaglioMobile With {.Dock = DockStyle.Fill}
        Editor.TABPrecedente = MMain.FM.ContenitoreTAB.SelectedTabPage
        Editor.PaginaTAB = MMain.FM.ContenitoreTAB.TabPages.Add
        Editor.PaginaTAB.Controls.Add(Editor)
        ' The table's saved layout for the editor's permission and view opens in place of the default one.
        Dim Schema As DataTable = MMain.NT.Sistema.Tabella("SELECT gguid, schemename FROM so_schemesmo WHERE tablename=? AND displayable=? AND schemetype=?", CStr(Riga("tablename")), Editor.Permesso, CInt(Editor.Visualizzazione))
        If Not IsNothing(Schema) AndAlso Schema.Rows.Count > 0 Then
            Editor.GGUIDSchemaMobile = CStr(Schema.Rows(0)("gguid"))
            Editor.NomeSchemaMobile = Schema.Rows(0)("schemename").ToString
        End If
        Editor.NomeTabella = CStr(Riga("tablename"))
        MMain.FM.ContenitoreTAB.SelectedTabPage = Editor.PaginaTAB
    End Sub
End Class
