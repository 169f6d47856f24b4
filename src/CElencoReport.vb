Partial Friend Class CElencoReport
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    ''' <summary>The report open on the right (Nothing until one is picked).</summary>
    Private ReportAttivo As CReportScript = Nothing
    ''' <summary>The so_reports rows, in the order of ListaReport.</summary>
    Private ElencoRighe As New List(Of DataRow)

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("ACTIONS")
        SimpleButton2.Text = MMain.NT.TR("EXECUTE")
    End Sub

    ''' <summary>
    ''' Loads the script reports (so_reports) into the list on the left. A report's param column
    ''' holds the settings CReportScript.Settaggi reads (BODY). The open report is closed.
    ''' </summary>
    Friend Function CaricaReport(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim T As DataTable = MMain.NT.Sistema.Tabella("SELECT gguid,reportname,param FROM so_reports WHERE eli=0 ORDER BY reportname")
            If IsNothing(T) Then
                errore.CodiceErrore = "E348"
                errore.MessaggioErrore = MMain.NT.TR("ERRORREADDATA")
                Return False
            End If
            ChiudiReport()
            ElencoRighe.Clear()
            ListaReport.Items.Clear()
            For Each R As DataRow In T.Rows
                ElencoRighe.Add(R)
                ListaReport.Items.Add(MMain.NT.TRD(CStr(MMain.DB.ControllaNull(T.Columns("reportname"), R("reportname")))))
            Next
        Catch ex As Exception
            errore.CodiceErrore = "E348"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Sub ChiudiReport()
        If IsNothing(ReportAttivo) Then Exit Sub
        SplitContainer1.Panel2.Controls.Remove(ReportAttivo)
        ReportAttivo.Dispose()
        ReportAttivo = Nothing
    End Sub

    ''' <summary>Opens the picked report: its settings fill the filter grid through the filter script.</summary>
    Private Sub ListaReport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaReport.SelectedIndexChanged
        If ListaReport.SelectedIndex < 0 OrElse ListaReport.SelectedIndex >= ElencoRighe.Count Then Exit Sub
        Dim R As DataRow = ElencoRighe(ListaReport.SelectedIndex)
        Try
            ChiudiReport()
            Dim Rep As New CReportScript
            Rep.ElencoReport = Me
            Rep.GGUIDReport = CStr(R("gguid"))
            Dim Param As String = CStr(MMain.DB.ControllaNull(R.Table.Columns("param"), R("param")))
            If Param <> "" Then Rep.Settaggi = Newtonsoft.Json.Linq.JObject.Parse(Param)
            Rep.Dock = DockStyle.Fill
            SplitContainer1.Panel2.Controls.Add(Rep)
            Rep.BringToFront()
            ReportAttivo = Rep
            Rep.Aggiorna()
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub

    ''' <summary>The open report's actions menu.</summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        If Not IsNothing(ReportAttivo) Then ReportAttivo.PremutoBottoneAzioni()
    End Sub

    ''' <summary>Runs the open report's processing script with the filter values.</summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        If Not IsNothing(ReportAttivo) Then ReportAttivo.Process()
    End Sub
End Class
