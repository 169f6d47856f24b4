Partial Friend Class FSceltaCommenti
    ''' <summary>The grid the comment belongs to.</summary>
    Public Tabella As CTabella = Nothing

    Private _Commento As Newtonsoft.Json.Linq.JObject = Nothing

    Public Sub New()
        InitializeComponent()
        SimpleButtonOK.Text = MMain.NT.TR("CLOSE")
        CancelButton = SimpleButtonOK
    End Sub

    ''' <summary>The comment shown in full: DESC is its title, TEXT its body.</summary>
    Public Property Commento As Newtonsoft.Json.Linq.JObject
        Get
            Return _Commento
        End Get
        Set(value As Newtonsoft.Json.Linq.JObject)
            _Commento = value
            If IsNothing(value) Then Exit Property
            If value.ContainsKey("DESC") Then Text = MMain.NT.TRD(value("DESC").ToString)
            If value.ContainsKey("TEXT") Then TextBox1.Text = MMain.NT.TRD(value("TEXT").ToString)
        End Set
    End Property

    Private Sub SimpleButtonOK_Click(sender As Object, e As EventArgs) Handles SimpleButtonOK.Click
        Close()
    End Sub
End Class
