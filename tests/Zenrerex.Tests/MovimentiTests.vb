Imports System.IO

''' <summary>A document state with movements (CS-25): CalcolaDocumento moves the stock, the inverse recalculation undoes it.</summary>
Public Class MovimentiTests

    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-mov-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore
    Private S As CSistema

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Cartella, "Data"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "Data", "DUMMY.mdb"))
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.PercorsoProgramma = Cartella & "\"
        MMain.NT.PercorsoDataBase = MMain.NT.PercorsoProgramma & "Data\"
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        MMain.FM = Nothing
    End Sub

    ''' <summary>A table as a package makes it, with its fields as the card designer saves them.</summary>
    Private Sub Tabella(Nome As String, ParamArray Campi As CDati.CCampo())
        Assert.True(MMain.DB.CreaTabellaBase(S, Nome, CDati.ColonneRecord, Errore), Errore.MessaggioErrore)
        For Each C As CDati.CCampo In Campi
            C.NomeTabella = Nome
            Assert.True(MMain.DB.SalvaCampo(C, S, Errore, True, False, False), Errore.MessaggioErrore)
        Next
    End Sub

    ''' <summary>A new row saved as the program saves one; returns its gguid.</summary>
    Private Function Riga(NomeTabella As String, ParamArray Valori As Object()) As String
        Dim R As DataRow = MMain.DB.AggiungiRigaVuota(S, S.Tabella("SELECT * FROM " & NomeTabella & " WHERE 1=0"), Errore)
        For I As Integer = 0 To Valori.Length - 1 Step 2
            R(CStr(Valori(I))) = Valori(I + 1)
        Next
        Assert.True(MMain.DB.SalvaDatiRiga(NomeTabella, R, S, Errore, Nothing, False), Errore.MessaggioErrore)
        Return CStr(R("gguid"))
    End Function

    Private Function Qta(GGUID As String) As Double
        Return CDbl(S.Tabella("SELECT qta FROM articoli WHERE gguid=?", GGUID).Rows(0)("qta"))
    End Function

    <Fact>
    Public Sub StatoConMovimenti_MuoveLeQuantitaEIlRitornoLeDisfa()
        Dim F As New FStart
        F.CTestone7.TestoInserito = "Stock"
        F.CTestone2.TestoInserito = "mario@mail.example"
        F.CTestone3.TestoInserito = "Strong-Pass-123"
        S = F.CreaSistemaLocale(New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example"}, New Dictionary(Of String, Object), False, Errore)
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)

        ' "Done" makes the rows' articles (+1 each) out of their components (-1 times the bill of materials).
        Dim Stato As New CDati.CCampo("stato", "State", CDati.TipoCampo.StatoDocumento)
        Stato.Parametri("state") = Newtonsoft.Json.Linq.JArray.Parse("[{""v"":""Draft"",""mov"":[]},{""v"":""Done"",""mov"":[{""TA"":""documenti_rows"",""M"":""1"",""MD"":""-1"",""CR"":""articolo"",""CQ"":""quantita"",""TP"":""articoli"",""CP"":""qta"",""TD"":""articoli_rows""}]}]")
        Tabella("articoli", New CDati.CCampo("qta", "Qty", CDati.TipoCampo.NumeroVirgola))
        Tabella("articoli_rows", New CDati.CCampo("articolo", "Item", CDati.TipoCampo.SottoTabella), New CDati.CCampo("quantita", "Qty", CDati.TipoCampo.NumeroVirgola))
        Tabella("documenti", Stato)
        Tabella("documenti_rows", New CDati.CCampo("articolo", "Item", CDati.TipoCampo.SottoTabella), New CDati.CCampo("quantita", "Qty", CDati.TipoCampo.NumeroVirgola))
        ' The column where CalcolaDocumento notes the movements it made (ColonneCampo gives a state field none).
        Assert.True(MMain.DB.CreaTabellaBase(S, "documenti", {({"dat_stato", "M"})}, Errore), Errore.MessaggioErrore)

        Dim Bici As String = Riga("articoli", "qta", 1)
        Dim Ruota As String = Riga("articoli", "qta", 20)
        Riga("articoli_rows", "gguidp", Bici, "articolo", "Wheel", "gguid_articolo", Ruota, "quantita", 2)
        Dim Documento As String = Riga("documenti", "stato", "Done")
        Riga("documenti_rows", "gguidp", Documento, "articolo", "Bike", "gguid_articolo", Bici, "quantita", 3)

        MMain.DB.DocumentiInSospesoDaControllare.Add("documenti|" & Documento)
        Assert.True(MMain.DB.ControllaDocumentiInSospeso(S, Errore), Errore.MessaggioErrore)
        Assert.Equal(4.0, Qta(Bici))
        Assert.Equal(14.0, Qta(Ruota))

        ' Back to Draft, as a sync takes a changed document: its old movements are undone, the new state's applied.
        Dim Sincro As New CSincro
        Dim TabelleRicalcolo As New Dictionary(Of String, CSincro.DatTabellaRicalcolo)
        Sincro.EstraiDocumentiStato(S, TabelleRicalcolo, New Dictionary(Of String, String), New List(Of String))
        Dim Inversi As New Dictionary(Of String, CSincro.DatRicalcoloInverso)
        Sincro.AggiungiARicalcoliInversi(S, Inversi, "documenti", Documento, TabelleRicalcolo)
        Assert.True(S.EseguiSQL("UPDATE documenti SET stato='Draft'", Errore, "T1"), Errore.MessaggioErrore)
        Assert.True(Sincro.RicalcolaDocumentoInverso(S, Inversi, Errore), Errore.MessaggioErrore)
        Assert.True(Sincro.CalcolaDocumento(S, Documento, "documenti", Errore), Errore.MessaggioErrore)
        Assert.Equal(1.0, Qta(Bici))
        Assert.Equal(20.0, Qta(Ruota))
        S.CN.Close()
    End Sub

End Class
