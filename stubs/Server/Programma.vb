' Stands in for the vendor's cloud services: one HttpListener on 127.0.0.1 serving /_master/, /_sync/ and the AI /prompt.
Imports System.Net

''' <summary>
''' Runs a single-threaded loop that passes each HttpListener request to Servi. Servi reads the body
''' and routes on the path to AI, Master or Sync. It writes back raw bytes, a JSON object with
''' non-ASCII escaped, or an empty 404 when the handler returns Nothing. A handler's exception
''' becomes a server_error reply. Main sets Archivio and Base before listening starts. The helpers
''' build both reply styles, tid stamps and random codes.
''' </summary>
Public Module Programma

    Public Archivio As CArchivio
    Public Base As String

    Sub Main(args As String())
        Dim Porta As Integer = 8765
        Dim Cartella As String = "data"
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--port" Then Porta = CInt(args(i + 1))
            If args(i) = "--data" Then Cartella = args(i + 1)
        Next
        Base = "http://127.0.0.1:" & Porta & "/"
        Archivio = New CArchivio(Cartella)
        Dim Ascolto As New HttpListener
        Ascolto.Prefixes.Add(Base)
        Ascolto.Start()
        Console.WriteLine("listening on " & Base & ", data in " & Path.GetFullPath(Cartella))
        While True
            Servi(Ascolto.GetContext())
        End While
    End Sub

    ''' <summary>Answers one request: a JSON object, raw bytes (file_download) or 404 when the answer is Nothing.</summary>
    Private Sub Servi(C As HttpListenerContext)
        Dim Risposta As Object = Nothing
        Try
            Dim Corpo As String
            Using R As New StreamReader(C.Request.InputStream, Encoding.UTF8)
                Corpo = R.ReadToEnd()
            End Using
            Dim Q As Specialized.NameValueCollection = C.Request.QueryString
            Dim Percorso As String = C.Request.Url.AbsolutePath
            Console.WriteLine(C.Request.HttpMethod & " " & Percorso & " " & Q("action"))
            If Percorso.EndsWith("/prompt") Then
                Risposta = AI.Rispondi(Corpo)
            ElseIf Percorso.StartsWith("/_master") Then
                Risposta = Master.Esegui(Q("action"), Q, Corpo)
            ElseIf Percorso.StartsWith("/_sync") Then
                Risposta = Sync.Esegui(Q("action"), Q, Corpo)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Risposta = Errore("server_error", ex.Message)
        End Try
        Try
            Dim Dati As Byte()
            If IsNothing(Risposta) Then
                C.Response.StatusCode = 404
                Dati = {}
            ElseIf TypeOf Risposta Is Byte() Then
                Dati = Risposta
            Else
                Dati = Encoding.ASCII.GetBytes(JsonConvert.SerializeObject(Risposta, New JsonSerializerSettings With {.StringEscapeHandling = StringEscapeHandling.EscapeNonAscii}))
                C.Response.ContentType = "application/json"
            End If
            C.Response.ContentLength64 = Dati.Length
            C.Response.OutputStream.Write(Dati, 0, Dati.Length)
            C.Response.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>The /_master reply style.</summary>
    Public Function Errore(Codice As String, Messaggio As String) As JObject
        Return New JObject From {{"error", True}, {"error_code", Codice}, {"error_message", Messaggio}}
    End Function

    Public Function Fatto() As JObject
        Return New JObject From {{"error", False}, {"error_code", ""}, {"error_message", ""}}
    End Function

    ''' <summary>The /_sync reply style.</summary>
    Public Function KO(Codice As String, Messaggio As String) As JObject
        Return New JObject From {{"result", "KO"}, {"code", Codice}, {"message", Messaggio}}
    End Function

    Public Function OK() As JObject
        Return New JObject From {{"result", "OK"}, {"code", ""}, {"message", ""}}
    End Function

    ''' <summary>A stamp yyyyMMddHHmmss (UTC) as a number.</summary>
    Public Function Tid(Optional Quando As Date = Nothing) As Double
        If Quando = Nothing Then Quando = Date.UtcNow
        Return CDbl(Quando.ToString("yyyyMMddHHmmss"))
    End Function

    Public Function DaTid(T As Double) As Date
        Return Date.ParseExact(CLng(T).ToString, "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Casuale(Caratteri As String, Lunghezza As Integer) As String
        Dim B(Lunghezza - 1) As Byte
        Using G As New System.Security.Cryptography.RNGCryptoServiceProvider
            G.GetBytes(B)
        End Using
        Return New String(B.Select(Function(x) Caratteri(x Mod Caratteri.Length)).ToArray)
    End Function

    Public Function Codice() As String
        Return Casuale("0123456789", 6)
    End Function

    Public Function Gguid() As String
        Return Guid.NewGuid.ToString("N")
    End Function

    Public Function Vero(T As JToken) As Boolean
        Return Not IsNothing(T) AndAlso T.Type <> JTokenType.Null AndAlso CBool(T)
    End Function

    Public Function Corpo(Testo As String) As JObject
        If Trim(Testo) = "" Then Return New JObject
        Return JObject.Parse(Testo)
    End Function

End Module
