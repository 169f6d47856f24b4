' Shows one or more saved grid layouts as tabs on one page. Each tab holds a CEditorVista, and the
' page keeps its own list of those editors. When the menu item is first assigned, Inizializza
' rebuilds the tabs from the JSON "VIEWS" array in the module's parameters. SimpleButton2 switches
' the page into edit mode, and its caption (SAVE or EDIT1) is the only record of which mode is
' active. In edit mode the popup can add, copy, rename or delete views, and saving writes every
' view back into "VIEWS" and stores the parameters in so_forms. ElencoTabelle collects the tables
' all views use, so Aggiorna can refresh only the views that depend on a changed table.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils.Menu
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Friend Class CVista
    Implements IPagina
    ''' <summary>
    ''' Each table name appears once, gathered from every view's own ElencoTabelle; it is cleared
    ''' and rebuilt on save and only extended in Inizializza.
    ''' </summary>
    Public ElencoTabelle As New List(Of String)

    Private _VoceMenu As FMain.CVoceMenu = Nothing
    ''' <summary>
    ''' One editor per tab page; adding or removing a tab always updates this list too, so Aggiorna
    ''' and save see exactly the tabs on screen.
    ''' </summary>
    Private Viste As New List(Of CEditorVista)
    Private _TipoModulo As CDati.TipoModulo = CDati.TipoModulo.Nessuno
    Private _PaginaTAB As DevExpress.XtraTab.XtraTabPage = Nothing

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.SimpleButton3.Text = NT.TR("TABLE")
        Me.SimpleButton2.Text = NT.TR("EDIT1")
        Me.SimpleButton1.Text = NT.TR("ACTIONS")
        Me.SimpleButton4.Text = NT.TR("VIEW")


        ' Column 2 holds the edit-mode controls, so width 0 keeps them hidden until
        ' PassaAEditazione sets it to 100; SimpleButton3 sets it back to 0.
        Me.TableLayoutPanel10.ColumnStyles(2).Width = 0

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
        Set(ByVal value As Integer)
        End Set
    End Property

    Friend Property NumeroArchivio As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Friend Property PaginaTAB As DevExpress.XtraTab.XtraTabPage
        Get
            Return _PaginaTAB
        End Get
        Set(ByVal value As DevExpress.XtraTab.XtraTabPage)
            _PaginaTAB = value
        End Set
    End Property

    Friend Property VoceMenu As FMain.CVoceMenu Implements IPagina.VoceMenu
        Get
            Return _VoceMenu
        End Get
        Set(ByVal value As FMain.CVoceMenu)
            ' Nothing is ignored, and only the first non-Nothing item is stored and triggers
            ' Inizializza, so the tabs are built once; later assignments leave the stored item as
            ' it is.
            If Not IsNothing(value) Then
                If IsNothing(_VoceMenu) Then
                    _VoceMenu = value
                    Inizializza()
                Else
                    _VoceMenu.Equals(value)
                End If
            End If
        End Set
    End Property

    Friend Property Editabile As Boolean

    'Lascio per ora il mag. non visualizzato visto che è la vista principale
    Friend Property VisualizzaTabella As Boolean

    ''' <summary>
    ''' Handles every popup item built in SimpleButton1_Click and switches on the first element of
    ''' the item's Tag, a one-element Object array. It acts on the selected tab and expects that
    ''' tab's first control to be its CEditorVista.
    ''' </summary>
    Friend Sub PremoBottonePOP(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Implements IPagina.PremoBottonePOP
        Dim vistaeditor As CEditorVista = Nothing
        Dim vistaTAB As DevExpress.XtraTab.XtraTabPage
        Dim nuovavista As CEditorVista

        vistaTAB = Me.XtraTabControl1.SelectedTabPage
        If Not IsNothing(vistaTAB) Then
            vistaeditor = vistaTAB.Controls(0)

            Select Case e.Item.Tag(0)
                Case "DUPLICAVISTA"
                    ' The copy gets a fresh GGUID so it is saved as its own entry in VIEWS, and it
                    ' is never the default. Fields and tables are deep-cloned so editing the copy
                    ' leaves the source view unchanged. A tab titled "Orders" becomes "Orders - "
                    ' followed by the translated COPY text.
                    nuovavista = New CEditorVista
                    nuovavista.Vista = Me
                    nuovavista.ContenitoreVista = Me
                    nuovavista.VistaEditazione = False
                    nuovavista.GGUID = Guid.NewGuid.ToString
                    nuovavista.Campi = vistaeditor.Campi.DeepClone
                    nuovavista.Tabelle = vistaeditor.Tabelle.DeepClone
                    nuovavista.VistaDefault = False
                    nuovavista.PaginaTab = Me.XtraTabControl1.TabPages.Add
                    nuovavista.PaginaTab.Text = vistaTAB.Text & " - " & NT.TR("COPY")

                    nuovavista.PaginaTab.Controls.Add(nuovavista)
                    nuovavista.Margin = New Padding(0)
                    nuovavista.Dock = DockStyle.Fill

                    nuovavista.VistaEditazione = True
                    Viste.Add(nuovavista)
                    ' Every path that shows a view runs these two calls in this order: the main
                    ' table is created first, then data is loaded into it.
                    nuovavista.CreaTabellaPrincipale()
                    nuovavista.CaricaDati()

                    Me.XtraTabControl1.SelectedTabPage = nuovavista.PaginaTab
                Case "ELIMINAVISTA"
                    ' The last remaining tab cannot be deleted, so the page always keeps at least
                    ' one view.
                    If Me.XtraTabControl1.TabPages.Count = 1 Then
                        FM.VisualizzaErrore(NT.TR("UNDELVIEW"))
                        Exit Sub
                    End If

                    ' Any answer other than No deletes the view; the tab and its list entry are
                    ' both removed, so the view is left out of VIEWS on the next save.
                    If NT.CBOX(NT.TR("DELVIEW"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") <> FMessaggio.TipoMessaggio.No Then
                        Viste.Remove(vistaeditor)
                        Me.XtraTabControl1.TabPages.Remove(vistaTAB)
                    End If

                Case "NUOVAVISTA"
                    nuovavista = New CEditorVista
                    nuovavista.Vista = Me
                    nuovavista.ContenitoreVista = Me
                    nuovavista.VistaEditazione = True
                    nuovavista.PaginaTab = Me.XtraTabControl1.TabPages.Add
                    ' A new view starts with the page label as its tab title and empty fields and
                    ' tables.
                    nuovavista.PaginaTab.Text = Me.Label1.Text

                    nuovavista.PaginaTab.Controls.Add(nuovavista)
                    nuovavista.Margin = New Padding(0)
                    nuovavista.Dock = DockStyle.Fill

                    nuovavista.VistaEditazione = True
                    Viste.Add(nuovavista)
                    nuovavista.CreaTabellaPrincipale()
                    nuovavista.CaricaDati()

                    Me.XtraTabControl1.SelectedTabPage = nuovavista.PaginaTab
                Case "RINOMINAVISTA"
                    Dim novor As String = NT.CINPUT(NT.TR("NAMEVIEW"), vistaTAB.Text, False)
                    ' An empty answer keeps the current tab title.
                    If novor <> "" Then
                        vistaTAB.Text = novor
                    End If

                Case "AGGIORNAGRIGLIA"
                    vistaeditor.CaricaDati()

                Case "SCELTACOLONNE"
                    vistaeditor.CTabella3.VistaGriglia.ColumnsCustomization()

                Case "FISSA"
                    ' Fixed width keeps each column's own width, so the grid may scroll sideways;
                    ' AUTOMATICA fits all columns to the grid width.
                    vistaeditor.CTabella3.VistaGriglia.OptionsView.ColumnAutoWidth = False

                Case "AUTOMATICA"
                    vistaeditor.CTabella3.VistaGriglia.OptionsView.ColumnAutoWidth = True

                Case "ESPORTA"
                    ' The export title combines the page label and the tab title, e.g. "Orders
                    ' (Open)"; failures show the message held in Errore.
                    If Not NT.EsportaGriglia(vistaeditor.CTabella3.Griglia, Errore, Label1.Text & " (" & vistaeditor.PaginaTab.Text & ")") Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Else
                        FM.VisualizzaConferma(NT.TR("EXPORTDATACOMPLETE"))
                    End If

                Case "STAMPAGRIGLIA"
                    ' Prints the grid as it is currently laid out, in landscape with 38-unit
                    ' margins on all sides, and builds the document before opening the preview.
                    vistaeditor.CTabella3.VistaGriglia.OptionsPrint.UsePrintStyles = True
                    Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(New DevExpress.XtraPrinting.PrintingSystem())
                    link.Margins = New System.Drawing.Printing.Margins(38, 38, 38, 38)
                    link.Landscape = True
                    link.Component = vistaeditor.CTabella3.Griglia
                    link.Margins.Right = 38
                    link.Margins.Left = 38
                    link.Margins.Top = 38
                    link.Margins.Bottom = 38
                    ' Create the document inside the current ('invisible') thread.
                    link.CreateDocument(True)
                    ' Show the preview.
                    link.ShowPreview(vistaeditor.CTabella3.Griglia.LookAndFeel)

            End Select


        End If
    End Sub

    ''' <summary>
    ''' Reloads only the views whose table list contains NomeTabella, using List.Contains, which is
    ''' case-sensitive.
    ''' </summary>
    Public Sub Aggiorna(ByVal NomeTabella As String)
        For Each vista As CEditorVista In Viste
            If vista.ElencoTabelle.Contains(NomeTabella) Then
                vista.CaricaDati()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always reports success and ignores StringaSQL; data for this page is loaded by each view's
    ''' own CaricaDati.
    ''' </summary>
    Friend Function CaricaDati(ByVal StringaSQL As String, ByRef errore As CPocketSell.CErrore) As Boolean Implements IPagina.CaricaDati
        Return True
    End Function

    ''' <summary>
    ''' Label2 is placed 5 pixels inside Label1's right edge, and the subtitle is shown only when it
    ''' differs from the label ignoring case.
    ''' </summary>
    Public Sub Inizializza()
        Label1.Text = _VoceMenu.Etichetta
        Label2.Left = Label1.Left + Label1.Width - 5
        If LCase(_VoceMenu.Etichetta) <> LCase(_VoceMenu.SottoEtichetta) Then
            Label2.Text = _VoceMenu.SottoEtichetta
        Else
            Label2.Text = ""
        End If

        If _VoceMenu.Modulo.Parametri.ContainsKey("VIEWS") Then

            Dim VistaDefault As DevExpress.XtraTab.XtraTabPage = Nothing
            Dim temp As CEditorVista
            ' Each JSON entry is read with the keys gguid, fields, tables, default and title, the
            ' same keys SimpleButton2_Click writes.
            For Each vistajson As JObject In _VoceMenu.Modulo.Parametri("VIEWS")

                Dim daaggiungere As Boolean = True

                ' A view whose GGUID is already present is skipped, so running this again does not
                ' create duplicate tabs.
                For Each vistadisegnata In Viste
                    If vistadisegnata.GGUID = CStr(vistajson.Item("gguid")) Then
                        daaggiungere = False
                        Exit For
                    End If
                Next

                If daaggiungere Then

                    temp = New CEditorVista
                    temp.Vista = Me
                    temp.ContenitoreVista = Me
                    temp.VistaEditazione = False
                    temp.GGUID = vistajson.Item("gguid")
                    temp.Campi = vistajson.Item("fields")
                    temp.Tabelle = vistajson.Item("tables")
                    temp.VistaDefault = vistajson.Item("default")
                    temp.PaginaTab = Me.XtraTabControl1.TabPages.Add
                    ' The first tab is selected unless a view is marked default, and the last such
                    ' view wins: for A(false), B(true), C(true), C is selected.
                    If IsNothing(VistaDefault) Then
                        VistaDefault = temp.PaginaTab
                    End If
                    If temp.VistaDefault Then
                        VistaDefault = temp.PaginaTab
                    End If
                    temp.PaginaTab.Text = vistajson.Item("title").ToString()

                    temp.PaginaTab.Controls.Add(temp)
                    temp.Margin = New Padding(0)
                    temp.Dock = DockStyle.Fill

                    Viste.Add(temp)

                    temp.CreaTabellaPrincipale()
                    temp.CaricaDati()

                    For Each tabella As String In temp.ElencoTabelle
                        If Not ElencoTabelle.Contains(tabella) Then
                            ElencoTabelle.Add(tabella)
                        End If
                    Next

                End If

            Next


            If Not IsNothing(VistaDefault) Then
                Me.XtraTabControl1.SelectedTabPage = VistaDefault
            End If

        End If

        ' When the parameters contain no views, one empty editable view is created and the page
        ' switches to edit mode. PassaAEditazione runs before the editor is added to Viste, which
        ' is why this editor sets VistaEditazione itself.
        If Viste.Count = 0 Then
            Dim temp = New CEditorVista
            temp.Vista = Me
            temp.ContenitoreVista = Me
            temp.VistaEditazione = True
            temp.PaginaTab = Me.XtraTabControl1.TabPages.Add
            temp.PaginaTab.Text = Me.Label1.Text
            temp.PaginaTab.Controls.Add(temp)
            temp.Margin = New Padding(0)
            temp.Dock = DockStyle.Fill

            PassaAEditazione()

            Viste.Add(temp)

            temp.CreaTabellaPrincipale()
            temp.CaricaDati()
        End If

    End Sub

    Friend Property TipoModulo As CDati.TipoModulo
        Get
            Return _TipoModulo
        End Get
        Set(ByVal value As CDati.TipoModulo)
            _TipoModulo = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the caption to SAVE is what SimpleButton2_Click and SimpleButton1_Click read as
    ''' being in edit mode.
    ''' </summary>
    Private Sub PassaAEditazione()
        Me.SimpleButton2.Text = NT.TR("SAVE")
        Me.SimpleButton4.Visible = False
        Me.SimpleButton3.Visible = True
        Me.TableLayoutPanel10.ColumnStyles(2).Width = 100


        For Each vista As CEditorVista In Viste
            vista.VistaEditazione = True
        Next

    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        ' The mode is found by comparing the caption with the translated text, so these checks
        ' depend on NT.TR returning the same strings each time.
        If Me.SimpleButton2.Text = NT.TR("SAVE") Then

            'Prima salvo la modulo
            ElencoTabelle.Clear()
            Dim elencovoci As New JArray

            For Each vista As CEditorVista In Viste
                Dim temp As New JObject
                Dim tabellevista As JArray = vista.Tabelle

                ' Each view is written with the same keys Inizializza reads back. Tables and
                ' fields go in as the view's current JArray values.
                temp.Add("gguid", vista.GGUID)
                temp.Add("title", vista.PaginaTab.Text)
                temp.Add("default", vista.VistaDefault)
                temp.Add("tables", tabellevista)
                temp.Add("fields", vista.Campi)

                elencovoci.Add(temp)

                ' Each view is rebuilt and reloaded while it is saved, so the grids reflect the
                ' saved layout before the table list is gathered.
                vista.CreaTabellaPrincipale()
                vista.CaricaDati()

                For Each tabella As String In vista.ElencoTabelle
                    If Not ElencoTabelle.Contains(tabella) Then
                        ElencoTabelle.Add(tabella)
                    End If
                Next

            Next

            ' Only the VIEWS entry is replaced; other module parameters are kept and saved with it
            ' in the param column.
            If _VoceMenu.Modulo.Parametri.ContainsKey("VIEWS") Then
                _VoceMenu.Modulo.Parametri.Remove("VIEWS")
            End If
            _VoceMenu.Modulo.Parametri.Add("VIEWS", elencovoci)

            If Not NT.Sistema.EseguiSQL("UPDATE so_forms SET tid=" & NT.NTID.ToString & ",param='" & NT.CONVAP(JsonConvert.SerializeObject(_VoceMenu.Modulo.Parametri)) & "' WHERE gguid='" & NT.CONVAP(_VoceMenu.Modulo.GGUIDModulo) & "'", Errore, "7", False) Then
                FM.VisualizzaErrore(Errore.MessaggioErrore)
            Else
                FM.VisualizzaConferma(NT.TR("SAVECOMPLETE"))
            End If
            ' Base tables are reloaded whether or not the update succeeded. The caption stays
            ' SAVE, so the page remains in edit mode after saving.
            DB.CaricaTabelleBase(NT.Sistema, Errore)
            Exit Sub
        End If

        If Me.SimpleButton2.Text = NT.TR("EDIT1") Then
            PassaAEditazione()
        End If


    End Sub

    ''' <summary>
    ''' Leaves edit mode without saving: the selected view is rebuilt, every view is set to
    ''' read-only, and the caption and hidden column are restored. Changes stay in memory and are
    ''' written only by SimpleButton2 in edit mode.
    ''' </summary>
    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click

        Dim vistaTAB As DevExpress.XtraTab.XtraTabPage = Me.XtraTabControl1.SelectedTabPage
        If Not IsNothing(vistaTAB) Then
            Dim vistaeditor As CEditorVista = vistaTAB.Controls(0)

            vistaeditor.CreaTabellaPrincipale()
            vistaeditor.CaricaDati()
        End If

        For Each vista As CEditorVista In Viste
            vista.VistaEditazione = False
        Next

        Me.SimpleButton2.Text = NT.TR("EDIT1")

        Me.TableLayoutPanel10.ColumnStyles(2).Width = 0
        Me.SimpleButton4.Visible = False

    End Sub

    ''' <summary>
    ''' Builds the popup for the selected view. Edit mode offers rename, new, copy and delete;
    ''' otherwise it offers refresh, export, print and a TABLE submenu.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        FM.ResettaPopMenu()

        Dim vistaeditor As CEditorVista = Nothing
        Dim vistaTAB As DevExpress.XtraTab.XtraTabPage

        vistaTAB = Me.XtraTabControl1.SelectedTabPage
        If Not IsNothing(vistaTAB) Then
            vistaeditor = vistaTAB.Controls(0)

            Dim elencobottoni As New List(Of DevExpress.XtraBars.BarItem)
            Dim bottone As DevExpress.XtraBars.BarItem

            If Me.SimpleButton2.Text = NT.TR("SAVE") Then

                bottone = FM.AggiungiVocePopMenu(NT.TR("RENAME"), New Object() {"RINOMINAVISTA"}, My.Resources.Resources.edit32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP

                bottone = FM.AggiungiVocePopMenu(NT.TR("NEWVIEW"), New Object() {"NUOVAVISTA"}, My.Resources.Resources.document_add32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP


                bottone = FM.AggiungiVocePopMenu(NT.TR("DUPVIEW"), New Object() {"DUPLICAVISTA"}, My.Resources.Resources.copy232, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP

                bottone = FM.AggiungiVocePopMenu(NT.TR("ERASEVIEW"), New Object() {"ELIMINAVISTA"}, My.Resources.Resources.document_close32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP


            Else


                bottone = FM.AggiungiVocePopMenu(NT.TR("UPDATE"), New Object() {"AGGIORNAGRIGLIA"}, My.Resources.Resources.refresh32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP

                bottone = FM.AggiungiVocePopMenu(NT.TR("SELECTCOLUMNS"), New Object() {"SCELTACOLONNE"}, My.Resources.Resources.table_header32, False)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                ' Items created with a False last argument are collected in elencobottoni and
                ' passed to the TABLE submenu instead of the top level.
                elencobottoni.Add(bottone)

                ' Only the width mode opposite to the current one is offered: with auto width on,
                ' the menu shows FISSA.
                If Not vistaeditor.CTabella3.VistaGriglia.OptionsView.ColumnAutoWidth Then
                    bottone = FM.AggiungiVocePopMenu(NT.TR("WIDTHCOLUMNAUTO"), New Object() {"AUTOMATICA"}, My.Resources.Resources.split_cells32, False)
                    AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                    elencobottoni.Add(bottone)
                Else
                    bottone = FM.AggiungiVocePopMenu(NT.TR("WIDTHCOLUMNFIX"), New Object() {"FISSA"}, My.Resources.Resources.row32, False)
                    AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP
                    elencobottoni.Add(bottone)
                End If

                FM.AggiungiMenuPopMenu(NT.TR("TABLE"), My.Resources.Resources.table32, elencobottoni, True)


                bottone = FM.AggiungiVocePopMenu(NT.TR("EXPORT"), New Object() {"ESPORTA"}, My.Resources.Resources.export32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP


                bottone = FM.AggiungiVocePopMenu(NT.TR("PRINTER"), New Object() {"STAMPAGRIGLIA"}, My.Resources.Resources.printer32, True)
                AddHandler bottone.ItemClick, AddressOf Me.PremoBottonePOP


            End If


            ' The popup opens 5 pixels below the button, and only when at least one item was
            ' added.
            If FM.BottoniMenuPop.Count > 0 Then
                FM.PM.AddItems(FM.BottoniMenuPop.ToArray)
                Dim posizione As Point = Me.SimpleButton1.PointToScreen(New Point(0, Me.SimpleButton1.Height + 5))
                FM.PM.ShowPopup(posizione)
            End If

        End If

    End Sub

End Class
