Partial Friend Class CAnagrafica
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing

    Public Sub New()
        InitializeComponent()
        XtraTabPage1.Text = MMain.NT.TR("LIST")
        XtraTabPage2.Text = MMain.NT.TR("AGENDA")
        XtraTabPage3.Text = MMain.NT.TR("MAP")
        XtraTabPage4.Text = MMain.NT.TR("GALLERY")
        LabelVuoto.Text = MMain.NT.TR("NORECORD")
    End Sub

    ''' <summary>
    ''' The menu entry shown. Several entries (list, archives, trash) share one page per module:
    ''' the first entry builds the grid's columns from the table's fields; setting another entry takes
    ''' its archive and trash numbers and reloads the rows with its SQL.
    ''' </summary>
    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(value As FMain.CVoceMenu)
            If IsNothing(value) Then Exit Property
            Dim Primo As Boolean = IsNothing(_VoceMenu)
            _VoceMenu = value
            Cestino = value.Cestino
            NumeroArchivio = value.NumeroArchivio
            If Primo Then
                ' The columns come from the table's fields; only Tabella modules edit in the grid.
                CTabella1.TabellaDB = value.Modulo.TabellaDB
                If Not MMain.DB.GeneraGrigliaDati(MMain.NT.Sistema, value.Modulo.NomeTabella, CTabella1.VistaGriglia, value.Modulo.TipoModulo = CDati.TipoModulo.Tabella, MMain.Errore) Then
                    MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Exit Property
                End If
            End If
            If Not CaricaDati(value.StringaSQL, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Set
    End Property

    Friend Property TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    ''' <summary>Only Tabella modules are editable in the grid.</summary>
    Friend Property Editabile As Boolean = False
    ''' <summary>The trash flag (eli) of the rows shown: 0 for the list, 1 for the trash.</summary>
    Friend Property Cestino As Integer = 0
    ''' <summary>The archive number (arc) of the rows shown: 0 for the list.</summary>
    Friend Property NumeroArchivio As Integer = 0

    ''' <summary>Whether the grid's buttons work; off while the list is empty.</summary>
    Friend Property AbilitaPulsanti As Boolean
        Get
            Return CTabella1.VisualizzaBottoni
        End Get
        Set(value As Boolean)
            CTabella1.VisualizzaBottoni = value
        End Set
    End Property

    Friend ReadOnly Property Tabella As CTabella
        Get
            Return CTabella1
        End Get
    End Property

    ''' <summary>Loads the rows of StringaSQL into the grid, then refreshes the module's views.</summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        errore.Reset()
        Try
            CTabella1.VistaGriglia.BeginDataUpdate()
            CTabella1.TabellaDati = MMain.NT.Sistema.Tabella(StringaSQL)
            CTabella1.VistaGriglia.EndDataUpdate()
            MMain.FM.PostAggiornamentoAnagrafica(Me)
        Catch ex As Exception
            CTabella1.VistaGriglia.EndDataUpdate()
            errore.CodiceErrore = "E101A"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                If Not CaricaDati(_VoceMenu.StringaSQL, MMain.Errore) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Select
    End Sub

    ''' <summary>Sums every numeric column of the rows shown and lists the totals under the grid.</summary>
    Friend Sub CalcolaTotali()
        Dim Totali As New List(Of String)
        Dim Dati As DataTable = CTabella1.TabellaDati
        If Not IsNothing(Dati) Then
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In CTabella1.VistaGriglia.Columns
                If Not col.Visible OrElse Not Dati.Columns.Contains(col.FieldName) Then Continue For
                Dim t As Type = Dati.Columns(col.FieldName).DataType
                If t Is GetType(Double) Or t Is GetType(Decimal) Or t Is GetType(Single) Then
                    Dim Somma As Object = Dati.Compute("SUM([" & col.FieldName & "])", "")
                    If Not IsDBNull(Somma) Then Totali.Add(col.Caption & ": " & Format(Somma, "#,##0.00"))
                End If
            Next
        End If
        LabelTotali.Text = String.Join("   ", Totali)
        LabelTotali.Visible = Totali.Count > 0
    End Sub

    Friend Sub AggiornaMappa()
        Throw New NotImplementedException()
    End Sub

    Friend Sub ImpostaGalleria()
        Throw New NotImplementedException()
    End Sub

    Friend Sub ImpostaAgenda()
        Throw New NotImplementedException()
    End Sub

    Friend Sub AggiornaAgenda()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>The page handles the grid's Add button: a new record opens as a new card.</summary>
    Private Sub CAnagrafica_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CTabella1.Modificabile(CTabella.TipoBottone.Aggiungi) = True
        AddHandler CTabella1.VistaGriglia.DoubleClick, AddressOf VistaGriglia_DoubleClick
    End Sub

    Private Sub CTabella1_EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String) Handles CTabella1.EventoBottonePremuto
        Select Case Verbo
            Case "AGGIUNGI"
                If Not Editabile Then Exit Sub
                MMain.FM.AggiungiDettaglio(Me, "", _VoceMenu.Modulo, PaginaTAB, Nothing, MMain.Errore)
                If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Select
    End Sub

    ''' <summary>A double click on a row opens that record's card.</summary>
    Private Sub VistaGriglia_DoubleClick(sender As Object, e As EventArgs)
        Dim Riga As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(Riga) OrElse Not Riga.Table.Columns.Contains("gguid") Then Exit Sub
        MMain.FM.AggiungiDettaglio(Me, CStr(Riga("gguid")), _VoceMenu.Modulo, PaginaTAB, Nothing, MMain.Errore)
        If MMain.Errore.CodiceErrore <> "" Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
    End Sub
End Class
