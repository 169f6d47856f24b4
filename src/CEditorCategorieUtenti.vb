' Shows user categories from so_categories in an editable grid and saves the changed ones back.
' CaricaCategorieUtenti fills the grid: superusers see rows with bitwiseindex above 0, other users
' only rows above 8. Any cell edit flags its row through the NN column and sets the modified state
' read through MODATT. Salva rejects duplicate names, saves the flagged rows, reloads the shared
' category list and refreshes the users panel. Failures are reported through the CErrore argument.
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Class CEditorCategorieUtenti
    Implements IOpzioni

    ''' <summary>
    ''' Set by the first cell edit and cleared only when Salva completes, so a failed save leaves it
    ''' set.
    ''' </summary>
    Private _MODATT As Boolean = False
    
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata di InitializeComponent().
        Me.Griglia.LookAndFeel.SkinName = MMain.SkinTabella
        Me.VistaGriglia.Appearance.SelectedRow.Options.UseBackColor = True
        Me.VistaGriglia.Appearance.SelectedRow.BackColor = Color.IndianRed
        Me.BackColor = MMain.NT.ColoreSfondo
        Me.GridColumn1.Caption = MMain.NT.TR("NAMCATEGORY")

    End Sub
    Public Function CaricaCategorieUtenti(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()

        Try

            Dim dt As DataTable = Nothing

            If MMain.NT.SuperU = True Then
                dt = MMain.NT.Sistema.Tabella("SELECT * FROM so_categories WHERE bitwiseindex > 0  ORDER BY bitwiseindex")
            Else
                dt = MMain.NT.Sistema.Tabella("SELECT * FROM so_categories WHERE bitwiseindex > 8  ORDER BY bitwiseindex")
            End If

            MMain.DB.CreaColonneBase(dt)

            ' Wrapping the rebind makes the view refresh once, after the new table is in place.
            Me.VistaGriglia.BeginDataUpdate()
            Me.Griglia.DataSource = dt
            Me.VistaGriglia.EndDataUpdate()

        Catch ex As Exception
            errore.CodiceErrore = "E191"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function
    
    Private Sub VistaGriglia_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles VistaGriglia.CellValueChanged

        ' The focused row is the row whose cell was just edited.
        Dim r As DataRow = Me.VistaGriglia.GetDataRow(Me.VistaGriglia.FocusedRowHandle)

        If IsNothing(r) = False Then
            r("NN") = True
            _MODATT = True
        End If
    End Sub
    Public Function Salva(ByRef errore As CPocketSell.CErrore) As Boolean Implements IOpzioni.Salva

        errore.Reset()

        Try

            ' Closing and posting the editor commits a pending cell edit to the DataTable, so that
            ' edit is flagged NN and included in the name check.
            Me.VistaGriglia.CloseEditor()
            Me.VistaGriglia.PostEditor()
            
            Dim dt As DataTable = DirectCast(Me.Griglia.DataSource, DataTable)
            
            ' Compares every live row with every other. Names are trimmed, so "Shop" and " Shop "
            ' clash, and blank names never clash. This path sets no CodiceErrore.
            For Each ruser As DataRow In dt.Rows
                If ruser.RowState <> DataRowState.Deleted = True Then
                    For Each r As DataRow In dt.Rows
                        If ruser.Equals(r) = False AndAlso r.RowState <> DataRowState.Deleted Then
                            If Trim(ruser("categoryname")) <> "" And Trim(ruser("categoryname")) = Trim(r("categoryname")) Then
                                errore.MessaggioErrore = MMain.NT.TR("NOSAMENAMCATUSER")
                                Return False
                            End If
                        End If
                    Next
                End If
            Next

            For Each r As DataRow In dt.Rows

                If r.RowState <> DataRowState.Deleted = True Then

                    ' Only rows flagged by an edit are written, each stamped with a new tid and
                    ' the current user name.
                    If r("NN") = True Then

                        r("tid") = MMain.NT.NTID()
                        r("ut") = MMain.NT.Sistema.NomeUtente

                        If MMain.DB.SalvaDatiRiga("so_categories", r, MMain.NT.Sistema, errore, Nothing, False) = False Then
                            Return False
                        End If

                        ' The flag is cleared row by row, so if a later row fails, the rows
                        ' already saved are not written again.
                        r("NN") = False
                        r("CC") = 0

                    End If

                End If

            Next
            
            If MMain.DB.CaricaCategorieUtenti(MMain.NT.Sistema, errore) = False Then
                Return False
            End If
            ' The users panel's category cells offer the names just saved.
            If IsNothing(MMain.FM?.PaginaOpzioni) = False AndAlso MMain.FM.PaginaOpzioni.CEditorUtenti1.AggiornaCategorieUtenti(errore) = False Then
                Return False
            End If

            ' Reached only after every save and both refreshes succeed.
            _MODATT = False

        Catch ex As Exception
            errore.CodiceErrore = "E192"
            errore.MessaggioErrore = ex.Message
            Return False

        End Try

        Return True

    End Function
    Public ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT

        Get
            Return _MODATT
        End Get

    End Property

    Private Sub VistaGriglia_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles VistaGriglia.RowCellStyle

        Try

            ' Colours only the filter row, and any error while styling is ignored.
            If Me.VistaGriglia.IsFilterRow(e.RowHandle) Then e.Appearance.BackColor = MMain.NT.ColoreFiltro

        Catch ex As Exception

        End Try
    End Sub
End Class
