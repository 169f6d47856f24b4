Partial Friend Class FVendita
    ''' <summary>The main window; its FV is cleared when this window closes.</summary>
    Public FM As FMain = Nothing
    ''' <summary>Only the cloud plans are offered.</summary>
    Public SoloCloud As Boolean = False
    Public Sistema As CSistema = Nothing
    ''' <summary>Offers the move of this database to the cloud through LinkStore.</summary>
    Public VisualizzaUpgradeCloud As Boolean = False
    ''' <summary>The store page of the cloud upgrade.</summary>
    Public LinkStore As String = ""
    ''' <summary>The prices the server gave for the editions (product_template_details).</summary>
    Public ValoriPrezzi As Dictionary(Of String, Object) = Nothing

    Public Sub New()
        InitializeComponent()
        Text = MMain.NomeProgramma
    End Sub

    ''' <summary>One button for each purchase offered; a button opens the order in the browser.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Label1.Text = MMain.NT.TR(If(VisualizzaUpgradeCloud, "PASSAALCLOUD", "PASSSAABASIC"))
        If VisualizzaUpgradeCloud Then
            AggiungiBottone(MMain.NT.TR("PASSAALCLOUD"), Sub() ApriLink(LinkStore))
        Else
            If Not SoloCloud Then
                AggiungiBottone("Standard", Sub() FM.GeneraOrdine(Sistema, FMain.TipoOrdine.Standard))
                AggiungiBottone("Professional", Sub() FM.GeneraOrdine(Sistema, FMain.TipoOrdine.Professional))
            End If
            AggiungiBottone("Cloud S", Sub() FM.GeneraOrdine(Sistema, FMain.TipoOrdine.CloudS))
            AggiungiBottone("Cloud M", Sub() FM.GeneraOrdine(Sistema, FMain.TipoOrdine.CloudM))
            AggiungiBottone("Cloud L", Sub() FM.GeneraOrdine(Sistema, FMain.TipoOrdine.CloudL))
        End If
        If Not IsNothing(ValoriPrezzi) Then
            TextBoxPrezzi.Text = Newtonsoft.Json.JsonConvert.SerializeObject(ValoriPrezzi, Newtonsoft.Json.Formatting.Indented)
        End If
        TextBoxPrezzi.Visible = TextBoxPrezzi.Text <> ""
        If PannelloBottoni.Controls.Count > 0 Then ActiveControl = PannelloBottoni.Controls(0)
    End Sub

    Private Sub AggiungiBottone(Testo As String, Azione As Action)
        Dim b As New Button With {.Text = Testo, .Size = New Size(118, 36)}
        AddHandler b.Click, Sub()
                                Azione()
                                Close()
                            End Sub
        PannelloBottoni.Controls.Add(b)
    End Sub

    ''' <summary>Only http and https links are opened.</summary>
    Private Sub ApriLink(Link As String)
        If LCase(Link).StartsWith("http://") Or LCase(Link).StartsWith("https://") Then Process.Start(Link)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If Not IsNothing(FM) AndAlso FM.FV Is Me Then FM.FV = Nothing
    End Sub
End Class
