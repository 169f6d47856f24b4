Imports System.IO

''' <summary>FWeb (settings panel, "Web template"): the template typed is stored with the database's settings.</summary>
Public Class WebTemplateTests

    ''' <summary>
    ''' A unique temporary folder per instance keeps tests from sharing a database file.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "zenrerex-web-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Errore As New CPocketSell.CErrore

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Cartella, "Data"))
        ' The test writes only to a copy of DUMMY.mdb, never to the one in the output folder.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DUMMY.mdb"), Path.Combine(Cartella, "Data", "DUMMY.mdb"))
        MMain.NT = New CPocketSell
        MMain.NT.Lingua = "en"
        ' The trailing backslash is needed because PercorsoDataBase appends "Data\" directly to
        ' it.
        MMain.NT.PercorsoProgramma = Cartella & "\"
        MMain.NT.PercorsoDataBase = MMain.NT.PercorsoProgramma & "Data\"
        MMain.Errore = New CPocketSell.CErrore
        MMain.DB = New CDati
        MMain.FM = Nothing
    End Sub

    <Fact>
    Public Sub OK_SalvaIlTemplateCheRiapreDopoIlRiavvio()
        Dim Account As New CPocketSell.CSettaggi With {.NomeAccount = "mario@mail.example", .PasswordAccount = "Strong-Pass-123"}
        Dim F As New FStart
        F.CTestone7.TestoInserito = "Web shop"
        F.CTestone2.TestoInserito = Account.NomeAccount
        F.CTestone3.TestoInserito = Account.PasswordAccount
        ' A result of Nothing means failure, and Errore then holds the message that the assert
        ' shows.
        Dim S As CSistema = F.CreaSistemaLocale(Account, New Dictionary(Of String, Object), False, Errore)
        Assert.True(S IsNot Nothing, Errore.MessaggioErrore)
        MMain.NT.Sistema = S

        Dim W As New FWeb
        W.Show()
        W.TextBox1.Text = "<h1>Hello</h1>"
        W.SimpleButtonOK.PerformClick()
        ' A successful OK hides the form.
        Assert.False(W.Visible)
        ' The connection is closed first, so the database can be opened again as if after a
        ' restart.
        S.CN.Close()

        ' A restart: the system opens again from its database.
        Dim Riaperto As New CSistema With {.StringaDataBase = S.StringaDataBase}
        Assert.True(Riaperto.ApriSistema(S.NomeUtente, "", Errore, True, True), Errore.MessaggioErrore)
        MMain.NT.Sistema = Riaperto
        Dim W2 As New FWeb
        W2.Show()
        ' The second form must show the saved template.
        Assert.Equal("<h1>Hello</h1>", W2.TextBox1.Text)
        W2.Close()
        Riaperto.CN.Close()
    End Sub

End Class
