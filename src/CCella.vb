''' <summary>
''' Stacks the cell's field controls vertically in its inner TableLayoutPanel, one row per control,
''' and gives each control margins based on where the cell sits in the grid. Allinea clears and
''' rebuilds the rows, so it should run after Controlli is filled. It reads each control's Cella,
''' Riga, TABPadre and LA, so those must already be set. Gaps on the outer edges of the grid are
''' doubled.
''' </summary>
Class CCella
    Public Property TABPadre As CDettaglio.CTab = Nothing
    Public Controlli As New List(Of IControlloCampo)
    Public Dettaglio As CDettaglio = Nothing
    Public Riga As CRiga = Nothing
    ''' <summary>
    ''' Background color is stored only on the inner panel, not in a separate field.
    ''' </summary>
    Public Property ColoreSfondo As Color
        Get
            Return TableLayoutPanel2.BackColor
        End Get
        Set(value As Color)
            TableLayoutPanel2.BackColor = value
        End Set
    End Property
    Public Property LAPadre As TableLayoutPanel = Nothing
    Public Property IndiceColonna As Integer = 0

    Public Sub Allinea()
        ' An empty list returns early and leaves the existing rows untouched.
        If Controlli.Count = 0 Then
            Exit Sub
        End If
        Me.TableLayoutPanel2.RowStyles.Clear()
        Me.TableLayoutPanel2.RowCount = 0
        For Each Controllo In Controlli
            Dim IndiceRiga As Integer = 0
            ' A height of -1 gives a 100 percent row, so several such controls share the leftover
            ' height.
            If Controllo.AltezzaControllo <> -1 Then
                IndiceRiga = Me.TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, Controllo.AltezzaControllo))
            Else
                IndiceRiga = Me.TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            End If
            Me.TableLayoutPanel2.RowCount += 1
            Me.TableLayoutPanel2.Controls.Add(Controllo, 0, IndiceRiga)
            Dim MTop As Integer = GapControlloH
            Dim MBottom As Integer = GapControlloH
            Dim MRight As Integer = GapControlloW
            Dim MLeft As Integer = GapControlloW
            ' Only the first control of row 0 gets a doubled top margin; with GapControlloH = 3
            ' the top margin becomes 6.
            If Controllo.Cella.Riga.IndiceRiga = 0 And Controllo.Equals(Controlli(0)) Then
                MTop = GapControlloH * 2
            End If
            ' Without a TABPadre, the last control of every cell gets a doubled bottom margin, not
            ' just the one in the last row.
            If Not IsNothing(Controllo.Cella.Riga.TABPadre) Then
                If Controllo.Cella.Riga.IndiceRiga = Controllo.Cella.Riga.TABPadre.Righe.Count - 1 And Controllo.Equals(Controlli(Controlli.Count - 1)) Then
                    MBottom = GapControlloH * 2
                End If
            Else
                If Controllo.Equals(Controlli(Controlli.Count - 1)) Then MBottom = GapControlloH * 2
            End If
            If Controllo.Cella.IndiceColonna = 0 Then
                MLeft = GapControlloW * 2
            End If
            If Controllo.Cella.IndiceColonna = Controllo.Cella.Riga.LA.ColumnCount - 1 Then
                MRight = GapControlloW * 2
            End If
            Controllo.Margini = New Padding(MLeft, MTop, MRight, MBottom)
            Controllo.DockC = DockStyle.Fill
        Next
    End Sub
End Class
