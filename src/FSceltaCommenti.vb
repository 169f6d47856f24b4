Partial Friend Class FSceltaCommenti
    ''' <summary>The grid the comment belongs to.</summary>
    Public Tabella As CTabella = Nothing

    Private _Commento As Newtonsoft.Json.Linq.JObject = Nothing

    Public Sub New()
        InitializeComponent()
        SimpleButtonOK.Text = MMain.NT.TR("CLOSE")
        CancelButton = SimpleButtonOK
    End Sub

    ''' <summary>The comment shown in full: DESC is its title, every other entry a line of its text.</summary>
    Public Property Commento As Newtonsoft.Json.Linq.JObject
        Get
            Return _Commento
        End Get
        Set(value As Newtonsoft.Json.Linq.JObject)
            _Commento = value
            If IsNothing(value) Then Exit Property
            If value.ContainsKey("DESC") Then Text = MMain.NT.TRD(value("DESC").ToString)
            Dim Righe As New List(Of String)
            For Each p As Newtonsoft.Json.Linq.JProperty In value.Properties
                If p.Name <> "DESC" Then Righe.Add(MMain.NT.TRD(p.Value.ToString))
            Next
            TextBox1.Text = String.Join(vbCrLf, Righe)
        End Set
    End Property

    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Close()
    End Sub
End Class
