''' <summary>NT.ForzaRicalcoloEspressioni: the card's expression fields are computed from its fields and constants.</summary>
Public Class EspressioniTests

    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.Sistema = New CSistema
        MMain.DB = New CDati
        MMain.CE = New CEspressioni
    End Sub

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
        Campo(Scheda, "qta", CDati.TipoCampo.NumeroIntero, "3")
        Campo(Scheda, "prezzo", CDati.TipoCampo.Valuta, 2.5)
        Dim Totale = Campo(Scheda, "tot", CDati.TipoCampo.Valuta, DBNull.Value, "[qta]*{prezzo}*(1+$IVA/100)")
        MMain.DB.Costanti("$IVA") = "22"
        Dim Errore As New CPocketSell.CErrore
        Assert.True(MMain.NT.ForzaRicalcoloEspressioni(Scheda, Errore))
        Assert.Equal(9.15, CDbl(Totale(False)), 6)

        Totale.Parametri("exp") = "[qta] *"
        Assert.False(MMain.CE.CalcolaEspressioniDettaglio(Scheda, Errore))
        Assert.Equal("EEX03", Errore.CodiceErrore)
    End Sub

End Class
