Partial Friend Class FSceltaSuVGriglia
    Public Enum TipoRiga
        Testo = 0
        Password = 1
        Check = 2
        CategorieUtenti = 3
        Elenco = 4
    End Enum

    ''' <summary>
    ''' Raised by OK (or Enter when UsaInvio) before the window closes. A handler reads Valore and
    ''' sets ValoriControllati = False to keep the window open.
    ''' </summary>
    Public Event ControllaValori(F As FSceltaSuVGriglia)

    ''' <summary>True until OK closes the window (X, Esc or Cancel leave it True).</summary>
    Public ChiusoConX As Boolean = True
    Public ValoriControllati As Boolean = True
    ''' <summary>When True, Enter in a text row works as OK.</summary>
    Public UsaInvio As Boolean = False
    ''' <summary>The system a handler may use for its checks (login).</summary>
    Public Sistema As CSistema = Nothing

    Private ReadOnly Controlli As New Dictionary(Of String, Control)
    Private ReadOnly Tipi As New Dictionary(Of String, TipoRiga)
    Private ReadOnly Valori As New Dictionary(Of String, Object)

    Public Sub New()
        InitializeComponent()
        SimpleButton1.Text = MMain.NT.TR("CANCEL")
        SimpleButton2.Text = MMain.NT.TR("OK")
        CancelButton = SimpleButton1
    End Sub

    ''' <summary>
    ''' Adds a row: a label and an editor of the given type under the key Chiave, holding Valore.
    ''' A CategorieUtenti row lists the system's user categories; its value is the names checked,
    ''' joined by ", ".
    ''' </summary>
    Public Sub AggiungiRiga(Etichetta As String, Chiave As String, Tipo As TipoRiga, Optional Valore As Object = Nothing)
        Dim c As Control
        Select Case Tipo
            Case TipoRiga.Check
                c = New CheckBox With {.Checked = (Not IsNothing(Valore) AndAlso Not IsDBNull(Valore) AndAlso CBool(Valore))}
            Case TipoRiga.CategorieUtenti
                Dim l As New CheckedListBox With {.CheckOnClick = True, .IntegralHeight = False}
                If Not IsNothing(MMain.NT.Sistema) AndAlso Not IsNothing(MMain.NT.Sistema.CategorieUtenti) Then
                    For Each Categoria In MMain.NT.Sistema.CategorieUtenti
                        l.Items.Add(Categoria.NomeCategoria)
                    Next
                End If
                l.Height = Math.Min(Math.Max(l.Items.Count, 2), 5) * (l.ItemHeight + 2) + 4
                c = l
            Case TipoRiga.Elenco
                c = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            Case Else
                Dim t As New TextBox With {.UseSystemPasswordChar = (Tipo = TipoRiga.Password)}
                AddHandler t.KeyDown, AddressOf Testo_KeyDown
                c = t
        End Select
        c.Dock = DockStyle.Fill
        Dim Nome As New Label With {.Text = Etichetta, .Anchor = AnchorStyles.Top Or AnchorStyles.Left, .Size = New Size(145, 24), .TextAlign = ContentAlignment.MiddleLeft}
        Righe.RowCount += 1
        Righe.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(26, c.Height + 6)))
        Righe.Controls.Add(Nome, 0, Righe.RowCount - 1)
        Righe.Controls.Add(c, 1, Righe.RowCount - 1)
        Controlli(Chiave) = c
        Tipi(Chiave) = Tipo
        Me.Valore(Chiave) = Valore
        If Controlli.Count = 1 Then ActiveControl = c
    End Sub

    ''' <summary>Adds a drop-down row whose value is one of the texts in Elenco.</summary>
    Public Sub AggiungiRigaElenco(Etichetta As String, Chiave As String, Elenco As List(Of String), Optional Valore As Object = Nothing)
        AggiungiRiga(Etichetta, Chiave, TipoRiga.Elenco, Nothing)
        Dim cb As ComboBox = Controlli(Chiave)
        For Each s As String In Elenco
            cb.Items.Add(s)
        Next
        Me.Valore(Chiave) = Valore
    End Sub

    ''' <summary>
    ''' The value of a row: the text of a text or password row ("" while empty), the item chosen in
    ''' a list row, a 1 or 0 for a check row, the checked names joined by ", " for a category row.
    ''' </summary>
    Public Property Valore(Chiave As String) As Object
        Get
            If Not Controlli.ContainsKey(Chiave) Then
                If Valori.ContainsKey(Chiave) Then Return Valori(Chiave)
                Return Nothing
            End If
            Dim c As Control = Controlli(Chiave)
            Select Case Tipi(Chiave)
                Case TipoRiga.Check
                    Return If(CType(c, CheckBox).Checked, 1, 0)
                Case TipoRiga.CategorieUtenti
                    Dim Nomi As New List(Of String)
                    For Each s In CType(c, CheckedListBox).CheckedItems
                        Nomi.Add(CStr(s))
                    Next
                    Return String.Join(", ", Nomi)
                Case TipoRiga.Elenco
                    Return CType(c, ComboBox).SelectedItem
                Case Else
                    Return c.Text
            End Select
        End Get
        Set(value As Object)
            If Not Controlli.ContainsKey(Chiave) Then
                Valori(Chiave) = value
                Exit Property
            End If
            Dim c As Control = Controlli(Chiave)
            Dim Testo As String = ""
            If Not IsNothing(value) AndAlso Not IsDBNull(value) Then Testo = CStr(value)
            Select Case Tipi(Chiave)
                Case TipoRiga.Check
                    CType(c, CheckBox).Checked = (Testo <> "" AndAlso CBool(value))
                Case TipoRiga.CategorieUtenti
                    Dim l As CheckedListBox = c
                    Dim Scelte As New List(Of String)
                    For Each s As String In Split(Testo, ",")
                        If Trim(s) <> "" Then Scelte.Add(UCase(Trim(s)))
                    Next
                    For i As Integer = 0 To l.Items.Count - 1
                        l.SetItemChecked(i, Scelte.Contains(UCase(CStr(l.Items(i)))))
                    Next
                Case TipoRiga.Elenco
                    Dim cb As ComboBox = c
                    cb.SelectedIndex = cb.Items.IndexOf(Testo)
                Case Else
                    c.Text = Testo
            End Select
        End Set
    End Property

    Private Sub Conferma()
        ValoriControllati = True
        RaiseEvent ControllaValori(Me)
        If Not ValoriControllati Then Exit Sub
        ChiusoConX = False
        Close()
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        Conferma()
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ChiusoConX = True
        Close()
    End Sub

    Private Sub Testo_KeyDown(sender As Object, e As KeyEventArgs)
        If UsaInvio AndAlso e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Conferma()
        End If
    End Sub
End Class
