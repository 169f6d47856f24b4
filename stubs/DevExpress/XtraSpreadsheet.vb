' Stand-in for the DevExpress spreadsheet control (DevExpress.XtraSpreadsheet): loads xls/xlsx through NPOI.
Namespace DevExpress.XtraSpreadsheet

    Public Class SpreadsheetControl
        Inherits Control

        Private _Documento As DevExpress.Spreadsheet.IWorkbook

        Public ReadOnly Property Document As DevExpress.Spreadsheet.IWorkbook
            Get
                Return _Documento
            End Get
        End Property

        ''' <summary>The first sheet after loading, or the sheet the file marks as active.</summary>
        Public ReadOnly Property ActiveWorksheet As DevExpress.Spreadsheet.Worksheet
            Get
                If _Documento Is Nothing Then Return Nothing
                Return _Documento.ActiveWorksheet
            End Get
        End Property

        Public Sub LoadDocument(path As String)
            Dim nuovo = DevExpress.Spreadsheet.Workbook.Carica(path)
            If _Documento IsNot Nothing Then _Documento.Dispose()
            _Documento = nuovo
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _Documento IsNot Nothing Then
                _Documento.Dispose()
                _Documento = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
