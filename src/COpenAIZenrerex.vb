' Sends a prompt to an AI endpoint on the configured server and returns the server's JSON reply,
' with timing fields added. sendrequest builds a JSON body from the caller's arguments, the
' current system name and AI model, the account token and KEYAPI. It POSTs the body to URLSERVER
' plus "/prompt" and parses the reply. Any failure becomes a KO object instead of an exception.
' SecondiRisposta supplies the elapsed-seconds value for both the success and the failure results.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Class COpenAIZenrerex
    Implements IAIZenrerex

#Region "Variabili Private"
    ''' <summary>
    ''' Built once per instance from the configured server address plus "ai". Callers can replace it
    ''' through URLSERVER before sending.
    ''' </summary>
    Private _URL As String = My.Settings.IndirizzoServer & "ai"
    Private _KEYAPI As String = ""
#End Region

#Region "Variabili Pubbliche"
    Public Property URLSERVER As String Implements IAIZenrerex.URLSERVER
        Get
            Return _URL
        End Get
        Set(value As String)
            _URL = value
        End Set
    End Property
    Public Property KEYAPI As String Implements IAIZenrerex.KEYAPI
        Get
            Return _KEYAPI
        End Get
        Set(value As String)
            _KEYAPI = value
        End Set
    End Property

#End Region

#Region "Funzioni Pubbliche"

    Public Function sendrequest(ByVal typeservice As String, ByVal prompt As String, ByVal descriptiondb As String) As JObject Implements IAIZenrerex.sendrequest
        Errore.Reset()
        Dim DataInizio As Date = Now
        Try
            ' Taking the start time before the try block lets the catch branch report how long a
            ' failed call took.
            Dim request As System.Net.HttpWebRequest = NT.CreaConnessioneHTTP(URLSERVER & "/prompt")
            request.Method = "POST"
            request.ContentType = "application/json ;charset=utf-8"
            Dim contenuto As New Dictionary(Of String, Object) From {
                {"dbname", NT.Sistema.NomeSistema},
                {"keyai", KEYAPI},
                {"token", NT.AccountMCP(NT.AccountAttuale).TokenAccount},
                {"prompt", prompt},
                {"descdb", descriptiondb},
                {"typeai", NT.Sistema.ModelloAI},
                {"typeservice", typeservice}
            }
            Dim json_str As String = JsonConvert.SerializeObject(contenuto)
            Dim postBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(json_str)
            ' The length is the UTF-8 byte count, not the character count, so accented text is
            ' measured correctly; it must be set before the request stream is opened.
            request.ContentLength = postBytes.Length
            Using stream As Stream = request.GetRequestStream()
                stream.Write(postBytes, 0, postBytes.Length)
            End Using

            Dim Risultato As String
            ' GetResponse throws on non-success HTTP statuses, so those reach the catch branch as
            ' well.
            Using response As System.Net.HttpWebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    Risultato = reader.ReadToEnd()
                End Using
            End Using
            Dim ris As JObject = JsonConvert.DeserializeObject(Of JObject)(Risultato)
            ' JObject.Add throws if the reply already contains "startdate" or "seconds", and a
            ' reply of null makes the call fail; both cases end in the KO result.
            ris.Add("startdate", DataInizio)
            ris.Add("seconds", SecondiRisposta(DataInizio))

            Return ris
        Catch ex As Exception
            ' Every exception, whether from connection, serialization or parsing, is turned into
            ' the same shape with error code AI1 and the exception message.
            Return New JObject From {
                {"result", "KO"},
                {"error_code", "AI1"},
                {"error_message", ex.Message},
                {"startdate", DataInizio},
                {"seconds", SecondiRisposta(DataInizio)}
            }
        End Try

    End Function

#End Region

#Region "Funzione Private"

    ''' <summary>
    ''' Math.Round rounds halves to even, so 2.4 s gives 2, 2.6 s gives 3 and 2.5 s gives 2, before
    ''' conversion to Integer.
    ''' </summary>
    Public Function SecondiRisposta(DataInizio As Date) As Integer
        Return Math.Round(Now.Subtract(DataInizio).TotalSeconds, 0)
    End Function
#End Region

End Class
