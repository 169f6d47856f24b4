' Provides a DevExpress form for editing one stored script in a FastColoredTextBox with a dark
' colour scheme. Assigning Riga decrypts the row's body into the editor and fills the caption. The
' check button compiles the text through GeneraScript and only reports the outcome. The save
' button encrypts the text back into the row, saves it through the owning CEditorScript,
' recompiles it and swaps the compiled object into the system's script list and index. A popup
' menu offers export, printing and renaming, each routed through PremoBottonePOP by a tag stored
' on the menu item.
Imports DevExpress.XtraBars
Imports DevExpress.XtraPrinting
Imports FastColoredTextBoxNS

Friend Class FEditorScript
    Inherits DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' Owning editor whose grid and SalvaRiga are used when saving. The save button uses it without
    ''' a null check, so it must be set before saving.
    ''' </summary>
    Private _CEditor As CEditorScript = Nothing
    Private _Riga As DataRow = Nothing
    ''' <summary>
    ''' Working name shown in the caption. Renaming changes it at once, but the row gets it only
    ''' through the rename path (when CEditor is set) or on save.
    ''' </summary>
    Public NomeScript As String = ""
    Public NomeTabella As String = ""
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.LookAndFeel.SkinName = MMain.SkinFinestra
        Me.BackColor = MMain.NT.ColoreSfondo
        Panel1.BackColor = MMain.NT.ColoreSfondo
        TableLayoutPanel1.BackColor = MMain.NT.ColoreSfondo
        ' Dark editor palette, paired with the syntax styles below that replace the highlighter's
        ' defaults.
        RC.BackColor = Color.FromArgb(30, 30, 30)
        RC.ForeColor = Color.FromArgb(212, 212, 212)
        RC.SelectionColor = Color.LightGreen
        RC.SyntaxHighlighter.CommentStyle = New FastColoredTextBoxNS.TextStyle(New SolidBrush(Color.FromArgb(82, 153, 85)), Nothing, FontStyle.Italic)
        RC.SyntaxHighlighter.ClassNameStyle = New FastColoredTextBoxNS.TextStyle(Brushes.Cyan, Nothing, FontStyle.Regular)
        RC.SyntaxHighlighter.StringStyle = New FastColoredTextBoxNS.TextStyle(New SolidBrush(Color.FromArgb(206, 145, 91)), Nothing, FontStyle.Regular)
        RC.SyntaxHighlighter.FunctionsStyle = New FastColoredTextBoxNS.TextStyle(New SolidBrush(Color.FromArgb(86, 135, 130)), Nothing, FontStyle.Regular)
        RC.SyntaxHighlighter.KeywordStyle = New FastColoredTextBoxNS.TextStyle(New SolidBrush(Color.FromArgb(60, 201, 176)), Nothing, FontStyle.Regular)
        RC.SyntaxHighlighter.KeywordStyle2 = New FastColoredTextBoxNS.TextStyle(New SolidBrush(Color.Cyan), Nothing, FontStyle.Regular)
    End Sub

    Public Property CEditor As CEditorScript
        Get
            Return _CEditor
        End Get
        Set(value As CEditorScript)
            _CEditor = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the row loads the editor, so the row must have scriptbody, scriptname and tablename
    ''' columns.
    ''' </summary>
    Public Property Riga As DataRow
        Get
            Return _Riga
        End Get
        Set(value As DataRow)
            _Riga = value
            RC.Text = MMain.NT.DECRIPTA(_Riga.Item("scriptbody"), "")
            NomeScript = _Riga.Item("scriptname")
            NomeTabella = _Riga.Item("tablename")
            ' The table name is added only when it is non-empty, for example "Calc (Orders)"
            ' versus just "Calc".
            If _Riga.Item("tablename") <> "" Then
                Label1.Text = _Riga.Item("scriptname") & " (" & _Riga.Item("tablename") & ")"
            Else
                Label1.Text = _Riga.Item("scriptname")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compiles without saving. GeneraScript returns Nothing on failure and leaves the message in
    ''' MMain.Errore.
    ''' </summary>
    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        Dim S As IScript = MMain.NT.GeneraScript(RC.Text, False, _Riga.Item("scripttype"), MMain.Errore)
        If IsNothing(S) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
        Else
            MMain.FM.VisualizzaConferma("Script controllato")
        End If
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        ' Salvo lo script
        Me._CEditor.CTabella1.VistaGriglia.CloseEditor()
        Me._CEditor.CTabella1.VistaGriglia.PostEditor()
        Me._Riga.Item("scriptbody") = MMain.NT.CRIPTA(RC.Text, "")
        Me._Riga.Item("scriptname") = Me.NomeScript
        ' Sets the row's NN column to True, as the rename path also does.
        _Riga.Item("NN") = True
        ' On a failed save it stops here, so the cached compiled script stays unchanged.
        If Me._CEditor.SalvaRiga(Me._Riga, MMain.Errore) = False Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        ' Compiles only after a successful save. If compiling fails, the new text is already
        ' stored but the cached compiled script is not replaced.
        Dim S As IScript = MMain.NT.GeneraScript(RC.Text, False, _Riga.Item("scripttype"), MMain.Errore)
        If IsNothing(S) Then
            MMain.FM.VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Exit Sub
        End If
        ' Each entry is an array of table, type and name, with the compiled object at index 3.
        ' Only the first matching entry is replaced.
        For Each Si As Object() In MMain.NT.Sistema.ElencoScript
            If Si(0) = _Riga.Item("tablename") And Si(1) = _Riga.Item("scripttype") And Si(2) = _Riga.Item("scriptname") Then
                Si(3) = S
                Exit For
            End If
        Next
        ' The index key is table and type joined by a dash, for example "Orders-2". An existing
        ' key is overwritten, but a missing one is never added.
        If MMain.NT.Sistema.IndiceScript.ContainsKey(_Riga.Item("tablename") & "-" & _Riga.Item("scripttype")) Then MMain.NT.Sistema.IndiceScript(_Riga.Item("tablename") & "-" & _Riga.Item("scripttype")) = S
        If MMain.NT.Sistema.Cloud Then MMain.FM.EseguiSincroSilensioso()
        MMain.FM.VisualizzaConferma(MMain.NT.TR("SAVECOMPLETE"))
    End Sub

    ''' <summary>
    ''' Rebuilds the shared popup menu on every click. ResettaPopMenu clears the items from earlier
    ''' uses first.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' faccio vedere il popmenu
        MMain.FM.ResettaPopMenu()
        ' BL gathers the two export entries, which then become one Export submenu.
        Dim B As BarItem, BL As New List(Of BarItem)
        B = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("FORMATRTF"), New Object() {"ESPORTARTF"}, My.Resources.Resources.file_format_rtf32, False)
        AddHandler B.ItemClick, AddressOf PremoBottonePOP
        BL.Add(B)
        B = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("FORMATTXT"), New Object() {"ESPORTATXT"}, My.Resources.Resources.file_format_txt32, False)
        AddHandler B.ItemClick, AddressOf PremoBottonePOP
        BL.Add(B)
        MMain.FM.AggiungiMenuPopMenu(MMain.NT.TR("EXPORT"), My.Resources.Resources.export32, BL, True)
        B = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("PRINTER"), New Object() {"STAMPA"}, My.Resources.Resources.printer32, True)
        AddHandler B.ItemClick, AddressOf PremoBottonePOP
        B = MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("SCRIPTNAME"), New Object() {"NOMESCRIPT"}, My.Resources.Resources.edit32, True)
        AddHandler B.ItemClick, AddressOf PremoBottonePOP
        If MMain.FM.BottoniMenuPop.Count > 0 Then
            Dim Bs() As BarItem = MMain.FM.BottoniMenuPop.ToArray
            MMain.FM.PM.AddItems(Bs)

            ' Places the popup's top-left corner 5 pixels below the button's bottom edge.
            Dim Pos As Point = SimpleButton1.PointToScreen(New Point(0, SimpleButton1.Height + 5))
            MMain.FM.PM.ShowPopup(Pos)
        End If
    End Sub
    ''' <summary>
    ''' Each menu item's Tag is an object array, and its first element selects the action.
    ''' </summary>
    Public Sub PremoBottonePOP(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Dim Tag As Object = e.Item.Tag(0)
        If Tag = "NOMESCRIPT" Then
            Dim S As String = MMain.NT.CINPUT(MMain.NT.TR("SCRIPTNAME"), NomeScript, False)
            ' An empty answer cancels the rename.
            If S = "" Then Exit Sub
            ' Without an owning editor, only the local name and the caption change. The row keeps
            ' its old name until the next save.
            If Not IsNothing(CEditor) Then
                ' Wrapping the row change in Begin/EndDataUpdate lets the grid refresh once after
                ' the edit.
                CEditor.CTabella1.VistaGriglia.BeginDataUpdate()
                _Riga.Item("scriptname") = S
                _Riga.Item("NN") = True
                CEditor.CTabella1.VistaGriglia.EndDataUpdate()
            End If
            NomeScript = S
            If NomeTabella <> "" Then
                Label1.Text = NomeScript & " (" & NomeTabella & ")"
            Else
                Label1.Text = NomeScript
            End If
        ElseIf Tag = "ESPORTARTF" Then
            Dim SD As SaveFileDialog = New SaveFileDialog
            SD.Filter = MMain.NT.TR("FILETYPERTF")
            SD.Title = MMain.NT.TR("NAMEFILEEXPORT")
            SD.CheckPathExists = True
            ' The suggested file name comes from the caption, with forbidden characters replaced.
            SD.FileName = MMain.NT.RimpiazzaCaratteriVietati(Label1.Text) & ".rtf"
            Dim R As DialogResult = SD.ShowDialog
            ' A cancelled dialog or an empty name writes nothing.
            If SD.FileName = "" Or R <> DialogResult.OK Then Exit Sub
            System.IO.File.WriteAllText(SD.FileName, RC.Rtf)
        ElseIf Tag = "ESPORTATXT" Then
            Dim SD As SaveFileDialog = New SaveFileDialog
            SD.Filter = MMain.NT.TR("FILETYPETXT")
            SD.Title = MMain.NT.TR("NAMEFILEEXPORT")
            SD.CheckPathExists = True
            SD.FileName = MMain.NT.RimpiazzaCaratteriVietati(Label1.Text) & ".txt"
            Dim R As DialogResult = SD.ShowDialog
            If SD.FileName = "" Or R <> DialogResult.OK Then Exit Sub
            ' Saves the plain text as UTF-8, while the RTF branch writes the editor's formatted
            ' Rtf.
            RC.SaveToFile(SD.FileName, System.Text.Encoding.UTF8)
        ElseIf Tag = "STAMPA" Then
            ' Builds an A4 portrait print preview of the editor control with equal 38-unit
            ' margins.
            Dim PLK As PrintableComponentLink = New PrintableComponentLink(New PrintingSystem())
            PLK.Margins = New System.Drawing.Printing.Margins(38, 38, 38, 38)
            PLK.Landscape = False
            PLK.PaperKind = System.Drawing.Printing.PaperKind.A4
            PLK.Component = RC
            PLK.Margins.Right = 38
            PLK.Margins.Left = 38
            PLK.Margins.Top = 38
            PLK.Margins.Bottom = 38
            PLK.CreateDocument(True)
            PLK.ShowPreview()
        End If
        Exit Sub
    End Sub
End Class
