''' <summary>NT.CBOX and NT.CINPUT: the modal message and input boxes answer with what the user pressed.</summary>
Public Class MessaggiTests

    Public Sub New()
        MMain.NT = New CPocketSell
        ' The language is fixed to "en" before any dialog builds its captions.
        MMain.NT.Lingua = "en"
    End Sub

    ''' <summary>Once the dialog of the given type is open, does to it what a user would.</summary>
    Private Sub QuandoSiApre(Of T As Form)(Azione As Action(Of T))
        ' A Windows Forms timer ticks on the UI thread, inside the message loop of the modal box
        ' that the next call opens, so it must be armed before that blocking call. It stops before
        ' Azione runs, so the action runs once and only on a visible form.
        Dim Attesa As New Timer With {.Interval = 50}
        AddHandler Attesa.Tick, Sub()
                                    Dim F As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                                    If IsNothing(F) OrElse Not F.Visible Then Exit Sub
                                    Attesa.Stop()
                                    Azione(F)
                                End Sub
        Attesa.Start()
    End Sub

    <Fact>
    Public Sub CBOX_DaIlPulsantePremuto()
        Dim Testi As String = ""
        ' Button2 carries the caption TR("YES"), and pressing it makes CBOX return Si.
        QuandoSiApre(Of FMessaggio)(Sub(F)
                                        Testi = F.Label1.Text & "|" & F.Button2.Text
                                        F.Button2.PerformClick()
                                    End Sub)
        Assert.Equal(FMessaggio.TipoMessaggio.Si, MMain.NT.CBOX("Save?", FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda))
        Assert.Equal("Save?|" & MMain.NT.TR("YES"), Testi)
        ' Closing the box without pressing any button makes CBOX answer No.
        QuandoSiApre(Of FMessaggio)(Sub(F) F.Close())
        Assert.Equal(FMessaggio.TipoMessaggio.No, MMain.NT.CBOX("Save?", FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda))
    End Sub

    <Fact>
    Public Sub CINPUT_DaIlTestoConfermatoOVuotoSeAnnullato()
        ' Button2 confirms the typed text.
        QuandoSiApre(Of FInputBox)(Sub(F)
                                       F.TextBox1.Text = "new name"
                                       F.Button2.PerformClick()
                                   End Sub)
        Assert.Equal("new name", MMain.NT.CINPUT("Name?", "old name"))
        ' Button1 cancels, and CINPUT then returns "" rather than the default "old name".
        QuandoSiApre(Of FInputBox)(Sub(F) F.Button1.PerformClick())
        Assert.Equal("", MMain.NT.CINPUT("Name?", "old name"))
    End Sub

End Class
