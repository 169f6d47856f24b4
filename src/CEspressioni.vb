Imports Newtonsoft.Json.Linq

''' <summary>
''' The expression and trigger engine of record cards (MMain.CE). An expression field is a field
''' whose parameters hold "exp": an NCalc expression over [field] and {field} (the card's fields;
''' in a grid row [field] is the row's column), [table.field] (the total of an additional
''' table's column), $KEY (constants) and a modifier column of the grid (its PP/PM/VV markers as
''' a factor).
''' </summary>
Friend Class CEspressioni

    Public Enum TipoFunzione
        Nessuna = 0
    End Enum

    ''' <summary>The expression of a field (parameter "exp"), or "".</summary>
    Public Function TestoEspressione(Campo As CDati.CCampoControllo) As String
        If IsNothing(Campo) OrElse IsNothing(Campo.Parametri) OrElse Not Campo.Parametri.ContainsKey("exp") Then Return ""
        If IsNothing(Campo.Parametri("exp")) Then Return ""
        Return Trim(Campo.Parametri("exp").ToString)
    End Function

    ''' <summary>
    ''' Recalculates every expression field of a card: first the expression columns of the rows of
    ''' its additional tables (a changed cell reaches the engine only through here), then the
    ''' card's own fields, in field order, each result put in the field and its control (without
    ''' raising the control's change event).
    ''' </summary>
    Public Function CalcolaEspressioniDettaglio(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            For Each Tabella As CTabella In New List(Of CTabella)(Dettaglio.TabelleAggiuntive.Values)
                If Not Tabella.ForzaRicalcoloEspressioni(errore) Then Return False
            Next
            For Each Campo As CDati.CCampoControllo In New List(Of CDati.CCampoControllo)(Dettaglio.ElencoCampi.Values)
                If TestoEspressione(Campo) = "" Then Continue For
                Dim Risultato As Object = Nothing
                If Not CalcolaEspressione(Dettaglio, Nothing, Nothing, Campo, Risultato, errore) Then Return False
                Campo(False) = Risultato
                If Not IsNothing(Campo.Controllo) Then Campo.Controllo(True) = Risultato
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EEX02"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The value of a field's expression for the card (Riga Nothing) or for a row of a grid:
    ''' functions resolved, values put in, then evaluated by NCalc. An empty value gives DBNull.
    ''' </summary>
    Public Function CalcolaEspressione(Dettaglio As IDettaglio, Tabella As CTabella, Riga As DataRow, Campo As CDati.CCampoControllo, ByRef Risultato As Object, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim Espressione As String = TestoEspressione(Campo)
            If Not RisolviEspressione(Dettaglio, Tabella, Riga, Espressione, errore) Then Return False
            If Not InserisciValoriCampi(Dettaglio, Tabella, Riga, Espressione, TipoFunzione.Nessuna, errore, False, True) Then Return False
            Dim NCE As New NCalc.Expression(Espressione)
            NCE.Options = NCalc.EvaluateOptions.NoCache
            Risultato = NCE.Evaluate
            If IsNothing(Risultato) Then Risultato = DBNull.Value
        Catch ex As Exception
            errore.CodiceErrore = "EEX03"
            errore.MessaggioErrore = Campo.NomeCampo & ": " & ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Runs one read trigger {key, cond} of a card; Campi gets the fields it changed.</summary>
    Public Function CalcolaTriggerDettaglio(Trigger As JObject, Dettaglio As IDettaglio, Campi As List(Of String), ByRef errore As CPocketSell.CErrore) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Resolves in place, for NCalc, what is not a plain field value: $KEY constants (a number,
    ''' or quoted text), [table.field] / {table.field} (the total of that column over the rows of
    ''' the card's additional table) and, in a row of a grid, the grid's modifier columns (their
    ''' markers as a factor: PPn times 1+n/100, PMn times 1-n/100, VVn sets n; no marker is 1).
    ''' </summary>
    Public Function RisolviEspressione(Dettaglio As IDettaglio, Tabella As CTabella, Riga As DataRow, ByRef Espressione As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Dim Modificatori As New List(Of String)
            If Not IsNothing(Tabella) Then
                For Each M As JObject In Tabella.ModificatoriValori
                    If Not IsNothing(M("CPMOD")) Then Modificatori.Add(LCase(MMain.NT.NPAR(M("CPMOD").ToString)))
                Next
            End If
            For Each C As String In MMain.NT.EstraiListaCondizioni(Espressione)
                Dim Tipo As String = Mid(C, 1, 1)
                If Tipo = "$" Then
                    If MMain.DB.Costanti.ContainsKey(C) Then
                        Espressione = Replace(Espressione, C, ValoreEspressione(MMain.DB.Costanti(C)))
                    Else
                        Espressione = Replace(Espressione, C, ValoreEspressione(MMain.NT.CPARAMETRO(C)))
                    End If
                    Continue For
                End If
                Dim Nome As String = Mid(C, 2, Len(C) - 2)
                If InStr(Nome, ".") > 0 Then
                    Dim NomeTabella As String = LCase(Mid(Nome, 1, InStr(Nome, ".") - 1))
                    Dim NomeColonna As String = Mid(Nome, InStr(Nome, ".") + 1)
                    If IsNothing(Dettaglio) OrElse Not Dettaglio.TabelleAggiuntive.ContainsKey(NomeTabella) Then Continue For
                    Dim Dati As DataTable = Dettaglio.TabelleAggiuntive(NomeTabella).TabellaDati
                    If IsNothing(Dati) OrElse Not Dati.Columns.Contains(NomeColonna) Then Continue For
                    Dim Totale As Double = 0
                    For Each R As DataRow In Dati.Rows
                        If R.RowState = DataRowState.Deleted Then Continue For
                        If Not IsDBNull(R(NomeColonna)) AndAlso IsNumeric(R(NomeColonna)) Then Totale += CDbl(R(NomeColonna))
                    Next
                    Espressione = Replace(Espressione, C, Totale.ToString(Globalization.CultureInfo.InvariantCulture))
                ElseIf Tipo = "[" AndAlso Not IsNothing(Riga) AndAlso Modificatori.Contains(LCase(Nome)) AndAlso Riga.Table.Columns.Contains(Nome) Then
                    Dim Fattore As Double = 1
                    If Not IsDBNull(Riga(Nome)) Then
                        For Each Marcatore As String In Split(Trim(CStr(Riga(Nome))), " ")
                            Dim Numero As Double = Val(Mid(Marcatore, 3))
                            Select Case UCase(Mid(Marcatore, 1, 2))
                                Case "PP"
                                    Fattore = Fattore * (1 + Numero / 100)
                                Case "PM"
                                    Fattore = Fattore * (1 - Numero / 100)
                                Case "VV"
                                    Fattore = Numero
                            End Select
                        Next
                    End If
                    Espressione = Replace(Espressione, C, Fattore.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        Catch ex As Exception
            errore.CodiceErrore = "EEX04"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>A constant as NCalc reads it: a number in invariant form, or quoted text.</summary>
    Private Function ValoreEspressione(Valore As Object) As String
        If IsNothing(Valore) OrElse IsDBNull(Valore) Then Return "''"
        If TypeOf Valore Is Boolean Then Return IIf(CBool(Valore), "true", "false")
        If TypeOf Valore IsNot String AndAlso IsNumeric(Valore) Then Return CDbl(Valore).ToString(Globalization.CultureInfo.InvariantCulture)
        Dim Numero As Double
        If Double.TryParse(Replace(CStr(Valore), ",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Numero) Then
            Return Numero.ToString(Globalization.CultureInfo.InvariantCulture)
        End If
        Return "'" & Replace(CStr(Valore), "'", "\'") & "'"
    End Function

    ''' <summary>
    ''' Puts the values of the [field] and {field} placeholders of Testo in place: [field] from the
    ''' row (or, with no such column, from the card), {field} from the card. PerEspressione writes
    ''' them as NCalc reads them (numbers in invariant form, text quoted, an empty value as 0).
    ''' </summary>
    Public Function InserisciValoriCampi(Dettaglio As IDettaglio, Tabella As CTabella, Riga As DataRow, ByRef Testo As String, Funzione As TipoFunzione, ByRef errore As CPocketSell.CErrore, Formattato As Boolean, PerEspressione As Boolean) As Boolean
        errore.Reset()
        Try
            For Each C As String In MMain.NT.EstraiListaCondizioni(Testo)
                Dim Tipo As String = Mid(C, 1, 1)
                If Tipo <> "[" And Tipo <> "{" Then Continue For
                Dim NomeCampo As String = Mid(C, 2, Len(C) - 2)
                Dim Valore As Object = Nothing
                Dim Numerico As Boolean = False
                If Tipo = "[" AndAlso Not IsNothing(Riga) AndAlso Riga.Table.Columns.Contains(NomeCampo) Then
                    Valore = Riga(NomeCampo)
                ElseIf Not IsNothing(Dettaglio) AndAlso Dettaglio.ElencoCampi.ContainsKey(NomeCampo) Then
                    Valore = Dettaglio.ElencoCampi(NomeCampo)(False)
                    Select Case Dettaglio.ElencoCampi(NomeCampo).TipoCampo
                        Case CDati.TipoCampo.Valuta, CDati.TipoCampo.NumeroIntero, CDati.TipoCampo.NumeroVirgola, CDati.TipoCampo.Percentuale, CDati.TipoCampo.NumeroInteroBIG
                            Numerico = True
                    End Select
                Else
                    Continue For
                End If
                Dim S As String
                If IsNothing(Valore) OrElse IsDBNull(Valore) OrElse (PerEspressione AndAlso Numerico AndAlso CStr(Valore) = "") Then
                    S = IIf(PerEspressione, "0", "")
                ElseIf PerEspressione AndAlso (Numerico Or TypeOf Valore Is Double Or TypeOf Valore Is Single Or TypeOf Valore Is Decimal Or TypeOf Valore Is Integer Or TypeOf Valore Is Long Or TypeOf Valore Is Short) Then
                    S = ValoreEspressione(Valore)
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
