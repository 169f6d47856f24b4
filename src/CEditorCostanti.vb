''' <summary>
''' Lets the user edit rows of the so_constant table in the grid hosted by CTabella2 and write them
''' back. CaricaCostanti builds the key, value and description columns once and loads the rows with
''' eli=0 in ind order, and the AGGIORNA button reloads the same query. Salva inserts a record for
''' each row that has no stored gguid and issues an UPDATE for every row flagged in column NN. It
''' then removes the rows listed in CTabella2.RigheEliminate and reloads the constant list. MODATT
''' reports pending work from the NN flags or from CTabella2.MODATT, and Salva clears both as it
''' succeeds.
''' </summary>
Friend Class CEditorCostanti
    Implements IOpzioni

    Public ReadOnly Property MODATT() As Boolean Implements IOpzioni.MODATT
        Get
            ' A single row still flagged in NN is enough: with one flagged row among ten, True is
            ' returned without consulting CTabella2.MODATT.
            For Each Riga As DataRow In CTabella2.TabellaDati.Rows
                If Riga("NN") = True Then
                    Return True
                End If
            Next
            If CTabella2.MODATT = True Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        ' The same colour is handed to CTabella2 so that the grid area matches the form
        ' background.
        CTabella2.Sfondo = MMain.NT.ColoreSfondo

    End Sub

    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva

        errore.Reset()
        Try
            ' Closing and posting the editor moves a value still being typed into the DataTable
            ' before the loop reads it; otherwise the last edited cell would be left out of the
            ' UPDATE.
            CTabella2.VistaGriglia.CloseEditor()
            CTabella2.VistaGriglia.PostEditor()

            Dim Tabella As DataTable = CTabella2.Griglia.DataSource
            Dim Query As String = ""
            Dim Colonne As New List(Of String)
            For Each Riga As DataRow In Tabella.Rows
                ' Fields of a Deleted DataRow cannot be read, so these rows are skipped here and
                ' removed through RigheEliminate below.
                If Riga.RowState <> DataRowState.Deleted Then
                    '*** Se la riga non e' ancora stata inserita
                    If Riga("gguid") = "" Or Len(Riga("gguid")) = 6 Then
                        ' A row whose gguid is empty or six characters long gets a new record
                        ' holding only ind, the user and tidc. Setting NN here makes the UPDATE
                        ' below fill in the remaining columns in the same pass.
                        Riga("NN") = True
                        Dim gguid As String
                        gguid = Guid.NewGuid.ToString
                        If MMain.NT.Sistema.EseguiSQL("INSERT INTO so_constant(gguid,ind,utc,tidc) VALUES ('" & gguid & "'," & Riga("ind") & ",'" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "'," & MMain.NT.NTID() & ")", errore, "270", False) = False Then
                            Return False
                        End If
                        ' The gguid is stored only after the insert succeeds, and the UPDATE's
                        ' WHERE clause matches on it. If the insert fails, the method returns with
                        ' NN already True, so MODATT still reports the change.
                        Riga("gguid") = gguid
                    End If
                    If Riga("NN") = True Then
                        ' Each written row receives a new tid from NTID(), and the same value goes
                        ' into the UPDATE.
                        Riga("tid") = MMain.NT.NTID()
                        Query = "UPDATE so_constant SET tid=" & Riga("tid") & ","
                        Query &= "eli=" & Riga("eli").ToString & ","
                        Query &= "arc=" & Riga("arc").ToString & ","
                        Query &= "ind=" & Riga("ind").ToString & ","
                        Query &= "ut='" & MMain.NT.CONVAP(MMain.NT.Sistema.NomeUtente) & "',"
                        Query &= "uta='" & MMain.NT.CONVAP(Riga("uta").ToString) & "',"
                        Query &= "gguidp='" & MMain.NT.CONVAP(Riga("gguidp").ToString) & "',"
                        Query &= "exp='" & MMain.NT.CONVAP(Riga("exp").ToString) & "',"
                        Query &= "tap='" & MMain.NT.CONVAP(Riga("tap").ToString) & "',"
                        Query &= "dsp='" & MMain.NT.CONVAP(Riga("dsp").ToString) & "',"
                        Query &= "dsc='" & MMain.NT.CONVAP(Riga("dsc").ToString) & "',"
                        ' Like eli, arc and ind, dsq1 and dsq2 are concatenated without quotes, so
                        ' their text must form a valid numeric literal; an empty value makes
                        ' EseguiSQL fail and Salva return False.
                        Query &= "dsq1=" & Riga("dsq1").ToString & ","
                        Query &= "dsq2=" & Riga("dsq2").ToString & ","
                        Query &= "constantdescription='" & MMain.NT.CONVAP(Riga("constantdescription").ToString) & "',"
                        Query &= "constantkey='" & MMain.NT.CONVAP(Riga("constantkey").ToString) & "',"
                        Query &= "constantvalue='" & MMain.NT.CONVAP(Riga("constantvalue").ToString) & "' WHERE gguid='" & MMain.NT.CONVAP(Riga("gguid").ToString) & "'"
                        If MMain.NT.Sistema.EseguiSQL(Query, errore, "271", False) = False Then
                            Return False
                        End If
                        ' NN is cleared only after a successful UPDATE. A failure partway through
                        ' leaves the earlier rows saved and unflagged, while the later rows stay
                        ' flagged for the next save.
                        Riga("NN") = False
                    End If
                End If
            Next

            ' Deletions run after all inserts and updates; the first failure stops the remaining
            ' deletions and returns False.
            For Each Riga As DataRow In CTabella2.RigheEliminate
                If Not MMain.DB.EliminaDefinitivamenteLight(MMain.NT.Sistema, "so_constant", Riga("gguid"), errore) Then Return False
            Next

            'Ricarica la memoria degli elenchi
            MMain.DB.Costanti = MMain.DB.ElencoCostanti(MMain.NT.Sistema)
            MMain.DB.ElencoTabelleDB.Clear()

            ' Errors from setting DASINCRONIZZARE or from SincronizzaSilenzioso are swallowed, so
            ' the save still counts as successful.
            Try
                MMain.DB.DASINCRONIZZARE = True
                MMain.FM.SincronizzaSilenzioso()
            Catch ex As Exception

            End Try

            MMain.FM.GeneraMenu(False, errore)
            ' This line is reached only when every write succeeded, so the grid's pending flag
            ' survives any failed save.
            CTabella2.MODATT = False

        Catch ex As Exception
            ' Exceptions during saving report E195, which keeps them apart from the E196 used when
            ' loading.
            errore.CodiceErrore = "E195"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Public Function CaricaCostanti(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ' Columns are added only when the view has none, so repeated calls just reload the
            ' data without duplicating columns.
            If CTabella2.VistaGriglia.Columns.Count = 0 Then
                CTabella2.VistaGriglia.OptionsCustomization.AllowColumnMoving = False
                CTabella2.VistaGriglia.OptionsCustomization.AllowColumnResizing = False
                CTabella2.VistaGriglia.OptionsCustomization.AllowFilter = False
                CTabella2.VistaGriglia.OptionsCustomization.AllowSort = False

                CTabella2.VisualizzaBottoniSettaggi = True
                CTabella2.VisualizzaBottoneTabella = False
                CTabella2.VisualizzaBottoneGuida = True

                CTabella2.AggiungiBottone(MMain.NT.TR("UPDATE"), "AGGIORNA", My.Resources.Resources.refresh16)

                Dim Colonna As DevExpress.XtraGrid.Columns.GridColumn
                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella2.VistaGriglia, CTabella2, New CDati.CCampo(CDati.TipoCampo.Testo, "constantkey", MMain.NT.TR("KEY"), 150, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                ' A Nothing column aborts loading; errore was passed to AggiungiColonnaGriglia, so
                ' any failure details come from that call.
                If IsNothing(Colonna) Then
                    Return False
                End If
                Colonna.ToolTip = ""
                Colonna.OptionsColumn.FixedWidth = True

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella2.VistaGriglia, CTabella2, New CDati.CCampo(CDati.TipoCampo.Testo, "constantvalue", MMain.NT.TR("VALUE"), 150, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then
                    Return False
                End If
                Colonna.ToolTip = ""
                Colonna.OptionsColumn.FixedWidth = True

                Colonna = MMain.DB.AggiungiColonnaGriglia(MMain.NT.Sistema, CTabella2.VistaGriglia, CTabella2, New CDati.CCampo(CDati.TipoCampo.Testo, "constantdescription", MMain.NT.TR("DESCRIPTION"), 150, MMain.NT.ColoreTestoColonna, MMain.NT.ColoreSfondoColonna), True, errore, False)
                If IsNothing(Colonna) Then
                    Return False
                End If
                Colonna.ToolTip = ""
            End If
            Dim Tabella As DataTable
            ' Only rows with eli=0 are shown, ordered by ind, and the AGGIORNA handler uses the
            ' identical query.
            Tabella = MMain.NT.Sistema.Tabella("SELECT * FROM so_constant WHERE eli=0 ORDER BY ind")
            CTabella2.TabellaDati = Tabella

        Catch ex As Exception
            errore.CodiceErrore = "E196"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Sub CTabella2_PremutoGuida(sender As Object) Handles CTabella2.PremutoGuida
        ' The shared MMain.Errore is used here instead of a local error object, and its message is
        ' shown when LinkRedirect fails.
        If Not MMain.NT.LinkRedirect("constant", MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If
    End Sub

    Private Sub CTabella2_EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String) Handles CTabella2.EventoBottonePremuto
        Try
            ' Other verbs are ignored. AGGIORNA replaces TabellaDati directly without calling
            ' Salva first.
            If Verbo = "AGGIORNA" Then
                Dim Tabella As DataTable
                Tabella = MMain.NT.Sistema.Tabella("SELECT * FROM so_constant WHERE eli=0 ORDER BY ind")
                CTabella2.TabellaDati = Tabella
            End If
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
End Class
