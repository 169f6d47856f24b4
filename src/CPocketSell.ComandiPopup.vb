' Handles clicks on popup-menu items attached to record details and grid tables. Each item's Tag
' holds the detail at index 0, a command key at index 1 and command-specific arguments from index
' 2 on, and PremoBottonePOPDettaglio dispatches on that key. The commands edit selected grid rows,
' copy, cut and paste rows, create reminders, send mail, run compiled or Lua scripts, and
' duplicate, print, archive, trash, delete, or save and close a record. Most branches show
' failures on the main form FM and stop, with the class-level Errore object carrying the message
' back from the helper calls. Each branch first stores a step number in cont, so an unexpected
' exception is reported with code E137 followed by that number.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports NCalc
Imports DevExpress.Map
Imports DevExpress.XtraMap
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSpreadsheet
Imports MoonSharp.Interpreter
Imports TXTextControl
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraLayout
Imports System.Windows.Forms
Imports System.Data
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.iCalendar
Imports System.Math
Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.WinForms
Imports FastColoredTextBoxNS
Imports System.Xml
Imports System.Xml.Serialization

Partial Friend Class CPocketSell


    ''' <summary>
    ''' Reads the Tag to pick a command and its arguments. Tag(0) and Tag(1) are read for every
    ''' command, even commands that ignore the detail, so a Tag that is too short or of another type
    ''' ends in the catch.
    ''' </summary>
    Public Sub PremoBottonePOPDettaglio(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Breadcrumb for the catch block. Each branch overwrites it first. It stays "0" for
        ' failures before dispatch and for the GUIDA branch, which never sets it.
        Dim cont As String = "0"

        Try
            ' Det is Nothing for commands raised from tables without a detail; the reminder
            ' branches test it before using it.
            Dim Det As IDettaglio = e.Item.Tag(0)
            Select Case e.Item.Tag(1)

                Case "GUIDA"
                    ' Tag(2) is escaped before Process.Start so that characters such as spaces
                    ' reach the shell as percent codes.
                    Process.Start(Uri.EscapeUriString(e.Item.Tag(2)))
                Case "MOD_AUMENTAPER"
                    cont = "1"
                    Dim Tab As CTabella = e.Item.Tag(3)
                    Dim riga As JObject = e.Item.Tag(2)
                    ' An empty answer cancels the command with no change. Replacing the comma with
                    ' a dot makes "10,5" and "10.5" give the same token.
                    Dim Testo As String = CINPUT(NT.TR("MODPPER"), "", False)
                    If Testo = "" Then Exit Sub
                    Testo = Replace(Testo, ",", ".")
                    If Not IsNumeric(Testo) Then Exit Sub
                    ' The column to edit is named by the CPMOD entry of the JSON settings in
                    ' Tag(2), passed through NPAR.
                    Dim NomeColonna As String = NPAR(riga("CPMOD").ToString)

                    ' GetSelectedRows returns grid handles. With nothing selected, UBound is -1,
                    ' so the loop is skipped but the recalculation below still runs.
                    Dim selX() As Integer = Tab.VistaGriglia.GetSelectedRows()
                    Dim i As Integer
                    For i = 0 To UBound(selX)
                        Dim R As System.Data.DataRow = Tab.VistaGriglia.GetDataRow(selX(i))
                        ' GetDataRow returns Nothing for handles with no data row, such as group
                        ' rows. Deleted rows are skipped because reading their fields throws.
                        If IsNothing(R) Then
                            Continue For
                        End If
                        If R.RowState = DataRowState.Deleted Then
                            Continue For
                        End If

                        ' No value is computed here; a token is appended for the expression
                        ' recalculation to apply. Example: "abc" with input 10,5 becomes "abc
                        ' PP10.5", and an empty cell becomes "PP10.5" because Trim drops the
                        ' leading space. Repeated use stacks tokens.
                        R(NomeColonna) = Trim(R(NomeColonna) & " PP" & Testo)
                        ' Sets the NN flag column on every row this loop changes.
                        R("NN") = True
                    Next
                    ' Recalculation runs once after the loop, so all edited rows are evaluated
                    ' together. A failure is only shown; the edits already written to the rows
                    ' stay.
                    If Not Tab.ForzaRicalcoloEspressioni(Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "MOD_DIMINUISCIPER"
                    cont = "2"
                    Dim Tab As CTabella = e.Item.Tag(3)
                    Dim riga As JObject = e.Item.Tag(2)
                    Dim Testo As String = CINPUT(NT.TR("MODMPER"), "", False)
                    If Testo = "" Then Exit Sub
                    Testo = Replace(Testo, ",", ".")
                    If Not IsNumeric(Testo) Then Exit Sub
                    Dim NomeColonna As String = NPAR(riga("CPMOD").ToString)

                    Dim selX() As Integer = Tab.VistaGriglia.GetSelectedRows()
                    Dim i As Integer
                    For i = 0 To UBound(selX)
                        Dim R As System.Data.DataRow = Tab.VistaGriglia.GetDataRow(selX(i))
                        If IsNothing(R) Then
                            Continue For
                        End If
                        If R.RowState = DataRowState.Deleted Then
                            Continue For
                        End If

                        ' Same flow as the increase branch, but with a PM token. For example,
                        ' input 3 on a cell holding "PP10.5" gives "PP10.5 PM3".
                        R(NomeColonna) = Trim(R(NomeColonna) & " PM" & Testo)
                        R("NN") = True
                    Next
                    If Not Tab.ForzaRicalcoloEspressioni(Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "MOD_AZZERA"
                    cont = "3"
                    ' Only an explicit No cancels; any other answer goes on to change the selected
                    ' rows.
                    Dim Risposta As FMessaggio.TipoMessaggio = CBOX(NT.TR("MODZERO"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK")
                    If Risposta = FMessaggio.TipoMessaggio.No Then Exit Sub
                    Dim Tab As CTabella = e.Item.Tag(3)
                    Dim riga As JObject = e.Item.Tag(2)

                    Dim NomeColonna As String = NPAR(riga("CPMOD").ToString)
                    Dim selX() As Integer = Tab.VistaGriglia.GetSelectedRows()
                    Dim i As Integer
                    For i = 0 To UBound(selX)
                        Dim R As System.Data.DataRow = Tab.VistaGriglia.GetDataRow(selX(i))
                        If IsNothing(R) Then
                            Continue For
                        End If
                        If R.RowState = DataRowState.Deleted Then
                            Continue For
                        End If
                        ' Appends a VV0 token after any tokens already present, so earlier PP and
                        ' PM tokens stay in the cell.
                        R(NomeColonna) = Trim(R(NomeColonna) & " VV0")
                        R("NN") = True
                    Next
                    If Not Tab.ForzaRicalcoloEspressioni(Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "MOD_RESET"
                    cont = "4"
                    Dim Risposta As FMessaggio.TipoMessaggio = CBOX(NT.TR("MODRESET"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK")
                    If Risposta = FMessaggio.TipoMessaggio.No Then Exit Sub
                    Dim Tab As CTabella = e.Item.Tag(3)
                    Dim riga As JObject = e.Item.Tag(2)

                    Dim NomeColonna As String = NPAR(riga("CPMOD").ToString)
                    Dim selX() As Integer = Tab.VistaGriglia.GetSelectedRows()
                    Dim i As Integer
                    For i = 0 To UBound(selX)
                        Dim R As System.Data.DataRow = Tab.VistaGriglia.GetDataRow(selX(i))
                        If IsNothing(R) Then
                            Continue For
                        End If
                        If R.RowState = DataRowState.Deleted Then
                            Continue For
                        End If
                        ' Unlike the other three MOD commands, this clears the column entirely and
                        ' removes every token they added.
                        R(NomeColonna) = ""
                        R("NN") = True
                    Next
                    If Not Tab.ForzaRicalcoloEspressioni(Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "PASSSAABASIC"
                    cont = "5"
                    FM.UpgradeVersione(False)
                Case "INSERISCIRIGA"
                    cont = "6"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not InserisciRiga(Tabella, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                ' The commands ending in 2 use the generic copy and paste helpers; the others use
                ' CopiaRigheTabella and IncollaRigheTabella. In both pairs, the Boolean True turns
                ' copy into cut.
                Case "COPIARIGHETABELLA2"
                    cont = "7"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not CopiaRigheTabellaGenerica(Tabella, False, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "TAGLIARIGHETABELLA2"
                    cont = "8"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not CopiaRigheTabellaGenerica(Tabella, True, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "INCOLLARIGHETABELLA2"
                    cont = "9"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not IncollaRigheTabellaGenerica(Tabella, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "COPIARIGHETABELLA"
                    cont = "10"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not CopiaRigheTabella(Tabella, False, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "TAGLIARIGHETABELLA"
                    cont = "11"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not CopiaRigheTabella(Tabella, True, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "INCOLLARIGHETABELLA"
                    cont = "12"
                    Dim Tabella As CTabella = e.Item.Tag(2)
                    If Not IncollaRigheTabella(Tabella, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                Case "PROMEMORIATABELLA"
                    cont = "13"
                    ' Tag(2) is the parent table, Tag(3) the source data row and Tag(4) the row
                    ' holding the stored notification.
                    Dim TabellaPadre As CTabella = e.Item.Tag(2)
                    Dim R As System.Data.DataRow = e.Item.Tag(3)
                    Dim RigaNotifica As System.Data.DataRow = e.Item.Tag(4)
                    Dim Psell As FPromemoria
                    Dim Notifica As CDati.CNotifica
                    Psell = New FPromemoria
                    Psell.Tabella = TabellaPadre
                    ' CreaCNotifica returns Nothing on failure, and the dialog is never opened in
                    ' that case.
                    Notifica = DB.CreaCNotifica(RigaNotifica, Errore)
                    If IsNothing(Notifica) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    Psell.Notifica = Notifica
                    ' The dialog is modal. Nothing is saved unless it reports PromemoriaCorretto.
                    Psell.ShowDialog()
                    If Psell.PromemoriaCorretto = False Then Exit Sub
                    ' When a detail is present, the title and description typed in the dialog are
                    ' replaced with text built from the notification templates and the values of
                    ' row R.
                    If Not IsNothing(Det) Then
                        Psell.Notifica.Titolo = DB.CreaAbbinamenti(NT.Sistema, TabellaPadre, R, Psell.Notifica.TemplateTitolo)
                        Psell.Notifica.Descrizione = DB.CreaAbbinamenti(NT.Sistema, TabellaPadre, R, Psell.Notifica.TemplateDescrizione)

                    End If
                    ' Saves first and refreshes the notification list only after the save
                    ' succeeds.
                    If Not DB.SalvaNotifica(NT.Sistema, Psell.Notifica, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If Not IsNothing(FM) Then
                        FM.AggiornaNotifiche()
                    End If
                Case "NUOVOPTABELLA"
                    cont = "14"
                    Dim TabellaPadre As CTabella = e.Item.Tag(2)
                    Dim R As System.Data.DataRow = e.Item.Tag(3)
                    Dim Psell As FPromemoria
                    Psell = New FPromemoria
                    Psell.TabellaPadre = TabellaPadre.NomeTabella
                    Psell.Dettaglio = Nothing
                    Psell.Tabella = TabellaPadre
                    ' Tag(4) is an optional JSON object that pre-fills the dialog. CDATA, CTITLE
                    ' and CDESC must each be present, because ToString on a missing key throws and
                    ' ends in the catch with code E137-14.
                    If Not IsNothing(e.Item.Tag(4)) Then
                        Dim json As Newtonsoft.Json.Linq.JObject = e.Item.Tag(4)
                        Psell.CapoData = json("CDATA").ToString
                        Psell.Titolo = json("CTITLE").ToString
                        Psell.Descrizione = json("CDESC").ToString
                    End If

                    Psell.ShowDialog()
                    If Psell.PromemoriaCorretto = False Then Exit Sub
                    If Not IsNothing(Det) Then
                        Psell.Notifica.Titolo = DB.CreaAbbinamenti(NT.Sistema, TabellaPadre, R, Psell.Notifica.TemplateTitolo)
                        Psell.Notifica.Descrizione = DB.CreaAbbinamenti(NT.Sistema, TabellaPadre, R, Psell.Notifica.TemplateDescrizione)

                    End If
                    If Not DB.SalvaNotifica(Sistema, Psell.Notifica, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If Not IsNothing(FM) Then
                        FM.AggiornaNotifiche()
                    End If
                Case "ELIMINARIGHEDETTAGLIO"
                    cont = "15"
                    Dim Tab As CTabella = e.Item.Tag(2)
                    Dim Riga As System.Data.DataRow = e.Item.Tag(3)
                    ' Riga is read from Tag(3) but is not passed on; EliminaRighe is called on the
                    ' table with no arguments.
                    Tab.EliminaRighe()
                Case "TOOLTABELLA"
                    cont = "16"
                    ' Tag(2) is itself indexed, and its element 1 holds the tool. The local
                    ' CZenrerex.CError hides the class-level Errore inside this branch and reports
                    ' through Message; the catch block still uses the class-level object.
                    Dim ToolV As IToolE = e.Item.Tag(2)(1)
                    Dim Errore As New CZenrerex.CError
                    Dim TV As New CZenrerex.CTableView
                    TV.Tabella = e.Item.Tag(3)
                    ' The table is wrapped in a CTableView and handed to the tool with no row
                    ' (Nothing).
                    If Not ToolV.ExecuteTableRow(TV, Nothing, Errore) Then
                        FM.VisualizzaErrore(Errore.Message)
                        Exit Sub
                    End If

                Case "TOOL"
                    cont = "17"
                    Dim ToolV As IToolE = e.Item.Tag(2)(1)
                    Dim Errore As New CZenrerex.CError
                    Dim D As New CZenrerex.CDetail
                    D.Dettaglio = Det
                    ' The detail is wrapped in a CDetail, the form ExecuteDetail expects.
                    If Not ToolV.ExecuteDetail(D, Errore) Then
                        FM.VisualizzaErrore(Errore.Message)
                        Exit Sub
                    End If
                Case "INVIAMAILTEMPLATERIGA"
                    cont = "18"
                    ' The mail commands use the whole Tag array: index 2 is the recipient and
                    ' index 3 the template, where Nothing means a blank mail. The row variant also
                    ' passes index 4 as the template's data source.
                    Dim IV As Object() = e.Item.Tag
                    If IsNothing(IV(3)) Then
                        Dim mailat As New CInviaMail
                        mailat.AddRecipientTo(IV(2))
                        mailat.SendMailPopup("", "")
                    Else
                        Dim mailat As New CInviaMail
                        mailat.AddRecipientTo(IV(2))
                        ' The generated array supplies its first and second elements as the two
                        ' text arguments of SendMailPopup.
                        Dim V As Object() = NT.GeneraTemplateMail(IV(4), IV(3), Errore)
                        mailat.SendMailPopup(V(0), V(1))
                    End If

                Case "INVIAMAILTEMPLATE"
                    cont = "19"
                    Dim IV As Object() = e.Item.Tag
                    If IsNothing(IV(3)) Then
                        Dim mailat As New CInviaMail
                        mailat.AddRecipientTo(IV(2))
                        mailat.SendMailPopup("", "")
                    Else
                        Dim mailat As New CInviaMail
                        mailat.AddRecipientTo(IV(2))
                        ' Same as the row variant, except the template is filled from the current
                        ' detail Det.
                        Dim V As Object() = GeneraTemplateMail(Det, IV(3), Errore)
                        mailat.SendMailPopup(V(0), V(1))
                    End If

                Case "INVIAMAIL"
                    cont = "20"
                    Dim mailat As New CInviaMail
                    mailat.AddRecipientTo(e.Item.Tag(2))
                    mailat.SendMailPopup("", "")
                Case "SCRIPTTABELLALUA"
                    cont = "21"

                    Dim Script As CLUA.CScriptLUA = CType(e.Item.Tag(2), CLUA.CScriptLUA)
                    Dim Tab As CTabella = e.Item.Tag(3)
                    ' Uses the focused row only, not the selection. R is Nothing when no data row
                    ' has focus.
                    Dim R As DataRow = Tab.VistaGriglia.GetDataRow(Tab.VistaGriglia.FocusedRowHandle)


                    ' The script's "datarow" and "tableview" globals must already hold these
                    ' wrapper objects. They are rebound on every run so the script sees the
                    ' current row and table. A missing or differently typed global makes
                    ' DirectCast throw, which ends with code E137-21.
                    DirectCast(Script.Script.Globals("datarow"), CLUA.DataRow).Riga = R
                    DirectCast(Script.Script.Globals("tableview"), CLUA.TableView).Tabella = Tab
                    If Not LUA.Esegui(Script, Errore, False) Then
                        ' Errors are shown on the table's own detail when it has one, otherwise on
                        ' the main form.
                        If Not IsNothing(Tab.Dettaglio) Then
                            Tab.Dettaglio.VisualizzaErrore(Errore.MessaggioErrore)
                        Else
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                        End If
                    End If
                Case "SCRIPTTABELLA"
                    cont = "22"
                    Dim IV As Object() = e.Item.Tag(2)
                    Dim Tab As CTabella = e.Item.Tag(3)
                    Dim R As DataRow = Tab.VistaGriglia.GetDataRow(Tab.VistaGriglia.FocusedRowHandle)
                    ' IV is an Object array, so Execute on IV(3) is bound late and resolved at run
                    ' time from the actual object.
                    If IV(3).Execute(FM, NT, DB, Tab, R, Errore) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                Case "SCRIPTLUA"
                    cont = "23"

                    Dim Script As CLUA.CScriptLUA = CType(e.Item.Tag(2), CLUA.CScriptLUA)
                    ' Binds the "dataview" global to Det before running, so Det must not be
                    ' Nothing for this command.
                    DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Det
                    ' The wait cursor is restored on both the failure path and the success path
                    ' below.
                    FM.Cursor = Cursors.WaitCursor
                    If Not LUA.Esegui(Script, Errore, False) Then
                        Det.VisualizzaErrore(Errore.MessaggioErrore)
                        FM.Cursor = Cursors.Default
                        Exit Sub
                    End If
                    FM.Cursor = Cursors.Default

                Case "SCRIPT"
                    cont = "24"
                    Dim IV As Object() = e.Item.Tag(2)
                    If IV(3).Execute(FM, NT, DB, Det, Errore) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If

                Case "COMMENTI"
                    cont = "25"
                    ' Opens a modal comment chooser with the JSON comment settings from Tag(2) and
                    ' the table from Tag(3).
                    Dim Form As FSceltaCommenti = New FSceltaCommenti
                    Dim Tabella As CTabella = e.Item.Tag(3)
                    Form.Tabella = Tabella
                    Dim J As JObject = e.Item.Tag(2)
                    Form.Commento = J
                    Form.ShowDialog()
                Case "AGGIORNAESPRESSIONI"
                    MsgBox("Da Fare")
                    cont = "26"
                Case "DUPLICA"
                    cont = "27"
                    Dim Par As Object() = e.Item.Tag(2)
                    ' The second element of the Tag(2) array is passed to DuplicaDettaglio as pk,
                    ' together with Tag(3).
                    Dim pk As String = Par(1)
                    Dim Nuovo As IDettaglio = DuplicaDettaglio(Det, pk, e.Item.Tag(3), Errore)
                    If IsNothing(Nuovo) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    ' The copy's expressions are recalculated before it is shown; a failure stops
                    ' before the copy is added to the UI.
                    If Not NT.ForzaRicalcoloEspressioni(Nuovo, Errore, True) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    ' The two type tests are independent. In each, the label is set to
                    ' EtichettaNuovo only after the copy has been added to its container.
                    If TypeOf Nuovo Is CDettaglioMobile Then
                        Dim Ma As CDettaglioMobile = Nuovo

                        FM.AggiungiDettaglioMobile(Ma, Errore, False)
                        Ma.Etichetta = Ma.TabellaDB.EtichettaNuovo
                    End If
                    If TypeOf Nuovo Is CDettaglio Then
                        Dim Sc As CDettaglio = Nuovo
                        FM.AggiungiDettaglioSchema(Sc, FM.ContenitoreTAB.SelectedTabPage, Errore)
                        Sc.Etichetta = Sc.TabellaDB.EtichettaNuovo
                        ' The previous-tab link is copied only when the source is also a
                        ' CDettaglio.
                        If TypeOf Det Is CDettaglio Then
                            Sc.TABPrecedente = Det.TABPrecedente
                        End If
                    End If
                Case "PROMEMORIA"
                    cont = "28"
                    Det.VisualizzaPromemoria()
                Case "STAMPA"
                    cont = "29"
                    ' Scripts are looked up by the table name, a hyphen and the script type. The
                    ' compiled and the Lua print hooks both run before the document is built, and
                    ' any failure stops with no preview.
                    If NT.Sistema.IndiceScript.ContainsKey(Det.NomeTabella & "-" & TipoScript.S10_EsecuzioneStampa) Then
                        Dim S As IScript = NT.Sistema.IndiceScript(Det.NomeTabella & "-" & TipoScript.S10_EsecuzioneStampa)
                        If S.Execute(FM, NT, DB, Det, Errore) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If

                    If NT.Sistema.IndiceScriptLUA.ContainsKey(Det.NomeTabella & "-" & TipoScript.S10_EsecuzioneStampa) Then


                        ' IndiceScriptLUA holds a list per key. Each script is bound to Det and
                        ' run in turn, stopping at the first failure.
                        For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA(Det.NomeTabella & "-" & TipoScript.S10_EsecuzioneStampa)

                            DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Det
                            If Not LUA.Esegui(Script, Errore, True) Then
                                FM.VisualizzaErrore(Errore.MessaggioErrore)
                                Exit Sub

                            End If
                        Next
                    End If

                    Dim VS As New Dictionary(Of String, Object)
                    ' Builds the document from Tag(2) and the detail with an empty VS dictionary.
                    ' A result of Nothing means failure, and Errore holds the reason.
                    Dim St As TXTextControl.TextControl = New CStampa().Stampa(NT.Sistema, e.Item.Tag(2), Det, VS, False, Errore, True)

                    If IsNothing(St) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If

                    Dim elCampi_trovateEmail As New List(Of String)
                    ' Copies the keys into a list first, then keeps only the fields whose type is
                    ' Email.
                    Dim chiavi As New List(Of String)(Det.ElencoCampi.Keys)
                    For Each c As String In chiavi
                        If Det.ElencoCampi(c).TipoCampo = CDati.TipoCampo.Email Then
                            elCampi_trovateEmail.Add(c)
                        End If
                    Next c

                    Dim listaMailSuggerite As New List(Of String)
                    For Each c As String In elCampi_trovateEmail
                        ' Only non-empty email values become suggestions; with none, the preview
                        ' gets an empty list.
                        If Det.ElencoCampi(c)(False) <> "" Then
                            listaMailSuggerite.Add(Det.ElencoCampi(c)(False))
                        End If
                    Next c

                    ' The send-mail hooks run after the document is built but before the preview
                    ' opens. A failure discards the document and shows no preview.
                    If NT.Sistema.IndiceScript.ContainsKey(Det.NomeTabella & "-" & TipoScript.S11_InvioStampaMail) Then
                        Dim S As IScript = NT.Sistema.IndiceScript(Det.NomeTabella & "-" & TipoScript.S11_InvioStampaMail)
                        If S.Execute(FM, NT, DB, Det, Errore) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If
                    If NT.Sistema.IndiceScriptLUA.ContainsKey(Det.NomeTabella & "-" & TipoScript.S11_InvioStampaMail) Then

                        For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA(Det.NomeTabella & "-" & TipoScript.S11_InvioStampaMail)
                            DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Det
                            If Not LUA.Esegui(Script, Errore, True) Then
                                FM.VisualizzaErrore(Errore.MessaggioErrore)
                                Exit Sub
                            End If
                        Next
                    End If
                    Dim Fern As New FAnteprimaStampa
                    Fern.ElencoMail = listaMailSuggerite
                    Fern.Dettaglio = Det
                    Fern.NomeTabella = Det.NomeTabella
                    Fern.LabelControl1.Text = Det.Etichetta
                    Fern.Edita = False
                    ' The preview is shown modeless with Show, so this method returns at once. The
                    ' document is assigned to Testo after the form is shown.
                    Fern.Show()
                    Fern.Testo = St
                Case "ARCHIVIO"
                    cont = "30"
                    ' Val turns the text in Tag(2) into a number, so non-numeric text gives
                    ' archive 0, and CInt rounds any fraction.
                    If Not DB.InserisciInArchivio(NT.Sistema, Det, CInt(Val(e.Item.Tag(2))), Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    ' MODATT is set only after the archive insert succeeds.
                    Det.MODATT = True
                    FM.VisualizzaWarning(TR("CARDARCHIVED"))
                Case "NUOVOARCHIVIO"
                    cont = "31"
                    Dim Nome As String = ""
                    Dim nArch As Integer = DB.CreaArchivio(NT.Sistema, Det.NomeTabella, Nome, Errore)
                    ' A failure is detected by any error code other than "E000". A result of -1
                    ' with no error ends the command silently.
                    If Errore.CodiceErrore <> "E000" Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If nArch = -1 Then
                        Exit Sub
                    End If

                    ' Stores the new archive number in the detail's "arc" field, rebuilds the
                    ' menu, then returns focus to the detail's form if it has one.
                    Det.ElencoCampi.Item("arc").Item(False) = nArch
                    Det.MODATT = True
                    FM.GeneraMenu(False, Errore)
                    If Not IsNothing(Det.FORMD) Then
                        Det.FORMD.Focus()
                    End If

                Case "RIPRISTINA"
                    cont = "32"
                    If Not DB.RipristinaDaCestino(Det, Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
                    FM.VisualizzaWarning(TR("RESTOREDCARD"))

                Case "METTIINCESTINO"
                    cont = "33"
                    ' The steps run in order: move to the trash, update the loaded lists, close
                    ' the card. Failure in either of the first two stops before the card closes.
                    If Not DB.EliminaPerCestino(NT.Sistema, Det, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If Not FM.AggiornaAnagrafiche(Det, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If Not Det.ChiudiDettaglio(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore)
                Case "ELIMINADEFINITIVAMENTE"
                    cont = "34"
                    ' The pre-delete hooks, compiled and Lua, run before anything is removed, so a
                    ' failure here cancels the whole deletion.
                    If NT.Sistema.IndiceScript.ContainsKey(Det.NomeTabella & "-" & TipoScript.S08_DeleteDefinitivoCard) Then
                        Dim S As IScript = NT.Sistema.IndiceScript(Det.NomeTabella & "-" & TipoScript.S08_DeleteDefinitivoCard)
                        If S.Execute(FM, NT, DB, Det, Errore) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If
                    If NT.Sistema.IndiceScriptLUA.ContainsKey(Det.NomeTabella & "-" & TipoScript.S08_DeleteDefinitivoCard) Then
                        For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA(Det.NomeTabella & "-" & TipoScript.S08_DeleteDefinitivoCard)
                            DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Det
                            If Not LUA.Esegui(Script, Errore, False) Then
                                FM.VisualizzaErrore(Errore.MessaggioErrore)
                                Exit Sub
                            End If
                        Next
                    End If
                    ' The pending-documents list is emptied before the panels are deleted;
                    ' ControllaDocumentiInSospeso runs once the row is gone.
                    DB.DocumentiInSospesoDaControllare.Clear()
                    ' Each panel's Delete runs in order. The first failure stops the command,
                    ' leaving earlier panels already deleted and the row still in place.
                    For Each P As IPanelE In Det.ListaPannelli
                        Dim err As New CZenrerex.CError
                        If Not P.Delete(err) Then
                            FM.VisualizzaErrore(err.Message)
                            Exit Sub
                        End If
                    Next

                    ' The row is deleted by its gguid value. A failure here is reported and stops
                    ' the command, so the card stays open on the row that is still there.
                    If Not DB.EliminaDefinitivamente(NT.Sistema, Det.NomeTabella, Det.ElencoCampi("gguid")(False), Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
                    ' Once the row is gone, failures in the document check and in removal from the
                    ' lists are only shown, and the command carries on.
                    If Not DB.ControllaDocumentiInSospeso(Sistema, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                    If Not FM.EliminaDaAnagrafiche(Det, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                    End If
                    ' The after-delete hooks run only once the row has been removed. A failure
                    ' stops before the card is closed.
                    If NT.Sistema.IndiceScript.ContainsKey(Det.NomeTabella & "-" & TipoScript.S09_DeleteCard) Then
                        Dim S As IScript = NT.Sistema.IndiceScript(Det.NomeTabella & "-" & TipoScript.S09_DeleteCard)
                        If S.Execute(FM, NT, DB, Det, Errore) = False Then
                            FM.VisualizzaErrore(Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If
                    If NT.Sistema.IndiceScriptLUA.ContainsKey(Det.NomeTabella & "-" & TipoScript.S09_DeleteCard) Then
                        For Each Script As CLUA.CScriptLUA In NT.Sistema.IndiceScriptLUA(Det.NomeTabella & "-" & TipoScript.S09_DeleteCard)
                            DirectCast(Script.Script.Globals("dataview"), CLUA.DataView).Dettaglio = Det
                            If Not LUA.Esegui(Script, Errore, True) Then
                                FM.VisualizzaErrore(Errore.MessaggioErrore)
                                Exit Sub
                            End If
                        Next
                    End If

                    If Not Det.ChiudiDettaglio(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore)

                    If Not IsNothing(NT.Sistema) Then
                        ' In cloud mode, DASINCRONIZZARE is flagged and a silent sync is started.
                        ' Any exception from it is caught and dropped, so sync trouble shows no
                        ' message after a completed deletion.
                        If Sistema.Cloud Then
                            Try
                                'Faccio la sincronizzazione...
                                DB.DASINCRONIZZARE = True
                                FM.SincronizzaSilenzioso()
                            Catch ex As Exception

                            End Try
                        End If
                    End If


                Case "SALVAECHIUDI"
                    cont = "35"
                    If Not IsNothing(FM) Then
                        FM.Cursor = Cursors.WaitCursor
                    End If
                    ' Saves with True as the last argument. On failure the card stays open and the
                    ' cursor is restored before leaving.
                    If Not DB.SalvaDettaglio(NT.Sistema, Det, Errore, True) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        If Not IsNothing(FM) Then
                            FM.Cursor = Cursors.Default
                        End If
                        Exit Sub
                    End If
                    ' The card is closed only after a successful save; a close failure is only
                    ' shown.
                    If Not Det.ChiudiDettaglio(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore)
                    If Not IsNothing(FM) Then
                        FM.Cursor = Cursors.Default
                    End If
                Case "CHIUDI"
                    cont = "36"
                    ' Closes the card with no save call in this branch.
                    If Not Det.ChiudiDettaglio(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore)

            End Select

        Catch ex As Exception
            ' Builds the code from cont, so an exception inside the DUPLICA branch is reported as
            ' "E137-27", with the exception's own message as the text.
            Errore.CodiceErrore = "E137-" & cont
            Errore.MessaggioErrore = ex.Message
            FM.VisualizzaErrore(Errore.MessaggioErrore)
        End Try


    End Sub


End Class
