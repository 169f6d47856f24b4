' Helpers shared by the rest of the class: e-mail template popups filled from the so_mails table,
' bcrypt password hashing, color and font conversion to and from serializable forms, placeholder
' extraction from expressions, grid export and grid layout capture, DBNull defaults, numeric
' timestamps, SQL date literals, permission bit checks and small string conversions. The e-mail
' methods share the popup menu of MMain.FM. They always reset it, add one blank entry plus one
' entry per template, then add the collected buttons and show the menu. PremoBottonePOPDettaglio
' later reads the parameter array attached to each entry. Timestamps use a yyyyMMddHHmmss digit
' layout stored in a Double, and NumToTid reverses it.
Imports System.Data.SqlClient
Imports DevExpress.XtraPrinting.Drawing
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars.Ribbon.Customization.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Spreadsheet
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.Office.PInvoke.Win32
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports org.apache.poi.ss.formula.atp
Imports MoonSharp.Interpreter
Imports DevExpress.XtraRichEdit.Export
Imports TXTextControl.DocumentServer.PDF
Imports DevExpress.Utils
Imports TXTextControl.Windows.Forms
Imports System.Globalization
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports ModernOpenApi
Imports System.Net.Http
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports modplus.Classes.SystemModule
Imports BizApi.ClientSDK.Resources
Imports doneres
Imports DevExpress.XtraPivotGrid
Imports System.Net.Sockets
Imports TXTextControl
Imports Microsoft.VisualBasic.FileIO
Imports Ionic.Zip
Imports BCrypt.Net
Imports Newtonsoft.Json.Linq
Imports TXTextControl.Server
Imports Risorse = Zenrerex.My.Resources.Resources

