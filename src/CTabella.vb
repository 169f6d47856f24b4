Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports Newtonsoft.Json.Linq

''' <summary>
''' The grid of a table: a GridControl with its GridView bound to TabellaDati, a button bar
''' (add, delete, up, down, reminders, settings, help ...) and the state a card needs from it.
''' </summary>
Partial Friend Class CTabella
    Inherits UserControl

    ''' <summary>The buttons of the bar.</summary>
    Public Enum TipoBottone
        Aggiungi = 0
        Elimina = 1
        Su = 2
        Giu = 3
        Promemoria = 4
    End Enum

    Public Event EventoBottonePremuto(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs, Verbo As String)
    Public Event PremutoGuida(sender As Object)
    Public Event CambioFocusRiga(Tabella As CTabella, Riga As DataRow)
    Public Event CambioValoriTabella(Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As DataRow, CalcolaEspressioni As Boolean)
    Public Event StileRiga(Tabella As CTabella, e As RowCellStyleEventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
