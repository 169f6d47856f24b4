' Stand-in for the DevExpress spreadsheet document API (DevExpress.Spreadsheet): workbooks read through NPOI.
Imports NPOI.SS.UserModel

Namespace DevExpress.Spreadsheet

    Public Interface IWorkbook
        Inherits IDisposable
        ReadOnly Property ActiveWorksheet As Worksheet
        ''' <summary>Every cell, sheet by sheet and row by row, whose text contains the given text (case ignored).</summary>
        Function Search(text As String) As IEnumerable(Of Cell)
    End Interface

    Public Interface ExternalWorksheet
        ''' <summary>The value of the cell at this column and row (both from 0).</summary>
        Function GetCellValue(columnIndex As Integer, rowIndex As Integer) As CellValue
    End Interface

    Friend Class Workbook
        Implements IWorkbook

        Private ReadOnly _Libro As NPOI.SS.UserModel.IWorkbook
        Private ReadOnly _Fogli As New List(Of Worksheet)

        Private Sub New(libro As NPOI.SS.UserModel.IWorkbook)
            _Libro = libro
            For i = 0 To libro.NumberOfSheets - 1
                _Fogli.Add(New Worksheet(libro.GetSheetAt(i)))
            Next
        End Sub

        Friend Shared Function Carica(path As String) As Workbook
            Using fs As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Return New Workbook(WorkbookFactory.Create(fs))
            End Using
        End Function

        Public ReadOnly Property ActiveWorksheet As Worksheet Implements IWorkbook.ActiveWorksheet
            Get
                If _Fogli.Count = 0 Then Return Nothing
                Dim i = _Libro.ActiveSheetIndex
                Return _Fogli(If(i >= 0 AndAlso i < _Fogli.Count, i, 0))
            End Get
        End Property

        Public Function Search(text As String) As IEnumerable(Of Cell) Implements IWorkbook.Search
            Dim trovate As New List(Of Cell)
            Dim fmt As New DataFormatter()
            For Each foglio In _Fogli
                For Each riga As IRow In foglio.Foglio
                    For Each c As ICell In riga.Cells
                        Dim testo = fmt.FormatCellValue(c)
                        If testo IsNot Nothing AndAlso testo.IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                            ' Each hit keeps only its row and sheet, so two matches in one row
                            ' give two cells with the same row and nothing to tell their columns
                            ' apart.
                            trovate.Add(New Cell(c.RowIndex, foglio))
                        End If
                    Next
                Next
            Next
            Return trovate
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Libro.Close()
        End Sub
    End Class

    Public Class Worksheet
        Implements ExternalWorksheet

        Friend ReadOnly Foglio As ISheet

        Friend Sub New(foglio As ISheet)
            Me.Foglio = foglio
        End Sub

        Public Function GetCellValue(columnIndex As Integer, rowIndex As Integer) As CellValue Implements ExternalWorksheet.GetCellValue
            Dim riga = Foglio.GetRow(rowIndex)
            Return CellValue.Da(If(riga Is Nothing, Nothing, riga.GetCell(columnIndex)))
        End Function

        ''' <summary>The rows from the first to the last that hold cells (the first row of an empty sheet).</summary>
        Public Function GetUsedRange() As CellRange
            ' Only rows are measured in this stub: the range spans the first to the last row and
            ' carries no columns, whereas the DevExpress used range also covers the used columns.
            Return New CellRange(Math.Max(0, Foglio.FirstRowNum), Math.Max(0, Foglio.LastRowNum) - Math.Max(0, Foglio.FirstRowNum) + 1)
        End Function

        ''' <summary>The cell at this row and column (both from 0).</summary>
        Public ReadOnly Property Cells(rowIndex As Integer, columnIndex As Integer) As Cell
            Get
                ' The column argument is ignored here: the cell keeps only its row and sheet,
                ' whereas a DevExpress cell also knows its column.
                Return New Cell(rowIndex, Me)
            End Get
        End Property
    End Class

    Public Class Cell
        Friend Sub New(riga As Integer, foglio As Worksheet)
            RowIndex = riga
            Worksheet = foglio
        End Sub
        ''' <summary>The cell's row, from 0.</summary>
        Public ReadOnly Property RowIndex As Integer
        ''' <summary>The sheet the cell stands on.</summary>
        Public ReadOnly Property Worksheet As Worksheet
    End Class

    ''' <summary>A block of rows of a sheet.</summary>
    Public Class CellRange
        Friend Sub New(primaRiga As Integer, righe As Integer)
            TopRowIndex = primaRiga
            RowCount = righe
        End Sub
        Public ReadOnly Property TopRowIndex As Integer
        Public ReadOnly Property RowCount As Integer
    End Class

    ''' <summary>A cell's value: empty, text, number, boolean or date (a formula gives its last computed value).</summary>
    Public Class CellValue
        Private _Testo As String
        Private _Numero As Double
        Private _Vero As Boolean
        Private _Data As DateTime
        Private _Tipo As Integer ' 0 empty, 1 text, 2 number, 3 boolean, 4 date

        Friend Shared Function Da(c As ICell) As CellValue
            Dim v As New CellValue
            If c Is Nothing Then Return v
            Dim tipo = c.CellType
            If tipo = CellType.Formula Then tipo = c.CachedFormulaResultType
            ' Cells holding an error fall through to the empty value in this stub, whereas
            ' DevExpress reports them through IsError.
            Select Case tipo
                Case CellType.String
                    If Not String.IsNullOrEmpty(c.StringCellValue) Then
                        v._Tipo = 1
                        v._Testo = c.StringCellValue
                    End If
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(c) Then
                        v._Tipo = 4
                        v._Data = c.DateCellValue.GetValueOrDefault()
                    Else
                        v._Tipo = 2
                        v._Numero = c.NumericCellValue
                    End If
                Case CellType.Boolean
                    v._Tipo = 3
                    v._Vero = c.BooleanCellValue
            End Select
            Return v
        End Function

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _Tipo = 0
            End Get
        End Property
        Public ReadOnly Property IsText As Boolean
            Get
                Return _Tipo = 1
            End Get
        End Property
        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return _Tipo = 2
            End Get
        End Property
        Public ReadOnly Property IsBoolean As Boolean
            Get
                Return _Tipo = 3
            End Get
        End Property
        Public ReadOnly Property IsDateTime As Boolean
            Get
                Return _Tipo = 4
            End Get
        End Property
        Public ReadOnly Property TextValue As String
            Get
                Return _Testo
            End Get
        End Property
        Public ReadOnly Property NumericValue As Double
            Get
                Return _Numero
            End Get
        End Property
        Public ReadOnly Property BooleanValue As Boolean
            Get
                Return _Vero
            End Get
        End Property
        Public ReadOnly Property DateTimeValue As DateTime
            Get
                Return _Data
            End Get
        End Property
    End Class

End Namespace
