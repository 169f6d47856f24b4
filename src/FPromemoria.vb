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
        With Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            DataPromemoria.CustomFormat = .ShortDatePattern & " " & .ShortTimePattern
        End With
        For Each Nome As String In [Enum].GetNames(GetType(CDati.CNotifica.TipiPromemoria))
            TipoAvviso.Items.Add(MMain.NT.TR(UCase(Nome)))
        Next
        TipoAvviso.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Fills the fields from the reminder edited, or for a new one from the templates: the date
    ''' from CapoData worked out on the card (now when it gives no date), title and description.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If Not IsNothing(Notifica) Then
            DataPromemoria.Value = Notifica.DataNotifica
            TestoTitolo.Text = Notifica.TemplateTitolo
            TestoDescrizione.Text = Notifica.TemplateDescrizione
        Else
            Dim Data As Date = Now
            If CapoData <> "" AndAlso Not IsNothing(Dettaglio) Then
                Dim Valore As String = MMain.DB.CreaAbbinamenti(MMain.NT.Sistema, Dettaglio, CapoData)
                If IsDate(Valore) Then Data = CDate(Valore)
            End If
            DataPromemoria.Value = Data
            TestoTitolo.Text = Titolo
            TestoDescrizione.Text = Descrizione
        End If
    End Sub

    ''' <summary>
    ''' Writes the fields into Notifica (made new when Nothing, for the record given by
    ''' TabellaPadre/GGUIDPadre, the focused row of Tabella, or the card) and closes. The reminder
    ''' falls due the chosen time before the date. Title and description are kept as templates.
    ''' </summary>
    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        If IsNothing(Notifica) Then
            Notifica = New CDati.CNotifica
            Notifica.NomeTabella = TabellaPadre
            Notifica.GGUIDPadre = GGUIDPadre
            If Notifica.GGUIDPadre = "" AndAlso Not IsNothing(Tabella) Then
                Dim Riga As DataRow = Tabella.VistaGriglia.GetDataRow(Tabella.VistaGriglia.FocusedRowHandle)
                If Not IsNothing(Riga) Then Notifica.GGUIDPadre = CStr(Riga("gguid"))
            End If
            If Notifica.NomeTabella = "" AndAlso Not IsNothing(Dettaglio) Then Notifica.NomeTabella = Dettaglio.NomeTabella
            If Notifica.GGUIDPadre = "" AndAlso Not IsNothing(Dettaglio) Then Notifica.GGUIDPadre = Dettaglio.GGUID
        End If
        Notifica.DataNotifica = MMain.NT.CalcolaTempoPromemoria(DataPromemoria.Value, CType(TipoAvviso.SelectedIndex, CDati.CNotifica.TipiPromemoria))
        Notifica.TemplateTitolo = TestoTitolo.Text
        Notifica.TemplateDescrizione = TestoDescrizione.Text
        Notifica.Titolo = TestoTitolo.Text
        Notifica.Descrizione = TestoDescrizione.Text
        PromemoriaCorretto = True
        Close()
    End Sub

    Private Sub SimpleButtonAnnulla_Click(sender As Object, e As EventArgs) Handles SimpleButtonAnnulla.Click
        PromemoriaCorretto = False
        Close()
    End Sub
End Class
