Partial Friend Class CImportatoreDati
    ''' <summary>
    ''' The background is set after InitializeComponent so it overrides the designer colour.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
    End Sub

    ''' <summary>
    ''' Imports a spreadsheet the user picks (the dialog titled Descrizione) into the table
    ''' NomeTabella. The first row of the first sheet names the fields (by field name or label,
    ''' case ignored; a column that names no field is skipped); every following row, up to the first
    ''' empty one, becomes a new record with the table's default values for the rest.
    ''' </summary>
    Friend Sub LanciaImportaTabella(NomeTabella As String, Descrizione As String)
        Dim Sistema As CSistema = MMain.NT.Sistema
        ' One error object is shared by every database call below; its MessaggioErrore becomes the
        ' text of the exceptions thrown on failure.
        Dim errore As New CPocketSell.CErrore
        ' Only a table of so_tables that the user may edit is written.
        Dim TDB As CDati.CTabellaDB = MMain.DB.CreaCTabellaDB(Sistema, NomeTabella)
        ' Both checks run before the file dialog, so a missing table or a refused permission ends
        ' the import without asking for a file.
        If IsNothing(TDB) Then
            MMain.FM.VisualizzaErrore(MMain.NT.TR("NOTABLE") & " " & NomeTabella)
            Exit Sub
        End If
        If Not MMain.NT.NPER(TDB.Editabile, Sistema) Then
            MMain.FM.VisualizzaErrore(MMain.NT.TR("NOPERMIMPORT"))
            Exit Sub
        End If

        Dim Percorso As String
        Using D As New OpenFileDialog With {.Title = Descrizione, .Filter = MMain.NT.TR("FILETYPEEXCEL"), .CheckFileExists = True}
            If D.ShowDialog() <> DialogResult.OK Then Exit Sub
            Percorso = D.FileName
        End Using

        ' Counts rows already saved; it is read in Catch and after the Try, so a failure midway
        ' still reports them and they still lead to the final refresh.
        Dim Contati As Integer = 0
        Dim Foglio As New DevExpress.XtraSpreadsheet.SpreadsheetControl
        Try
            MMain.FM.VisualizzaAttesa(MMain.NT.TR("IMPORT"), Descrizione) = True
            Foglio.LoadDocument(Percorso)
            ' WHERE 1=0 returns no rows, only the columns, giving an empty table whose layout new
            ' rows are built from.
            Dim Schema As DataTable = Sistema.Tabella("SELECT * FROM [" & TDB.NomeTabella & "] WHERE 1=0")
            If IsNothing(Schema) Then Throw New Exception(MMain.NT.TR("ERRORREADDATA"))
            Schema.TableName = TDB.NomeTabella

            ' Column of the sheet → field of the table.
            Dim Colonne As New Dictionary(Of Integer, String)
            Dim C As Integer = 0
            ' Headers are scanned rightward along row 0 until the first empty cell: with headers
            ' Codice, an empty cell, then Nome, only column 0 is read.
            Do
                Dim Intestazione = Foglio.ActiveWorksheet.GetCellValue(C, 0)
                If Intestazione.IsEmpty Then Exit Do
                Dim Testo As String = LCase(Trim(TestoCella(Intestazione)))
                For Each K As String In TDB.ListaCampi
                    Dim Campo As CDati.CCampo = TDB.Campi(K)
                    ' A field must be both listed in TDB and present in the schema; the first
                    ' field whose name or translated label matches wins.
                    If Not Schema.Columns.Contains(K) Then Continue For
                    If LCase(K) = Testo OrElse LCase(MMain.NT.TRD(Campo.EtichettaCampo)) = Testo Then
                        Colonne(C) = K
                        Exit For
                    End If
                Next
                C += 1
            Loop
            If Colonne.Count = 0 Then Throw New Exception(MMain.NT.TR("NOFIELDSIMPORT"))

            Dim Riga As Integer = 1
            Do
                ' A row counts as empty only by its mapped columns, so text in unmapped columns
                ' does not keep the loop going.
                Dim Vuota As Boolean = True
                For Each K As Integer In Colonne.Keys
                    If Not Foglio.ActiveWorksheet.GetCellValue(K, Riga).IsEmpty Then Vuota = False
                Next
                If Vuota Then Exit Do
                Dim R As DataRow = MMain.DB.AggiungiRigaVuota(Sistema, Schema, errore)
                If IsNothing(R) Then Throw New Exception(errore.MessaggioErrore)
                For Each K As Integer In Colonne.Keys
                    Dim V = Foglio.ActiveWorksheet.GetCellValue(K, Riga)
                    If V.IsEmpty Then Continue For
                    ' The cell's kind picks the stored value: NumericValue for numbers, then
                    ' boolean, date, and text for anything else.
                    If V.IsNumeric Then
                        R(Colonne(K)) = V.NumericValue
                    ElseIf V.IsBoolean Then
                        R(Colonne(K)) = V.BooleanValue
                    ElseIf V.IsDateTime Then
                        R(Colonne(K)) = V.DateTimeValue
                    Else
                        R(Colonne(K)) = V.TextValue
                    End If
                Next
                ' Each row is saved on its own; the first failure stops the loop, and earlier rows
                ' remain counted.
                If Not MMain.DB.SalvaDatiRiga(TDB.NomeTabella, R, Sistema, errore, Nothing, False) Then Throw New Exception(errore.MessaggioErrore)
                Contati += 1
                Riga += 1
            Loop
            MMain.FM.VisualizzaAttesa("", "") = False
            MMain.FM.VisualizzaConferma(MMain.NT.TR("IMPORTEDROWS") & " " & Contati.ToString)
        Catch ex As Exception
            MMain.FM.VisualizzaAttesa("", "") = False
            MMain.FM.VisualizzaErrore(ex.Message & If(Contati > 0, " (" & MMain.NT.TR("IMPORTEDROWS") & " " & Contati.ToString & ")", ""))
        Finally
            Foglio.Dispose()
        End Try
        ' Runs even after an error, as long as at least one row was saved.
        If Contati > 0 AndAlso Not MMain.FM.ForzaAggiornaAnagrafica(TDB.NomeTabella, errore) Then MMain.FM.VisualizzaErrore(errore.MessaggioErrore)
    End Sub

    ''' <summary>
    ''' Turns a header cell into text, e.g. a numeric header 5 gives "5"; a cell of any other kind
    ''' gives an empty string.
    ''' </summary>
    Private Function TestoCella(V As DevExpress.Spreadsheet.CellValue) As String
        If V.IsText Then Return V.TextValue
        If V.IsNumeric Then Return V.NumericValue.ToString
        If V.IsBoolean Then Return V.BooleanValue.ToString
        If V.IsDateTime Then Return V.DateTimeValue.ToString
        Return ""
    End Function
End Class
