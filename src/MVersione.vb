' Supplies the installation-specific hooks for database checks and for sections and panels, called
' with the system, table rows or details. Each hook here leaves everything unchanged.
Imports DevExpress.Utils.Menu
Imports System.Net.WebRequestMethods
Imports File = System.IO.File

Module MVersione


    ''' <summary>
    ''' Clears the error and returns True, so the database check always passes.
    ''' </summary>
    Public Function ControllaDataBaseSpecifico(Sistema As CSistema, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Return True
    End Function

    Public Sub AggiornaSezioniSpecifiche(NomeTabella As String, Riga As DataRow, ByRef errore As CPocketSell.CErrore)


    End Sub

    Public Sub AggiornaSezioniSpecifiche(Dettaglio As IDettaglio, ByRef errore As CPocketSell.CErrore)
    End Sub

    Public Sub AggiungiSezioniSpecifiche(ByRef Sistema As CSistema)


    End Sub

    Public Sub AggiungiPannelliSpecifici(Dettaglio As IDettaglio, NomeTabella As String)

    End Sub
End Module
