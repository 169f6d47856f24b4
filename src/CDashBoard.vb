Partial Friend Class CDashBoard
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(value As FMain.CVoceMenu)
            If IsNothing(value) Then Exit Property
            Dim Primo As Boolean = IsNothing(_VoceMenu)
            _VoceMenu = value
            If Primo Then AggiornaDati("")
        End Set
    End Property

    Friend Property TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing
    Friend Property Editabile As Boolean = False

    ''' <summary>A dashboard has no list of its own: its panels refresh through AggiornaDati.</summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        Return True
    End Function

    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
                AggiornaDati("")
        End Select
    End Sub

    ''' <summary>Refreshes the panels that read NomeTabella ("" refreshes them all).</summary>
    Friend Sub AggiornaDati(NomeTabella As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>Stores the layout of the dashboard for the user.</summary>
    Friend Sub SalvaDashBoard(NomeUtente As String, Silenzioso As Boolean)
        Throw New NotImplementedException()
    End Sub
End Class
