' Stands in for the vendor's service storage: JSON files and an outgoing-mail file in the folder the server is given.
Public Class CArchivio

    Private ReadOnly Cartella As String
    Private ReadOnly Aperti As New Dictionary(Of String, JObject)

    Public Sub New(Cartella As String)
        Me.Cartella = Cartella
        Directory.CreateDirectory(Cartella)
    End Sub

    ''' <summary>A collection (utenti, database, righe_&lt;db&gt; ...) as one JSON object, read once from &lt;name&gt;.json.</summary>
    Public Function Leggi(Nome As String) As JObject
        If Not Aperti.ContainsKey(Nome) Then
            Dim P As String = Path.Combine(Cartella, Nome & ".json")
            Aperti(Nome) = If(File.Exists(P), JObject.Parse(File.ReadAllText(P)), New JObject)
        End If
        Return Aperti(Nome)
    End Function

    Public Sub Salva(Nome As String)
        File.WriteAllText(Path.Combine(Cartella, Nome & ".json"), Leggi(Nome).ToString(Formatting.Indented))
    End Sub

    ''' <summary>No mail can be sent: each message is appended to posta.txt in the data folder.</summary>
    Public Sub Posta(A As String, Oggetto As String, Testo As String)
        File.AppendAllText(Path.Combine(Cartella, "posta.txt"), Date.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & A & vbTab & Oggetto & vbTab & Testo & vbLf)
    End Sub

    Public Function PercorsoFile(Db As String, Tabella As String, Nome As String) As String
        Dim P As String = Path.Combine(Cartella, "file", Pulito(Db), Pulito(Tabella))
        Directory.CreateDirectory(P)
        Return Path.Combine(P, Pulito(Nome))
    End Function

    Public Function CartellaTemplate(Lingua As String) As String
        Return Path.Combine(Cartella, "template", Pulito(UCase(Lingua)))
    End Function

    Private Function Pulito(Nome As String) As String
        Return New String(Nome.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "-"c OrElse c = "_"c OrElse c = "."c, c, "_"c)).ToArray).TrimStart("."c)
    End Function

    Public ReadOnly Property Utenti As JObject
        Get
            Return Leggi("utenti")
        End Get
    End Property

    Public ReadOnly Property Database As JObject
        Get
            Return Leggi("database")
        End Get
    End Property

    Public Function Utente(Email As String) As JObject
        If IsNothing(Email) Then Return Nothing
        Return Utenti(LCase(Trim(Email)))
    End Function

    Public Function UtenteDaToken(Token As String) As JObject
        If String.IsNullOrEmpty(Token) Then Return Nothing
        Return Utenti.Properties.Select(Function(p) CType(p.Value, JObject)).FirstOrDefault(Function(u) u("token").ToString = Token)
    End Function

    Public Function UtenteDaId(Id As Integer) As JObject
        Return Utenti.Properties.Select(Function(p) CType(p.Value, JObject)).FirstOrDefault(Function(u) CInt(u("id")) = Id)
    End Function

    ''' <summary>A database the account may use: its owner, or a guest not removed. Nothing otherwise.</summary>
    Public Function DatabaseDi(U As JObject, Nome As String) As JObject
        If IsNothing(U) OrElse IsNothing(Nome) Then Return Nothing
        Dim D As JObject = Database(Nome)
        If IsNothing(D) OrElse Vero(D("deleted")) Then Return Nothing
        If CInt(D("owner")) = CInt(U("id")) Then Return D
        If IsNothing(UtenteDb(D, CInt(U("id")))) Then Return Nothing
        Return D
    End Function

    Public Function UtenteDb(D As JObject, Id As Integer) As JObject
        Return CType(D("users"), JObject).Properties.Select(Function(p) CType(p.Value, JObject)).FirstOrDefault(Function(r) CInt(r("id")) = Id AndAlso CInt(r("eli")) = 0)
    End Function

    ''' <summary>The next stamp of a database: now, or one second after its last one, so stamps only grow.</summary>
    Public Function NuovoTid(D As JObject) As Double
        Dim T As Double = Tid()
        If T <= CDbl(D("tid")) Then T = Tid(DaTid(CDbl(D("tid"))).AddSeconds(1))
        D("tid") = T
        Return T
    End Function

End Class
