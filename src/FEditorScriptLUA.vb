Partial Friend Class FEditorScriptLUA
    ''' <summary>The so_scriptslua row edited; Nothing opens the editor as a free Lua console.</summary>
    Public Riga As DataRow = Nothing

    Public Sub New()
        InitializeComponent()
        Me.BackColor = MMain.NT.ColoreSfondo
        SimpleButton1.Text = MMain.NT.TR("RUN")
        SimpleButton2.Text = MMain.NT.TR("SAVE")
        XtraTabPage1.Text = MMain.NT.TR("CONSOLE")
        XtraTabPage2.Text = MMain.NT.TR("SQLCONSOLE")
        ' The SQL console shows its errors in this window's status line.
        CSQL1.Editor = Me
    End Sub

    ''' <summary>Shows an error message in the window's status line.</summary>
    Public Sub VisualizzaErrore(Messaggio As String)
        LabelErrore.Text = Messaggio
    End Sub

    ''' <summary>
    ''' Shows the script of Riga (the text stays as it is for the console), clears the status line
    ''' and makes this window's lower box the Lua console, where print and errors are written.
    ''' </summary>
    Public Sub aggiorna()
        If Not IsNothing(Riga) Then
            RC.Text = CStr(Riga("scriptbody"))
            Label1.Text = CStr(Riga("scriptname"))
            If CStr(Riga("tablename")) <> "" Then Label1.Text &= " (" & CStr(Riga("tablename")) & ")"
        End If
        LabelErrore.Text = ""
        MMain.LUA.TestoConsole = Console
    End Sub

    ''' <summary>Runs the text in the editor with the Lua host, as a program action or as the row's type.</summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        LabelErrore.Text = ""
        Dim Tipo As CPocketSell.TipoScript = CPocketSell.TipoScript.AzioneProgramma
        Dim GGUID As String = ""
        If Not IsNothing(Riga) Then
            Tipo = CType(CInt(Riga("scripttype")), CPocketSell.TipoScript)
            GGUID = CStr(Riga("gguid"))
        End If
        Dim Script As CLUA.CScriptLUA = MMain.LUA.GeneraScript(GGUID, RC.Text, Tipo, MMain.Errore)
        If IsNothing(Script) OrElse Not MMain.LUA.Esegui(Script, MMain.Errore, True) Then
            VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End If
    End Sub

    ''' <summary>Saves the text into Riga, with a new tid, queued for sync on a cloud database.</summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        If IsNothing(Riga) Then Exit Sub
        Riga("scriptbody") = RC.Text
        Riga("tid") = MMain.NT.NTID()
        Riga("ut") = MMain.NT.Sistema.NomeUtente
        If Not MMain.DB.SalvaDatiRiga("so_scriptslua", Riga, MMain.NT.Sistema, MMain.Errore, Nothing, MMain.NT.Sistema.Cloud) Then
            VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        MMain.FM.VisualizzaConferma(MMain.NT.TR("SAVECOMPLETE"))
    End Sub

    ''' <summary>The console goes back to none when the window closes.</summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If MMain.LUA.TestoConsole Is Console Then MMain.LUA.TestoConsole = Nothing
    End Sub
End Class
