Partial Friend Class CPocketSell

    ''' <summary>A value as a print (CStampa) shows it: the same formatting as the mail templates.</summary>
    Friend Function FormattaCampoStampa(Tipo As CDati.TipoCampo, Valore As Object, Maschera As String) As String
        Return FormattaCampoTemplateMail(Tipo, Valore, Maschera)
    End Function

    ''' <summary>
    ''' Runs the table's new-card scripts (TipoScript.NuovaScheda, VB and Lua) on a card opened on a new record,
    ''' as ChiusuraDettaglio runs the closing ones; False with errore set when one fails.
    ''' </summary>
    Friend Function AperturaNuovaScheda(Dettaglio As IDettaglio, ByRef errore As CErrore) As Boolean
        errore.Reset()
        Dim Chiave As String = Dettaglio.NomeTabella & "-" & CInt(TipoScript.NuovaScheda)
        If Sistema.IndiceScript.ContainsKey(Chiave) AndAlso Not Sistema.IndiceScript(Chiave).Execute(MMain.FM, Me, MMain.DB, Dettaglio, errore) Then Return False
        If Sistema.IndiceScriptLUA.ContainsKey(Chiave) Then
            For Each Script As CLUA.CScriptLUA In Sistema.IndiceScriptLUA(Chiave)
                CType(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Dettaglio
                If Not MMain.LUA.Esegui(Script, errore, True) Then Return False
            Next
        End If
        Return True
    End Function

End Class
