' Wraps a DevExpress report loaded from a file: TabellaDati supplies an optional data table,
' Elabora binds it and builds the document, and Show does both and then opens a modal preview. If
' loading fails, the report stays Nothing and every other method does nothing or returns Nothing.
Imports DevExpress.XtraReports.UI
Imports System.Data.OleDb

Public Class CPrintedReport


    Private FileReport As XtraReport = Nothing
    Private Elaborato As Boolean = False

    Public Sub ImpostaNomeCampo(NomeCampo As String, NomeOggetto As String)

    End Sub
    ''' <summary>
    ''' Compares names case-insensitively, searches only controls placed directly in each band, and
    ''' returns the first match.
    ''' </summary>
    Public Function CercaOggetto(NomeOggetto As String)
        If IsNothing(FileReport) Then
            Return Nothing
        End If
        For Each oBand As Band In FileReport.Bands
            For Each oCntrl As XRControl In oBand.Controls
                If oCntrl.Name.ToLower = NomeOggetto.ToLower Then
                    Return oCntrl
                End If
            Next
        Next
        Return Nothing
    End Function
    Public Sub New(PercorsoReport As String)
        Try
            FileReport = XtraReport.FromFile(PercorsoReport, True)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub New(BinarioReport As Byte())

    End Sub
    Private _TabellaDati As DataTable
    Public Sub Elabora()
        If IsNothing(FileReport) = False Then
            If Elaborato = False Then
                ' Without a table, the report keeps whatever data source it was loaded with.
                If IsNothing(_TabellaDati) = False Then
                    FileReport.DataSource = _TabellaDati
                End If

                FileReport.CreateDocument()
            End If
        End If
    End Sub
    Public Sub Show()
        If IsNothing(FileReport) = False Then
            Elabora()
            Using rp As ReportPrintTool = New ReportPrintTool(FileReport)
                rp.ShowPreviewDialog()
            End Using
        End If

    End Sub

    Public Property TabellaDati As DataTable
        Get
            Return _TabellaDati
        End Get
        Set(value As DataTable)
            _TabellaDati = value
        End Set
    End Property
End Class