Partial Friend Class CPocketSell

    ''' <summary>
    ''' Returns True once a popup has been opened, not when a mail has been sent. An empty or
    ''' Nothing address fails with a message but leaves CodiceErrore unset.
    ''' </summary>
    Public Function InviaEmailBaseDaDettaglio(ByVal NomeTabella As String, Email As String, Dettaglio As IDettaglio, ByRef errore As CErrore) As Boolean
        errore.Reset()
        If Email = "" Then
            errore.MessaggioErrore = TR("NOADDRESSMAIL")
            Return False
        End If

        Try
            ' Reads the non-deleted templates bound to the table, ordered by name. CONVAP doubles
            ' any apostrophe in the table name so it fits the quoted literal.
            Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_mails WHERE tablename='" & CONVAP(NomeTabella) & "' AND eli=0 ORDER by mailname")
            If T.Rows.Count = 0 Then
                ' With no templates, a plain mail window opens with only the recipient filled in.
                Dim cMail As New CInviaMail
                cMail.AddRecipientTo(Email)
                cMail.SendMailPopup("", "")
            Else
                MMain.FM.ResettaPopMenu()
                ' The blank entry's tag is {Dettaglio, action code, empty address, Nothing}.
                ' Template entries use the same four slots but carry the address and the template
                ' data.
                AddHandler MMain.FM.AggiungiVocePopMenu(TR("EMPTY2"), {Dettaglio, "INVIAMAILTEMPLATE", "", Nothing}, Risorse.inbox32b, True).ItemClick, AddressOf PremoBottonePOPDettaglio

                For Each Riga As DataRow In T.Rows
                    ' Slot order is name, gguid, mailwindows. Slot 0 also becomes the menu
                    ' caption.
                    Dim Parametro() = {Riga("mailname"), Riga("gguid"), Riga("mailwindows")}
                    AddHandler MMain.FM.AggiungiVocePopMenu(Parametro(0), {Dettaglio, "INVIAMAILTEMPLATE", Email, Parametro}, Risorse.inbox32b, True).ItemClick, AddressOf PremoBottonePOPDettaglio
                Next

                ' The menu is shown only if buttons were collected, at the current mouse position.
                If MMain.FM.BottoniMenuPop.Count > 0 Then
                    MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
                    MMain.FM.PM.ShowPopup(Control.MousePosition)
                End If
            End If
            T = Nothing
        Catch ex As Exception
            errore.CodiceErrore = "E115"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Works like InviaEmailBaseDaDettaglio, but uses action code INVIAMAILTEMPLATERIGA. It leaves
    ''' the detail slot Nothing and adds the DataRow as a fifth tag element. Here the blank entry
    ''' also carries the address, and failures report E116 instead of E115.
    ''' </summary>
    Public Function InviaEmailBaseDaRiga(ByVal NomeTabella As String, Email As String, Riga As DataRow, ByRef errore As CErrore) As Boolean
        errore.Reset()
        If Email = "" Then
            errore.MessaggioErrore = TR("NOADDRESSMAIL")
            Return False
        End If

        Try
            Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_mails WHERE tablename='" & CONVAP(NomeTabella) & "' AND eli=0 ORDER by mailname")
            If T.Rows.Count = 0 Then
                Dim cMail As New CInviaMail
                cMail.AddRecipientTo(Email)
                cMail.SendMailPopup("", "")
            Else
                MMain.FM.ResettaPopMenu()
                AddHandler MMain.FM.AggiungiVocePopMenu(TR("EMPTY2"), {Nothing, "INVIAMAILTEMPLATERIGA", Email, Nothing, Riga}, Risorse.inbox32b, True).ItemClick, AddressOf PremoBottonePOPDettaglio

                For Each RigaTemplate As DataRow In T.Rows
                    Dim Parametro() = {RigaTemplate("mailname"), RigaTemplate("gguid"), RigaTemplate("mailwindows")}
                    AddHandler MMain.FM.AggiungiVocePopMenu(Parametro(0), {Nothing, "INVIAMAILTEMPLATERIGA", Email, Parametro, Riga}, Risorse.inbox32b, True).ItemClick, AddressOf PremoBottonePOPDettaglio
                Next

                If MMain.FM.BottoniMenuPop.Count > 0 Then
                    MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
                    MMain.FM.PM.ShowPopup(Control.MousePosition)
                End If
            End If
            T = Nothing
        Catch ex As Exception
            errore.CodiceErrore = "E116"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Each call makes a bcrypt string that embeds its own random salt and cost, so hashing the
    ''' same password twice gives different text. Check passwords with ControllaPassWordPHP, not by
    ''' comparing strings. An empty string means hashing threw.
    ''' </summary>
    Public Function ConvertiPassWordPHP(       PassWordInChiaro As String) As String
        Try
            Dim passwordHash As String = BCrypt.Net.BCrypt.HashString(PassWordInChiaro)

            Return passwordHash
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Verify reads the salt and cost from the stored hash. A malformed hash throws and is caught,
    ''' so False means either a wrong password or an unusable hash.
    ''' </summary>
    Public Function ControllaPassWordPHP(       PassWordInChiaro As String, PassWordHash As String) As Boolean
        Try
            Dim isMatch As Boolean = BCrypt.Net.BCrypt.Verify(PassWordInChiaro, PassWordHash)

            Return isMatch
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the integer as 32-bit ARGB; for example -16777216 (0xFF000000) is opaque black. It
    ''' pairs with the overload below, so a color survives a round trip through an integer column.
    ''' </summary>
    Public Function COLORE(ByVal Intero As Integer) As Color
        Try
            Return Color.FromArgb(Intero)
        Catch ex As Exception
            Return Color.Black
        End Try
    End Function

    Public Function COLORE(ByVal Valore As Color) As Integer
        Return Valore.ToArgb
    End Function

    ''' <summary>
    ''' Expects keys F (family), S (size) and flags B, I, ST, U, the layout the overload below
    ''' writes. The flags are summed as Bold=1, Italic=2, Underline=4, Strikeout=8, matching
    ''' FontStyle. B and U true give 5, Bold or Underline. A missing key yields Nothing from Item,
    ''' so the call throws and the caller must handle it.
    ''' </summary>
    Public Function CARATTERE(ByVal Font As JObject) As Font
        Dim Stile As Integer = 0
        If Font.Item("B").ToObject(Of Boolean) = True Then
            Stile += 1
        End If
        If Font.Item("I").ToObject(Of Boolean) = True Then
            Stile += 2
        End If
        If Font.Item("ST").ToObject(Of Boolean) = True Then
            Stile += 8
        End If
        If Font.Item("U").ToObject(Of Boolean) = True Then
            Stile += 4
        End If
        Dim SB As FontStyle = Stile
        Return New Font(Font.Item("F").ToString, Font.Item("S").ToObject(Of Single), SB)
    End Function


    ''' <summary>
    ''' Inverse of the JObject overload. Serialized to JSON, this dictionary can be read back by it
    ''' unchanged.
    ''' </summary>
    Public Function CARATTERE(ByVal Font As Font) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"F", Font.Name},
                                {"S", Font.Size},
                                {"B", Font.Bold},
                                {"I", Font.Italic},
                                {"ST", Font.Strikeout},
                                {"U", Font.Underline}}
    End Function


    ''' <summary>
    ''' Each trigger value must expose an "sql" entry. Duplicates are removed only within one
    ''' trigger's SQL, so a field used by two triggers appears twice.
    ''' </summary>
    Public Function EstraiCampiDaTrigger(Trigger As Dictionary(Of String, Object)) As List(Of String)
        Dim ListaTrigger As New List(Of String)
        Dim ListaCampi As New List(Of String)

        If Trigger.Count = 0 Then
            Return ListaCampi
        End If

        ListaTrigger = New List(Of String)(Trigger.Keys)

        For Each k As String In ListaTrigger
            Dim Condizione As List(Of String) = EstraiListaCondizioni(Trigger(k)("sql").ToString)
            For Each c As String In Condizione
                ListaCampi.Add(c)
            Next
        Next
        Return ListaCampi
    End Function


    ''' <summary>
    ''' Lets the user pick a path, then chooses the export format from the chosen file's extension.
    ''' Returns False on cancel, on unknown extension (E117) or on any exception (E118).
    ''' </summary>
    Public Function EsportaGriglia(ByVal Griglia As DevExpress.XtraGrid.GridControl, ByRef errore As CErrore, Optional ByVal NomeFile As String = "Griglia") As Boolean
        errore.Reset()

        Try

            Dim P As New SaveFileDialog
            P.Filter = TR("TYPEEXPORTGRID")
            ' The package format is offered when the user is not SuperU, or is an administrator,
            ' or in debug mode.
            If NT.SuperU = False Or NT.Sistema.Amministratore = True Or DebugMode Then
                ' Substitutes the lower-cased package extension for every *n*. An extension abc
                ' would append "|abc file (*.abc)|*.abc" to the filter.
                P.Filter &= Replace("|*n* file (*.*n*)|*.*n*", "*n*", LCase(MMain.EstensionePacchetto))
            End If

            P.Title = TR("SELECTFILENAME")
            P.CheckPathExists = True
            P.FileName = NT.Sistema.NomeSistema & "_" & NT.RimpiazzaCaratteriNomeFile(NomeFile)
            Dim DP As DialogResult = P.ShowDialog

            ' Cancelling returns False without setting an error code, so callers can tell it apart
            ' from a failure.
            If P.FileName = "" Or DP <> DialogResult.OK Then
                Return False
            End If

            Select Case UCase(SmontaPercorso(P.FileName).EstensioneFile)

                Case "XLSX"

                    Griglia.ExportToXlsx(P.FileName)

                Case "XLS"

                    Griglia.ExportToXls(P.FileName)

                Case "HTML"

                    Griglia.ExportToHtml(P.FileName)

                Case "PDF"

                    Griglia.ExportToPdf(P.FileName)

                Case "CSV"

                    ' CSV output uses a semicolon as the column separator.
                    Griglia.ExportToText(P.FileName, ";")

                ' This case is tested after the fixed ones, so a package extension equal to one of
                ' them would never be reached.
                Case UCase(MMain.EstensionePacchetto)

                    ' The grid must be bound directly to a DataTable. Any other source makes the
                    ' cast throw and ends in E118.
                    Dim DT As DataTable = CType(Griglia.DataSource, DataTable)

                    Dim _Property As New Dictionary(Of String, Object)
                    Dim J As New JObject
                    ' The header object travels under the "data" key beside the extracted rows.
                    ' TEMPLATE is written as 0.
                    J.Add("SEED", NT.Sistema.Seme)
                    J.Add("SSEED", CInt(MMain.SuperSEME))

                    J.Add("TEMPLATE", CType(0, Integer))
                    _Property.Add("data", J)

                    Dim cSincro As New CSincro
                    ' A Nothing result means extraction failed, and the method stops without
                    ' writing a file.
                    Dim RisultatoRighe As List(Of Object) = cSincro.Estrai_RigheXSynBOX(Sistema, DT, DT.TableName, errore, Nothing, Nothing)
                    If IsNothing(RisultatoRighe) Then Return False

                    _Property.Add("sync_box", RisultatoRighe)

                    ' The JSON has the shape {"data": header, "sync_box": rows}. It is staged in
                    ' the temp folder as estrazione.txt before being zipped.
                    Dim out As String = JsonConvert.SerializeObject(_Property)
                    If System.IO.File.Exists(NT.PercorsoTemp & "estrazione.txt") Then System.IO.File.Delete(NT.PercorsoTemp & "estrazione.txt")
                    System.IO.File.WriteAllText(NT.PercorsoTemp & "estrazione.txt", out)

                    Using zip2 As ZipFile = New ZipFile
                        ' The empty directory argument puts the text file at the root of the
                        ' archive.
                        zip2.AddFile(NT.PercorsoTemp & "estrazione.txt", "")

                        zip2.Password = "ZIP_PASSWORD_PLACEHOLDER"
                        zip2.Save(P.FileName)
                    End Using

                Case Else

                    errore.CodiceErrore = "E117"
                    errore.MessaggioErrore = TR("UNKNOWNEXPORTTYPE")
                    Return False

            End Select

            Return True

        Catch ex As Exception
            errore.CodiceErrore = "E118"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Each JObject must carry an "exp" entry. As with triggers, duplicates are removed per
    ''' expression only.
    ''' </summary>
    Public Function EstraiCampiDaEspressioni(Espressioni As List(Of JObject)) As List(Of String)
        Dim ListaCampi As New List(Of String)

        For Each e As JObject In Espressioni
            Dim ListaCondizioni = EstraiListaCondizioni(e("exp").ToString)
            For Each S As String In ListaCondizioni
                ListaCampi.Add(S)
            Next
        Next
        Return ListaCampi
    End Function

    ''' <summary>
    ''' Captures a grid view's layout as AW (1 or 0 for column auto-width), HR (row height) and CO.
    ''' CO is the list of column dictionaries, ordered by VisibleIndex.
    ''' </summary>
    Public Function EstraiParametriTabellaSchema(ByVal VistaGriglia As DevExpress.XtraGrid.Views.Grid.GridView) As Dictionary(Of String, Object)
        Dim DizionarioGriglia As Dictionary(Of String, Object)
        DizionarioGriglia = New Dictionary(Of String, Object)

        If VistaGriglia.OptionsView.ColumnAutoWidth Then
            DizionarioGriglia.Add("AW", 1)
        Else
            DizionarioGriglia.Add("AW", 0)
        End If

        DizionarioGriglia.Add("HR", VistaGriglia.RowHeight)

        ' Slot 0 is left empty and columns are stored from index 1. The sort and output loops
        ' therefore start at 1.
        Dim col(0) As DevExpress.XtraGrid.Columns.GridColumn
        For Each C As DevExpress.XtraGrid.Columns.GridColumn In VistaGriglia.Columns
            Dim S As Integer = UBound(col) + 1
            ReDim Preserve col(S)
            col(S) = C
        Next

        ' Swapping whenever col(S) is below col(I), over every pair, leaves the array in ascending
        ' VisibleIndex order. Hidden columns have index -1, so they come first: indices 2, -1, 0
        ' end as -1, 0, 2.
        For S As Integer = 1 To UBound(col)
            For I As Integer = 1 To UBound(col)
                If col(S).VisibleIndex < col(I).VisibleIndex Then
                    Dim TMP = col(S)
                    col(S) = col(I)
                    col(I) = TMP
                End If
            Next
        Next

        Dim ListaColonne As New List(Of Dictionary(Of String, Object))

        For S As Integer = 1 To UBound(col)
            Dim Colonna As New Dictionary(Of String, Object)
            Colonna.Add("VI", col(S).VisibleIndex)
            Colonna.Add("W", col(S).Width)
            ' Colors are stored as ARGB integers and the font as the F/S/B/I/ST/U dictionary, so
            ' COLORE and CARATTERE can rebuild them.
            Colonna.Add("CT", NT.COLORE(col(S).AppearanceCell.ForeColor))
            Colonna.Add("CS", NT.COLORE(col(S).AppearanceCell.BackColor))
            Colonna.Add("F", NT.CARATTERE(col(S).AppearanceCell.Font))
            ' NC is written only when the column tag is a CCampo or CCampoControllo. Readers must
            ' allow it to be missing.
            If TypeOf col(S).Tag Is CDati.CCampo Then
                Colonna.Add("NC", CType(col(S).Tag, CDati.CCampo).NomeCampo)
            ElseIf TypeOf col(S).Tag Is CDati.CCampoControllo Then
                Colonna.Add("NC", CType(col(S).Tag, CDati.CCampoControllo).NomeCampo)
            End If
            ListaColonne.Add(Colonna)
        Next
        DizionarioGriglia.Add("CO", ListaColonne)

        Return DizionarioGriglia
    End Function

    ''' <summary>
    ''' Returns each distinct placeholder with its delimiters, in order of first appearance. Empty
    ''' input gives an empty list.
    ''' </summary>
    Public Function EstraiListaCondizioni(ByVal Stringa As String) As List(Of String)
        Dim L As New List(Of String)
        If Stringa = "" Then Return L

        Dim LavoraStringa As String = Stringa

        ' Adds a space between back-to-back tokens, so [A][B] becomes [A] [B] before matching.
        LavoraStringa = Replace(LavoraStringa, "][", "] [")
        LavoraStringa = Replace(LavoraStringa, "}{", "} {")

        ' A token starts with $, [ or {, continues with letters, digits, _ . #, and ends at ] or }
        ' or a word boundary. "[PRICE]*{qty}+$x" yields "[PRICE]", "{qty}" and "$x".
        Dim rx As New System.Text.RegularExpressions.Regex("[$\[\{][a-zA-Z0-9_.#]+(?:\]|\}|\b)")
        Dim Match = rx.Match(LavoraStringa)

        While Match.Success
            If Not L.Contains(Match.Value) Then
                L.Add(Match.Value)
            End If
            ' Removes every copy of the match, so the next search moves on to a different token.
            ' Contains still blocks a repeat if a removal happens to join text into an earlier
            ' token.
            LavoraStringa = Replace(LavoraStringa, Match.Value, "")
            Match = rx.Match(LavoraStringa)
        End While
        Return L
    End Function
    ''' <summary>
    ''' Keys are the placeholders and values start as Nothing. The list is already de-duplicated, so
    ''' Add cannot hit a duplicate key.
    ''' </summary>
    Public Function EstraiDizionarioCondizioni(ByVal Stringa As String) As Dictionary(Of String, String)
        Dim l As List(Of String) = EstraiListaCondizioni(Stringa)
        Dim D As New Dictionary(Of String, String)

        For Each S As String In l
            D.Add(S, Nothing)
        Next

        Return D
    End Function

    ''' <summary>
    ''' Only DBNull is replaced, here by 0. Nothing and any other value pass through unchanged, as
    ''' in the two checks below.
    ''' </summary>
    Public Function CheckValueDBNull(ByVal Value As Object) As Object
        If IsDBNull(Value) Then
            Return 0
        Else
            Return Value
        End If
    End Function
    Public Function CheckDateDBNull(ByVal Value As Object) As Object
        If IsDBNull(Value) Then
            Return New Date(1900, 1, 1)
        Else
            Return Value
        End If
    End Function
    Public Function CheckStringDBNull(ByVal Value As Object) As Object
        If IsDBNull(Value) Then
            Return ""
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Builds the 14-digit yyyyMMddHHmmss text and converts it to Double, which holds 14 digits
    ''' exactly. An unset date (Nothing) is replaced by local Now and written back through ByRef.
    ''' NTID uses UTC instead.
    ''' </summary>
    Public Function TidToNum(ByRef Data As Date) As Double
        If Data = Nothing Then Data = Now()
        Dim AAAA As String = Format(Year(Data), "0000")
        Dim MM As String = Format(Month(Data), "00")
        Dim GG As String = Format(Data, "dd")
        Dim hh As String = Format(Hour(Data), "00")
        Dim mm1 As String = Format(Minute(Data), "00")
        Dim ss As String = Format(Second(Data), "00")
        Return AAAA & MM & GG & hh & mm1 & ss
    End Function

    ''' <summary>
    ''' Cuts the number's digits back into year, month, day, hour, minute and second at fixed
    ''' positions. An invalid date returns the current UTC time, or Nothing (DateTime.MinValue) when
    ''' RitornaErrore is True.
    ''' </summary>
    Public Function NumToTid(DataNumero As Double, Optional RitornaErrore As Boolean = False) As Date
        Dim Data As String = DataNumero

        Dim AAAA As String = Left(Data, 4)
        Dim MM As String = Mid(Data, 5, 2)
        Dim GG As String = Mid(Data, 7, 2)
        Dim HH As String = Mid(Data, 9, 2)
        Dim mm1 As String = Mid(Data, 11, 2)
        Dim ss As String = Mid(Data, 13, 2)
        Try
            Return New Date(AAAA, MM, GG, HH, mm1, ss)
        Catch ex As Exception
            If Not RitornaErrore Then Return ORA() Else Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Strips [ ] { } so a token from EstraiListaCondizioni becomes a bare name, for example
    ''' "[PRICE]" becomes "PRICE".
    ''' </summary>
    Public Function NPAR(Valore As String) As String
        Valore = Replace(Valore, "[", "")
        Valore = Replace(Valore, "]", "")
        Valore = Replace(Valore, "{", "")
        Valore = Replace(Valore, "}", "")
        ' Guards a Nothing result so callers always get a string.
        If IsNothing(Valore) Then Valore = ""
        Return Valore
    End Function

    ''' <summary>
    ''' Access gets a #MM/dd/yyyy HH:mm:ss# literal in invariant culture. SQL Server gets 'yyyyMMdd
    ''' HH:mm:ss'. Any other database type gets an empty string the caller must handle.
    ''' </summary>
    Public Function NDATASQL(ByVal Data As DateTime, ByVal TipoDB As CDati.TipoDataBase) As String
        If TipoDB = CDati.TipoDataBase.Access Then
            Return " #" & Data.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "# "
        ElseIf TipoDB = CDati.TipoDataBase.SQLServer Then
            ' The space inside "yyyyMMdd " separates the date from the time part.
            Return " '" & Format(Data, "yyyyMMdd ") _
                & Format(Data.Hour, "00") & ":" _
                & Format(Data.Minute, "00") & ":" _
                & Format(Data.Second, "00") & "'"
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns a copy with lower-cased keys. If two keys differ only by case, Add throws and the
    ''' original dictionary is returned as is.
    ''' </summary>
    Public Function NLOWKDIR(ByVal Dizionario As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim ListaChiavi As List(Of String) = New List(Of String)(Dizionario.Keys)
        Try


            Dim Dizionario2 As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            For Each Chiave As String In ListaChiavi
                Dizionario2.Add(LCase(Chiave), Dizionario(Chiave))
            Next

            Return Dizionario2
        Catch ex As Exception
            Return Dizionario
        End Try
    End Function
    ''' <summary>
    ''' Unlike NDATASQL, the database type comes from Sistema. Without a Sistema it falls back to
    ''' the Access #...# form with year-first ordering.
    ''' </summary>
    Public Function NDATA(ByVal Data As DateTime) As String
        If IsNothing(Sistema) Then
            Return " #" & Format(Data, "yyyy-MM-dd HH:mm:ss") & "# "

        Else
            If Sistema.TipoDB = CDati.TipoDataBase.Access Then
                Return " #" & Format(Data, "yyyy-MM-dd HH:mm:ss") & "# "
            ElseIf Sistema.TipoDB = CDati.TipoDataBase.SQLServer Then
                Return " '" & Format(Data, "yyyyMMdd HH:mm:ss") & "' "
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Same digit layout as TidToNum, but from ORA, so the timestamp is UTC.
    ''' </summary>
    Public Function NTID() As Double
        Dim Data As DateTime = ORA()
        If Data = Nothing Then Data = Now()
        Dim AAAA As String = Format(Year(Data), "0000")
        Dim MM As String = Format(Month(Data), "00")
        Dim GG As String = Format(Data, "dd")
        Dim hh As String = Format(Hour(Data), "00")
        Dim mm1 As String = Format(Minute(Data), "00")
        Dim ss As String = Format(Second(Data), "00")
        Return AAAA & MM & GG & hh & mm1 & ss
    End Function

    ''' <summary>
    ''' Converts local Now to UTC with the machine's current time-zone rules.
    ''' </summary>
    Public Function ORA() As DateTime
        Return TimeZone.CurrentTimeZone.ToUniversalTime(Now)
    End Function

    ''' <summary>
    ''' Permission is a bit mask ANDed with the user category. Permission 6 with category 4 gives 4,
    ''' so True; with category 1 it gives 0, so False. A zero permission is always refused.
    ''' </summary>
    Public Function NPER(ByVal Permesso As Double, ByVal Sistema As CSistema) As Boolean
        If Permesso = 0 Then Return False
        If ((Permesso And Sistema.CategoriaUtente) <> 0) Then Return True Else Return False
    End Function
    Public Function NPER(ByVal Permesso As Double) As Boolean
        If Permesso = 0 Then Return False
        ' With no system loaded, any nonzero permission is granted.
        If IsNothing(NT.Sistema) Then Return True
        If ((Permesso And NT.Sistema.CategoriaUtente) <> 0) Then Return True Else Return False
    End Function
    Public Function NPER(ByVal Permesso As Double, ByVal CategoriaUtente As Double) As Boolean
        If Permesso = 0 Then Return False
        If ((Permesso And CategoriaUtente) <> 0) Then Return True Else Return False
    End Function


    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, for example it's
    ''' becomes it''s.
    ''' </summary>
    Public Function CONVAP(ByVal Valore As String) As String
        Return Replace(Valore, "'", "''")
    End Function
    Public Function CONVBO(ByVal Valore As Integer) As Boolean
        If Valore <> 0 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Only the exact text "1" is True; "true" or "-1" give False.
    ''' </summary>
    Public Function CONVBO(ByVal Valore As String) As Boolean
        If Valore = "1" Then Return True Else Return False
    End Function
    Public Function CONVBO(ByVal Valore As Boolean) As Integer
        If Valore = True Then Return 1 Else Return 0
    End Function
    ''' <summary>
    ''' Truncates or right-pads with spaces to exactly Spazi characters. "abc" with 5 runs the loop
    ''' for 3 and 4, giving "abc  ".
    ''' </summary>
    Public Function StringaConSpazi(ByVal Stringa As String, ByVal Spazi As Integer) As String
        Dim S As String = Mid(Stringa, 1, Spazi)
        For I As Integer = Len(S) To Spazi - 1
            S &= " "
        Next
        Return S
    End Function
    ''' <summary>
    ''' Degrees to radians: 180 gives π.
    ''' </summary>
    Public Function RAD(ByVal Angolo As Double) As Double
        Return (Angolo * Math.PI) / 180
    End Function

    ''' <summary>
    ''' Formats with the current culture, then turns commas into dots so decimal-comma cultures
    ''' still give a dot decimal, for example 3,5 becomes "3.5".
    ''' </summary>
    Public Function CONVI(ByVal Valore As Double) As String
        Return Replace(Valore.ToString, ",", ".")
    End Function

    ''' <summary>
    ''' Plain pass-through to _Localita with no checks.
    ''' </summary>
    Public Property Localita As String
        Get
            Return _Localita
        End Get
        Set(value As String)
            _Localita = value
        End Set
    End Property

End Class
