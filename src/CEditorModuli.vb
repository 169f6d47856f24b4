''' <summary>
''' The modules panel of the options page: one row per so_forms row in menu order (ind). The
''' label and the menu group can be changed and the rows moved up and down; the permission is
''' shown as category names and edited in the users panel's permission tree, which reloads this
''' panel afterwards.
''' </summary>
Partial Friend Class CEditorModuli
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

    ''' <summary>Loads the modules (so_forms) into the grid, in menu order.</summary>
    Friend Function CaricaModuli(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Columns and buttons are built only on the first call; later calls only reload the data.
            If CTabella1.VistaGriglia.Columns.Count = 0 Then
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella1.VistaGriglia.OptionsCustomization.AllowFilter = False
                ' The rows keep their menu order, which the up and down buttons change.
                CTabella1.VistaGriglia.OptionsCustomization.AllowSort = False

                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Aggiungi) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Elimina) = False
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Su) = True
                CTabella1.VisualizzaBottone(CTabella.TipoBottone.Giu) = True
                CTabella1.SelezioneMultipla = False

                Dim Colonna As DevExpress.XtraGrid.Columns.GridColumn
                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "formlabel", MMain.NT.TR("LABEL"), 250, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "formgroup", MMain.NT.TR("GROUP"), 150, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablename", MMain.NT.TR("TABLE"), 150, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo), False, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""
                Colonna.OptionsColumn.FixedWidth = True

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella1.VistaGriglia, CTabella1, New CDati.CCampo(CDati.TipoCampo.CategorieUtenti, "tdisplayable", MMain.NT.TR("DISPLAYABLE"), 120, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreDisattivatoCampo), False, errore, False)
                If IsNothing(Colonna) Then Return False
                Colonna.ToolTip = ""
            End If

            ' Deleted modules (eli<>0) are left out, as in the menu.
            Dim Tabella As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_forms WHERE eli=0 ORDER BY ind")
            If IsNothing(Tabella) Then Throw New Exception(MMain.NT.TR("NODBCORRECT"))

            ' The mask is shown as the names of its categories, in an unbound text column.
            Tabella.Columns.Add("tdisplayable", GetType(String))
            For Each Riga As DataRow In Tabella.Rows
                Riga("tdisplayable") = MMain.DB.GeneraStringaCategorieUtenti(MMain.NT.Sistema, MMain.DB.ControllaNull(Tabella.Columns("displayable"), Riga("displayable")))
            Next
            CTabella1.TabellaDati = Tabella
        Catch ex As Exception
            errore.CodiceErrore = "E280"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the changed label, group and order back to so_forms (permission, type and param set
    ''' elsewhere are kept), then reloads the table cache and rebuilds the menu.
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
                Using Cmd As New OleDb.OleDbCommand("UPDATE so_forms SET formlabel=?, formgroup=?, ind=?, tid=?, ut=? WHERE gguid=?", Sistema.CN)
                    Cmd.Parameters.AddWithValue("@l", Riga("formlabel").ToString)
                    Cmd.Parameters.AddWithValue("@gr", Riga("formgroup").ToString)
                    Cmd.Parameters.AddWithValue("@i", CInt(MMain.DB.ControllaNull(Riga.Table.Columns("ind"), Riga("ind"))))
                    Cmd.Parameters.AddWithValue("@tid", Riga("tid"))
                    Cmd.Parameters.AddWithValue("@ut", Sistema.NomeUtente)
                    Cmd.Parameters.AddWithValue("@g", Riga("gguid").ToString)
                    Cmd.ExecuteNonQuery()
                End Using
                If Sistema.Cloud Then MMain.DB.SalvainSyncBOX(Sistema, "so_forms", Riga("gguid").ToString, 0)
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
            errore.CodiceErrore = "E281"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function
End Class
