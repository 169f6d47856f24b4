''' <summary>
''' A plain window that hosts an editor page (e.g. CEDettaglioMobile) outside the main tab control.
''' </summary>
Partial Friend Class FContenitore
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
