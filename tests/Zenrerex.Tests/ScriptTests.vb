Imports System.IO

''' <summary>VB user scripts (NT.GeneraScript): compiled by the vbnc stand-in (stubs/vbnc) and run on a card's event.</summary>
Public Class ScriptTests

    Private ReadOnly Errore As New CPocketSell.CErrore

    ''' <summary>The built vbnc command on PATH, and the program folder as MMain sets it (its own folder and "\").</summary>
    Public Sub New()
        Dim Uscita As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim Vbnc As String = Path.GetFullPath(Path.Combine(Uscita.FullName, "..", "..", "..", "..", "..", "stubs", "vbnc", "bin", Uscita.Parent.Name, Uscita.Name))
        Environment.SetEnvironmentVariable("PATH", Vbnc & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        MMain.NT.PercorsoProgramma = Uscita.FullName.TrimEnd(Path.DirectorySeparatorChar) & "\"
        MMain.Errore = New CPocketSell.CErrore
        MMain.FM = Nothing
    End Sub

    ''' <summary>The script also uses a DevExpress editor: it is compiled against DevExpress.XtraEditors.v15.2.dll beside the program.</summary>
    <Fact>
    Public Sub ScriptNuovaScheda_CompilaEdEsegueSullaScheda()
        Dim Corpo As String = "Imports Microsoft.VisualBasic" & vbLf & "Imports Zenrerex" & vbLf &
            "Public Class CScript_Card" & vbLf &
            "    Implements IScript" & vbLf &
            "    Private Function EseguiProgramma(FM As FMain, NT As CPocketSell, DB As CDati, ByRef errore As CPocketSell.CErrore) As Boolean Implements IScript.Execute" & vbLf &
            "        Return True" & vbLf &
            "    End Function" & vbLf &
            "    Private Function EseguiScheda(FM As FMain, NT As CPocketSell, DB As CDati, Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore) As Boolean Implements IScript.Execute" & vbLf &
            "        Dim Numero As New DevExpress.XtraEditors.TextEdit With {.EditValue = 42}" & vbLf &
            "        Dettaglio.Etichetta = ""Order "" & Format(Numero.EditValue, ""000"")" & vbLf &
            "        Return True" & vbLf &
            "    End Function" & vbLf &
            "    Private Function EseguiCampo(FM As FMain, NT As CPocketSell, DB As CDati, Dettaglio As IDettaglio, Campo As CDati.CCampoControllo, ByRef errore As CPocketSell.CErrore) As Boolean Implements IScript.Execute" & vbLf &
            "        Return True" & vbLf &
            "    End Function" & vbLf &
            "    Private Function EseguiRiga(FM As FMain, NT As CPocketSell, DB As CDati, Tabella As CTabella, Riga As System.Data.DataRow, ByRef errore As CPocketSell.CErrore) As Boolean Implements IScript.Execute" & vbLf &
            "        Return True" & vbLf &
            "    End Function" & vbLf &
            "End Class"
        Dim S As IScript = MMain.NT.GeneraScript(Corpo, False, CPocketSell.TipoScript.NuovaScheda, Errore)
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)
        ' Registered as the system registers its scripts, it runs when a card opens on a new record of its table.
        MMain.LUA = New CLUA
        MMain.CE = New CEspressioni
        Programma(Path.Combine(Path.GetTempPath(), "zenrerex-script-" & Guid.NewGuid.ToString("N")))
        Dim Sistema As CSistema = SistemaConClienti(New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example"}, "Strong-Pass-123", Errore)
        Sistema.IndiceScript.Add("clienti-" & CInt(CPocketSell.TipoScript.NuovaScheda), S)
        Dim Scheda As New CDettaglioMobile With {.TabellaDB = MMain.DB.CreaCTabellaDB(Sistema, "clienti"), .GGUID = ""}
        Using Finestra As New Form
            Finestra.Controls.Add(Scheda)
            Finestra.Show()
            Application.DoEvents()
        End Using
        Assert.Equal("Order 042", Scheda.Etichetta)
        Sistema.CN.Close()
    End Sub

    ''' <summary>A script's Excel reading (NT.LeggiFileExcel): each row holding the key, read on the sheet where it stands, or every row of the active sheet.</summary>
    <Fact>
    Public Sub LeggiFileExcel_LeggeLaRigaSulFoglioDellaChiave()
        Dim Percorso As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".xlsx")
        Dim Libro As New NPOI.XSSF.UserModel.XSSFWorkbook
        Libro.CreateSheet("First").CreateRow(0).CreateCell(0).SetCellValue("other")
        Dim Riga = Libro.CreateSheet("Second").CreateRow(0)
        Riga.CreateCell(0).SetCellValue("code7")
        Riga.CreateCell(1).SetCellValue(12.5)
        Using F As New FileStream(Percorso, FileMode.Create)
            Libro.Write(F)
        End Using
        Dim Righe = MMain.NT.LeggiFileExcel(Percorso, Errore, "code7")
        Assert.Equal(New Object() {"code7", 12.5}, Righe.Single.Values.ToArray)
        ' Without a key, every row of the active sheet.
        Assert.Equal(New Object() {"other"}, MMain.NT.LeggiFileExcel(Percorso, Errore).Single.Values.ToArray)
        File.Delete(Percorso)
    End Sub

    <Fact>
    Public Sub ScriptConErrore_DaRigaEMessaggio()
        Dim Corpo As String = "Public Class CScript_Card" & vbLf & "    Sub Prova()" & vbLf & "        Dim x As Integer =" & vbLf & "    End Sub" & vbLf & "End Class"
        Assert.Null(MMain.NT.GeneraScript(Corpo, False, CPocketSell.TipoScript.NuovaScheda, Errore))
        Assert.Equal("EAAA", Errore.CodiceErrore)
        Assert.Equal("EAAA - Line 3: Expression expected.", Errore.MessaggioErrore.Trim())
    End Sub

End Class
