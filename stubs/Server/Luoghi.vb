' Stands in for the vendor's geocoding service: addresses and coordinates matched against a small list of places shipped here.
Imports System.Globalization

Module Luoghi

    ' Name, region, country, latitude, longitude.
    Private ReadOnly Elenco As String() = {
        "Roma|Lazio|Italia|41.9028|12.4964", "Milano|Lombardia|Italia|45.4642|9.19", "Napoli|Campania|Italia|40.8518|14.2681",
        "Torino|Piemonte|Italia|45.0703|7.6869", "Palermo|Sicilia|Italia|38.1157|13.3615", "Genova|Liguria|Italia|44.4056|8.9463",
        "Bologna|Emilia-Romagna|Italia|44.4949|11.3426", "Firenze|Toscana|Italia|43.7696|11.2558", "Bari|Puglia|Italia|41.1171|16.8719",
        "Catania|Sicilia|Italia|37.5079|15.083", "Venezia|Veneto|Italia|45.4408|12.3155", "Verona|Veneto|Italia|45.4384|10.9916",
        "Padova|Veneto|Italia|45.4064|11.8768", "Trieste|Friuli-Venezia Giulia|Italia|45.6495|13.7768", "Brescia|Lombardia|Italia|45.5416|10.2118",
        "Bergamo|Lombardia|Italia|45.6983|9.6773", "Parma|Emilia-Romagna|Italia|44.8015|10.3279", "Cagliari|Sardegna|Italia|39.2238|9.1217",
        "Perugia|Umbria|Italia|43.1107|12.3908", "Trento|Trentino-Alto Adige|Italia|46.0748|11.1217", "Ancona|Marche|Italia|43.6158|13.5189",
        "London|England|United Kingdom|51.5072|-0.1276", "Paris|Ile-de-France|France|48.8566|2.3522", "Berlin|Berlin|Deutschland|52.52|13.405",
        "Madrid|Madrid|Espana|40.4168|-3.7038", "Wien|Wien|Osterreich|48.2082|16.3738", "Zurich|Zurich|Schweiz|47.3769|8.5417",
        "New York|New York|United States|40.7128|-74.006"}

    Private Function Luogo(Riga As String) As JObject
        Dim P As String() = Riga.Split("|"c)
        Return New JObject From {{"formatted", P(0) & ", " & P(1) & ", " & P(2)},
            {"location", New JObject From {{"lat", Double.Parse(P(3), CultureInfo.InvariantCulture)}, {"lng", Double.Parse(P(4), CultureInfo.InvariantCulture)}}}}
    End Function

    ''' <summary>The free tier (f=1) has this many look-ups a day for each installation and database (idu); the super user (d=1) has no limit.</summary>
    Public Const LimiteGratis As Integer = 20

    ''' <summary>{"address": text}: every place whose name the text holds. {"latlng": "lat,lng"}: the nearest place.</summary>
    Public Function Geocodifica(B As JObject, Q As Specialized.NameValueCollection) As JObject
        If Q("f") = "1" AndAlso Q("d") <> "1" Then
            Dim Conti As JObject = Programma.Archivio.Leggi("geocodifiche")
            Dim Chiave As String = Date.UtcNow.ToString("yyyyMMdd") & "|" & Q("idu")
            Dim Fatte As Integer = If(IsNothing(Conti(Chiave)), 0, CInt(Conti(Chiave)))
            If Fatte >= LimiteGratis Then Return Errore("limit", "The free plan allows " & LimiteGratis & " look-ups a day")
            Conti(Chiave) = Fatte + 1
            Programma.Archivio.Salva("geocodifiche")
        End If
        Dim Risultati As New JArray
        If Not IsNothing(B("latlng")) Then
            Dim C As String() = B("latlng").ToString.Split(","c)
            Dim Lat As Double = Double.Parse(C(0), CultureInfo.InvariantCulture)
            Dim Lng As Double = Double.Parse(C(1), CultureInfo.InvariantCulture)
            Risultati.Add(Luogo(Elenco.OrderBy(Function(r) Distanza(Lat, Lng, r)).First))
        ElseIf Not IsNothing(B("address")) Then
            Dim Indirizzo As String = " " & LCase(B("address").ToString) & " "
            For Each R As String In Elenco
                Dim Nome As String = LCase(R.Split("|"c)(0))
                If Text.RegularExpressions.Regex.IsMatch(Indirizzo, "\W" & Text.RegularExpressions.Regex.Escape(Nome) & "\W") Then Risultati.Add(Luogo(R))
            Next
        Else
            Return Errore("bad_request", "Give address or latlng")
        End If
        Dim Risposta As JObject = Fatto()
        Risposta("geocoding") = Risultati
        Return Risposta
    End Function

    ''' <summary>Great-circle distance in km.</summary>
    Private Function Distanza(Lat As Double, Lng As Double, Riga As String) As Double
        Dim P As String() = Riga.Split("|"c)
        Dim La2 As Double = Double.Parse(P(3), CultureInfo.InvariantCulture) * Math.PI / 180, Lo2 As Double = Double.Parse(P(4), CultureInfo.InvariantCulture) * Math.PI / 180
        Dim La1 As Double = Lat * Math.PI / 180, Lo1 As Double = Lng * Math.PI / 180
        Dim H As Double = Math.Sin((La2 - La1) / 2) ^ 2 + Math.Cos(La1) * Math.Cos(La2) * Math.Sin((Lo2 - Lo1) / 2) ^ 2
        Return 2 * 6371 * Math.Asin(Math.Sqrt(H))
    End Function

End Module
