''' <summary>The row commands of a card's grid (CTabella): insert after the focused row, renumbering "ind".</summary>
Public Class TabellaTests

    ''' <summary>
    ''' The grid is docked in this form, which is shown before the data is bound, so every command
    ''' runs on a displayed grid; each test closes the form at its end.
    ''' </summary>
    Private ReadOnly F As New Form
    Private ReadOnly Tabella As CTabella

    ''' <summary>
    ''' The shared MMain objects are replaced before the grid is built, so each test instance starts
    ''' from its own globals rather than ones left by another test.
    ''' </summary>
    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.DB = New CDati
        MMain.CE = New CEspressioni
        Tabella = New CTabella With {.Dock = DockStyle.Fill}
        Dim Dati As New DataTable
        Dati.Columns.Add("gguid", GetType(String))
        Dati.Columns.Add("ind", GetType(Integer))
        Dati.Columns.Add("NN", GetType(Boolean))
        Dati.Columns.Add("nome", GetType(String))
        ' This builds three rows "g1".."g3" with ind 1..3, NN False and nome "row 1".."row 3".
        For i As Integer = 1 To 3
            Dati.Rows.Add("g" & i, i, False, "row " & i)
        Next
        ' Saved rows, as a card reads them.
        Dati.AcceptChanges()
        F.Controls.Add(Tabella)
        F.Show()
        Tabella.TabellaDati = Dati
        Tabella.ElencoCampi.Add("nome", New CDati.CCampoControllo With {.NomeCampo = "nome", .TipoCampo = CDati.TipoCampo.Testo})
        ' Pending window messages are processed here, before the tests set the focused row.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A null nome reads as "", so an inserted row whose name was never set appears as "".
    ''' </summary>
    Private Function Nomi() As String()
        Return Tabella.TabellaDati.Rows.Cast(Of DataRow).Select(Function(R) If(IsDBNull(R("nome")), "", CStr(R("nome")))).ToArray
    End Function

    <Fact>
    Public Sub InserisciRiga_InserisceDopoLaRigaSelezionataERinumera()
        ' Handle 0 is the first row, "row 1".
        Tabella.VistaGriglia.FocusedRowHandle = 0

        Dim Errore As New CPocketSell.CErrore
        Assert.True(MMain.NT.InserisciRiga(Tabella, Errore))
        Dim Righe = Tabella.TabellaDati.Rows.Cast(Of DataRow).ToList
        Assert.Equal(4, Righe.Count)
        ' The new row lands right after "row 1", so "row 2" and "row 3" move down one place and
        ' their ind values become 3 and 4.
        Assert.Equal({"row 1", "", "row 2", "row 3"}, Nomi())
        Assert.Equal({1, 2, 3, 4}, Righe.Select(Function(R) CInt(R("ind"))).ToArray)
        ' Righe(2) is "row 2", whose ind went from 2 to 3; the test expects its NN to be set.
        Assert.True(CBool(Righe(2)("NN")))
        F.Close()
    End Sub

    <Fact>
    Public Sub CopiaEIncollaRighe_IncollaDopoLaRigaSelezionata()
        Dim Errore As New CPocketSell.CErrore
        ' Handle 1, "row 2", is the row copied.
        Tabella.VistaGriglia.FocusedRowHandle = 1
        Assert.True(MMain.NT.CopiaRigheTabella(Tabella, False, Errore))
        ' A row deleted before the paste leaves the grid, and the paste renumbers the rest (E291).
        Tabella.VistaGriglia.FocusedRowHandle = 2
        ' "row 3" (handle 2) is removed. Three names then come back, so the deleted row no longer
        ' sits in Rows.
        Tabella.EliminaRighe()
        Tabella.VistaGriglia.FocusedRowHandle = 0
        Assert.True(MMain.NT.IncollaRigheTabella(Tabella, Errore), Errore.MessaggioErrore)
        ' With focus on "row 1", the copy of "row 2" goes in second, and ind runs 1..3 with no gap
        ' left by the removed row.
        Assert.Equal({"row 1", "row 2", "row 2"}, Nomi())
        Assert.Equal({1, 2, 3}, Tabella.TabellaDati.Rows.Cast(Of DataRow).Select(Function(R) CInt(R("ind"))).ToArray)
        F.Close()
    End Sub

End Class
