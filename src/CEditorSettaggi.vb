' Hosts a settings editor built on a vertical property grid. The constructor translates the
' captions, fills the combo lists from the languages, the users and the system settings, and hides
' or disables action rows by role and cloud state. NotaValori walks the grid rows recursively and
' stores each value in ValoriCaricati, and MODATT later compares the live values against that
' snapshot and against the stored recalculate setting to report pending edits. The hyperlink click
' handler either opens a web dialog or lets the user pick a currency, writes it into the param
' JSON of every field with fieldtype 5, and then reloads the base tables, the menu and the field
' editor in that order.
Imports Newtonsoft.Json

Partial Class CEditorSettaggi
    Inherits System.Windows.Forms.UserControl
    Implements IOpzioni

    ''' <summary>The value of every row as CaricaSettaggi showed it (or Salva stored it).</summary>
    Private ReadOnly ValoriCaricati As New Dictionary(Of DevExpress.XtraVerticalGrid.Rows.BaseRow, Object)

    ''' <summary>
    ''' True when the recalculate-on-sync value in the grid differs from the stored system setting,
    ''' or any other row differs from the value it was loaded with, so the caller knows there is a
    ''' pending change.
    ''' </summary>
    Public ReadOnly Property MODATT As Boolean Implements IOpzioni.MODATT
        Get
            ' The recalculate flag is compared with NT.Sistema.RielaboraDatiCloud2 directly, not
            ' with the snapshot, so it counts as changed whenever it differs from the stored
            ' system value, whatever it was loaded with.
            If NT.Sistema.RielaboraDatiCloud2 <> row.Properties.Value Then Return True
            For Each R As DevExpress.XtraVerticalGrid.Rows.BaseRow In ValoriCaricati.Keys
                ' Object.Equals treats two Nothing values as equal and compares boxed values by
                ' value, so a row that holds Nothing and was noted as Nothing is unchanged. Only
                ' rows that NotaValori recorded are checked here.
                If Not Object.Equals(R.Properties.Value, ValoriCaricati(R)) Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>Notes the current value of the rows and of their child rows.</summary>
    Private Sub NotaValori(Righe As DevExpress.XtraVerticalGrid.Rows.VGridRows)
        ' Recursion into ChildRows records the rows nested under categories too. Assigning by key
        ' overwrites an earlier entry, so calling this again refreshes the snapshot instead of
        ' failing on duplicate keys.
        For Each R As DevExpress.XtraVerticalGrid.Rows.BaseRow In Righe
            ValoriCaricati(R) = R.Properties.Value
            NotaValori(R.ChildRows)
        Next
    End Sub

    Sub New()
        InitializeComponent()
        ' Every caption and list below depends on NT; when it is Nothing the control keeps its
        ' design-time text and empty lists.
        If IsNothing(NT) = False Then
            TableLayoutPanel1.BackColor = NT.ColoreSfondo

            category.Properties.Caption = NT.TR("CLOUD")
            category6.Properties.Caption = NT.TR("PROXY")
            category8.Properties.Caption = NT.TR("PROCESSINGAI")
            category12.Properties.Caption = NT.TR("VARIOUS")

            'cloud
            row.Properties.Caption = NT.TR("RECALCDATASYNC")

            'colori e backup
            row1.Properties.Caption = NT.TR("COLORBACKGROUND")
            row2.Properties.Caption = NT.TR("COLORBACKGROUNDW")
            row3.Properties.Caption = NT.TR("COLORTEXT")
            ' The same caption key is deliberately reused on several rows, for example
            ' COLORBACKGROUND on row1, row4, row11 and row19.
            row4.Properties.Caption = NT.TR("COLORBACKGROUND")
            row5.Properties.Caption = NT.TR("COLORTEXTONFOCUS")
            row6.Properties.Caption = NT.TR("COLORBACKONFOCUS")
            row7.Properties.Caption = NT.TR("COLORLABEL")
            row8.Properties.Caption = NT.TR("COLOREDGE")
            row9.Properties.Caption = NT.TR("COLORDISABLE")
            row10.Properties.Caption = NT.TR("COLORTEXT")
            row11.Properties.Caption = NT.TR("COLORBACKGROUND")
            row12.Properties.Caption = NT.TR("COLORTEXTONFOCUS")
            row13.Properties.Caption = NT.TR("COLORBACKONFOCUS")
            row14.Properties.Caption = NT.TR("COLORTEXTONSELECTION")
            row15.Properties.Caption = NT.TR("COLORBACKONSELECTION")
            row16.Properties.Caption = NT.TR("COLORTEXTINDEX")
            row17.Properties.Caption = NT.TR("COLORBACKINDEX")
            row18.Properties.Caption = NT.TR("COLORFILTER")
            row19.Properties.Caption = NT.TR("COLORBACKGROUND")
            row20.Properties.Caption = NT.TR("COLORGROUP")
            row21.Properties.Caption = NT.TR("COLORONHOVER")
            row22.Properties.Caption = NT.TR("COLORONSELECTION")
            row23.Properties.Caption = NT.TR("FOLDERBACKUP")
            row24.Properties.Caption = NT.TR("TYPEBACKUP")
            row25.Properties.Caption = NT.TR("WELCOME")
            row26.Properties.Caption = NT.TR("PROXY")
            row27.Properties.Caption = NT.TR("PPROXY")
            row28.Properties.Caption = NT.TR("SYNCONSAVE")
            row37.Properties.Caption = NT.TR("SYNCOPENCLOSE")
            row39.Properties.Caption = NT.TR("SYNCMINUTES")
            row40.Properties.Caption = NT.TR("SYNCCOMP")
            row41.Properties.Caption = NT.TR("DOWNAGG")
            row42.Properties.Caption = NT.TR("DOWNUP")
            ' Action rows carry their label as the row value rather than a stored setting.
            row42.Properties.Value = "Download"
            row43.Properties.Caption = NT.TR("KEYAI")
            row45.Properties.Caption = NT.TR("MODELAI")
            row44.Properties.Caption = NT.TR("USERS")
            row29.Properties.Caption = NT.TR("SAVEFILEINDB")
            row30.Properties.Caption = NT.TR("PATHSAVEFILE")
            row33.Properties.Caption = NT.TR("DOWNLOADFILEN")
            row34.Properties.Caption = NT.TR("DOWNLOADALLFILE")
            row34.Properties.Value = NT.TR("EXECUTE")
            If IsNothing(NT.Sistema) = False Then
                ' The bulk download row and, below, the bulk upload row are enabled only when
                ' NT.Sistema.Cloud is True.
                row34.Enabled = NT.Sistema.Cloud
            End If
            row54.Properties.Caption = NT.TR("UPLOADALLFILE")
            row54.Properties.Value = NT.TR("EXECUTE")
            If IsNothing(NT.Sistema) = False Then
                row54.Enabled = NT.Sistema.Cloud
            End If
            row35.Properties.Caption = NT.TR("EXPORTALLFILE")
            row35.Properties.Value = NT.TR("EXECUTE")
            row55.Properties.Caption = NT.TR("RESETGRIDCOLUMN")
            row55.Properties.Value = NT.TR("EXECUTE")
            row38.Properties.Caption = NT.TR("RECREATETHUMB")
            row38.Properties.Value = NT.TR("EXECUTE")

            row31.Properties.Caption = NT.TR("CURRENCY")
            row31.Properties.Value = NT.TR("IMPOST")
            row32.Properties.Caption = NT.TR("LANGUAGEPROGRAM")
            row47.Properties.Caption = NT.TR("CREATETHUMB")
            row48.Properties.Caption = NT.TR("DIMTHUMB")
            row49.Properties.Caption = NT.TR("TABLETRADFIELD")
            row50.Properties.Caption = NT.TR("LANGUAGEFIELD")
            row51.Properties.Caption = NT.TR("KEYFIELDTRAD")

            category1.Properties.Caption = NT.TR("COLORS")
            category2.Properties.Caption = NT.TR("COLORSFIELD")
            category3.Properties.Caption = NT.TR("COLORSGRID")
            category4.Properties.Caption = NT.TR("COLORNAVBAR")
            category5.Properties.Caption = NT.TR("BACKUP")
            category7.Properties.Caption = NT.TR("FILE")
            category10.Properties.Caption = NT.TR("LANGUAGE")

            SimpleButton4.Text = NT.TR("RECCOLORDEFAULT")
            SimpleButton3.Text = NT.TR("HELP")
            RepositoryItemComboBox1.Items.Add(NT.TR("NOTHINGBACKUP"))
            RepositoryItemComboBox1.Items.Add(NT.TR("CLOSEPRBACKUP"))
            ' This defaults to en and is replaced only when NT.Lingua appears in NT.Lingue, so a
            ' current language missing from the list leaves en shown.
            row32.Properties.Value = "en"
            For Each L As String In NT.Lingue
                RepositoryItemComboBox3.Items.Add(L)
                If L = NT.Lingua Then row32.Properties.Value = L
            Next
            ' An empty entry is listed first, so the row can hold an empty choice as well as
            ' ModelloAI_DONE.
            RepositoryItemComboBox4.Items.Add("")
            RepositoryItemComboBox4.Items.Add(ModelloAI_DONE)
            If IsNothing(NT.Sistema) = False Then
                For Each tc As String In NT.Sistema.ListaUtenti.Values
                    RepositoryItemCheckedComboBoxEdit1.Items.Add(tc)
                Next
            End If

            If IsNothing(NT.Sistema) = False Then
                ' Only administrators see the export-all row.
                If NT.Sistema.Amministratore = False Then
                    row35.Visible = False
                End If
            End If
            row53.Properties.Value = NT.TR("EXECUTE")
        End If
    End Sub

    Private Sub RepositoryItemHyperLinkEdit1_Click(sender As Object, e As EventArgs) Handles RepositoryItemHyperLinkEdit1.Click
        Try

            ' row53 opens the web dialog; any other row raising this click goes to the currency
            ' picker.
            If VGridControl3.FocusedRow.Equals(row53) Then
                Using ff As New FWeb
                    ff.ShowDialog()
                    ff.Focus()
                End Using
            Else

                Using f As New FSceltaSuVGriglia
                f.Text = NT.TR("CURRENCY")

                Dim dd As Dictionary(Of String, Object()) = MMain.DB.ElencoTipoValute()
                ' The keys are copied once, so the same order is used both to build the list and
                ' to match the chosen text back to a key.
                Dim key As List(Of String) = New List(Of String)(dd.Keys)

                Dim lst As New List(Of String)
                For Each k As String In key
                    ' Each entry is code and symbol joined by a dash: a key K with values
                    ' {"A","B"} shows as "A - B".
                    lst.Add(dd(k)(0) & " - " & dd(k)(1))
                Next
                f.AggiungiRigaElenco(NT.TR("CURRENCY"), "VALUTA", lst)
                f.Height = 140
                f.ShowDialog()
                ' Closing with X or choosing an empty value ends without touching the database.
                If f.ChiusoConX = True Then Exit Sub
                Dim s As String = f.Valore("VALUTA")
                If s = "" Then Exit Sub
                Dim ket As String = ""
                Dim sim As String = ""
                For Each k As String In key
                    ' The chosen text is matched back to its key; if two entries render the same
                    ' text, the first in key order wins.
                    If dd(k)(0) & " - " & dd(k)(1) = s Then
                        ket = k
                        sim = dd(k)(1)
                        Exit For
                    End If
                Next
                ' An entry whose symbol is empty also stops here, even though it was listed.
                If ket = "" Or sim = "" Then Exit Sub
                Dim ta As DataTable = NT.Sistema.Tabella("SELECT * FROM so_fields WHERE fieldtype=5")
                For Each r As DataRow In ta.Rows
                    Dim pars As Dictionary(Of String, Object) = NT.ConvertiInDizionario(r("param"))
                    ' Fields whose param lacks CU1 get both keys added; the assignments below then
                    ' set both keys for old and new entries alike.
                    If pars.ContainsKey("CU1") = False Then
                        pars.Add("CU1", ket)
                        pars.Add("CU2", sim)
                    End If
                    pars("CU1") = ket
                    pars("CU2") = sim
                    ' A failed update stops the loop, so the fields before it keep the new
                    ' currency, the later ones keep the old one, and the reloads below are
                    ' skipped.
                    If NT.Sistema.EseguiSQL("UPDATE so_fields SET tid=" & NT.NTID() & ",  [param]='" & NT.CONVAP(JsonConvert.SerializeObject(pars)) & "' WHERE gguid='" & NT.CONVAP(CStr(r("gguid"))) & "'", Errore, "304", False) = False Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    DB.SalvainSyncBOX(NT.Sistema, "so_fields", r("gguid"), 0)
                Next
                ' Base tables are reloaded before the menu and the field editor are rebuilt, so
                ' both read the new param values. If the reload fails, the error is shown and
                ' nothing is rebuilt.
                If DB.CaricaTabelleBase(NT.Sistema, Errore) = False Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If FM.GeneraMenu(False, Errore) = False Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                ' Unlike the steps above, a failure here does not exit, so the confirmation
                ' message still follows the error.
                If FM.PaginaOpzioni.CEditorCampi1.CaricaCampi(Errore) = False Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                End If
                FM.VisualizzaConferma(NT.TR("SAVECOMPLETE"))
                Exit Sub
                End Using
            End If
        Catch ex As Exception
            ' Any exception from either branch is reported with code E329A and the exception's
            ' message.
            Errore.CodiceErrore = "E329A"
            Errore.MessaggioErrore = ex.Message
            FM.VisualizzaErrore(Errore.MessaggioErrore)
        End Try
    End Sub

End Class
