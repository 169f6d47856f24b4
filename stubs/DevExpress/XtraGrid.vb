' Stand-in for DevExpress.XtraGrid: a grid control hosting a WinForms DataGridView, with file exports.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    ''' <summary>Shows its DataSource through its MainView (a GridView): an auto-filter row on top, the rows below.</summary>
    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        ''' <summary>The handle of the auto-filter row.</summary>
        Friend Const AutoFilterRowHandle As Integer = -999997
        ''' <summary>The handle of no row.</summary>
        Friend Const InvalidRowHandle As Integer = Integer.MinValue

        Friend ReadOnly Filtro As New DataGridView
        Friend ReadOnly Tabella As New GrigliaRighe
        Private mVista As BaseView
        Private mDati As Object

        Public ReadOnly Property ViewCollection As New ViewCollection
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Sub New()
            For Each g In {Tabella, Filtro}
                g.AutoGenerateColumns = False
                g.AllowUserToAddRows = False
                g.AllowUserToDeleteRows = False
                g.BackgroundColor = SystemColors.Window
                g.BorderStyle = BorderStyle.None
                g.RowHeadersWidth = 24
            Next
            Tabella.Dock = DockStyle.Fill
            Filtro.Dock = DockStyle.Top
            Filtro.ColumnHeadersVisible = False
            Filtro.ScrollBars = ScrollBars.None
            Filtro.Visible = False
            Controls.Add(Tabella)
            Controls.Add(Filtro)
            Size = New Size(400, 200)
        End Sub

        ''' <summary>Shown, the grid measures its rows again (they have no height while its form is hidden).</summary>
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If Visible AndAlso TypeOf mVista Is GridView Then CType(mVista, GridView).ApplicaOpzioni()
        End Sub

        ''' <summary>The view that shows the data; set by the designer on both sides.</summary>
        Public Property MainView As BaseView
            Get
                Return mVista
            End Get
            Set(value As BaseView)
                If mVista Is value Then Return
                mVista = value
                If value IsNot Nothing Then
                    If Not ViewCollection.Contains(value) Then ViewCollection.Add(value)
                    value.GridControl = Me
                End If
            End Set
        End Property

        ''' <summary>A DataTable or DataView; the main view shows and edits it.</summary>
        Public Property DataSource As Object
            Get
                Return mDati
            End Get
            Set(value As Object)
                mDati = value
                If mVista Is Nothing Then MainView = New GridView
                DirectCast(mVista, GridView).CaricaDati()
            End Set
        End Property

        Friend ReadOnly Property Vista As GridView
            Get
                Return TryCast(mVista, GridView)
            End Get
        End Property

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, whereas the DevExpress grid holds back
        ''' its initialization work between the two calls, so the designer's order of calls has no
        ''' effect here.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Writes the visible rows and columns as an Excel 2007 workbook.</summary>
        Public Sub ExportToXlsx(percorso As String)
            ' This stub writes the cells itself through NPOI, with only a bold header row and a
            ' date format, and leaves out grouping, summaries and the grid's appearances, which
            ' the DevExpress export passes through its printing system and can carry over.
            EsportaExcel(New NPOI.XSSF.UserModel.XSSFWorkbook, percorso)
        End Sub

        ''' <summary>Writes the visible rows and columns as an Excel 97 workbook.</summary>
        Public Sub ExportToXls(percorso As String)
            EsportaExcel(New NPOI.HSSF.UserModel.HSSFWorkbook, percorso)
        End Sub

        Private Sub EsportaExcel(libro As NPOI.SS.UserModel.IWorkbook, percorso As String)
            Dim v As GridView = Vista
            Dim colonne = v.ColonneVisibili()
            Dim foglio = libro.CreateSheet("Sheet1")
            Dim grassetto = libro.CreateFont()
            grassetto.IsBold = True
            Dim stileTitolo = libro.CreateCellStyle()
            stileTitolo.SetFont(grassetto)
            Dim stileData = libro.CreateCellStyle()
            stileData.DataFormat = libro.CreateDataFormat().GetFormat("dd/mm/yyyy hh:mm")
            Dim titoli = foglio.CreateRow(0)
            For c As Integer = 0 To colonne.Count - 1
                Dim cella = titoli.CreateCell(c)
                cella.SetCellValue(colonne(c).TestoTitolo)
                cella.CellStyle = stileTitolo
            Next
            For r As Integer = 0 To v.RowCount - 1
                Dim riga = foglio.CreateRow(r + 1)
                For c As Integer = 0 To colonne.Count - 1
                    Dim valore As Object = v.GetRowCellValue(r, colonne(c))
                    Dim cella = riga.CreateCell(c)
                    If colonne(c).ColumnEdit Is Nothing AndAlso TypeOf valore Is DateTime Then
                        cella.SetCellValue(CDate(valore))
                        cella.CellStyle = stileData
                    ElseIf colonne(c).ColumnEdit Is Nothing AndAlso (TypeOf valore Is Integer OrElse TypeOf valore Is Long OrElse TypeOf valore Is Short OrElse
                            TypeOf valore Is Double OrElse TypeOf valore Is Single OrElse TypeOf valore Is Decimal OrElse TypeOf valore Is Byte) Then
                        cella.SetCellValue(Convert.ToDouble(valore))
                    ElseIf TypeOf valore Is Boolean Then
                        cella.SetCellValue(CBool(valore))
                    Else
                        cella.SetCellValue(v.GetRowCellDisplayText(r, colonne(c)))
                    End If
                Next
            Next
            For c As Integer = 0 To colonne.Count - 1
                foglio.AutoSizeColumn(c)
            Next
            Using f As New IO.FileStream(percorso, IO.FileMode.Create, IO.FileAccess.Write)
                libro.Write(f)
            End Using
            libro.Close()
        End Sub

        ''' <summary>Writes the visible rows and columns as an HTML table.</summary>
        Public Sub ExportToHtml(percorso As String)
            ' The stub writes a plain table of display texts, without the grid's appearances,
            ' grouping or summaries that the DevExpress HTML export can include.
            Dim v As GridView = Vista
            Dim colonne = v.ColonneVisibili()
            Dim sb As New Text.StringBuilder
            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html><head><meta charset=""utf-8""><style>table{border-collapse:collapse}td,th{border:1px solid #999;padding:2px 6px}</style></head><body>")
            sb.AppendLine("<table>")
            sb.Append("<tr>")
            For Each c In colonne
                sb.Append("<th>").Append(Net.WebUtility.HtmlEncode(c.TestoTitolo)).Append("</th>")
            Next
            sb.AppendLine("</tr>")
            For r As Integer = 0 To v.RowCount - 1
                sb.Append("<tr>")
                For Each c In colonne
                    sb.Append("<td>").Append(Net.WebUtility.HtmlEncode(v.GetRowCellDisplayText(r, c))).Append("</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            IO.File.WriteAllText(percorso, sb.ToString, System.Text.Encoding.UTF8)
        End Sub

        ''' <summary>Writes the visible rows and columns as text, one line per row, cells split by separatore.</summary>
        Public Sub ExportToText(percorso As String, separatore As String)
            Dim v As GridView = Vista
            Dim colonne = v.ColonneVisibili()
            Dim sb As New Text.StringBuilder
            sb.AppendLine(String.Join(separatore, colonne.Select(Function(c) c.TestoTitolo)))
            For r As Integer = 0 To v.RowCount - 1
                Dim riga As Integer = r
                sb.AppendLine(String.Join(separatore, colonne.Select(Function(c) v.GetRowCellDisplayText(riga, c))))
            Next
            IO.File.WriteAllText(percorso, sb.ToString, System.Text.Encoding.UTF8)
        End Sub

        ''' <summary>Writes the visible rows and columns as a PDF table, on as many A4 landscape pages as needed.</summary>
        Public Sub ExportToPdf(percorso As String)
            ' The stub draws the table directly with PDFsharp and shortens long texts with an
            ' ellipsis, whereas the DevExpress PDF export prints the grid through its own printing
            ' system.
            CaratteriPdf.Prepara()
            Dim v As GridView = Vista
            Dim colonne = v.ColonneVisibili()
            Dim doc As New PdfSharp.Pdf.PdfDocument
            Dim carattere As New PdfSharp.Drawing.XFont(CaratteriPdf.Famiglia, 8)
            Dim titolo As New PdfSharp.Drawing.XFont(CaratteriPdf.Famiglia, 8, PdfSharp.Drawing.XFontStyleEx.Bold)
            Const margine As Double = 30, altezza As Double = 14
            Dim pagina As PdfSharp.Pdf.PdfPage = Nothing
            Dim gfx As PdfSharp.Drawing.XGraphics = Nothing
            Dim larghezze(colonne.Count - 1) As Double
            Dim y As Double = 0
            Dim totale As Double = Math.Max(1, colonne.Sum(Function(c) Math.Max(30, c.Width)))
            Dim nuovaPagina = Sub()
                                  If gfx IsNot Nothing Then gfx.Dispose()
                                  pagina = doc.AddPage()
                                  pagina.Orientation = PdfSharp.PageOrientation.Landscape
                                  gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(pagina)
                                  For c As Integer = 0 To colonne.Count - 1
                                      larghezze(c) = (pagina.Width.Point - 2 * margine) * Math.Max(30, colonne(c).Width) / totale
                                  Next
                                  y = margine
                                  Dim x As Double = margine
                                  For c As Integer = 0 To colonne.Count - 1
                                      gfx.DrawRectangle(PdfSharp.Drawing.XPens.Gray, PdfSharp.Drawing.XBrushes.LightGray, x, y, larghezze(c), altezza)
                                      gfx.DrawString(Taglia(gfx, colonne(c).TestoTitolo, titolo, larghezze(c) - 4), titolo, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(x + 2, y, larghezze(c) - 4, altezza), PdfSharp.Drawing.XStringFormats.CenterLeft)
                                      x += larghezze(c)
                                  Next
                                  y += altezza
                              End Sub
            nuovaPagina()
            For r As Integer = 0 To v.RowCount - 1
                If y + altezza > pagina.Height.Point - margine Then nuovaPagina()
                Dim x As Double = margine
                For c As Integer = 0 To colonne.Count - 1
                    gfx.DrawRectangle(PdfSharp.Drawing.XPens.Gray, x, y, larghezze(c), altezza)
                    gfx.DrawString(Taglia(gfx, v.GetRowCellDisplayText(r, colonne(c)), carattere, larghezze(c) - 4), carattere, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(x + 2, y, larghezze(c) - 4, altezza), PdfSharp.Drawing.XStringFormats.CenterLeft)
                    x += larghezze(c)
                Next
                y += altezza
            Next
            gfx.Dispose()
            doc.Save(percorso)
        End Sub

        Private Shared Function Taglia(gfx As PdfSharp.Drawing.XGraphics, testo As String, f As PdfSharp.Drawing.XFont, larghezza As Double) As String
            testo = Replace(Replace(testo, vbCr, " "), vbLf, " ")
            If gfx.MeasureString(testo, f).Width <= larghezza Then Return testo
            Do While testo.Length > 0 AndAlso gfx.MeasureString(testo & "...", f).Width > larghezza
                testo = testo.Substring(0, testo.Length - 1)
            Loop
            Return testo & "..."
        End Function
    End Class

    ''' <summary>
    ''' The grid of the rows, as the grid behaves where Mono's differs: a right click on a selected row keeps the selection
    ''' (Mono's selects that row alone), a Ctrl+click on a cell adds or removes its row (Mono's bound grid selects the row on the
    ''' move of its position, then takes it away again), a click on a row's header focuses that row (Mono's leaves the focus).
    ''' </summary>
    Friend Class GrigliaRighe
        Inherits GrigliaConEditor

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim Colpo As HitTestInfo = HitTest(e.X, e.Y)
            Dim Riga As Integer = Colpo.RowIndex
            Dim Selezione As List(Of DataGridViewRow) = Nothing
            Dim Aggiunta As Boolean = e.Button = MouseButtons.Left AndAlso ModifierKeys = Keys.Control AndAlso Colpo.Type = DataGridViewHitTestType.Cell AndAlso Riga >= 0
            If Aggiunta OrElse (e.Button = MouseButtons.Right AndAlso Riga >= 0 AndAlso Rows(Riga).Selected) Then Selezione = SelectedRows.Cast(Of DataGridViewRow).ToList
            Dim Scelta As Boolean = Riga >= 0 AndAlso Not Rows(Riga).Selected
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left AndAlso Colpo.Type = DataGridViewHitTestType.RowHeader AndAlso Riga >= 0 AndAlso (CurrentCell Is Nothing OrElse CurrentCell.RowIndex <> Riga) Then
                Selezione = SelectedRows.Cast(Of DataGridViewRow).ToList
                Dim Colonna As DataGridViewColumn = If(CurrentCell IsNot Nothing, Columns(CurrentCell.ColumnIndex), Columns.GetFirstColumn(DataGridViewElementStates.Visible))
                If Colonna IsNot Nothing Then CurrentCell = Rows(Riga).Cells(Colonna.Index)
                ClearSelection()
            End If
            If Selezione IsNot Nothing Then Selezione.ForEach(Sub(R) R.Selected = True)
            If Aggiunta Then Rows(Riga).Selected = Scelta
        End Sub
    End Class

    ''' <summary>A grid that hosts an EditorInCella (the rows grid, the vertical grid).</summary>
    Friend Class GrigliaConEditor
        Inherits DataGridView

        ''' <summary>The grid's cell editor: Enter and Escape in it are its own (Mono's grid takes them first as dialog keys).</summary>
        Friend Editor As EditorInCella

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            If Editor IsNot Nothing AndAlso Editor.Aperto AndAlso Editor.Attivo.ContainsFocus AndAlso (keyData = Keys.Enter OrElse keyData = Keys.Escape) Then
                Editor.Tasto(Editor.Attivo, New KeyEventArgs(keyData))
                Return True
            End If
            ' Enter in a cell's own text box ends the edit on its row (Mono's grid moves to the next row first).
            If keyData = Keys.Enter AndAlso IsCurrentCellInEditMode Then
                EndEdit()
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        ''' <summary>The key that opened the cell editor goes into it (Mono's grid hands it to itself).</summary>
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            Dim testo = If(Editor IsNot Nothing AndAlso Editor.Aperto, TryCast(Editor.Attivo, DevExpress.XtraEditors.TextEdit), Nothing)
            If testo IsNot Nothing AndAlso Not Char.IsControl(e.KeyChar) Then
                testo.Digita(e.KeyChar)
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    ''' <summary>The views of a grid control.</summary>
    Public Class ViewCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)
        Public Sub AddRange(viste() As BaseView)
            For Each v In viste
                If Not Contains(v) Then Add(v)
            Next
        End Sub
    End Class

    ''' <summary>Gives PDFsharp the TrueType files of this machine where it has no font finder of its own (not on Windows).</summary>
    Friend Class CaratteriPdf
        Implements PdfSharp.Fonts.IFontResolver

        Friend Const Famiglia As String = "Arial"
        Private Shared ReadOnly File As New Dictionary(Of String, String)

        Friend Shared Sub Prepara()
            SyncLock File
                If PdfSharp.Fonts.GlobalFontSettings.FontResolver IsNot Nothing OrElse Environment.OSVersion.Platform = PlatformID.Win32NT Then Return
                Dim cartelle As New List(Of String) From {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts", "/Library/Fonts"}
                Dim tutti As New List(Of String)
                For Each c In cartelle
                    If c <> "" AndAlso IO.Directory.Exists(c) Then tutti.AddRange(IO.Directory.GetFiles(c, "*.ttf", IO.SearchOption.AllDirectories))
                Next
                Dim scegli = Function(nomi() As String) As String
                                 For Each n In nomi
                                     Dim f = tutti.FirstOrDefault(Function(p) String.Equals(IO.Path.GetFileName(p), n, StringComparison.OrdinalIgnoreCase))
                                     If f IsNot Nothing Then Return f
                                 Next
                                 Return tutti.FirstOrDefault()
                             End Function
                File("R") = scegli({"arial.ttf", "DejaVuSans.ttf", "LiberationSans-Regular.ttf", "NotoSans-Regular.ttf"})
                File("B") = scegli({"arialbd.ttf", "DejaVuSans-Bold.ttf", "LiberationSans-Bold.ttf", "NotoSans-Bold.ttf"})
                If File("R") Is Nothing Then Throw New IO.FileNotFoundException("No TrueType font found for the PDF export.")
                PdfSharp.Fonts.GlobalFontSettings.FontResolver = New CaratteriPdf
            End SyncLock
        End Sub

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            Return New PdfSharp.Fonts.FontResolverInfo(If(bold, "B", "R"))
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Return IO.File.ReadAllBytes(If(File(faceName), File("R")))
        End Function
    End Class

    ''' <summary>Opens a repository item's editor over one cell of a DataGridView and gives its value back when it closes.</summary>
    Friend Class EditorInCella
        Private ReadOnly Griglia As DataGridView
        Private ReadOnly Conferma As Action(Of Integer, Integer, Object)
        Private Editor As DevExpress.XtraEditors.BaseEdit
        Private Riga, Colonna As Integer

        Friend Sub New(griglia As DataGridView, conferma As Action(Of Integer, Integer, Object))
            Me.Griglia = griglia
            Me.Conferma = conferma
            If TypeOf griglia Is GrigliaConEditor Then DirectCast(griglia, GrigliaConEditor).Editor = Me
            AddHandler griglia.Scroll, Sub(s, e) Chiudi(True)
            AddHandler griglia.ColumnWidthChanged, Sub(s, e) Chiudi(True)
        End Sub

        Friend ReadOnly Property Aperto As Boolean
            Get
                Return Editor IsNot Nothing
            End Get
        End Property

        ''' <summary>The editor now open (Nothing when none).</summary>
        Friend ReadOnly Property Attivo As DevExpress.XtraEditors.BaseEdit
            Get
                Return Editor
            End Get
        End Property

        Friend Sub Apri(item As RepositoryItem, riga As Integer, colonna As Integer, valore As Object)
            Chiudi(True)
            Me.Riga = riga
            Me.Colonna = colonna
            Dim ed = item.CreateEditor()
            ed.Bounds = Griglia.GetCellDisplayRectangle(colonna, riga, False)
            ed.EditValue = If(IsDBNull(valore), Nothing, valore)
            AddHandler ed.KeyDown, AddressOf Tasto
            AddHandler ed.Leave, Sub(s, e) Chiudi(True)
            Editor = ed
            Griglia.Controls.Add(ed)
            ed.Focus()
        End Sub

        Friend Sub Tasto(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                Chiudi(True)
                Griglia.Focus()
            ElseIf e.KeyCode = Keys.Escape Then
                Chiudi(False)
                Griglia.Focus()
            End If
        End Sub

        ''' <summary>Closes the editor; salva hands its value to the grid.</summary>
        Friend Sub Chiudi(salva As Boolean)
            Dim ed = Editor
            If ed Is Nothing Then Return
            Editor = Nothing
            Dim valore As Object = ed.EditValue
            Griglia.Controls.Remove(ed)
            ed.Dispose()
            If salva Then Conferma(Riga, Colonna, valore)
        End Sub
    End Class

End Namespace
