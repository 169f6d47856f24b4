' Builds and colours a permission tree for the user editor. CaricaNodiPermessi reads table
' metadata from so_tables and its related so_ tables into the Albero TreeList: one node per table,
' with optional group nodes for fields, forms, schemes, prints and scripts, and each node's Tag
' carrying that item's permission masks and identity. ElencoNodi keeps the six nodes of each table
' so that AggiornaNodiPermessi can revisit them without searching the tree. AggiornaNodiPermessi
' ANDs the category mask of the user focused in CTabella1 with each stored mask, writes
' SI/NO/partial markers into the cells, and NodeCellStyle colours the cells by those markers.
' CaricaNodiPermessi must run first; the update is repeated when the focused user or their
' categories change, and both routines return at once unless OpzioniAdmin is set.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Runtime.InteropServices
Imports DevExpress.XtraGrid.Views.Grid

Partial Friend Class CEditorUtenti
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    ''' <summary>
    ''' Rebuilds the tree and ElencoNodi from the database, leaving every permission cell empty; the
    ''' cells are only filled when AggiornaNodiPermessi runs afterwards.
    ''' </summary>
    Public Sub CaricaNodiPermessi()
        Try

            ' Without admin options nothing is cleared, so the tree and ElencoNodi keep whatever
            ' they held before.
            If Not MMain.NT.Sistema.OpzioniAdmin Then Exit Sub

            Dim TabellaSo_Tables As DataTable
            Dim RigaSo_Tables As DataRow
            Dim NomeTabella As String

            ' BeginUpdate suspends redrawing while many nodes are appended; it is matched by
            ' EndUpdate on both the normal and the error path, otherwise the tree would stay
            ' frozen.
            Albero.BeginUpdate()
            Albero.Nodes.Clear()
            ' ElencoNodi is emptied together with the nodes because its entries reference nodes of
            ' the old tree, and AggiornaNodiPermessi would otherwise write into removed nodes.
            ElencoNodi.Clear()
            Albero.Refresh()

            'Carico i valori
            TabellaSo_Tables = MMain.NT.Sistema.Tabella("SELECT gguid,tablename,tablelabel,displayable,editable,eliminable,syncyes,syncsel FROM so_tables WHERE eli=0 ORDER BY tablename")

            ' Rows arrive ordered by tablename, so table nodes are appended in that order and
            ' their label column shows tablelabel.
            For Each RigaSo_Tables In TabellaSo_Tables.Rows
                NomeTabella = RigaSo_Tables("tablename")

                ' Mid(NomeTabella, 1, 3) takes the first three characters, so names such as
                ' "so_fields" or "lo_x" are skipped and get neither a node nor an ElencoNodi
                ' entry.
                If Mid(NomeTabella, 1, 3) <> "so_" And Mid(NomeTabella, 1, 3) <> "lo_" Then
                    ' Each table node gets its label in column 0 and six empty permission cells,
                    ' and hangs under NodoRadice.
                    Dim NodoTabella As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Tables("tablelabel"), "",
                                                                     "", "", "", "", ""}, NodoRadice)
                    ' Tag layout shared by every node: 0 owning table node (Nothing for the table
                    ' itself), 1 group node, 2 to 6 the masks for displayable, editable,
                    ' eliminable, syncyes and syncsel, and 7 a descriptor array whose first item
                    ' names the kind of item.
                    NodoTabella.Tag = New Object() {Nothing, Nothing, RigaSo_Tables("displayable"), RigaSo_Tables("editable"), RigaSo_Tables("eliminable"), RigaSo_Tables("syncyes"), RigaSo_Tables("syncsel"), New Object() {"tabella", NomeTabella}}

                    ' A group variable stays Nothing when the table has no rows of that kind;
                    ' Nothing is stored in ElencoNodi as is, and AggiornaNodiPermessi skips it.
                    Dim NodoTabellaCampi As TreeListNode = Nothing
                    Dim NodoTabellaSezioni As TreeListNode = Nothing
                    Dim NodoTabellaSchemi As TreeListNode = Nothing
                    Dim NodoTabellaStampe As TreeListNode = Nothing
                    Dim NodoTabellaScript As TreeListNode = Nothing

                    Dim TabellaSo_Fields As DataTable
                    Dim RigaSo_Fields As DataRow

                    Dim TabellaSo_Forms As DataTable
                    Dim RigaSo_Forms As DataRow

                    Dim TabellaSo_Schemes As DataTable
                    Dim RigaSo_Schemes As DataRow

                    Dim TabellaSo_Prints As DataTable
                    Dim RigaSo_Prints As DataRow

                    Dim TabellaSo_Scripts As DataTable
                    Dim RigaSo_Scripts As DataRow

                    ' Replace doubles any single quote in the table name so it fits inside the
                    ' quoted SQL literal; fields are read ordered by fieldname.
                    TabellaSo_Fields = MMain.NT.Sistema.Tabella("SELECT gguid,fieldname,fieldlabel,displayable,editable,eliminable FROM so_fields WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' and eli =0 order by fieldname")
                    ' The "Campi" group is created only when at least one field row exists, so
                    ' empty groups never appear in the tree.
                    If TabellaSo_Fields.Rows.Count > 0 Then
                        NodoTabellaCampi = Albero.AppendNode(New Object() {"Campi", "",
                                                                     "", "", "", "", ""}, NodoTabella)
                        ' Group nodes carry -1 in every mask slot; their cells are filled from
                        ' their children by StringaValoreNodoPermesso rather than from their own
                        ' Tag.
                        NodoTabellaCampi.Tag = New Object() {NodoTabella, Nothing, -1, -1, -1, -1, -1, New Object() {"", ""}}

                        For Each RigaSo_Fields In TabellaSo_Fields.Rows
                            Dim NodoCampoNio4 As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Fields("fieldlabel"), "",
                                                                     "", "", "", "", ""}, NodoTabellaCampi)
                            ' A field node holds its own displayable, editable and eliminable
                            ' masks in slots 2 to 4 and -1 in the two sync slots; its descriptor
                            ' keeps gguid, table name and field name.
                            NodoCampoNio4.Tag = New Object() {NodoTabella, NodoTabellaCampi, RigaSo_Fields("displayable"), RigaSo_Fields("editable"), RigaSo_Fields("eliminable"), -1, -1, New Object() {"campo", RigaSo_Fields("gguid"), NomeTabella, RigaSo_Fields("fieldname")}}
                        Next
                    End If

                    ' Forms are read with no eli condition, unlike the so_tables and so_fields
                    ' queries, and are sorted by formlabel.
                    TabellaSo_Forms = MMain.NT.Sistema.Tabella("SELECT gguid,formlabel,displayable FROM so_forms WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' order by formlabel")
                    If TabellaSo_Forms.Rows.Count > 0 Then
                        NodoTabellaSezioni = Albero.AppendNode(New Object() {"Sezioni", "",
                                                                     "", "", "", "", ""}, NodoTabella)
                        NodoTabellaSezioni.Tag = New Object() {NodoTabella, Nothing, -1, -1, -1, -1, -1, New Object() {"""", ""}}

                        For Each RigaSo_Forms In TabellaSo_Forms.Rows
                            Dim NodoSezioneNio4 As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Forms("formlabel"), "",
                                                                     "", "", "", "", ""}, NodoTabellaSezioni)
                            ' A section only carries a displayable mask in slot 2, and slots 3 to
                            ' 6 are -1; AggiornaNodiPermessi reads slot 2 only for sections.
                            NodoSezioneNio4.Tag = New Object() {NodoTabella, NodoTabellaSezioni, RigaSo_Forms("displayable"), -1, -1, -1, -1, New Object() {"sezione", RigaSo_Forms("gguid"), RigaSo_Forms("formlabel")}}
                        Next
                    End If

                    TabellaSo_Schemes = MMain.NT.Sistema.Tabella("SELECT gguid,schemename,displayable FROM so_schemesmo WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' order by schemename")
                    If TabellaSo_Schemes.Rows.Count > 0 Then
                        NodoTabellaSchemi = Albero.AppendNode(New Object() {"Schemi", "",
                                                                     "", "", "", "", ""}, NodoTabella)
                        NodoTabellaSchemi.Tag = New Object() {NodoTabella, Nothing, -1, -1, -1, -1, -1, New Object() {"", ""}}

                        For Each RigaSo_Schemes In TabellaSo_Schemes.Rows
                            Dim NodoSchemaNio4 As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Schemes("schemename"), "",
                                                                     "", "", "", "", ""}, NodoTabellaSchemi)
                            ' Schemes follow the same layout as sections: only slot 2 holds a
                            ' mask.
                            NodoSchemaNio4.Tag = New Object() {NodoTabella, NodoTabellaSchemi, RigaSo_Schemes("displayable"), -1, -1, -1, -1, New Object() {"schema", RigaSo_Schemes("gguid"), RigaSo_Schemes("schemename")}}
                        Next
                    End If

                    TabellaSo_Prints = MMain.NT.Sistema.Tabella("SELECT gguid,printname,displayable FROM so_prints WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' order by printname")
                    If TabellaSo_Prints.Rows.Count > 0 Then
                        NodoTabellaStampe = Albero.AppendNode(New Object() {"Stampe", "",
                                                                     "", "", "", "", ""}, NodoTabella)
                        NodoTabellaStampe.Tag = New Object() {NodoTabella, Nothing, -1, -1, -1, -1, -1, New Object() {"", ""}}

                        For Each RigaSo_Prints In TabellaSo_Prints.Rows
                            Dim NodoStampaNio4 As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Prints("printname"), "",
                                                                     "", "", "", "", ""}, NodoTabellaStampe)
                            ' Prints follow the same layout: only slot 2 holds a mask.
                            NodoStampaNio4.Tag = New Object() {NodoTabella, NodoTabellaStampe, RigaSo_Prints("displayable"), -1, -1, -1, -1, New Object() {"stampa", RigaSo_Prints("gguid"), RigaSo_Prints("printname")}}
                        Next
                    End If

                    TabellaSo_Scripts = MMain.NT.Sistema.Tabella("SELECT gguid,scriptname,scriptenable FROM so_scriptslua WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' order by scriptname")
                    If TabellaSo_Scripts.Rows.Count > 0 Then
                        NodoTabellaScript = Albero.AppendNode(New Object() {"Script", "",
                                                                     "", "", "", "", ""}, NodoTabella)
                        NodoTabellaScript.Tag = New Object() {NodoTabella, Nothing, -1, -1, -1, -1, -1, New Object() {"", ""}}

                        For Each RigaSo_Scripts In TabellaSo_Scripts.Rows
                            Dim NodoScriptNio4 As TreeListNode = Albero.AppendNode(New Object() {RigaSo_Scripts("scriptname"), "",
                                                                     "", "", "", "", ""}, NodoTabellaScript)
                            ' For scripts, slot 2 holds scriptenable, so it is tested with the
                            ' same bitwise AND as the other masks and its result goes to column 6.
                            NodoScriptNio4.Tag = New Object() {NodoTabella, NodoTabellaScript, RigaSo_Scripts("scriptenable"), -1, -1, -1, -1, New Object() {"script", RigaSo_Scripts("gguid"), RigaSo_Scripts("scriptname")}}
                        Next
                    End If

                    ' Positions in this array matter: AggiornaNodiPermessi reads 0 table, 1
                    ' fields, 2 sections, 3 schemes, 4 prints and 5 scripts by index.
                    ElencoNodi.Add(New Object() {NodoTabella, NodoTabellaCampi, NodoTabellaSezioni, NodoTabellaSchemi, NodoTabellaStampe, NodoTabellaScript})
                End If
            Next

            Albero.EndUpdate()

        Catch ex As Exception
            ' The error path also ends the update so the tree redraws; the error is shown with the
            ' E900 prefix and the tree keeps whatever was built before the failure.
            Albero.EndUpdate()
            MMain.FM.VisualizzaErrore("E900 - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes every permission cell for the user row focused in CTabella1, using only the nodes
    ''' listed in ElencoNodi; if CaricaNodiPermessi has not filled it, no cell changes.
    ''' </summary>
    Public Sub AggiornaNodiPermessi()
        If Not MMain.NT.Sistema.OpzioniAdmin Then Exit Sub

        ' The focused row handle may not point to a data row (empty grid, for example), in which
        ' case GetDataRow gives Nothing.
        Dim RigaTabella As DataRow = CTabella1.VistaGriglia.GetDataRow(CTabella1.VistaGriglia.FocusedRowHandle)
        If IsNothing(RigaTabella) Then
            ' With a mask of 0 every AND test below is 0, so every non-blank cell shows NO.
            ValoreNodoPermesso = 0
        Else
            ' The tcategorie column of the focused user is turned into a bit mask that is ANDed
            ' with each item's stored mask.
            ValoreNodoPermesso = MMain.DB.GeneraBitWiseCategorieUtenti(MMain.NT.Sistema, RigaTabella("tcategorie"))
        End If

        Albero.BeginUpdate()
        Try
            Cursor = Cursors.WaitCursor

            ' Each entry is the six-node array built by CaricaNodiPermessi; any of its group nodes
            ' may be Nothing.
            For Each OggettoArray As Object() In ElencoNodi
                Dim NodoTabella As TreeListNode = CType(OggettoArray(0), TreeListNode)
                Dim NodoTabellaCampi As TreeListNode = CType(OggettoArray(1), TreeListNode)
                Dim NodoTabellaSezioni As TreeListNode = CType(OggettoArray(2), TreeListNode)
                Dim NodoTabellaSchemi As TreeListNode = CType(OggettoArray(3), TreeListNode)
                Dim NodoTabellaStampe As TreeListNode = CType(OggettoArray(4), TreeListNode)
                Dim NodoTabellaScript As TreeListNode = CType(OggettoArray(5), TreeListNode)

                ' OpzSi and OpzNo summarise one column of one group and are reset before each
                ' pass; the X flags below accumulate across groups for the table row itself.
                Dim OpzSi As Boolean = False
                Dim OpzNo As Boolean = False

                ' By the code, SiCampiX/NoCampiX collect the column-1 results of fields, sections,
                ' schemes and prints; SiSezioniX/NoSezioniX collect the fields' editable results;
                ' SiSchemiX/NoSchemiX collect the fields' eliminable results.
                Dim SiCampiX As Boolean = False
                Dim NoCampiX As Boolean = False

                Dim SiSezioniX As Boolean = False
                Dim NoSezioniX As Boolean = False

                Dim SiSchemiX As Boolean = False
                Dim NoSchemiX As Boolean = False

                Dim SiScriptX As Boolean = False
                Dim NoScriptX As Boolean = False

                If Not IsNothing(NodoTabellaCampi) Then
                    OpzSi = False
                    OpzNo = False

                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaCampi.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        ' A slot holding -1 leaves the cell blank and sets no flag, so it counts
                        ' neither as SI nor as NO in the group or table summary.
                        If NodoTabellaFigli.Tag(2) = "-1" Then
                            NodoTabellaFigli.SetValue(1, "")
                        Else
                            ' The AND is true when any bit is shared: with a user mask of 5
                            ' (binary 101), a slot of 4 gives 4, so SI, while a slot of 2 gives 0,
                            ' so NO.
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(2) Then
                                NodoTabellaFigli.SetValue(1, ValoreSI)
                                OpzSi = True
                                SiCampiX = True
                            Else
                                NodoTabellaFigli.SetValue(1, ValoreNO)
                                OpzNo = True
                                NoCampiX = True
                            End If
                        End If
                    Next

                    ' The group row shows the combined result of its children: mixed gives
                    ' ValoreParziale, all SI gives ValoreSI, otherwise ValoreNO.
                    NodoTabellaCampi.SetValue(1, StringaValoreNodoPermesso(OpzSi, OpzNo))

                    OpzSi = False
                    OpzNo = False

                    ' Second pass over the same fields: slot 3 (editable) goes to column 2.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaCampi.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(3) = "-1" Then
                            NodoTabellaFigli.SetValue(2, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(3) Then
                                NodoTabellaFigli.SetValue(2, ValoreSI)
                                OpzSi = True
                                SiSezioniX = True
                            Else
                                NodoTabellaFigli.SetValue(2, ValoreNO)
                                OpzNo = True
                                NoSezioniX = True
                            End If
                        End If
                    Next

                    NodoTabellaCampi.SetValue(2, StringaValoreNodoPermesso(OpzSi, OpzNo))

                    OpzSi = False
                    OpzNo = False

                    ' Third pass: slot 4 (eliminable) goes to column 3.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaCampi.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(4) = "-1" Then
                            NodoTabellaFigli.SetValue(3, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(4) Then
                                NodoTabellaFigli.SetValue(3, ValoreSI)
                                OpzSi = True
                                SiSchemiX = True
                            Else
                                NodoTabellaFigli.SetValue(3, ValoreNO)
                                OpzNo = True
                                NoSchemiX = True
                            End If
                        End If
                    Next

                    NodoTabellaCampi.SetValue(3, StringaValoreNodoPermesso(OpzSi, OpzNo))
                End If

                If Not IsNothing(NodoTabellaSezioni) Then
                    OpzSi = False
                    OpzNo = False

                    ' Section results go to column 1 and also feed SiCampiX/NoCampiX, so they
                    ' affect the partial marker in the table's column 1.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaSezioni.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(2) = "-1" Then
                            NodoTabellaFigli.SetValue(1, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(2) Then
                                NodoTabellaFigli.SetValue(1, ValoreSI)
                                OpzSi = True
                                SiCampiX = True
                            Else
                                NodoTabellaFigli.SetValue(1, ValoreNO)
                                OpzNo = True
                                NoCampiX = True
                            End If
                        End If
                    Next

                    NodoTabellaSezioni.SetValue(1, StringaValoreNodoPermesso(OpzSi, OpzNo))
                End If

                If Not IsNothing(NodoTabellaSchemi) Then
                    OpzSi = False
                    OpzNo = False

                    ' Scheme results likewise feed the table's column-1 partial marker.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaSchemi.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(2) = "-1" Then
                            NodoTabellaFigli.SetValue(1, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(2) Then
                                NodoTabellaFigli.SetValue(1, ValoreSI)
                                OpzSi = True
                                SiCampiX = True
                            Else
                                NodoTabellaFigli.SetValue(1, ValoreNO)
                                OpzNo = True
                                NoCampiX = True
                            End If
                        End If
                    Next

                    NodoTabellaSchemi.SetValue(1, StringaValoreNodoPermesso(OpzSi, OpzNo))
                End If

                If Not IsNothing(NodoTabellaStampe) Then
                    OpzSi = False
                    OpzNo = False

                    ' Print results likewise feed the table's column-1 partial marker.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaStampe.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(2) = "-1" Then
                            NodoTabellaFigli.SetValue(1, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(2) Then
                                NodoTabellaFigli.SetValue(1, ValoreSI)
                                OpzSi = True
                                SiCampiX = True
                            Else
                                NodoTabellaFigli.SetValue(1, ValoreNO)
                                OpzNo = True
                                NoCampiX = True
                            End If
                        End If
                    Next

                    NodoTabellaStampe.SetValue(1, StringaValoreNodoPermesso(OpzSi, OpzNo))
                End If

                If Not IsNothing(NodoTabellaScript) Then
                    OpzSi = False
                    OpzNo = False

                    ' Script results are written to column 6 instead of column 1 and are tracked
                    ' only by SiScriptX/NoScriptX.
                    For Each NodoTabellaFigli As TreeListNode In NodoTabellaScript.Nodes
                        Dim NodoTabellaFigliInfo As Object() = CType(NodoTabellaFigli.Tag, Object())
                        If NodoTabellaFigli.Tag(2) = "-1" Then
                            NodoTabellaFigli.SetValue(6, "")
                        Else
                            If ValoreNodoPermesso And NodoTabellaFigli.Tag(2) Then
                                NodoTabellaFigli.SetValue(6, ValoreSI)
                                OpzSi = True
                                SiScriptX = True
                            Else
                                NodoTabellaFigli.SetValue(6, ValoreNO)
                                OpzNo = True
                                NoScriptX = True
                            End If
                        End If
                    Next

                    NodoTabellaScript.SetValue(6, StringaValoreNodoPermesso(OpzSi, OpzNo))
                End If

                'La tabella
                'Col Visibil
                If ValoreNodoPermesso And NodoTabella.Tag(2) Then
                    ' The table's own mask decides SI or NO, and mixed child results only add the
                    ' partial variant: own bit set, with one field SI and one section NO, gives
                    ' ValoreSIParziale.
                    If SiCampiX And NoCampiX Then
                        NodoTabella.SetValue(1, ValoreSIParziale)
                    Else
                        NodoTabella.SetValue(1, ValoreSI)
                    End If
                Else
                    If SiCampiX And NoCampiX Then
                        NodoTabella.SetValue(1, ValoreNOParziale)
                    Else
                        NodoTabella.SetValue(1, ValoreNO)
                    End If
                End If
                'Col Editab
                If ValoreNodoPermesso And NodoTabella.Tag(3) Then
                    ' The editable column of the table is qualified only by the fields' editable
                    ' results.
                    If SiSezioniX And NoSezioniX Then
                        NodoTabella.SetValue(2, ValoreSIParziale)
                    Else
                        NodoTabella.SetValue(2, ValoreSI)
                    End If
                Else
                    If SiSezioniX And NoSezioniX Then
                        NodoTabella.SetValue(2, ValoreNOParziale)
                    Else
                        NodoTabella.SetValue(2, ValoreNO)
                    End If
                End If
                'Col Eliminab
                If ValoreNodoPermesso And NodoTabella.Tag(4) Then
                    ' The eliminable column of the table is qualified only by the fields'
                    ' eliminable results.
                    If SiSchemiX And NoSchemiX Then
                        NodoTabella.SetValue(3, ValoreSIParziale)
                    Else
                        NodoTabella.SetValue(3, ValoreSI)
                    End If
                Else
                    If SiSchemiX And NoSchemiX Then
                        NodoTabella.SetValue(3, ValoreNOParziale)
                    Else
                        NodoTabella.SetValue(3, ValoreNO)
                    End If
                End If
                'Col Sync Yours
                If ValoreNodoPermesso And NodoTabella.Tag(5) Then
                    ' The two sync columns depend only on the table's own slots 5 and 6 and have
                    ' no partial state.
                    NodoTabella.SetValue(4, ValoreSI)
                Else
                    NodoTabella.SetValue(4, ValoreNO)
                End If
                'Col Sync Sel
                If ValoreNodoPermesso And NodoTabella.Tag(6) Then
                    ' Column 5 mirrors the syncsel mask in Tag slot 6.
                    NodoTabella.SetValue(5, ValoreSI)
                Else
                    NodoTabella.SetValue(5, ValoreNO)
                End If

                ' The table's script cell is set only when a script group exists; otherwise it
                ' keeps its previous value.
                If Not IsNothing(NodoTabellaScript) Then
                    NodoTabella.SetValue(6, StringaValoreNodoPermesso(SiScriptX, NoScriptX))
                End If

            Next

            ' EndUpdate comes before Refresh so the repaint applies the new values and
            ' NodeCellStyle recolours the cells.
            Albero.EndUpdate()
            Albero.Refresh()

            Cursor = Cursors.Default
        Catch ex As Exception
            ' The catch releases the update lock and restores the cursor, so the tree is not left
            ' frozen, then shows the error.
            Albero.EndUpdate()
            Cursor = Cursors.Default
            MMain.FM.VisualizzaErrore(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Folds two flags into one marker: both set gives ValoreParziale, SI only gives ValoreSI, and
    ''' NO only or neither (for example all children at -1) gives ValoreNO.
    ''' </summary>
    Private Function StringaValoreNodoPermesso(ByVal Si As Boolean, ByVal No As Boolean) As Object
        If Si And No Then
            Return ValoreParziale
        ElseIf Si And Not No Then
            Return ValoreSI
        ElseIf Not Si And No Then
            Return ValoreNO
        ElseIf Not Si And Not No Then
            Return ValoreNO
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' One shared Font instance serves every style event, so no font is created per cell paint.
    ''' </summary>
    Private Shared ReadOnly FontNodoRadice As New Font("Arial", 10, FontStyle.Bold)

    ''' <summary>
    ''' Styles cells during painting: bold for top-level nodes in the label column, and colours for
    ''' the permission columns according to the marker they hold.
    ''' </summary>
    Private Sub Albero_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles Albero.NodeCellStyle
        Dim TestoStyle As Boolean = False
        Dim StringaColoreVisualizzazione As String = ""

        ' In the label column only nodes with no parent get the bold font; every other node keeps
        ' its default look.
        If e.Column.Name = "TreeListColumn1" Then
            If IsNothing(e.Node.ParentNode) Then
                e.Appearance.Font = FontNodoRadice
            Else
                Exit Sub
            End If
        Else
            ' Designer names TreeListColumn2 to TreeListColumn7 map to node value indexes 1 to 6,
            ' the same indexes that AggiornaNodiPermessi writes.
            If e.Column.Name = "TreeListColumn2" Then
                StringaColoreVisualizzazione = e.Node.GetValue(1)
                TestoStyle = True
            End If

            If e.Column.Name = "TreeListColumn3" Then
                StringaColoreVisualizzazione = e.Node.GetValue(2)
                TestoStyle = True
            End If

            If e.Column.Name = "TreeListColumn4" Then
                StringaColoreVisualizzazione = e.Node.GetValue(3)
                TestoStyle = True
            End If

            If e.Column.Name = "TreeListColumn5" Then
                StringaColoreVisualizzazione = e.Node.GetValue(4)
                TestoStyle = True
            End If

            If e.Column.Name = "TreeListColumn6" Then
                StringaColoreVisualizzazione = e.Node.GetValue(5)
                TestoStyle = True
            End If

            If e.Column.Name = "TreeListColumn7" Then
                StringaColoreVisualizzazione = e.Node.GetValue(6)
                TestoStyle = True
            End If

            If TestoStyle Then
                ' Blank cells are greyed; SI and SI-partial are green, NO and NO-partial are red,
                ' and ValoreParziale is yellow-orange. Any other value keeps the default
                ' appearance.
                If StringaColoreVisualizzazione = "" Then
                    e.Appearance.BackColor = Color.FromArgb(240, 240, 240)
                ElseIf StringaColoreVisualizzazione = ValoreSI Or StringaColoreVisualizzazione = ValoreSIParziale Then
                    e.Appearance.BackColor = Color.LightGreen
                    e.Appearance.ForeColor = Color.ForestGreen
                ElseIf StringaColoreVisualizzazione = ValoreNO Or StringaColoreVisualizzazione = ValoreNOParziale Then
                    e.Appearance.BackColor = Color.MistyRose
                    e.Appearance.ForeColor = Color.IndianRed
                ElseIf StringaColoreVisualizzazione = ValoreParziale Then
                    e.Appearance.BackColor = Color.LemonChiffon
                    e.Appearance.ForeColor = Color.DarkOrange
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moving the focus to another user recomputes the tree for that user's categories.
    ''' </summary>
    Private Sub CTabella1_CambioFocusRiga(Tabella As CTabella, Riga As DataRow) Handles CTabella1.CambioFocusRiga
        AggiornaNodiPermessi()
    End Sub

    ''' <summary>
    ''' Only changes to a user-categories field trigger a recompute; edits to other fields are
    ''' ignored here.
    ''' </summary>
    Private Sub CTabella1_CambioValoriTabella(Tabella As CTabella, Campo As CDati.CCampoControllo, Riga As DataRow, CalcolaEspressioni As Boolean) Handles CTabella1.CambioValoriTabella
        If Campo.TipoCampo = CDati.TipoCampo.CategorieUtenti Then
            ' The mask is read from tcategorie, so Campo.ValoreCampoOLD is stored there before
            ' AggiornaNodiPermessi is called.
            Riga("tcategorie") = Campo.ValoreCampoOLD
            AggiornaNodiPermessi()
        End If
    End Sub
End Class
