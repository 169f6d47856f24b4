Partial Friend Class CPocketSell

    ''' <summary>A value as a print (CStampa) shows it: the same formatting as the mail templates.</summary>
    Friend Function FormattaCampoStampa(Tipo As CDati.TipoCampo, Valore As Object, Maschera As String) As String
        Return FormattaCampoTemplateMail(Tipo, Valore, Maschera)
    End Function

End Class
