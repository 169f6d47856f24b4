''' <summary>The Lua host (MMain.LUA): scripts run, print to the console and report their errors through CErrore.</summary>
Public Class LuaTests

    Public Sub New()
        MMain.NT = New CPocketSell
        MMain.LUA = New CLUA
    End Sub

    <Fact>
    Public Sub Esegui_EsegueLoScriptEDaISuoiErrori()
        Dim Errore As New CPocketSell.CErrore
        ' A multiline TextBox used as the console lets the print output be read back from its
        ' Text.
        MMain.LUA.TestoConsole = New TextBox With {.Multiline = True}
        ' The loop adds 1+2+3+4 = 10, so the script prints "total 10" and Esegui returns True.
        Dim Script As CLUA.CScriptLUA = MMain.LUA.GeneraScript("g1", "local t = 0" & vbCrLf & "for i = 1, 4 do t = t + i end" & vbCrLf & "print('total ' .. t)", CPocketSell.TipoScript.Funzione, Errore)
        Assert.True(MMain.LUA.Esegui(Script, Errore, True))
        Assert.Contains("total 10", MMain.LUA.TestoConsole.Text)

        ' Setting error.errorcode and error.errormessage makes Esegui fail and fills Errore with
        ' the code and with "code - message".
        Script.CorpoScript = "error.errorcode = 'E900'" & vbLf & "error.errormessage = 'stopped by the script'"
        Assert.False(MMain.LUA.Esegui(Script, Errore, True))
        Assert.Equal("E900", Errore.CodiceErrore)
        Assert.Equal("E900 - stopped by the script", Errore.MessaggioErrore)

        ' A syntax error ("= =") is reported under the code eLUA2.
        Script.CorpoScript = "local x = = 1"
        Assert.False(MMain.LUA.Esegui(Script, Errore, False))
        Assert.Equal("eLUA2", Errore.CodiceErrore)
    End Sub

End Class
