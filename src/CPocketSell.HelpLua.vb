' Builds a help panel for a scripting object and method from two JSON nodes, and provides helpers
' for JSON parsing, image scaling and encoding, and importing files into the database. CreaHelpLUA
' first removes the controls it created on the previous call, then stacks labels, a separator and
' read-only code boxes downward using a running top offset. It records every new control in a list
' owned by the caller, so the next call can remove and dispose them. Label heights come from
' CalcolaAltezzaLabel, which measures wrapped text. CaricaFileDaPacchetto matches JSON entries to
' files in the temp folder by name, stores them, then rebuilds thumbnail columns for the tables
' that received images.
Imports System.Data.OleDb
Imports System.IO
Imports System.Drawing
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json.Converters
Imports DevExpress.Utils
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Utils.Drawing


Friend Partial Class CPocketSell

#Region "Help LUA"

    ''' <summary>
    ''' ControlliHelp must hold exactly the controls added by the previous call, because they are
    ''' all removed and disposed before anything is rebuilt. The two labels passed in are reused,
    ''' not recreated. Etichetta_Metodo is used only as the layout anchor and is never added to the
    ''' container here.
    ''' </summary>
    Public Sub CreaHelpLUA(Contenitore As DevExpress.XtraEditors.XtraScrollableControl, Oggetto As Newtonsoft.Json.Linq.JObject, Metodo As Newtonsoft.Json.Linq.JObject, Etichetta_Oggetto As Label, Etichetta_Metodo As Label, ByRef ControlliHelp As List(Of Control))

        ' The Italian defaults are always overwritten by the branch below. Any language code other
        ' than it, fr or es falls back to the English fields.
        Dim Campo_Description As String = "desc_it"
        Dim Campo_Note As String = "note_it"

        For Each Controllo As Control In ControlliHelp

            ' The font is read before the control is removed. A control with no font of its own,
            ' like the separator PictureBox, reports its parent's font, and the check against
            ' Contenitore.Font stops that shared font from being disposed.
            Dim FontControllo As Font = Controllo.Font
            Contenitore.Controls.Remove(Controllo)
            Controllo.Dispose()
            If FontControllo IsNot Contenitore.Font Then FontControllo.Dispose()

        Next

        ControlliHelp.Clear()

        If NT.Lingua = "it" Then

            Campo_Description = "desc_it"
            Campo_Note = "note_it"

        ElseIf NT.Lingua = "fr" Then

            Campo_Description = "desc_fr"
            Campo_Note = "note_fr"

        ElseIf NT.Lingua = "es" Then

            Campo_Description = "desc_es"
            Campo_Note = "note_es"

        Else

            Campo_Description = "desc_en"
            Campo_Note = "note_en"

        End If

        ' The object label is added but not recorded in ControlliHelp, so the cleanup loop at the
        ' top leaves it in place across calls.
        Contenitore.Controls.Add(Etichetta_Oggetto)

        Etichetta_Oggetto.Text = Oggetto("name").ToString()
        Etichetta_Metodo.Text = "  > " & Metodo("name").ToString()
        Etichetta_Oggetto.Width = Contenitore.Width - 30
        Etichetta_Metodo.Width = Contenitore.Width - 30
        Etichetta_Oggetto.Visible = True
        Etichetta_Metodo.Visible = True
        ' Tag holds the text to insert: format_insert when it is non-empty, otherwise format. Both
        ' keys must exist on the method node, or ToString fails on Nothing.
        If Metodo("format_insert").ToString = "" Then
            Etichetta_Metodo.Tag = Metodo("format").ToString
        Else
            Etichetta_Metodo.Tag = Metodo("format_insert").ToString
        End If

        Dim LabelDescription As Label = New Label()
        With LabelDescription
            .AutoSize = False
            .Font = New Font("Arial", 9)
            ' Each block's Top comes from the bottom of the block above it plus a small gap.
            ' Adding a block in the middle means updating the anchor of the block that follows it.
            .Top = Etichetta_Metodo.Top + Etichetta_Metodo.Height + 5
            .Left = 10
            .Width = Contenitore.Width - 30
            ' AutoSize is off, so the width stays fixed and the height is set to the measured
            ' height of the wrapped text at that width and font.
            .Height = NT.CalcolaAltezzaLabel(Metodo(Campo_Description).ToString(), .Font, .Width)
            .Text = Metodo(Campo_Description).ToString()
        End With
        Contenitore.Controls.Add(LabelDescription)
        ControlliHelp.Add(LabelDescription)

        Dim Line As New PictureBox()
        Line.Left = 10
        Line.Width = Contenitore.Width - 30
        Line.Height = 2
        Line.Top = LabelDescription.Top + LabelDescription.Height + 5
        Line.BackColor = Color.Gray
        Contenitore.Controls.Add(Line)
        ControlliHelp.Add(Line)

        ' If there is no returns section, topHelp stays at the separator, and the format row lands
        ' 10px below it.
        Dim topHelp As Integer = Line.Top

        If Metodo("returns").ToString <> "" Then
            Dim LabelTypeHelp As Label = New Label
            With LabelTypeHelp
                .AutoSize = False
                .Font = New Font("Arial", 9, FontStyle.Bold)
                .Top = Line.Top + 10
                .Left = 10
                .Width = 80
                .Height = NT.CalcolaAltezzaLabel(NT.TR("TYPEVALUELUA"), .Font, .Width)
                .Text = NT.TR("TYPEVALUELUA")
            End With
            Contenitore.Controls.Add(LabelTypeHelp)
            ControlliHelp.Add(LabelTypeHelp)

            Dim LabelDescriptionHelp As Label = New Label
            With LabelDescriptionHelp
                .AutoSize = False
                .Font = New Font("Arial", 9)
                .Top = LabelTypeHelp.Top
                .Left = LabelTypeHelp.Left + LabelTypeHelp.Width
                ' The right-hand column fills the rest of the width. For example, a 400px
                ' container with Left 90 gives 400-90-20 = 290px.
                .Width = Contenitore.Width - .Left - 20
                .Height = NT.CalcolaAltezzaLabel(Metodo("returns").ToString(), .Font, .Width) + 5
                .Text = Metodo("returns").ToString
            End With
            Contenitore.Controls.Add(LabelDescriptionHelp)
            ControlliHelp.Add(LabelDescriptionHelp)

            ' The row ends at whichever column is taller. For example, a type label of 15px and
            ' return text of 35px, both at Top 100, give topHelp 135, so the format row starts at
            ' 145.
            topHelp = Math.Max(LabelTypeHelp.Top + LabelTypeHelp.Height, LabelDescriptionHelp.Top + LabelDescriptionHelp.Height)

        End If

        Dim LabelType As Label = New Label
        With LabelType
            .AutoSize = False
            .Font = New Font("Arial", 9, FontStyle.Bold)
            .Top = topHelp + 10
            .Left = 10
            .Width = 80
            .Height = NT.CalcolaAltezzaLabel(NT.TR("FORMATLUA"), .Font, .Width)
            .Text = NT.TR("FORMATLUA")
        End With
        Contenitore.Controls.Add(LabelType)
        ControlliHelp.Add(LabelType)

        Dim LabelDescriptionType As Label = New Label
        With LabelDescriptionType
            .AutoSize = False
            .Font = New Font("Arial", 9)
            .Top = LabelType.Top
            .Left = LabelType.Left + LabelType.Width
            .Width = Contenitore.Width - .Left - 20
            .Height = NT.CalcolaAltezzaLabel(Metodo("format").ToString(), .Font, .Width) + 5
            .Text = Metodo("format").ToString
        End With
        Contenitore.Controls.Add(LabelDescriptionType)
        ControlliHelp.Add(LabelDescriptionType)

        ' top is the running layout cursor from here on. Every later section starts at it and then
        ' moves it below itself.
        Dim top As Integer = LabelDescriptionType.Top + LabelDescriptionType.Height + 5

        ' The Parameters header and its entries appear only when the params array is non-empty. An
        ' empty array skips straight to notes.
        If Metodo("params").Count > 0 Then

            Dim LabelTitleParams As Label = New Label()
            With LabelTitleParams
                .AutoSize = False
                .Font = New Font("Arial", 9, FontStyle.Bold)
                .Top = top
                .BackColor = Color.LightGray
                .Left = 10
                .Height = 25
                .TextAlign = ContentAlignment.MiddleLeft
                .Width = Contenitore.Width - 30
                .Text = NT.TR("PARAMETER")
            End With
            Contenitore.Controls.Add(LabelTitleParams)
            ControlliHelp.Add(LabelTitleParams)

            top = LabelTitleParams.Top + LabelTitleParams.Height + 5

            ' Each element must be an object with name, type and the localized description field.
            ' The name and type are shown together as "name (type)".
            For Each Parametro As JObject In Metodo("params")

                ' The variable is reused for each parameter's title. The header created above is
                ' already in the container and the list, so reassigning it loses nothing.
                LabelTitleParams = New Label()
                With LabelTitleParams
                    .AutoSize = False
                    .Font = New Font("Arial", 9, FontStyle.Bold)
                    .Top = top
                    .Left = 10
                    .Width = Contenitore.Width - 30
                    .Height = NT.CalcolaAltezzaLabel(Parametro("name").ToString() & " (" & Parametro("type").ToString() & ")", .Font, .Width)
                    .Text = Parametro("name").ToString() & " (" & Parametro("type").ToString() & ")"
                End With
                Contenitore.Controls.Add(LabelTitleParams)
                ControlliHelp.Add(LabelTitleParams)

                Dim LabelDescriptionParams As Label = New Label
                With LabelDescriptionParams
                    .AutoSize = False
                    .Font = New Font("Arial", 9)
                    .Top = LabelTitleParams.Top + LabelTitleParams.Height
                    .Left = 10
                    .Width = Contenitore.Width - 30
                    .Height = NT.CalcolaAltezzaLabel(Parametro(Campo_Description).ToString(), .Font, .Width) + 5
                    .Text = Parametro(Campo_Description).ToString
                End With
                Contenitore.Controls.Add(LabelDescriptionParams)
                ControlliHelp.Add(LabelDescriptionParams)

                top = LabelDescriptionParams.Top + LabelDescriptionParams.Height + 5

            Next

        End If

        ' Notes use the localized note field. An empty string hides both the Note header and its
        ' body.
        If Metodo(Campo_Note).ToString <> "" Then

            Dim LabelTitleNote As Label = New Label()
            With LabelTitleNote
                .AutoSize = False
                .Font = New Font("Arial", 9, FontStyle.Bold)
                .Top = top
                .BackColor = Color.LightGray
                .Left = 10
                .Height = 25
                .TextAlign = ContentAlignment.MiddleLeft
                .Width = Contenitore.Width - 30
                .Text = NT.TR("NOTE")
            End With
            Contenitore.Controls.Add(LabelTitleNote)
            ControlliHelp.Add(LabelTitleNote)

            Dim LabelNote As Label = New Label
            With LabelNote
                .AutoSize = False
                .Font = New Font("Arial", 9)
                .Top = LabelTitleNote.Top + LabelTitleNote.Height
                .Left = 10
                .Width = Contenitore.Width - 30
                .Height = NT.CalcolaAltezzaLabel(Metodo(Campo_Note).ToString(), .Font, .Width) + 5
                .Text = Metodo(Campo_Note).ToString
            End With
            Contenitore.Controls.Add(LabelNote)
            ControlliHelp.Add(LabelNote)

            top = LabelNote.Top + LabelNote.Height + 5
        End If


        ' Each sample is shown in a read-only, monospace memo box with no wrapping and no scroll
        ' bars.
        If Metodo("samples").Count > 0 Then

            Dim LabelTitleParams As Label = New Label()
            With LabelTitleParams
                .AutoSize = False
                .Font = New Font("Arial", 9, FontStyle.Bold)
                .Top = top
                .BackColor = Color.LightGray
                .Left = 10
                .Height = 25
                .TextAlign = ContentAlignment.MiddleLeft
                .Width = Contenitore.Width - 30
                .Text = NT.TR("EXAMPLELUA")
            End With
            Contenitore.Controls.Add(LabelTitleParams)
            ControlliHelp.Add(LabelTitleParams)

            top = LabelTitleParams.Top + LabelTitleParams.Height + 10

            For Each Campione As JObject In Metodo("samples")

                Dim Editor As New DevExpress.XtraEditors.MemoEdit()
                With Editor
                    .AutoSize = False
                    .Font = New Font("Courier New", 8)
                    .Top = top
                    .ReadOnly = True
                    .Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
                    .Left = 10
                    .Properties.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
                    .Width = Contenitore.Width - 30
                    ' The height is measured as if the text wrapped at the box width, plus 20px of
                    ' padding for the editor's border and margins.
                    .Height = NT.CalcolaAltezzaLabel(Campione("sample").ToString(), .Font, .Width) + 20
                    .Text = Campione("sample").ToString
                End With
                Contenitore.Controls.Add(Editor)
                ControlliHelp.Add(Editor)

                top = Editor.Top + Editor.Height + 10

            Next

        End If

    End Sub

    ''' <summary>
    ''' MeasureString with a width limit wraps the text at that width and returns a fractional
    ''' height, which is rounded up; for example, 31.2 becomes 32. The 1x1 bitmap exists only to
    ''' supply a Graphics context and is disposed right away.
    ''' </summary>
    Public Function CalcolaAltezzaLabel(testo As String, Font As Font, larghezza As Integer) As Integer
        Using btm As New Bitmap(1, 1)
            Using g As Graphics = Drawing.Graphics.FromImage(btm)
                Return CInt(Math.Ceiling(g.MeasureString(testo, Font, larghezza).Height))
            End Using
        End Using
    End Function

#End Region

    ''' <summary>
    ''' Returns Nothing for any non-string input, for "", "[]" and "{}", and for any text that fails
    ''' to parse as a JSON object. Callers therefore only need to test for Nothing. Nested objects
    ''' and arrays come back as Newtonsoft JObject and JArray values.
    ''' </summary>
    Public Function ConvertiInDizionario(Valore As Object) As Dictionary(Of String, Object)

        Try

            If TypeOf Valore IsNot String Then
                Return Nothing
            End If

            If Valore = "" Or Valore = "[]" Or Valore = "{}" Then
                Return Nothing
            End If

            Return JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Valore)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Image.FromStream needs its stream for the image's whole lifetime. The Image overload copies
    ''' the image into a new Bitmap, so the result still works after this Using block disposes the
    ''' stream.
    ''' </summary>
    Public Function ScalaImmagine(ImmagineIniziale As Byte(), Altezza As Integer, Larghezza As Integer, Optional SfondoBianco As Boolean = False) As Bitmap

        Using ms As New MemoryStream(ImmagineIniziale)
            Using img As Image = Image.FromStream(ms)

                Return ScalaImmagine(img, Larghezza, Altezza, SfondoBianco)

            End Using
        End Using

    End Function

    Public Function ScalaImmagine(ImmagineIniziale As Image, Altezza As Integer, Larghezza As Integer, Optional SfondoBianco As Boolean = False) As Bitmap

        Dim img As Bitmap = New Bitmap(ImmagineIniziale)

        Dim Risultato As Bitmap = ScalaImmagine(img, Larghezza, Altezza, SfondoBianco)
        ' The temporary copy is disposed only when the scaler returned a different bitmap. If it
        ' returned the copy itself, ownership passes to the caller.
        If Risultato IsNot img Then img.Dispose()
        Return Risultato

    End Function

    ''' <summary>
    ''' A target of 0 means "derive it from the aspect ratio". Both targets at 0 return the input
    ''' unchanged. The method only ever shrinks: an image already inside the box, or any exception,
    ''' returns the same instance. Callers should compare references before disposing.
    ''' </summary>
    Public Function AdattaImmagine(ImmagineIniziale As Bitmap, TargetHeight As Integer, TargetWidth As Integer, Optional SfondoBianco As Boolean = False) As Bitmap

        Try

            If TargetHeight = 0 And TargetWidth = 0 Then
                Return ImmagineIniziale
            End If

            If TargetWidth = 0 And TargetHeight > 0 Then

                ' The / operator divides as Double, and assigning to an Integer rounds. For
                ' example, 800x600 with TargetHeight 300 gives 300*(800/600) = 400.
                TargetWidth = TargetHeight * (ImmagineIniziale.Width / ImmagineIniziale.Height)

            End If

            If TargetWidth > 0 And TargetHeight = 0 Then

                TargetHeight = TargetWidth * (ImmagineIniziale.Height / ImmagineIniziale.Width)

            End If

            ' Scaling happens when either side exceeds the box. A 500x200 image in a 400x400 box
            ' is scaled, while a 300x300 image is returned as it is.
            If ImmagineIniziale.Width > TargetWidth Or ImmagineIniziale.Height > TargetHeight Then
                Return NT.ScalaImmagine(ImmagineIniziale, TargetHeight, TargetWidth, SfondoBianco)
            Else
                Return ImmagineIniziale
            End If

        Catch ex As Exception
            Return ImmagineIniziale
        End Try

    End Function

    Public Function BufferImmagine(Immagine As Image) As Byte()

        ' ToArray copies only the bytes written, so the result is exactly the encoded image.
        Dim ms As New MemoryStream()
        Immagine.Save(ms, NT.TipoImmagine(Immagine))
        Return ms.ToArray()

    End Function

    ''' <summary>
    ''' Maps the image's source format to an encoder. MemoryBmp means an image created in memory
    ''' with no file format. For those, 32bpp ARGB becomes PNG so the alpha channel is kept, and
    ''' every other pixel format becomes JPEG. Any format not listed also falls back to JPEG.
    ''' </summary>
    Public Function TipoImmagine(Immagine As Image) As System.Drawing.Imaging.ImageFormat

        If System.Drawing.Imaging.ImageFormat.Jpeg.Equals(Immagine.RawFormat) = True Then
            Return System.Drawing.Imaging.ImageFormat.Jpeg
        End If

        If System.Drawing.Imaging.ImageFormat.Gif.Equals(Immagine.RawFormat) = True Then
            Return System.Drawing.Imaging.ImageFormat.Gif
        End If

        If System.Drawing.Imaging.ImageFormat.Tiff.Equals(Immagine.RawFormat) = True Then
            Return System.Drawing.Imaging.ImageFormat.Tiff
        End If

        If System.Drawing.Imaging.ImageFormat.Png.Equals(Immagine.RawFormat) = True Then
            Return System.Drawing.Imaging.ImageFormat.Png
        End If

        If System.Drawing.Imaging.ImageFormat.Bmp.Equals(Immagine.RawFormat) = True Then
            Return System.Drawing.Imaging.ImageFormat.Bmp
        End If

        If System.Drawing.Imaging.ImageFormat.MemoryBmp.Equals(Immagine.RawFormat) = True Then

            If Immagine.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppArgb = True Then
                Return System.Drawing.Imaging.ImageFormat.Png
            Else
                Return System.Drawing.Imaging.ImageFormat.Jpeg
            End If

        End If

        Return System.Drawing.Imaging.ImageFormat.Jpeg

    End Function

    ''' <summary>
    ''' Collects the so_fields rows for one table and field into a package under the key "fields",
    ''' one dictionary per row keyed by column name, then passes it to SalvaPacchettoRewind. Every
    ''' exception is swallowed, so the caller gets no failure signal.
    ''' </summary>
    Public Sub SalvaPreAntipacchettoCampo(Sistema As CSistema, Campo As CDati.CCampo)

        Try

            Dim Pacchetto As Dictionary(Of String, Object)
            Dim Tabella As DataTable
            Dim Riga As DataRow
            Dim Dato As Dictionary(Of String, Object)

            Pacchetto = New Dictionary(Of String, Object)
            Pacchetto.Add("fields", New List(Of Object))


            ' Single quotes in the table and field names are doubled so they stay inside the SQL
            ' string literals.
            Tabella = Sistema.Tabella("SELECT * FROM so_fields where tablename='" & Replace(Campo.NomeTabella, "'", "''") & "' and fieldname='" & Replace(Campo.NomeCampo, "'", "''") & "'")

            For Each Riga In Tabella.Rows

                Dato = New Dictionary(Of String, Object)

                For Each Colonna As DataColumn In Tabella.Columns

                    Dato.Add(Colonna.ColumnName, MMain.DB.ControllaNull(Colonna, Riga(Colonna.ColumnName)))

                Next

                Pacchetto("fields").Add(Dato)

            Next

            NT.SalvaPacchettoRewind(Sistema, Pacchetto, TR("MODIFYFIELD2") & " (" & Campo.NomeTabella & "-" & Campo.NomeCampo & ")", Errore)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns True without reading any of its arguments.
    ''' </summary>
    Public Function SalvaPacchettoRewind(Sistema As CSistema, Pacchetto As Dictionary(Of String, Object), Descrizione As String, ByRef errore As CErrore) As Boolean
        Return True

    End Function

    ''' <summary>
    ''' errore is reset on entry. Any unhandled exception sets code E365DD with the exception
    ''' message and returns False. Files already inserted before the failure stay in the database.
    ''' </summary>
    Public Function CaricaFileDaPacchetto(Settaggi As CSettaggi, Sistema As CSistema, Lista As JArray, errore As CErrore) As Boolean

        errore.Reset()

        Try

            Dim Elenco As String() = Directory.GetFiles(PercorsoTemp)
            Dim ElencoFile As Dictionary(Of String, String)
            Dim Percorso As DatPercorsoFile

            ElencoFile = New Dictionary(Of String, String)

            ' The key is the name part returned by SmontaPercorso and the value is the full file
            ' name. If two temp files share a name part, the first one found wins.
            For Each File As String In Elenco

                Percorso = SmontaPercorso(Path.GetFileName(File))
                If Not ElencoFile.ContainsKey(Percorso.NomeFile) Then
                    ElencoFile.Add(Percorso.NomeFile, Percorso.NomeFileCompleto)
                End If

            Next

            Dim Elenco_Tabelle As New List(Of String)
            Dim Elenco_GGUIDRIF As New List(Of String)

            Dim Dati As JObject
            For Each Dati In Lista

                ' An entry whose gguidrif has no matching temp file is skipped silently. The path
                ' is built as PercorsoTemp plus the file name, so PercorsoTemp must end with a
                ' separator.
                If ElencoFile.ContainsKey(Dati("gguidrif").ToString()) Then

                    If File.Exists(PercorsoTemp & ElencoFile.Item(Dati("gguidrif").ToString())) Then

                        Dim DatiFile As Byte() = File.ReadAllBytes(PercorsoTemp & ElencoFile.Item(Dati("gguidrif").ToString()))

                        ' Controllo se il file è un'immagine
                        If CInt(Dati("type")) = CDati.CTEMPFile.TipoFile.Immagine Then

                            Dim Immagine As Image
                            Dim StreamImmagine As IO.MemoryStream

                            Immagine = Nothing
                            StreamImmagine = New IO.MemoryStream(DatiFile)

                            ' Bytes that do not decode as an image leave Immagine as Nothing, so
                            ' that entry is skipped without an error.
                            Try
                                Immagine = Image.FromStream(StreamImmagine)
                            Catch ex As Exception
                            End Try

                            If Not IsNothing(Immagine) Then

                                MMain.DB.InserisciFile(Sistema, Dati("tablename").ToString(), Dati("gguidrif").ToString(), Dati("filename").ToString(), Immagine, CType(CInt(Dati("type")), CDati.CTEMPFile.TipoFile), NTID(), errore)

                                ' Only image entries record their table, and only those tables go
                                ' through the thumbnail pass below.
                                If Not Elenco_Tabelle.Contains(Dati("tablename").ToString) Then
                                    Elenco_Tabelle.Add(Dati("tablename").ToString)
                                End If

                                Elenco_GGUIDRIF.Add(Dati("gguidrif").ToString)

                            End If

                        Else

                            ' Non è un'immagine
                            If Not MMain.DB.InserisciFile(Sistema, Dati("tablename").ToString(), Dati("gguidrif").ToString(), Dati("filename").ToString(), DatiFile, CType(CInt(Dati("type")), CDati.CTEMPFile.TipoFile), NTID(), errore) Then
                                ' A failed non-image insert stops the whole import at once and
                                ' returns False.
                                Return False
                            End If

                        End If

                    End If

                End If

            Next

            ' Adesso mi re-imposto i thumbnails
            If Elenco_Tabelle.Count > 0 Then

                Dim Elenco_Campi As Dictionary(Of String, CDati.TipoCampo)
                ' Keys have the form "table|column". Columns typed File are skipped, so thumbnails
                ' are rebuilt only for image columns of the tables touched above.
                Elenco_Campi = Sistema.ElencoCampiFileImmagini()

                Dim Lista_Campi As New List(Of String)(Elenco_Campi.Keys)

                For Each Etichetta As String In Lista_Campi

                    If Elenco_Campi(Etichetta) <> CDati.TipoCampo.File Then

                        Dim Contenuto As String() = Split(Etichetta, "|")
                        If Elenco_Tabelle.Contains(Contenuto(0)) Then

                            ' analizzo il contenuto
                            Dim Temp As DataTable = Sistema.Tabella("SELECT gguid," & Contenuto(1) & " FROM " & Contenuto(0) & " WHERE eli=0 ORDER BY IND")
                            Dim ms As IO.MemoryStream
                            Dim Immagine As Image
                            Dim cmd As OleDbCommand
                            Dim Bytes As Byte()

                            ' This reads every row with eli=0, ordered by IND. A non-empty column
                            ' value is JSON whose gguidfile names the stored file for that record.
                            For Each Riga_Analizzo As DataRow In Temp.Rows

                                If Riga_Analizzo(Contenuto(1)).ToString() <> "" Then

                                    Try

                                        Dim ImgFile As String = Trim(Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga_Analizzo(Contenuto(1)))("gguidfile"))

                                        ' cerco il file per questo record
                                        Dim ImgBuffer As Byte() = MMain.DB.RecuperaFile(Sistema, Contenuto(0), ImgFile)
                                        If Not IsNothing(ImgBuffer) Then

                                            ms = New IO.MemoryStream(ImgBuffer)
                                            ' Decoding once and discarding the result makes a
                                            ' corrupt buffer throw into the per-row catch before
                                            ' the Bitmap is built from the same stream.
                                            Image.FromStream(ms).Dispose()
                                            Immagine = New Bitmap(ms)
                                            ' The image is scaled into a square box of
                                            ' Sistema.DimensioneThumb. The decoded image and its
                                            ' stream are disposed, and only the scaled bitmap is
                                            ' kept.
                                            Dim Scalata As Bitmap = ScalaImmagine(Immagine, Sistema.DimensioneThumb, Sistema.DimensioneThumb, False)
                                            Immagine.Dispose()
                                            ms.Dispose()
                                            Immagine = Scalata

                                            ' The thumbnail goes into the column named thumb_
                                            ' followed by the source column name. For SQL Server
                                            ' the named placeholder is rewritten to "?" before the
                                            ' single image parameter is bound.
                                            Dim Comando As String = "UPDATE " & Contenuto(0) & " SET thumb_" & Contenuto(1) & "=@immagine WHERE gguid='" & Replace(Riga_Analizzo("gguid").ToString(), "'", "''") & "'"
                                            If Sistema.TipoDB = CDati.TipoDataBase.SQLServer Then
                                                Comando = Replace(Comando, "@immagine", "?")
                                            End If
                                            cmd = New OleDbCommand(Comando, Sistema.CN)

                                            Bytes = NT.BufferImmagine(Immagine)
                                            Dim Image_par As New OleDbParameter("@immagine", SqlDbType.Image)
                                            Image_par.Value = Bytes
                                            cmd.Parameters.Add(Image_par)
                                            cmd.ExecuteNonQuery()
                                            cmd.Dispose()
                                            Immagine.Dispose()

                                        End If

                                    Catch ex As Exception
                                    End Try

                                End If

                            Next

                        End If

                    End If

                Next

            End If

        Catch ex As Exception

            errore.CodiceErrore = "E365DD"
            errore.MessaggioErrore = ex.Message
            Return False

        End Try

        Return True

    End Function


End Class
