Imports System.IO

''' <summary>A document state with movements: saving a document's card in a state with movements moves the stock; another state, or deleting it, undoes that.</summary>
Public Class MovimentiTests

    ''' <summary>
    ''' Each instance gets its own folder, named with a GUID in "N" form (32 hex digits), so tests
    ''' never share a database file.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-mov-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore
    Private S As CSistema

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Cartella, "Data"))
        ' The test writes to a copy of DUMMY.mdb taken from the build output, never to that file
        ' itself.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "Data", "DUMMY.mdb"))
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        ' The trailing backslash matters because PercorsoDataBase is built by plain concatenation
        ' into "<folder>\Data\", where the copy lies.
        MMain.NT.PercorsoProgramma = Cartella & "\"
        MMain.NT.PercorsoDataBase = MMain.NT.PercorsoProgramma & "Data\"
        ' Every global the data layer reads is replaced here, so nothing carries over from another
        ' test.
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        MMain.FM = Nothing
        MMain.CE = New CEspressioni
    End Sub

    ''' <summary>A table as a package makes it, with its fields as the card designer saves them.</summary>
    Private Sub Tabella(Nome As String, ParamArray Campi As CDati.CCampo())
        ' The base table is created first. Each field then gets NomeTabella before SalvaCampo,
        ' because the field is saved against that table.
        Assert.True(MMain.DB.CreaTabellaBase(S, Nome, CDati.ColonneRecord, Errore), Errore.MessaggioErrore)
        For Each C As CDati.CCampo In Campi
            C.NomeTabella = Nome
            Assert.True(MMain.DB.SalvaCampo(C, S, Errore, True, False, False), Errore.MessaggioErrore)
        Next
    End Sub

    ''' <summary>A new row saved as the program saves one; returns its gguid.</summary>
    Private Function Riga(NomeTabella As String, ParamArray Valori As Object()) As String
        ' "WHERE 1=0" returns no rows but all of the table's columns, so the new row has the full
        ' schema.
        Dim R As DataRow = MMain.DB.AggiungiRigaVuota(S, S.Tabella("SELECT * FROM " & NomeTabella & " WHERE 1=0"), Errore)
        ' Valori is read as name/value pairs: index 0 is a name, index 1 its value, and so on. An
        ' odd count fails on Valori(I+1).
        For I As Integer = 0 To Valori.Length - 1 Step 2
            R(CStr(Valori(I))) = Valori(I + 1)
        Next
        Assert.True(MMain.DB.SalvaDatiRiga(NomeTabella, R, S, Errore, Nothing, False), Errore.MessaggioErrore)
        ' The gguid is read after the save, from the row that AggiungiRigaVuota and SalvaDatiRiga
        ' filled.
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
        ' The FStart boxes are filled first. The new local system comes back in S, or Nothing with
        ' Errore set.
        S = F.CreaSistemaLocale(New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example"}, New Dictionary(Of String, Object), False, Errore)
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)

        ' "Done" makes the rows' articles (+1 each) out of their components (-1 times the bill of materials); "Shipped", another state with movements, takes them out.
        Dim Stato As New CDati.CCampo("stato", "State", CDati.TipoCampo.StatoDocumento)
        Stato.Parametri("state") = Newtonsoft.Json.Linq.JArray.Parse("[{""v"":""Draft"",""mov"":[]},{""v"":""Shipped"",""mov"":[{""TA"":""documenti_rows"",""M"":""-1"",""MD"":""0"",""CR"":""articolo"",""CQ"":""quantita"",""TP"":""articoli"",""CP"":""qta"",""TD"":""articoli_rows""}]},{""v"":""Done"",""mov"":[{""TA"":""documenti_rows"",""M"":""1"",""MD"":""-1"",""CR"":""articolo"",""CQ"":""quantita"",""TP"":""articoli"",""CP"":""qta"",""TD"":""articoli_rows""}]}]")
        Tabella("articoli", New CDati.CCampo("qta", "Qty", CDati.TipoCampo.NumeroVirgola))
        Tabella("articoli_rows", New CDati.CCampo("articolo", "Item", CDati.TipoCampo.SottoTabella), New CDati.CCampo("quantita", "Qty", CDati.TipoCampo.NumeroVirgola))
        Tabella("documenti", Stato)
        Tabella("documenti_rows", New CDati.CCampo("articolo", "Item", CDati.TipoCampo.SottoTabella), New CDati.CCampo("quantita", "Qty", CDati.TipoCampo.NumeroVirgola))

        Dim Bici As String = Riga("articoli", "qta", 1)
        Dim Ruota As String = Riga("articoli", "qta", 20)
        ' Bill of materials: each Bici is built from 2 Ruota.
        Riga("articoli_rows", "gguidp", Bici, "articolo", "Wheel", "gguid_articolo", Ruota, "quantita", 2)
        Dim Documento As String = Riga("documenti", "stato", "Draft")
        ' The document's one row asks for 3 Bici.
        Riga("documenti_rows", "gguidp", Documento, "articolo", "Bike", "gguid_articolo", Bici, "quantita", 3)

        ' The document's card saved in "Done" moves the stock; saved back in "Draft", or deleted, it undoes that.
        MMain.NT.Sistema = S
        ' documenti gets its so_tables row before the card is built from it.
        Assert.True(S.EseguiSQL("INSERT INTO so_tables (gguid, tablename, eli) VALUES ('DOC', 'documenti', 0)", Errore, "T1"), Errore.MessaggioErrore)
        Dim Scheda As New CDettaglioMobile With {.TabellaDB = MMain.DB.CreaCTabellaDB(S, "documenti"), .GGUID = Documento}
        Scheda.ElencoCampi("stato")(False) = "Done"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        ' "Done" worked through: Bici gets +1 x 3, so 1 + 3 = 4. Its component Ruota gets -1 x 3 x
        ' 2, so 20 - 6 = 14.
        Assert.Equal(4.0, Qta(Bici))
        Assert.Equal(14.0, Qta(Ruota))
        ' "Draft" has no movements, so leaving "Done" brings the stock back to 1 and 20.
        Scheda.ElencoCampi("stato")(False) = "Draft"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        Assert.Equal(1.0, Qta(Bici))
        Assert.Equal(20.0, Qta(Ruota))
        Scheda.ElencoCampi("stato")(False) = "Done"
        Assert.True(Scheda.Salva(Errore), Errore.MessaggioErrore)
        ' Back in "Done" (4 and 14), deleting the document for good also undoes the movement.
        Assert.True(MMain.DB.EliminaDefinitivamente(S, "documenti", Documento, Errore), Errore.MessaggioErrore)
        Assert.Equal(1.0, Qta(Bici))
        Assert.Equal(20.0, Qta(Ruota))
        ' The connection is closed so the database file in the temporary folder is not left open.
        S.CN.Close()
    End Sub

End Class
