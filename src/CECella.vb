''' <summary>
''' Holds a list of field controls (Controlli) and stacks them vertically in an inner table panel.
''' Allinea rebuilds that panel's rows from the list. Each control gets a fixed or proportional
''' height, and margins that double at the outer edges of the surrounding row and tab. It therefore
''' needs each control's Cella.Riga, that row's LA panel and, when present, TABPadre set beforehand.
''' Mouse presses on the cell's picture box either ask Dettaglio to build the cell menu or open a
''' row-editing box in a drop-down.
''' </summary>
Friend Class CECella
    Public Controlli As New List(Of IECampo)
    Public Dettaglio As CEDettaglio = Nothing
    Public Riga As CERiga = Nothing

    ''' <summary>
    ''' The getter reads only the first panel, while the setter paints both so they stay matched.
    ''' </summary>
    Public Property ColoreSfondo As Color
        Get
            Return TableLayoutPanel1.BackColor
        End Get
        Set(value As Color)
            TableLayoutPanel1.BackColor = value
            TableLayoutPanel2.BackColor = value
        End Set
    End Property

    Private _TabPadre As CEDettaglio.CETab

    Public Property TabPadre() As CEDettaglio.CETab
        Get
            Return _TabPadre
        End Get
        Set(ByVal Valore As CEDettaglio.CETab)
            _TabPadre = Valore
        End Set
    End Property

    Private _LAPadre As TableLayoutPanel = Nothing

    Public Property LAPadre() As TableLayoutPanel
        Get
            Return _LAPadre
        End Get
        Set(ByVal Valore As TableLayoutPanel)
            _LAPadre = Valore
        End Set
    End Property

    Private _IndiceColonna As Integer = 0

    Public Property IndiceColonna As Integer
        Get
            Return _IndiceColonna
        End Get
        Set(ByVal value As Integer)
            _IndiceColonna = value
        End Set
    End Property

    Public Sub Allinea()
        ' Count is used as a Boolean, so an empty list leaves the panel untouched.
        If Me.Controlli.Count Then
            Dim DimensioneVI As Single
            Dim DimensioneVT As Integer
            DimensioneVT = GapControlloH * 2
            DimensioneVI = Me.Height / Me.Controlli.Count - GapControlloH - DimensioneVT / Me.Controlli.Count
            ' Styles and count are reset first so that each pass adds one row, and the index
            ' returned by RowStyles.Add becomes that control's row.
            Me.TableLayoutPanel2.RowStyles.Clear()
            Me.TableLayoutPanel2.RowCount = 0

            For Each obj In Me.Controlli

                Dim i = 0
                ' An AltezzaControllo of -1 means no fixed height: the row takes a 100 percent
                ' share, split evenly with any other percent rows.
                If obj.AltezzaControllo <> -1 Then
                    i = Me.TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Absolute, obj.AltezzaControllo))
                Else
                    i = Me.TableLayoutPanel2.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                End If
                Me.TableLayoutPanel2.RowCount += 1
                Me.TableLayoutPanel2.Controls.Add(obj, 0, i)

                Dim GapH = GapControlloH
                Dim GapI = GapControlloH
                Dim GapD = GapControlloW
                Dim GapS = GapControlloW


                ' Outer edges of the grid get doubled gaps: with GapControlloH at 3, the first
                ' control of row 0 gets a top margin of 6, every other control 3.
                If (obj.Cella.Riga.IndiceRiga = 0) And (obj.Equals(Me.Controlli.Item(0))) Then
                    GapH = GapControlloH * 2
                End If

                If Not IsNothing(obj.Cella.Riga.TABPadre) Then
                    If (obj.Cella.Riga.IndiceRiga = obj.Cella.Riga.TABPadre.Righe.Count - 1) And (obj.Equals(Me.Controlli.Item(Me.Controlli.Count - 1))) Then
                        GapI = GapControlloH * 2
                    End If
                Else
                    ' Without a parent tab, the last control of any cell counts as the bottom
                    ' edge.
                    If obj.Equals(Me.Controlli.Item(Me.Controlli.Count - 1)) Then GapI = GapControlloH * 2
                End If

                If obj.Cella.IndiceColonna = 0 Then
                    GapS = GapControlloW * 2
                End If

                ' The right edge is judged against the column count of the row's LA panel.
                If obj.Cella.IndiceColonna = (obj.Cella.Riga.LA.ColumnCount - 1) Then
                    GapD = GapControlloW * 2
                End If

                obj.Margini = New Padding(GapS, GapH, GapD, GapI)
                obj.DockC = DockStyle.Fill
                obj.Ridimensiona()

            Next
        End If
    End Sub


    Private Sub PictureBox3_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseDown
        If e.Button = MouseButtons.Left Then
            Dettaglio.CreaMenuCella(Me)
        End If
        If e.Button = MouseButtons.Right Then

            Dim f As New CBoxEditaRiga
            f.Cella = Me
            Dim oTDDContainer As New ToolStripDropDown
            oTDDContainer.BackColor = Color.White
            f.Contenitore = oTDDContainer
            Dim oTSCH As New ToolStripControlHost(f)
            oTDDContainer.Items.Add(oTSCH)
            ' Subtracting the box width places its right edge at the cursor.
            f.Contenitore.Show(New System.Drawing.Point(MousePosition.X - f.Width, MousePosition.Y))

        End If
    End Sub
End Class
