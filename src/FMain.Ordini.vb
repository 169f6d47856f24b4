' Holds the part of the main form that builds purchase and upgrade links for a system and opens
' them, bulk-downloads the files referenced by JSON columns, and handles a few navigation buttons.
' GeneraOrdine works only from the current account's token and the system's edition flags
' (VersioneStandard, VersionePRO, Cloud, TaglioCloud), then hands the finished URL to the shell.
' ScaricaTuttiIFile runs in two passes: it first queues every referenced file that has no stored
' content and no local copy, then downloads each one. For each file it may write a thumbnail,
' stores it, and repaints a progress caption between downloads. The remaining handlers open the
' Lua editor, the logo link and the support page, and the timer restores the normal view once.
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports CDati
Imports System.Net.Mail
Imports NCalc
Imports System.Threading
Imports MoonSharp.Interpreter
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports DevExpress.XtraCharts
Imports CPocketSell
Imports Newtonsoft.Json

Partial Class FMain
    Inherits XtraForm

    ''' <summary>
    ''' Each Ordine value is tested in its own If block, so only the matching block can set Link. If
    ''' no condition inside that block matches the system's flags, Link stays empty and nothing is
    ''' opened, with no message. An example is a non-cloud system whose VersioneStandard is False
    ''' while VersionePRO is True. Parameter values are concatenated into the query string exactly
    ''' as they are.
    ''' </summary>
    Public Sub GeneraOrdine(Sistema As CSistema, Ordine As TipoOrdine, Optional Seme As String = "", Optional Etichetta As String = "")
        Dim Link As String = ""

        ' An empty string means the argument was not supplied, so the system's own seed and label
        ' are used. An explicitly empty seed or label therefore cannot be passed.
        If Seme = "" Then
            Seme = Sistema.Seme
        End If

        If Etichetta = "" Then
            Etichetta = Sistema.Etichetta
        End If

        ' New cloud orders send only the cloud size, with no upgrade_from or db parameter. The
        ' token is always appended, even when it is empty. Example: Ordine NuovoCloudM, Seme
        ' "abc", Etichetta "Shop" gives LinkEcommerce followed by
        ' "&token=<token>&seed=abc&new_cloud=cloud_m&dblabel=Shop".
        If Ordine = TipoOrdine.NuovoCloudS Then
            Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&new_cloud=cloud_s&dblabel=" & Etichetta
        End If

        If Ordine = TipoOrdine.NuovoCloudM Then
            Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&new_cloud=cloud_m&dblabel=" & Etichetta
        End If

        If Ordine = TipoOrdine.NuovoCloudL Then
            Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&new_cloud=cloud_l&dblabel=" & Etichetta
        End If

        ' From here on, every upgrade link includes the token parameter only when the current
        ' account's TokenAccount is non-empty. Otherwise the link starts directly with the seed.
        If Ordine = TipoOrdine.Standard Then
            ' fa l'upgrade verso la versione standard
            If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=gratis&upgrade_to=standard&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
            Else
                Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=standard&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
            End If
        End If

        ' The starting edition is read from NT.Sistema.VersioneStandard. True produces
        ' upgrade_from=standard, and anything else produces upgrade_from=gratis.
        If Ordine = TipoOrdine.Professional Then
            ' eseguo l'upgrade verso la versione Professional
            ' se era standard partiamo da lì
            If NT.Sistema.VersioneStandard = True Then
                ' era standard
                If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                    Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=standard&upgrade_to=pro&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                Else
                    Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=standard&upgrade_to=pro&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                End If
            Else
                ' non era standard
                ' passiamo da gratis a pro direttamente
                If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                    Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=gratis&upgrade_to=pro&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                Else
                    Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=pro&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                End If
            End If
        End If


        ' For a non-cloud system the flag pair (VersioneStandard, VersionePRO) chooses the source.
        ' (False, False) gives gratis, (True, False) gives standard and (True, True) gives pro.
        ' For a system already in the cloud, the link is always cloud_0 to cloud_s, whatever
        ' TaglioCloud holds.
        If Ordine = TipoOrdine.CloudS Then
            If NT.Sistema.Cloud = False Then
                If NT.Sistema.VersioneStandard = False And NT.Sistema.VersionePRO = False Then
                    ' siamo in gratis
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=gratis&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If
                End If
                If NT.Sistema.VersioneStandard = True And NT.Sistema.VersionePRO = False Then
                    ' siamo in standard
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=standard&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=standard&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If
                End If
                If NT.Sistema.VersioneStandard = True And NT.Sistema.VersionePRO = True Then
                    ' siamo in professional
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=pro&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=pro&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If
                End If
            Else
                ' siamo in cloud; eseguiamo l'upgrade del cloud 0 a cloud S
                If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                    Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                Else
                    Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_s&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                End If
            End If
        End If

        ' The same flag-pair mapping applies here, read from the Sistema argument. For a system
        ' already in the cloud, the current size in TaglioCloud picks the source.
        If Ordine = TipoOrdine.CloudM Then
            If Sistema.Cloud = False Then
                If Sistema.VersioneStandard = False And Sistema.VersionePRO = False Then
                    ' siamo in gratis
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=gratis&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If
                End If
                If Sistema.VersioneStandard = True And Sistema.VersionePRO = False Then
                    ' siamo in standard
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=standard&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=standard&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If

                End If
                If Sistema.VersioneStandard = True And Sistema.VersionePRO = True Then
                    ' siamo in professional
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=pro&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=pro&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If

                End If
            Else
                ' siamo in cloud;verifichiamo qual'è il taglio corrente
                If Sistema.TaglioCloud = "0" AndAlso (Sistema.VersioneStandard = True And Sistema.VersionePRO = True) Then
                    ' passiamo dal cloud_0 al cloud_m
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        ' Reached only when TaglioCloud is exactly "0" and both edition flags are
                        ' True.
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If


                End If
                ' An empty TaglioCloud is treated like "s", and LCase also lets "S" match.
                ' Example: TaglioCloud "" with both flags True gives
                ' upgrade_from=cloud_s&upgrade_to=cloud_m. A size of "m" or "l", or flags that are
                ' not both True, leave Link empty.
                If (LCase(Sistema.TaglioCloud) = "s" Or Sistema.TaglioCloud = "") AndAlso (Sistema.VersioneStandard = True And Sistema.VersionePRO = True) Then
                    ' passiamo dal cloud_S al cloud_m
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Seme & "&upgrade_from=cloud_s&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_s&upgrade_to=cloud_m&db=" & Sistema.NomeSistema & "&dblabel=" & Etichetta
                    End If

                End If
            End If
        End If


        ' Same structure as CloudM, with an extra step: a cloud system of size "m" can also move
        ' to cloud_l.
        If Ordine=TipoOrdine.CloudL
            If Sistema.Cloud = False Then
                If Sistema.VersioneStandard = False And Sistema.VersionePRO=False Then
                    ' siamo in gratis
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=gratis&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If
                End If
                If Sistema.VersioneStandard = True And Sistema.VersionePRO=False Then
                    ' siamo in standard
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=standard&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=standard&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If

                End If
                If Sistema.VersioneStandard = True And Sistema.VersionePRO=True Then
                    ' siamo in professional
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=pro&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=pro&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If

                End If
            Else
                ' siamo in cloud;verifichiamo qual'è il taglio corrente
                If Sistema.TaglioCloud="0" AndAlso (Sistema.VersioneStandard = True And Sistema.VersionePRO=True) Then
                    ' Passiamo dal cloud_0 al cloud_l
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount<>"" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_0&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If

                End If
                ' Matches "s" or "S" only. Unlike the CloudM block, an empty TaglioCloud matches
                ' no case here, so no link is produced for it.
                If LCase(Sistema.TaglioCloud)="s" AndAlso (Sistema.VersioneStandard = True And Sistema.VersionePRO=True) Then
                    ' Passiamo dal cloud_s al cloud_l
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount <> "" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_s&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_s&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If
                End If
                ' Example: TaglioCloud "M" with both flags True becomes "m" through LCase and
                ' gives upgrade_from=cloud_m&upgrade_to=cloud_l.
                If LCase(Sistema.TaglioCloud)="m" AndAlso (Sistema.VersioneStandard = True And Sistema.VersionePRO=True) Then
                    ' Passiamo dal cloud_m al cloud_l
                    If NT.AccountMCP(NT.AccountAttuale).TokenAccount <> "" Then
                        Link = LinkEcommerce & "&token=" & NT.AccountMCP(NT.AccountAttuale).TokenAccount & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_m&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    Else
                        Link = LinkEcommerce & "&seed=" & Sistema.Seme & "&upgrade_from=cloud_m&upgrade_to=cloud_l&db=" & Sistema.NomeSistema & "&dblabel="+Sistema.Etichetta
                    End If
                End If
            End If
        End If


        ' The Uri constructor requires the string to be an absolute URI and throws
        ' UriFormatException otherwise. AbsoluteUri returns the escaped, normalized form, which
        ' Process.Start hands to the shell to open in the default browser.
        If (Link <> "") Then
            Dim UrlFormattato As New Uri(Link)
            System.Diagnostics.Process.Start(UrlFormattato.AbsoluteUri)
        End If

        Exit Sub

    End Sub


    ''' <summary>
    ''' Opens the Lua editor for a standalone script. With Riga set to Nothing no row is bound, and
    ''' SimpleButton2 is disabled and greyed while NavButton3 is hidden. aggiorna runs only after
    ''' Show, so the form already exists when it refreshes.
    ''' </summary>
    Private Sub NavButton16_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton16.ElementClick
        Dim F As New FEditorScriptLUA

        F.Label1.Text = "Script LUA"
        F.SimpleButton2.Enabled = False
        F.SimpleButton2.Appearance.BackColor = Color.Gray
        F.NavButton3.Visible = False

        F.Riga = Nothing
        F.Show()
        F.aggiorna()
    End Sub

    ''' <summary>
    ''' Works as a one-shot timer: each Start produces a single VisualizzaNormale call, because the
    ''' tick stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        VisualizzaNormale()
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' An empty LinkLogo does nothing. Any failure from the shell, such as a target with no
    ''' associated handler, is shown through VisualizzaErrore instead of propagating.
    ''' </summary>
    Private Sub NavButton8_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton8.ElementClick
        If NT.Sistema.LinkLogo <> "" Then
            Try
                System.Diagnostics.Process.Start(NT.Sistema.LinkLogo)
            Catch ex As Exception
                VisualizzaErrore(ex.Message)
            End Try
        End If
    End Sub

    Private Sub NavButton11_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton11.ElementClick

    End Sub


    ''' <summary>
    ''' Each key of ElencoCampiFileImmagini has the form "table|column", and its value is the field
    ''' type checked later for the thumbnail step. The result is False only when the
    ''' DB.InserisciFile call returns False or an exception escapes the per-item handlers; in that
    ''' second case Errore gets code "DFILE". Items that fail individually are skipped, so True does
    ''' not mean every file arrived.
    ''' </summary>
    Public Function ScaricaTuttiIFile(ElencoCampiFileImmagini As Dictionary(Of String, CDati.TipoCampo), ByRef Errore As CPocketSell.CErrore) As Boolean
        Try

            ' Errore is reset first so that a code left by an earlier call is not reported. It is
            ' ByRef and is also handed to ScaricaFile and InserisciFile.
            Errore.Reset()
            Me.Cursor = Cursors.WaitCursor

            Dim LibSincro As New CSincro

            ' Each queued entry is a seven-element array: table, file gguid, file name, field
            ' type, column, row gguid, row tid. The download loop reads these positionally as A(0)
            ' to A(6).
            Dim ElencoFile As New List(Of Object())

            ' dobbiamo comporre la lista dei file da scaricare;
            Dim Lista As New List(Of String)(ElencoCampiFileImmagini.Keys)

            For Each c As String In Lista
                ' Tab(0) is the table and Tab(1) the column. A key without "|" makes Tab(1) throw,
                ' which the outer Catch turns into DFILE.
                Dim Tab As String() = Split(c, "|")

                ' verifichiamo quali immagini non sono in locale
                Dim TB As DataTable = NT.Sistema.Tabella("SELECT gguid,tid,[" & Tab(1) & "] FROM " & Tab(0) & " WHERE eli=0 ORDER BY IND")
                ' The query above reads only rows with eli=0, ordered by IND, so files are queued
                ' and downloaded in that order.
                For Each R As DataRow In TB.Rows
                    If R(Tab(1)) <> "" Then
                        Try
                            ' The cell must hold a JSON object with a "gguidfile" key. Invalid
                            ' JSON or a missing key throws, and the Catch below skips just that
                            ' row.
                            Dim D As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(R(Tab(1)))
                            Dim gguidrif As String = Trim(D("gguidfile"))

                            ' verifichiamo se l'immagine è presente o meno
                            Dim RR = NT.Sistema.Tabella("select [file],[filename] FROM lo_file WHERE gguidrif='" & Replace(gguidrif, "'", "''") & "'")
                            ' If lo_file already has a row for this file, it is queued only when
                            ' its file column is NULL and no "<gguid>.filenios4" exists in
                            ' PercorsoSalvataggioFile. The folder check applies only when that
                            ' path is set and the folder exists. Example: file column NULL and the
                            ' folder holds the matching .filenios4, so nothing is queued.
                            If RR.Rows.Count > 0 Then
                                Dim DaSalvare As Boolean = False
                                If IsDBNull(RR.Rows(0)("file")) Then DaSalvare = True
                                If DaSalvare = True
                                    If NT.Sistema.PercorsoSalvataggioFile <> "" Then
                                        If Directory.Exists(NT.Sistema.PercorsoSalvataggioFile) Then
                                            If System.IO.File.Exists(NT.Sistema.PercorsoSalvataggioFile & "\" & gguidrif & ".filenios4") Then DaSalvare = False
                                        End If
                                    End If

                                End If
                                If DaSalvare Then
                                    ' dobbiamo scaricarlo
                                    ElencoFile.Add({Tab(0), gguidrif, RR.Rows(0)("filename"), ElencoCampiFileImmagini(c), Tab(1), R("gguid"), R("tid")})
                                End If
                            Else
                                ' With no lo_file row the file is always queued, and its name
                                ' comes from the JSON key "nomefile". If that key is missing, the
                                ' row is skipped.
                                ElencoFile.Add({Tab(0), gguidrif, D("nomefile"), ElencoCampiFileImmagini(c), Tab(1), R("gguid"), R("tid")})
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Next

            ' Counter is one-based for the caption. With three queued files the caption shows 1/3,
            ' 2/3 and 3/3.
            Dim Conteggio As Integer = 1
            For Each A As Object() In ElencoFile
                ' scaricare il file
                TileNavPane1.BeginUpdate()
                ' BeginUpdate and EndUpdate batch the colour and caption change. The explicit
                ' Refresh calls are needed because the loop runs synchronously on the form's
                ' thread, so the caption would not repaint until the method returned. The orange
                ' colour and caption are not restored in this method.
                TileNavPane1.Appearance.BackColor = System.Drawing.Color.DarkOrange
                NavButton2.Caption = NT.TR("DOWNLOADFILE") & " (" & Conteggio.ToString & "/" & ElencoFile.Count.ToString & ")"
                TileNavPane1.EndUpdate()
                TileNavPane1.Refresh()
                Me.Refresh()
                Cursor = Cursors.WaitCursor
                ' A Nothing result skips the file silently, and the loop moves on to the next
                ' entry.
                Dim B As Byte() = LibSincro.ScaricaFile(NT.AccountMCP(NT.AccountAttuale), NT.Sistema, A(0), A(1), False, Errore)
                Cursor = Cursors.Default

                If Not IsNothing(B) Then
                    Try
                        ' A thumbnail is written only for field types 2 or 30, and only when
                        ' CreaThumb is enabled.
                        If A(3) = 2 Or A(3) = 30 Then
                            ' dobbiamo creare l'immagine thumb: va creato sia per i campi immagini che per i campi file che vengono
                            ' gestiti come immagine
                            If NT.Sistema.CreaThumb Then
                                ' facciamo il thumb
                                Dim MM As New System.IO.MemoryStream(B)

                                ' The Bitmap is built from the same MemoryStream. GDI+ needs that
                                ' stream open for the image's lifetime, which is why MM is
                                ' disposed last, after the images below.
                                Dim imageFromStream As Image = Image.FromStream(MM)
                                Dim theImage As Image = New Bitmap(MM)

                                ' The image is scaled with DimensioneThumb used for both width and
                                ' height.
                                Dim Immagine As Image = NT.ScalaImmagine(theImage, NT.Sistema.DimensioneThumb, NT.Sistema.DimensioneThumb, False)

                                ' Writes to column "thumb_<column>" of the same table, on the row
                                ' whose gguid was queued, with its quotes doubled. OleDb binds
                                ' parameters by position, so the single parameter fills the one
                                ' marker whether it reads "@immagine" or "?".
                                Dim Comm As String = "UPDATE " & A(0) & " SET thumb_" & A(4) & "=@immagine WHERE gguid='" & Replace(Convert.ToString(A(5)), "'", "''") & "'"
                                If NT.Sistema.TipoDB = CDati.TipoDataBase.SQLServer Then Comm = Replace(Comm, "@immagine", "?")

                                Dim Command As New OleDb.OleDbCommand(Comm, NT.Sistema.CN)

                                Dim bytes As Byte() = NT.BufferImmagine(Immagine)

                                Dim N As New OleDb.OleDbParameter("@immagine", SqlDbType.Image)
                                N.Value = bytes

                                Command.Parameters.Add(N)
                                Command.ExecuteNonQuery()
                                Command.Dispose()
                                Immagine.Dispose()
                                theImage.Dispose()
                                imageFromStream.Dispose()
                                MM.Dispose()
                            End If
                        End If

                        ' Runs for every downloaded file, whether or not a thumbnail was made. A
                        ' False return stops the whole method with the cursor restored, leaving
                        ' any later queued files undownloaded.
                        If DB.InserisciFile(NT.Sistema, A(0), A(1), A(2), B, CDati.CTEMPFile.TipoFile.File, A(6), Errore) = False Then
                            Me.Cursor = Cursors.Default
                            Return False
                        End If
                    Catch ex As Exception

                    End Try
                End If

                ' The counter advances even for skipped or failed files, so the caption always
                ' reflects the position in the queue.
                Conteggio = Conteggio + 1
            Next

        Catch ex As Exception
            ' Catches exceptions not already handled per row or per file, such as a failing table
            ' query or a malformed key.
            Errore.CodiceErrore = "DFILE"
            Errore.MessaggioErrore = ex.Message
            Me.Cursor = Cursors.Default
            Return False
        End Try
        ' Reached after every queued file has been processed, including any that were skipped
        ' along the way.
        Me.Cursor = Cursors.Default
        Return True
    End Function

    Private Sub NavButton17_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton17.ElementClick
        ' The current NT.Lingua value is appended as the lang query parameter.
        System.Diagnostics.Process.Start("https://helpdesk.example/s/support?lang=" & NT.Lingua & "#cta")
    End Sub

    Private Sub NavButton19_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavButton19.ElementClick

    End Sub

End Class
