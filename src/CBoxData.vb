''' <summary>
''' The calendar drop-down of a date field (CDataV): a calendar, and a time box for the time
''' masks; OK writes the chosen value back to the field.
''' </summary>
Partial Friend Class CBoxData
    Inherits UserControl

    ''' <summary>The drop-down that hosts this box; closed after OK.</summary>
    Public Contenitore As ToolStripDropDown = Nothing
    ''' <summary>The date field the value is written to.</summary>
    Public Property ControlloPadre As IControlloCampo = Nothing

    Public Sub New()
        InitializeComponent()
        SimpleButton1.Text = MMain.NT.TR("OK")
    End Sub

    Private _TipoCalendario As String = "d"
    ''' <summary>
    ''' The edit mask of the field: "d"/"D" a date, "t" a time, "g" a date and time. The time box
    ''' shows for "t" and "g", the calendar for all but "t".
    ''' </summary>
    Public Property TipoCalendario As String
        Get
            Return _TipoCalendario
        End Get
        Set(value As String)
            _TipoCalendario = value
            DateTimePicker1.Visible = (value = "t" Or value = "g")
            CalendarControl1.Visible = (value <> "t")
        End Set
    End Property

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Dim Valore As Date
        If IsDate(CalendarControl1.EditValue) Then
            Valore = CDate(CalendarControl1.EditValue).Date
        Else
            Valore = Now.Date
        End If
        If DateTimePicker1.Visible Then
            Valore = Valore.Add(DateTimePicker1.Value.TimeOfDay)
        End If
        If Not IsNothing(ControlloPadre) Then
            ControlloPadre.ValoreCampo(False) = Valore
        End If
        If Not IsNothing(Contenitore) Then Contenitore.Close()
    End Sub

End Class
