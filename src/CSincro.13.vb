Imports DevExpress.XtraBars.Navigation

''' <summary>
''' The sync engine and the packet installer that the other CSincro pieces call.
''' </summary>
Partial Class CSincro

    ''' <summary>
    ''' One sync pass from TID: downloads and applies the server's rows, uploads the local ones,
    ''' fills ListaNuoviDati/ListaAggiornamentiDati/ListaEliminatiDati, and sets RipristinoDatabase
    ''' when the server asks for a full reload.
    ''' </summary>
    Public Function Sincronizza(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByRef errore As CPocketSell.CErrore, ByRef RipristinoDatabase As Boolean, TID As Double, NavEtichetta As NavButton, BarraEtichetta As TileNavPane, Invisibile As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Installs a packet or template {data, tables, fields, users, sync_box, file} into a system's
    ''' database (tables, fields and rows), filling ListaNuoviDati/ListaAggiornamentiDati and the
    ''' AntiPacchetto.
    ''' </summary>
    Public Function InstallaPacchetto(Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, DataBaseNuovo As Boolean, Pacchetto As Dictionary(Of String, Object), Opzione5 As Boolean, Opzione6 As Boolean, Opzione7 As Boolean, Opzione8 As Boolean, ByRef errore As CPocketSell.CErrore, Optional NavEtichetta As NavButton = Nothing, Optional BarraEtichetta As TileNavPane = Nothing, Optional Opzione12 As Boolean = False) As Boolean
        Throw New NotImplementedException()
    End Function

End Class
