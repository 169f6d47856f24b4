' Reports queued error messages to a remote server. InviaErrori walks the entries of
' NT.ElencoMessaggiErrori, builds a stat_error URL from each entry's fields, and POSTs the entry's
' description as a JSON body. It ignores the response and skips any failures. The file also
' declares an order-type enum, a message structure and the callback delegate signatures.
Imports System.IO
Imports System.Net
Imports System.Text

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Message da Web"

    ''' <summary>
    ''' Members without an explicit value continue from the previous one, so NuovoCloudM to
    ''' NuovoCloudZero are 7, 8, 9, and NuovoCloudZero has CloudZero's value. Moving or inserting
    ''' a member renumbers the ones after it.
    ''' </summary>
    Public Enum TipoOrdine
        Nessuno
        Standard
        Professional
        CloudS
        CloudM
        CloudL
        CloudZero = 9
        NuovoCloudS = 6
        NuovoCloudM
        NuovoCloudL
        NuovoCloudZero
    End Enum


    Private Structure DatMessaggio
        Dim Tipo As String
        Dim Messaggio As String
        Dim Link As String
    End Structure


#End Region


#Region "Declares"

    'Dichiaro le delegate delle varie callback
    Delegate Sub CallBackAggiornaAnagrafiche(ByVal NomeTabella As String, ByVal Riga As DataRow, ByRef errore As CPocketSell.CErrore)
    Delegate Sub CallBackGeneraMenu(ByVal ChiudiTutto As String, ByRef errore As CPocketSell.CErrore)
    Delegate Sub CallBackVisualizzaErrore(ByVal messaggio As String)
    Delegate Sub CallBackIconaSinc()
    Delegate Sub CallBackScattaOrologio(state As Object)
    Delegate Sub CallBackTitoloForm()

#End Region

    ''' <summary>
    ''' Each entry must hold the keys ida, lingua, codice, seme and descrizione, plus user when the
    ''' current account's IdAccount is not 0.
    ''' </summary>
    Public Async Sub InviaErrori()
        ' A process-wide setting, so the POST body goes out without first waiting for a
        ' 100-Continue reply; it also affects later requests made through ServicePointManager.
        ServicePointManager.Expect100Continue = False

        For Each dat As Dictionary(Of String, String) In NT.ElencoMessaggiErrori

            ' The Try is inside the loop, so a missing key or a failed request skips only that
            ' entry and the loop goes on to the next.
            Try
                Dim req As HttpWebRequest

                ' With IdAccount 0 the user_mail parameter is left out; otherwise it is filled
                ' from the entry's user value.
                If NT.AccountMCP(NT.AccountAttuale).IdAccount = 0 Then
                    req = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=stat_error" &
                                                                      "&system=" & LCase(SiglaProgramma) &
                                                                      "&ida=" & dat("ida") &
                                                                      "&lang=" & dat("lingua") &
                                                                      "&error_code=" & dat("codice") &
                                                                      "&seed=" & dat("seme"))
                Else

                    req = NT.CreaConnessioneHTTP(My.Settings.IndirizzoServer & "_master/?action=stat_error" &
                                                                      "&system=" & LCase(SiglaProgramma) &
                                                                      "&ida=" & dat("ida") &
                                                                      "&user_mail=" & dat("user") &
                                                                      "&lang=" & dat("lingua") &
                                                                      "&error_code=" & dat("codice") &
                                                                      "&seed=" & dat("seme"))

                End If

                req.ContentType = "application/json"
                req.Method = "POST"

                Dim dato As New Dictionary(Of String, String)

                dato.Add("error_message", dat("descrizione"))

                ' For example, a descrizione of "Timeout" gives the body
                ' {"error_message":"Timeout"}.
                Dim jsondata As String = Newtonsoft.Json.JsonConvert.SerializeObject(dato)
                Dim codifica = Encoding.UTF8
                Dim bytes As Byte() = codifica.GetBytes(jsondata)

                ' ContentLength has to be the UTF-8 byte count, not the string length; an "è"
                ' counts as two bytes.
                req.ContentLength = bytes.Length
                req.ContentLength = bytes.Length

                Dim newStream = req.GetRequestStream()
                newStream.Write(bytes, 0, bytes.Length)
                newStream.Close()

                ' GetResponse throws a WebException for error status codes, which the Catch
                ' swallows; the response body is never read, and the response is only closed to
                ' free the connection.
                Dim res = DirectCast(req.GetResponse(), HttpWebResponse)
                Dim reader = New StreamReader(res.GetResponseStream(), System.Text.Encoding.UTF8)

                reader.Close()
                res.Close()
                reader.Dispose()
                res.Dispose()
                res = Nothing
                req = Nothing
            Catch ex As Exception

            End Try

        Next
    End Sub

End Class
