Partial Friend Class CNotifiche
    Public Enum TipoVisualizzazione
        Nessuna = 0
        Prossime = 1
    End Enum

    ''' <summary>Which reminders the list shows: Prossime lists those due from today on.</summary>
    Friend Property Visualizzazione As TipoVisualizzazione = TipoVisualizzazione.Nessuna

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        ColumnHeader1.Text = MMain.NT.TR("DATE")
        ColumnHeader2.Text = MMain.NT.TR("REMINDER")
    End Sub

    ''' <summary>
    ''' Reloads the list from so_notifications: reminders not deleted, not archived and not
    ''' dismissed, due from today on, soonest first. The row is kept in each item's Tag.
    ''' </summary>
    Friend Function Aggiorna(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            ListView1.BeginUpdate()
            ListView1.Items.Clear()
            If Visualizzazione = TipoVisualizzazione.Prossime AndAlso Not IsNothing(MMain.NT.Sistema) Then
                Dim dt As DataTable = MMain.NT.Sistema.Tabella("SELECT * FROM so_notifications WHERE eli=0 AND arc<9000 AND dsp='' ORDER BY noticedate")
                For Each dr As DataRow In dt.Rows
                    If IsDBNull(dr("noticedate")) OrElse CDate(dr("noticedate")) < Today Then Continue For
                    Dim it As New ListViewItem(Format(CDate(dr("noticedate")), "g"))
                    it.SubItems.Add(dr("notificationtitle").ToString)
                    it.ToolTipText = dr("notificationdescription").ToString
                    it.Tag = dr
                    ListView1.Items.Add(it)
                Next
            End If
            ListView1.EndUpdate()
        Catch ex As Exception
            ListView1.EndUpdate()
            errore.CodiceErrore = "E272"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A double click opens the reminder, saves it if changed and refreshes the list.</summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        Dim Notifica As CDati.CNotifica = MMain.DB.CreaCNotifica(CType(ListView1.SelectedItems(0).Tag, DataRow), MMain.Errore)
        If IsNothing(Notifica) Then MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore) : Exit Sub
        Dim F As New FPromemoria
        F.Notifica = Notifica
        F.ShowDialog()
        If Not F.PromemoriaCorretto Then Exit Sub
        If Not MMain.DB.SalvaNotifica(MMain.NT.Sistema, F.Notifica, MMain.Errore) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        MMain.FM.AggiornaNotifiche()
    End Sub
End Class
