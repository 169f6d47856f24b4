''' <summary>
''' Implements a tab page that shows a web view, configured from the module attached to its menu
''' entry. The first non-null VoceMenu assignment stores the entry and calls Inizializza, which runs
''' on the control's UI thread. Inizializza copies the module GUID, the table name and any optional
''' parameters into CBoxWebView1, then starts it with InizializzaWeb. Aggiorna refreshes the
''' control. Most other IPagina members return fixed values.
''' </summary>
Friend Class CWebView
    Implements IPagina

    Private _VoceMenu As FMain.CVoceMenu = Nothing

    Private _TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno

    Public Sub New()

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().


    End Sub

    Friend Property PaginaTAB() As DevExpress.XtraTab.XtraTabPage = Nothing

    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(ByVal value As FMain.CVoceMenu)
            ' Only the first non-null value is stored and triggers Inizializza. Once an entry is
            ' stored, a later non-null value does not replace it, and Nothing is ignored in both
            ' cases.
            If Not IsNothing(value) AndAlso
               Not IsNothing(_VoceMenu) Then
                _VoceMenu.Equals(value)
            ElseIf Not IsNothing(value) AndAlso
              IsNothing(_VoceMenu) Then
                _VoceMenu = value
                Inizializza()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Editabile, VisualizzaTabella, Cestino and NumeroArchivio return constants, and their setters
    ''' discard the value.
    ''' </summary>
    Friend Property Editabile As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Friend Property VisualizzaTabella As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Returns True without running the query and without touching errore.
    ''' </summary>
    Friend Function CaricaDati(StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        Return True
    End Function
    Friend Sub PremoBottonePOP(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Select Case e.Item.Tag(0)
            Case "AGGIORNA"
        End Select
    End Sub
    Public Delegate Sub CallBackInizializza()
    ''' <summary>
    ''' NomeTabella is not used; errors from the control's refresh are shown through the main form
    ''' rather than raised.
    ''' </summary>
    Public Sub Aggiorna(NomeTabella As String)
        Try
            CBoxWebView1.Aggiorna()
        Catch ex As Exception
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try
    End Sub
    Friend ReadOnly Property Tabella As CTabella
        Get
            Return Nothing
        End Get
    End Property
    Friend Property Cestino As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
        End Set

    End Property
    Friend Property NumeroArchivio As Integer
        Get
            Return 0
        End Get
        Set(value As Integer)
        End Set

    End Property

    Public Sub Inizializza()

        Try

            ' When called from another thread, Inizializza runs again on the control's thread and
            ' this call exits. As a result, InizializzaWeb at the end runs only in the UI-thread
            ' pass.
            If CBoxWebView1.InvokeRequired Then
                Dim Delegatule As New CallBackInizializza(AddressOf Inizializza)
                CBoxWebView1.Invoke(Delegatule)
                Exit Sub
            End If

            CBoxWebView1.GGUIDModulo = VoceMenu.Modulo.GGUIDModulo

            ' Creates the dictionary on the module itself so the ContainsKey checks below cannot
            ' fail on Nothing.
            If IsNothing(VoceMenu.Modulo.Parametri) Then
                VoceMenu.Modulo.Parametri = New Dictionary(Of String, Object)
            End If

            CBoxWebView1.nometabellahtml = VoceMenu.Modulo.NomeTabella

            ' Each optional key is copied only when present. A missing key leaves the control's
            ' current value unchanged.
            If VoceMenu.Modulo.Parametri.ContainsKey("webview_htmlfield") Then
                CBoxWebView1.nomecampo = MMain.NT.NPAR(VoceMenu.Modulo.Parametri("webview_htmlfield"))
            End If

            If VoceMenu.Modulo.Parametri.ContainsKey("webview_recordgguid") Then
                CBoxWebView1.gguidrecord = VoceMenu.Modulo.Parametri("webview_recordgguid")
            End If

            If VoceMenu.Modulo.Parametri.ContainsKey("webview_link") Then
                CBoxWebView1.linkhtml = VoceMenu.Modulo.Parametri("webview_link")
            End If

            If VoceMenu.Modulo.Parametri.ContainsKey("webview_html") Then
                CBoxWebView1.corpohtml = VoceMenu.Modulo.Parametri("webview_html")
            End If

            If VoceMenu.Modulo.Parametri.ContainsKey("webview_script") Then
                CBoxWebView1.scriptwebview = VoceMenu.Modulo.Parametri("webview_script")
            End If

            If VoceMenu.Modulo.Parametri.ContainsKey("webview_gguidscript") Then
                CBoxWebView1.gguidscript = VoceMenu.Modulo.Parametri("webview_gguidscript")
            End If

        Catch ex As Exception
            ' The message carries the table name and module GUID, so a failure can be traced to
            ' its module.
            MMain.Errore.CodiceErrore = "E382WEB"
            MMain.Errore.MessaggioErrore = "(" & VoceMenu.Modulo.NomeTabella & "-" & VoceMenu.Modulo.GGUIDModulo & ") " & ex.Message
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        End Try

        ' Runs even after an error above was reported, using whatever values were set before the
        ' failure.
        Call CBoxWebView1.InizializzaWeb()

    End Sub

    Friend Property TipoModulo As CDati.TipoModulo
        Get
            Return _TipoModulo
        End Get
        Set(value As CDati.TipoModulo)
            _TipoModulo = value
        End Set
    End Property
End Class
