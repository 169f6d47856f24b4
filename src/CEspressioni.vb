Imports Newtonsoft.Json.Linq

''' <summary>
''' The expression and trigger engine of record cards (MMain.CE).
''' </summary>
Friend Class CEspressioni

    Public Enum TipoFunzione
        Nessuna = 0
    End Enum

    ''' <summary>Recalculates every expression field of a card.</summary>
    Public Function CalcolaEspressioniDettaglio(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>Runs one read trigger {key, cond} of a card; Campi gets the fields it changed.</summary>
    Public Function CalcolaTriggerDettaglio(Trigger As JObject, Dettaglio As IDettaglio, Campi As List(Of String), ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>Resolves the functions of an expression in place.</summary>
    Public Function RisolviEspressione(Dettaglio As IDettaglio, Tabella As CTabella, Riga As DataRow, ByRef Espressione As String, ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Puts the values of the [field] placeholders of Testo in place, from the card (or from the
    ''' row). PerEspressione writes numbers in invariant form and quotes text, for NCalc.
    ''' </summary>
    Public Function InserisciValoriCampi(Dettaglio As IDettaglio, Tabella As CTabella, Riga As DataRow, ByRef Testo As String, Funzione As TipoFunzione, ByRef errore As CPocketSell.CErrore, Formattato As Boolean, PerEspressione As Boolean) As Boolean
        errore.Reset()
        Try
            For Each C As String In MMain.NT.EstraiListaCondizioni(Testo)
                If Mid(C, 1, 1) <> "[" Then Continue For
                Dim NomeCampo As String = Mid(C, 2, Len(C) - 2)
                Dim Valore As Object = Nothing
                If Not IsNothing(Riga) AndAlso Riga.Table.Columns.Contains(NomeCampo) Then
                    Valore = Riga(NomeCampo)
                ElseIf Not IsNothing(Dettaglio) AndAlso Dettaglio.ElencoCampi.ContainsKey(NomeCampo) Then
                    Valore = Dettaglio.ElencoCampi(NomeCampo)(False)
                Else
                    Continue For
                End If
                Dim S As String
                If IsNothing(Valore) OrElse IsDBNull(Valore) Then
                    S = IIf(PerEspressione, "0", "")
                ElseIf PerEspressione AndAlso (TypeOf Valore Is Double Or TypeOf Valore Is Single Or TypeOf Valore Is Decimal Or TypeOf Valore Is Integer Or TypeOf Valore Is Long Or TypeOf Valore Is Short) Then
                    S = CDbl(Valore).ToString(Globalization.CultureInfo.InvariantCulture)
                ElseIf PerEspressione AndAlso TypeOf Valore Is Boolean Then
                    S = IIf(CBool(Valore), "true", "false")
                ElseIf PerEspressione Then
                    S = "'" & Replace(CStr(Valore), "'", "\'") & "'"
                ElseIf Formattato AndAlso TypeOf Valore Is Date Then
                    S = CDate(Valore).ToShortDateString
                Else
                    S = CStr(Valore)
                End If
                Testo = Replace(Testo, C, S)
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EEX01"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
