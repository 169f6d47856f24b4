Partial Friend Class FPromemoria
    ''' <summary>The table and record the reminder belongs to.</summary>
    Public TabellaPadre As String = ""
    Public GGUIDPadre As String = ""
    ''' <summary>The card the reminder was made from.</summary>
    Public TabellaDettaglio As String = ""
    Public GGUIDDettaglio As String = ""
    Public Dettaglio As IDettaglio = Nothing
    ''' <summary>The grid the reminder was made from (a row of a card's table).</summary>
    Public Tabella As CTabella = Nothing
    ''' <summary>Templates of a new reminder: its date field, title and description.</summary>
    Public CapoData As String = ""
    Public Titolo As String = ""
    Public Descrizione As String = ""
    ''' <summary>The reminder edited; for a new one it is made when OK is pressed.</summary>
    Public Notifica As CDati.CNotifica = Nothing
    ''' <summary>True when OK closed the window with a valid reminder.</summary>
    Public PromemoriaCorretto As Boolean = False

    Public Sub New()
        InitializeComponent()
        Text = MMain.NT.TR("REMINDER")
        LabelData.Text = MMain.NT.TR("DATE")
        LabelAvviso.Text = MMain.NT.TR("NOTICE")
        LabelTitolo.Text = MMain.NT.TR("TITLE")
        LabelDescrizione.Text = MMain.NT.TR("DESCRIPTION")
        SimpleButtonOK.Text = MMain.NT.TR("OK")
        SimpleButtonAnnulla.Text = MMain.NT.TR("CANCEL")
        CancelButton = SimpleButtonAnnulla
        For Each Nome As String In [Enum].GetNames(GetType(CDati.CNotifica.TipiPromemoria))
            TipoAvviso.Items.Add(Nome)
        Next
        TipoAvviso.SelectedIndex = 0
    End Sub

    ''' <summary>Fills the fields from the reminder edited, or from the templates of a new one.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Writes the fields into Notifica (made new when Nothing) and closes.</summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Throw New NotImplementedException()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        PromemoriaCorretto = False
        Close()
    End Sub
End Class
