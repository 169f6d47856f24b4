''' <summary>
''' Gives the two field events the values of their CPocketSell.TipoScript script types.
''' </summary>
Friend Enum EnumEventi
    CambioCampo = CPocketSell.TipoScript.ValoreInModificaScheda
    CampoLasciato = CPocketSell.TipoScript.ValoreCambiatoScheda
End Enum
