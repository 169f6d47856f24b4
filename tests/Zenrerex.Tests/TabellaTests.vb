''' <summary>The row commands of a card's grid (CTabella): insert after the focused row, renumbering "ind".</summary>
Public Class TabellaTests

    <Fact>
    Public Sub InserisciRiga_InserisceDopoLaRigaSelezionataERinumera()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.DB = New CDati
        MMain.CE = New CEspressioni
        Dim Dati As New DataTable
        Dati.Columns.Add("gguid", GetType(String))
        Dati.Columns.Add("ind", GetType(Integer))
        Dati.Columns.Add("NN", GetType(Boolean))
        Dati.Columns.Add("nome", GetType(String))
        For i As Integer = 1 To 3
            Dati.Rows.Add("g" & i, i, False, "row " & i)
        Next
        Dim F As New Form
        Dim Tabella As New CTabella With {.Dock = DockStyle.Fill}
        F.Controls.Add(Tabella)
        F.Show()
        Tabella.TabellaDati = Dati
        Application.DoEvents()
        Tabella.VistaGriglia.FocusedRowHandle = 0

        Dim Errore As New CPocketSell.CErrore
        Assert.True(MMain.NT.InserisciRiga(Tabella, Errore))
        Dim Righe = Tabella.TabellaDati.Rows.Cast(Of DataRow).ToList
        Assert.Equal(4, Righe.Count)
        Assert.Equal({"row 1", "", "row 2", "row 3"}, Righe.Select(Function(R) If(IsDBNull(R("nome")), "", CStr(R("nome")))).ToArray)
        Assert.Equal({1, 2, 3, 4}, Righe.Select(Function(R) CInt(R("ind"))).ToArray)
        Assert.True(CBool(Righe(2)("NN")))
        F.Close()
    End Sub

End Class
