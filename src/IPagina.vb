''' <summary>
''' A page opened from the side menu in a tab of the main window.
''' </summary>
Friend Interface IPagina
    Property VoceMenu As FMain.CVoceMenu
    Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean
    Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
End Interface
