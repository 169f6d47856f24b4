''' <summary>NT.ForzaRicalcoloEspressioni: the card's expression fields are computed from its fields and constants.</summary>
Public Class EspressioniTests

    ''' <summary>
    ''' Each test gets a fresh empty system, a database helper and an expression engine, since
    ''' recalculation reads them through MMain.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.Sistema = New CSistema
        MMain.DB = New CDati
        MMain.CE = New CEspressioni
    End Sub

    ''' <summary>
    ''' Builds one field of a card: its value is written through the indexer with False (the same
    ''' slot the tests read back), an "exp" parameter is added only when an expression is given, and
    ''' the field is registered under its name. Adding a name twice to ElencoCampi would be refused
    ''' as a duplicate key.
    ''' </summary>
    Private Function Campo(Scheda As CDettaglioMobile, Nome As String, Tipo As CDati.TipoCampo, Valore As Object, Optional Espressione As String = "") As CDati.CCampoControllo
        Dim C As New CDati.CCampoControllo
        C.NomeCampo = Nome
        C.TipoCampo = Tipo
        C(False) = Valore
        If Espressione <> "" Then C.Parametri("exp") = Espressione
        Scheda.ElencoCampi.Add(Nome, C)
        Return C
    End Function

    <Fact>
    Public Sub ForzaRicalcoloEspressioni_CalcolaIlTotaleDellaScheda()
        Dim Scheda As New CDettaglioMobile
        ' The quantity is given as the string "3"; the computed total shows that it is still used
        ' as a number.
        Campo(Scheda, "qta", CDati.TipoCampo.NumeroIntero, "3")
        Campo(Scheda, "prezzo", CDati.TipoCampo.Valuta, 2.5)
        ' Worked example: [qta] is 3, {prezzo} is 2.5 and $IVA is 22, so 3 * 2.5 * (1 + 22/100) =
        ' 7.5 * 1.22 = 9.15. Fields are referenced with both square brackets and braces.
        Dim Totale = Campo(Scheda, "tot", CDati.TipoCampo.Valuta, DBNull.Value, "[qta]*{prezzo}*(1+$IVA/100)")
        ' The constant is set after the fields, before the recalculation, which is when it is
        ' read.
        MMain.DB.Costanti("$IVA") = "22"
        Dim Errore As New CPocketSell.CErrore
        Assert.True(MMain.NT.ForzaRicalcoloEspressioni(Scheda, Errore))
        ' Six decimal places of precision absorb floating-point error in 9.15.
        Assert.Equal(9.15, CDbl(Totale(False)), 6)

        Totale.Parametri("exp") = "[qta] *"
        ' An expression that ends with an operator makes the calculation return False and sets the
        ' code "EEX03".
        Assert.False(MMain.CE.CalcolaEspressioniDettaglio(Scheda, Errore))
        Assert.Equal("EEX03", Errore.CodiceErrore)
    End Sub

    <Fact>
    Public Sub CambioValoreCampoDettaglio_RicalcolaLaScheda()
        MMain.Errore = New CPocketSell.CErrore
        Dim Tabella As New CDati.CTabellaDB With {.NomeTabella = "ordini"}
        ' Each field is added both to Campi (by name) and to ListaCampi, and each is tagged with
        ' its table.
        For Each C As CDati.CCampo In {New CDati.CCampo("qta", "Qty", CDati.TipoCampo.NumeroIntero), New CDati.CCampo("prezzo", "Price", CDati.TipoCampo.Valuta), New CDati.CCampo("tot", "Total", CDati.TipoCampo.Valuta)}
            C.NomeTabella = "ordini"
            Tabella.Campi.Add(C.NomeCampo, C)
            Tabella.ListaCampi.Add(C.NomeCampo)
        Next
        ' Here the expression belongs to the table's field definition, not to a field built by
        ' hand on a card.
        Tabella.Campi("tot").Parametri("exp") = "[qta]*{prezzo}"
        Dim Scheda As New CDettaglioMobile
        ' Assigning the table builds the card's fields from it and indexes the field references
        ' found in the expressions, so "[qta]" becomes a key that leads to the fields depending on
        ' it.
        Scheda.TabellaDB = Tabella
        Assert.True(Scheda.ChiaviEspressioni.ContainsKey("[qta]"))

        Scheda.ElencoCampi("qta")(False) = 4
        Scheda.ElencoCampi("prezzo")(False) = 2.5
        ' Changing qta triggers recalculation of the fields that depend on it. Worked example: 4 *
        ' 2.5 = 10.
        MMain.NT.CambioValoreCampoDettaglio(Scheda, Scheda.ElencoCampi("qta"))
        Assert.Equal(10.0, CDbl(Scheda.ElencoCampi("tot")(False)), 6)
    End Sub

End Class
