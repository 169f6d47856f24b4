Imports System.Data.OleDb
Imports Newtonsoft.Json.Linq

''' <summary>
''' The data layer (MMain.DB): metadata of tables and fields, file store, archives, trash,
''' notifications and the sync queue, on the system's OleDb connection (Jet or SQL Server).
''' </summary>
Friend Class CDati

#Region "Enums"

    Public Enum TipoDataBase
        Access = 0
        SQLServer = 1
        Nessuno = 2
    End Enum

    ''' <summary>Field types, as stored in so_fields.fieldtype.</summary>
    Public Enum TipoCampo
        Testo = 1
        Immagine = 2
        Nota = 3
        Data = 4
        Valuta = 5
        NumeroIntero = 6
        NumeroVirgola = 7
        Percentuale = 8
        Check = 9
        Elenco = 10
        ElencoCheck = 11
        SottoTabella = 12
        File = 13
        Email = 14
        Telefono = 15
        Link = 16
        ContatoreGlobale = 17
        Albero = 18
        PosizioneGeografica = 19
        ElencoStati = 20
        StatoDocumento = 21
        RipartitoreValore = 22
        ElencoUtenti = 23
        CategorieUtenti = 24
        NumeroInteroBIG = 25
        Separatore = 26
        Pulsante = 27
        Html = 28
        TabellaAggiuntiva = 29
        Firma = 30
        Colore = 31
    End Enum

    ''' <summary>Module types, as stored in so_forms.formtype.</summary>
    Public Enum TipoModulo
        DLL = -1
        Nessuno = 0
        DashBoard = 1
        Anagrafica = 2
        Documento = 3
        Agenda = 4
        Mappa = 5
        Galleria = 6
        Tabella = 7
        Vista = 8
        WebView = 9
        CatalogoPDF = 10
        Benvenuto = 99
    End Enum

    ''' <summary>Script events beyond TipoScript (suffix of the script index keys).</summary>
    Public Enum TipoLancioExtra
        Confermadati = 51
    End Enum

#End Region

#Region "Nested types"

    ''' <summary>One value of a list field.</summary>
    Public Class CValoriElenco
        Public Property Valore As String = ""
        Public Property Descrizione As String = ""
        Public Overrides Function ToString() As String
            Return Descrizione
        End Function
    End Class

    ''' <summary>A field of a table (so_fields row).</summary>
    Public Class CCampo
        Public Enum TipLarghezza
            Totale = 0
            Mezzo = 1
            Quarto = 2
            Ottavo = 3
        End Enum
    End Class

    ''' <summary>A field of a record card, with its editor and value.</summary>
    Public Class CCampoControllo
        Inherits CCampo
    End Class

    ''' <summary>A table (so_tables row) with its fields.</summary>
    Public Class CTabellaDB
    End Class

    ''' <summary>A module of the side menu (so_forms row).</summary>
    Public Class CModulo
    End Class

    ''' <summary>A reminder (so_notifications row).</summary>
    Public Class CNotifica
        Public Enum TipiPromemoria
            Nessuno = 0
            Minuti5 = 1
            Minuti10 = 2
            Minuti30 = 3
            Ora1 = 4
            Ora2 = 5
            Ore12 = 6
            Giorno1 = 7
            Giorni2 = 8
            Settimana1 = 9
        End Enum
    End Class

    ''' <summary>A file waiting to be stored with a card.</summary>
    Public Class CTEMPFile
        Public Enum TipoFile
            Immagine = 0
            File = 1
        End Enum
    End Class

    ''' <summary>A user category with its bit in the permission masks.</summary>
    Public Class DatCategoriaBitWise
    End Class

    ''' <summary>A stock movement of a document state.</summary>
    Public Class DatMovimentazioni
    End Class

    ''' <summary>A movement of a bill of materials.</summary>
    Public Class DatMovDistinta
    End Class

#End Region

End Class
