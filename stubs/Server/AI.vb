' Stands in for the vendor's AI /prompt service: the answer is worked out from the prompt and the database description it is sent.
Imports System.Text.RegularExpressions

Module AI

    ''' <summary>
    ''' Body {dbname, keyai, token, prompt, descdb, typeai, typeservice}. The answer names the words of the prompt that
    ''' the database description also holds (its tables or fields), and the prompt's most frequent words.
    ''' </summary>
    Public Function Rispondi(Testo As String) As JObject
        Dim B As JObject = Corpo(Testo)
        If IsNothing(Programma.Archivio.UtenteDaToken(If(B("token"), "").ToString)) Then
            Return New JObject From {{"result", "KO"}, {"error_code", "not_logged"}, {"error_message", "Log in again"}}
        End If
        Dim Richiesta As String = If(B("prompt"), "").ToString
        Dim Descrizione As String = LCase(If(B("descdb"), "").ToString)
        Dim Parole As List(Of String) = Regex.Matches(LCase(Richiesta), "\w{3,}").Cast(Of Match).Select(Function(m) m.Value).ToList
        Dim Trovate As List(Of String) = Parole.Distinct.Where(Function(p) Regex.IsMatch(Descrizione, "\b" & Regex.Escape(p) & "\b")).ToList
        Dim Frequenti As List(Of String) = Parole.GroupBy(Function(p) p).OrderByDescending(Function(g) g.Count).ThenBy(Function(g) g.Key).Take(5).Select(Function(g) g.Key).ToList
        Dim Risposta As String
        If Trovate.Count > 0 Then
            Risposta = "The request concerns: " & String.Join(", ", Trovate) & "."
        ElseIf Parole.Count > 0 Then
            Risposta = "Nothing in the database matches; key words: " & String.Join(", ", Frequenti) & "."
        Else
            Risposta = "The request is empty."
        End If
        Return New JObject From {{"result", "OK"}, {"typeservice", B("typeservice")}, {"answer", Risposta},
            {"matches", New JArray(Trovate)}, {"keywords", New JArray(Frequenti)}, {"words", Parole.Count}}
    End Function

End Module
