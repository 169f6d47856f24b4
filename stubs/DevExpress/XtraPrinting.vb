' Stand-in for DevExpress printing links (DevExpress.XtraPrinting): a preview window showing what the link was given.
Imports System.ComponentModel

Namespace DevExpress.XtraPrinting

    Public Class PrintingSystem
        Inherits Component
    End Class

    ''' <summary>Prints a control: its table (a DataSource holding a DataTable) or its text, between the header and footer.</summary>
    Public Class PrintableComponentLink
        Inherits Component

        Private _Documento As AnteprimaDocumento

        Public Sub New(ps As PrintingSystem)
            PrintingSystem = ps
        End Sub

        Public ReadOnly Property PrintingSystem As PrintingSystem
        Public Property Margins As New System.Drawing.Printing.Margins(100, 100, 100, 100)
        Public Property Landscape As Boolean
        Public Property PaperKind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.A4
        Public Property Component As Object
        Public Property RtfReportHeader As String = ""
        Public Property RtfReportFooter As String = ""

        ''' <summary>Takes a snapshot of the component, the header and the footer.</summary>
        Public Sub CreateDocument(Optional buildPagesInBackground As Boolean = False)
            ' The buildPagesInBackground argument is ignored and no pages are laid out; only a
            ' copy of the table or the control's text is kept. Margins and PaperKind therefore
            ' have no effect in this stub, and Landscape only sizes the window, whereas DevExpress
            ' uses them to paginate.
            _Documento = New AnteprimaDocumento With {.Intestazione = RtfReportHeader, .PiePagina = RtfReportFooter}
            If Component Is Nothing Then Return
            Dim pDati = Component.GetType().GetProperty("DataSource")
            Dim dati As Object = If(pDati Is Nothing, Nothing, pDati.GetValue(Component, Nothing))
            If TypeOf dati Is DataTable Then
                _Documento.Tabella = CType(dati, DataTable).Copy()
            ElseIf TypeOf dati Is DataView Then
                _Documento.Tabella = CType(dati, DataView).ToTable()
            ElseIf TypeOf Component Is Control Then
                _Documento.Testo = CType(Component, Control).Text
            Else
                _Documento.Testo = Component.ToString()
            End If
        End Sub

        ''' <summary>Shows the preview window; the argument is the look and feel of the caller.</summary>
        Public Sub ShowPreview(Optional lookAndFeel As Object = Nothing)
            ' The look-and-feel argument is ignored, and the window opens modeless with no print
            ' or export commands, unlike the DevExpress preview.
            If _Documento Is Nothing Then CreateDocument()
            Dim f = _Documento.CreaFinestra(Landscape)
            f.Show()
        End Sub
    End Class

    ''' <summary>The content a preview window shows: header, table or text, footer.</summary>
    Friend Class AnteprimaDocumento
        Public Intestazione As String = ""
        Public PiePagina As String = ""
        Public Tabella As DataTable
        Public Testo As String

        Private Shared Function Riquadro(testo As String) As Control
            Dim r As New RichTextBox With {.ReadOnly = True, .Dock = DockStyle.Top, .Height = 60, .BorderStyle = BorderStyle.None, .BackColor = Color.White}
            If testo IsNot Nothing AndAlso testo.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal) Then
                Try
                    r.Rtf = testo
                Catch ex As ArgumentException
                    r.Text = testo
                End Try
            Else
                r.Text = If(testo, "")
            End If
            Return r
        End Function

        Public Function CreaFinestra(orizzontale As Boolean) As Form
            Dim f As New Form With {.Text = "Preview", .StartPosition = FormStartPosition.CenterScreen,
                                    .Size = If(orizzontale, New Size(1000, 700), New Size(760, 900)), .BackColor = Color.White}
            Dim corpo As Control
            If Tabella IsNot Nothing Then
                corpo = New DataGridView With {.DataSource = Tabella, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                               .BackgroundColor = Color.White, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells}
            Else
                corpo = New TextBox With {.Multiline = True, .ReadOnly = True, .BackColor = Color.White, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Text = If(Testo, ""),
                                          .Font = New Font(FontFamily.GenericMonospace, 9)}
            End If
            corpo.Dock = DockStyle.Fill
            Dim piede = Riquadro(PiePagina)
            piede.Dock = DockStyle.Bottom
            f.Controls.Add(corpo)
            f.Controls.Add(piede)
            f.Controls.Add(Riquadro(Intestazione))
            Return f
        End Function
    End Class

End Namespace
