' Stand-in for DevExpress reports (DevExpress.XtraReports.UI): reads the bands and named controls of an XML layout and previews them.
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Inherits Component

        Public ReadOnly Property Bands As New List(Of Band)
        Public Property DataSource As Object
        Friend Name As String = ""
        Friend Documento As DevExpress.XtraPrinting.AnteprimaDocumento

        ''' <summary>Loads a layout saved as XML: every element whose ControlType names a band is a band,
        ''' every other element with a ControlType inside it is one of its controls.</summary>
        Public Shared Function FromFile(path As String, loadState As Boolean) As XtraReport
            ' loadState is ignored, and only XML layouts can be read, because XDocument.Load
            ' throws on the code-based layouts DevExpress also accepts. Only Name and Text
            ' attributes are kept, so sizes, positions and data bindings are lost.
            Dim doc = XDocument.Load(path)
            Dim rep As New XtraReport With {.Name = If(CStr(doc.Root.Attribute("Name")), IO.Path.GetFileNameWithoutExtension(path))}
            For Each el In doc.Root.Descendants()
                Dim tipo = CStr(el.Attribute("ControlType"))
                If tipo IsNot Nothing AndAlso tipo.EndsWith("Band", StringComparison.OrdinalIgnoreCase) Then
                    Dim b As New Band With {.Name = If(CStr(el.Attribute("Name")), ""), .Tipo = tipo}
                    For Each c In el.Descendants().Where(Function(x) x.Attribute("ControlType") IsNot Nothing)
                        If c.Ancestors().FirstOrDefault(Function(a) a.Attribute("ControlType") IsNot Nothing) Is el Then
                            b.Controls.Add(New XRControl With {.Name = If(CStr(c.Attribute("Name")), ""), .Text = If(CStr(c.Attribute("Text")), "")})
                        End If
                    Next
                    rep.Bands.Add(b)
                End If
            Next
            Return rep
        End Function

        ''' <summary>Builds the pages' text: each band's control texts, the detail band once for each data row
        ''' with [field] replaced by the row's value.</summary>
        Public Sub CreateDocument()
            Dim righe As New List(Of DataRow)
            If TypeOf DataSource Is DataTable Then
                righe.AddRange(CType(DataSource, DataTable).Rows.Cast(Of DataRow)())
            ElseIf TypeOf DataSource Is DataView Then
                righe.AddRange(CType(DataSource, DataView).Cast(Of DataRowView)().Select(Function(v) v.Row))
            End If
            Dim sb As New StringBuilder
            For Each b In Bands
                If b.Tipo.IndexOf("Detail", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    For Each r In righe
                        sb.AppendLine(String.Join("  ", b.Controls.Select(Function(c) Sostituisci(c.Text, r))))
                    Next
                Else
                    For Each c In b.Controls
                        sb.AppendLine(Sostituisci(c.Text, Nothing))
                    Next
                End If
            Next
            Documento = New DevExpress.XtraPrinting.AnteprimaDocumento With {.Testo = sb.ToString(), .Intestazione = Name}
        End Sub

        Private Shared Function Sostituisci(testo As String, riga As DataRow) As String
            If riga Is Nothing Then Return testo
            ' Only [field] placeholders in control text are filled in; DevExpress expressions and
            ' bindings are not evaluated, and a name with no matching column stays as written.
            Return Regex.Replace(testo, "\[([^\]]+)\]", Function(m)
                                                          Dim nome = m.Groups(1).Value
                                                          If riga.Table.Columns.Contains(nome) Then Return Convert.ToString(riga(nome))
                                                          Return m.Value
                                                      End Function)
        End Function
    End Class

    Public Class Band
        Friend Name As String = ""
        Friend Tipo As String = ""
        Public ReadOnly Property Controls As New List(Of XRControl)
    End Class

    Public Class XRControl
        Public Property Name As String = ""
        Friend Text As String = ""
    End Class

    Public Class ReportPrintTool
        Implements IDisposable

        Private ReadOnly _Report As XtraReport

        Public Sub New(report As XtraReport)
            _Report = report
        End Sub

        Public Sub ShowPreviewDialog()
            If _Report.Documento Is Nothing Then _Report.CreateDocument()
            Using f = _Report.Documento.CreaFinestra(False)
                f.ShowDialog()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
