' Drop-down picker that shows a hierarchy from the so_trees table as a DevExpress tree and writes
' the chosen node back to a caller. CaricaAlbero reads all rows where eli=0 into Tabella and
' builds the tree recursively through CaricaNodi. Clicks or SelezionaGGUID set NodoAttuale, which
' the cell-style handler highlights. The OK and reset buttons copy the node's gguid and name, or
' blanks, into ControlloPadre and/or the grid row RigaAttuale, then close Contenitore. Callers set
' Contenitore and Campo before a button is pressed.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms

Friend Class CBoxAlbero

    ''' <summary>
    ''' Drop-down that hosts this control; both buttons close it when they finish.
    ''' </summary>
    Public Contenitore As ToolStripDropDown
    ''' <summary>
    ''' Rows of so_trees, live only while CaricaAlbero runs: it is disposed once the tree is built.
    ''' </summary>
    Dim Tabella As DataTable = Nothing
    Property Campo As CDati.CCampoControllo = Nothing
    Property RigaAttuale As DataRow = Nothing
    Property ControlloPadre As IControlloCampo = Nothing
    Dim _TabellaPadre As CTabella = Nothing
    Dim NodoRadice As TreeListNode = Nothing
    ''' <summary>
    ''' Node picked by click or SelezionaGGUID; Nothing means no choice, and then OK just closes.
    ''' </summary>
    Dim NodoAttuale As TreeListNode = Nothing

    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TableLayoutPanel1.Left = 0
        TableLayoutPanel1.Top = 0
        Me.Width = TableLayoutPanel1.Width
        Me.Height = TableLayoutPanel1.Height
        Albero.LookAndFeel.SkinName = MMain.SkinControllo

        Me.BackColor = MMain.NT.ColoreSfondoFinestre
        TableLayoutPanel1.BackColor = MMain.NT.ColoreSfondoFinestre
        TableLayoutPanel2.BackColor = MMain.NT.ColoreSfondoFinestre

        SimpleButton4.Text = MMain.NT.TR("OK")
        SimpleButton1.Text = MMain.NT.TR("RESET2")

    End Sub

    Property TabellaPadre As CTabella
        Get
            Return _TabellaPadre
        End Get
        Set(value As CTabella)
            _TabellaPadre = value
        End Set
    End Property

    Public Function CaricaAlbero(ByVal GGUIDRadice As String, ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Tabella = MMain.NT.Sistema.Tabella("SELECT * FROM so_trees WHERE eli=0  ORDER BY ind")

            ' Finds the root row only to check it exists; the root itself never becomes a visible
            ' node.
            Dim Radice() As DataRow = Tabella.Select("gguid='" & GGUIDRadice & "'")
            If Radice.Count = 0 Then
                errore.MessaggioErrore = "Impossibile trovare l'Albero richiesto."
                Return False
            End If

            Albero.Nodes.Clear()
            ' With a Nothing parent, CaricaNodi appends the root's children as top-level nodes.
            NodoRadice = Nothing

            CaricaNodi(Radice(0)("gguid"), NodoRadice)

            ' NodoRadice is still Nothing here, so a fresh load starts with no node selected.
            NodoAttuale = NodoRadice

            Albero.Refresh()

            ' Safe only because CaricaNodi has already finished reading Tabella.
            Tabella.Dispose()

        Catch ex As Exception
            ' Any exception during loading is returned as code E167 with the exception text, and
            ' the method yields False.
            errore.CodiceErrore = "E167"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Depth-first build: each row whose gguidp equals GGUIDPadre becomes a child, and then its own
    ''' children are added beneath it before the next sibling.
    ''' </summary>
    Sub CaricaNodi(ByVal GGUIDPadre As String, ByVal NodoPadre As TreeListNode)
        Dim ElencoNodi() As DataRow = Tabella.Select("gguidp='" & GGUIDPadre & "'")
        If ElencoNodi.Count > 0 And Not IsNothing(NodoPadre) Then
            NodoPadre.Expanded = True
        End If
        For Each Riga As DataRow In ElencoNodi
            ' The cell value is a CValoriElenco holding the raw nodename as Valore and its
            ' translation as Descrizione; the buttons read Valore back.
            Dim Nodo = Albero.AppendNode(New Object() {New CDati.CValoriElenco() With {.Valore = Riga("nodename"), .Descrizione = MMain.NT.TRD(Riga("nodename"))}}, NodoPadre)
            ' The gguid is stored as the first element of a one-item array; SelezionaGGUID and the
            ' OK button read it as Tag(0).
            Nodo.Tag = New Object() {Riga("gguid")}
            CaricaNodi(Riga("gguid"), Nodo)
            Nodo.Expanded = True
        Next
    End Sub

    Private Sub AlberoN_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles Albero.NodeCellStyle
        If Not IsNothing(NodoAttuale) Then
            ' Only the selected node is restyled; the Refresh calls elsewhere make this handler
            ' run again after NodoAttuale changes.
            If e.Node.Equals(NodoAttuale) Then
                e.Appearance.BackColor = MMain.NT.ColoreFocusSfondoRiga
                e.Appearance.Font = New Font("Calibri", 10, FontStyle.Bold)
            End If
        End If
    End Sub

    Private Sub AlberoN_MouseLeave(sender As Object, e As EventArgs) Handles Albero.MouseLeave
        Albero.Cursor = Cursors.Default
    End Sub

    Private Sub AlberoN_MouseMove(sender As Object, e As MouseEventArgs) Handles Albero.MouseMove
        ' A read-only column shows no hand cursor.
        If TreeListColumn1.OptionsColumn.ReadOnly Then Exit Sub
        If Not IsNothing(Albero.CalcHitInfo(New System.Drawing.Point(e.X, e.Y)).Node) Then
            Albero.Cursor = Cursors.Hand
        Else
            Albero.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub Albero_Click(sender As Object, e As EventArgs) Handles Albero.Click
        ' FocusedNode may be Nothing, which clears the selection.
        NodoAttuale = Albero.FocusedNode
        Albero.Refresh()
    End Sub

    Sub SelezionaGGUID(ByVal GGUIDNodo As String)
        ' Reset first: the recursive overload stops searching as soon as NodoAttuale is no longer
        ' Nothing, and if no gguid matches it stays Nothing.
        NodoAttuale = Nothing
        For Each CNodo As TreeListNode In Albero.Nodes
            SelezionaGGUID(CNodo, GGUIDNodo)
            If Not IsNothing(NodoAttuale) Then Exit For
        Next
        Albero.Refresh()
    End Sub

    Sub SelezionaGGUID(ByVal Nodo As TreeListNode, ByVal GGUIDNodo As String)
        If Nodo.Tag(0) = GGUIDNodo Then
            NodoAttuale = Nodo
            Albero.Refresh()
            Exit Sub
        End If

        For Each CNodo As TreeListNode In Nodo.Nodes
            SelezionaGGUID(CNodo, GGUIDNodo)
            If Not IsNothing(NodoAttuale) Then Exit For
        Next
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        'Resetta il valore corrente e esci
        If Not IsNothing(_ControlloPadre) Then
            ' For a field named Categoria this clears the entries Categoria and gguid_Categoria.
            ControlloPadre.ElencoCampi("gguid_" & _Campo.NomeCampo)(False) = ""
            ControlloPadre.ElencoCampi(_Campo.NomeCampo)(False) = ""
            If Not IsNothing(ControlloPadre.ElencoCampi(_Campo.NomeCampo).Controllo) Then
                ControlloPadre.ElencoCampi(_Campo.NomeCampo).Controllo(False) = ""
            End If
        End If

        If Not IsNothing(_TabellaPadre) And Not IsNothing(_RigaAttuale) Then
            _TabellaPadre.VistaGriglia.BeginDataUpdate()
            ' Sets NN to True and blanks the value and gguid columns inside one grid data-update
            ' block, then reports the change through ValoreScelto.
            _RigaAttuale("NN") = True
            _RigaAttuale(_Campo.NomeCampo) = ""
            _RigaAttuale("gguid_" & _Campo.NomeCampo) = ""
            _TabellaPadre.VistaGriglia.EndDataUpdate()
            _TabellaPadre.ValoreScelto(_RigaAttuale, _Campo.NomeCampo)
        End If
        Contenitore.Close()
    End Sub

    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        If IsNothing(NodoAttuale) Then
            Contenitore.Close()
            Exit Sub
        End If
        If Not IsNothing(_ControlloPadre) Then
            ControlloPadre.ElencoCampi("gguid_" & _Campo.NomeCampo)(False) = NodoAttuale.Tag(0)
            ' The name goes into the field entry and the gguid into the gguid_ entry; the visible
            ' control receives the whole CValoriElenco object.
            ControlloPadre.ElencoCampi(_Campo.NomeCampo)(False) = NodoAttuale.GetValue(0).valore
            If Not IsNothing(ControlloPadre.ElencoCampi(_Campo.NomeCampo).Controllo) Then
                ControlloPadre.ElencoCampi(_Campo.NomeCampo).Controllo(False) = NodoAttuale.GetValue(0)
            End If
        End If

        If Not IsNothing(_TabellaPadre) And Not IsNothing(_RigaAttuale) Then
            _TabellaPadre.VistaGriglia.BeginDataUpdate()
            _RigaAttuale("NN") = True
            _RigaAttuale(_Campo.NomeCampo) = NodoAttuale.GetValue(0).valore
            _RigaAttuale("gguid_" & _Campo.NomeCampo) = NodoAttuale.Tag(0)
            _TabellaPadre.VistaGriglia.EndDataUpdate()
            _TabellaPadre.ValoreScelto(_RigaAttuale, _Campo.NomeCampo)
        End If
        Contenitore.Close()
    End Sub


End Class
