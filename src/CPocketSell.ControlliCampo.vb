' Helpers on the shared CPocketSell object, grouped around field controls and a few utilities.
' Package checks read the "SEED" value from a request body and validate it through ControllaSeme,
' filling a CErrore on failure. Small utilities build HTTP requests, turn dotted version strings
' into comparable numbers and find a downloaded update executable. Three modal pickers (archive,
' table, field) fill a DataTable, bind it to an FSceltaSuTabella grid and return the chosen value,
' or "" when the dialog is closed with X. The remaining subs style, size, focus and reveal the
' editor and label pair of each form field.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.DXErrorProvider
Imports NCalc
Imports DevExpress.XtraGrid.Views.Base
Imports MoonSharp.Interpreter
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraExport.Helpers
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Net.Http
Imports System.Net.Http.Headers

Partial Friend Class CPocketSell


    ''' <summary>
    ''' Returns True when the body's "data" JObject has an empty SEED or one that ControllaSeme
    ''' accepts. A missing SEED sets error E297 and a missing "data" key sets E298. Either case
    ''' returns False unless a superuser answers anything but No, which falls through to True with
    ''' errore still filled. Corpo("data") must be a JObject or the DirectCast throws.
    ''' </summary>
    Public Function ControllaSuperSeme(ByVal Corpo As Dictionary(Of String, Object), ByRef errore As CErrore) As Boolean

        If Corpo.ContainsKey("data") Then
            Dim dati As JObject = DirectCast(Corpo("data"), JObject)
            ' TryGetValue with Nothing as the out argument is only used as an existence test; the
            ' value is read again below.
            If dati.TryGetValue("SEED", Nothing) Then
                ' An empty SEED skips validation and counts as compatible.
                If dati.Item("SEED").ToString() <> "" Then
                    If Not ControllaSeme(Sistema, dati.Item("SEED").ToString(), errore) Then
                        Return False
                    End If
                End If
            Else
                errore.CodiceErrore = "E297"
                errore.MessaggioErrore = TR("PACKNOCOMPATIBLE")
                If SuperU Then
                    If CBOX(TR("QUESTSEEDNOTCOMP"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Critico, "OK") = FMessaggio.TipoMessaggio.No Then Return False
                Else
                    Return False
                End If
            End If
        Else
            errore.CodiceErrore = "E298"
            errore.MessaggioErrore = TR("PACKNOCOMPATIBLE")
            If SuperU Then
                If CBOX(TR("QUESTSEEDNOTCOMP"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Critico, "OK") = FMessaggio.TipoMessaggio.No Then Return False
            Else
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Sets the process-wide SecurityProtocol to TLS 1.2 only, which affects every later
    ''' connection, not just this request. ConnectionLimit and MaxIdleTime are set on the
    ''' ServicePoint that all requests to the same host share.
    ''' </summary>
    Public Function CreaConnessioneHTTP(ByVal Url As String) As HttpWebRequest
        Dim richiesta As HttpWebRequest
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        richiesta = DirectCast(WebRequest.Create(Url), HttpWebRequest)
        richiesta.ServicePoint.ConnectionLimit = 5
        richiesta.ServicePoint.MaxIdleTime = 5000
        If Proxy <> "" Then
            Dim myproxy As New System.Net.WebProxy()
            Dim newUri As New System.Uri(Proxy & ":" & PortaProxy)
            myproxy.Address = newUri
            richiesta.Proxy = myproxy
        End If

        Return richiesta
    End Function
    Public Function SistemaNumeroVersione(ByVal versioneprogramma As String) As Double
        Dim numerov() As String = Split(versioneprogramma, ".")
        Return Val(Format(Val(numerov(0)), "000") & Format(Val(numerov(1)), "000") & Format(Val(numerov(2)), "000") & Format(Val(numerov(3)), "000"))
    End Function

    ''' <summary>
    ''' Returns the full path of the first .exe in PercorsoTempUpdate whose name contains "_update"
    ''' (case-insensitive), or "" when none matches. Directory.GetFiles throws if the folder does
    ''' not exist.
    ''' </summary>
    Public Function PresenzaFileUpdate() As String
        For Each file As String In Directory.GetFiles(PercorsoTempUpdate, "*.exe")
            Dim datfile As DatPercorsoFile = SmontaPercorso(file)
            If InStr(LCase(datfile.NomeFile), "_update") > 0 And LCase(datfile.EstensioneFile) = "exe" Then
                Return datfile.PercorsoCompleto
            End If
        Next
        Return ""

    End Function


    Public Property PercorsoDesktop() As String
        Get
            Return _PercorsoDesktop
        End Get
        Set(ByVal Value As String)
            _PercorsoDesktop = Value
        End Set
    End Property


    Public Property PercorsoRewind() As String
        Get
            Return _PercorsoRewind
        End Get
        Set(ByVal Value As String)
            _PercorsoRewind = Value
        End Set
    End Property


    ''' <summary>
    ''' The field is stored before LeggiSerialePC runs, so SerialePC is re-read after every
    ''' assignment of the new path.
    ''' </summary>
    Public Property PercorsoProgramma() As String
        Get
            Return _PercorsoProgramma
        End Get
        Set(ByVal Value As String)
            _PercorsoProgramma = Value
            SerialePC = LeggiSerialePC()
        End Set
    End Property



    ''' <summary>
    ''' Lists the non-deleted archives recorded in so_archives for NomeTabella and returns the
    ''' picked archivename. It returns "" on cancel or when the grid column cannot be created.
    ''' </summary>
    Public Function SceltaArchivio(ByVal NomeTabella As String) As String

        Dim FS As New FSceltaSuTabella
        FS.Text = TR("ARCHIVETABLE") & " " & NomeTabella
        Dim NuovaTabella As New DataTable
        Dim NuovaColonna As New DataColumn
        NuovaColonna.Caption = TR("ARCHIVE")
        NuovaColonna.ColumnName = "archivename"
        NuovaColonna.DataType = System.Type.GetType("System.String")
        NuovaTabella.Columns.Add(NuovaColonna)


        ' Errore is the class-level error holder that AggiungiColonnaGriglia fills; on failure its
        ' message is shown and no dialog opens.
        If IsNothing(DB.AggiungiColonnaGriglia(Sistema, FS.CTabella1.VistaGriglia, FS.CTabella1, New CDati.CCampo("archivename", TR("ARCHIVE"), CDati.TipoCampo.Testo), True, Errore, False)) Then
            FM.VisualizzaErrore(Errore.MessaggioErrore)
            Return ""
        End If
        FS.SelezioneSingola = True
        FS.CTabella1.TabellaDati = NuovaTabella

        ' Single quotes are doubled so a table name such as O'Neil stays inside the SQL string
        ' literal.
        Dim tab As DataTable = Sistema.Tabella("SELECT * From so_archives WHERE tablename='" & Replace(NomeTabella, "'", "''") & "' AND eli=0 order by archivename")

        For Each datorow As DataRow In tab.Rows
            Dim NewR As DataRow = FS.CTabella1.TabellaDati.NewRow
            ' Every picker row gets a new GUID, NN False and CC 0, the same base values used by
            ' the other pickers in this file.
            NewR("gguid") = System.Guid.NewGuid().ToString()
            NewR("NN") = False
            NewR("CC") = 0
            NewR("archivename") = datorow("archivename")
            FS.CTabella1.TabellaDati.Rows.Add(NewR)
        Next


        FS.ShowDialog()
        ' ChiusoConX marks a dialog dismissed with the window's X, which callers receive as "".
        If FS.ChiusoConX = True Then
            Return ""
        Else
            Return FS.RigaSelezionata("archivename")
        End If

    End Function

    ''' <summary>
    ''' Lists the table names from Sistema.ElencoTabelle in a narrow single-select picker without
    ''' buttons and returns the chosen name, or "" on cancel.
    ''' </summary>
    Public Function SceltaTabella(ByVal Titolo As String) As String


        Dim FS As New FSceltaSuTabella
        FS.Text = Titolo
        FS.Width = 300
        FS.CTabella1.VisualizzaBottoni = False
        FS.SelezioneSingola = True
        Dim NuovaTabella As New DataTable
        Dim NuovaColonna As New DataColumn
        NuovaColonna.ColumnName = "tablename"
        NuovaColonna.DataType = System.Type.GetType("System.String")
        NuovaTabella.Columns.Add(NuovaColonna)
        ' CreaColonneBase runs before any rows are added, so the NN and CC columns set on each row
        ' come from it.
        DB.CreaColonneBase(NuovaTabella)
        Dim col As DevExpress.XtraGrid.Columns.GridColumn = DB.AggiungiColonnaGriglia(Sistema, FS.CTabella1.VistaGriglia, FS.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "tablename", TR("TABLE"), 150, ColoreTestoColonna, ColoreDisattivatoCampo), False, Errore, False)
        col.ToolTip = ""


        Dim allTabelle As DataTable = Sistema.Tabella("SELECT * FROM so_tables WHERE eli=0 ORDER BY tablename")


        Dim listaTabelle As Dictionary(Of String, Double) = Sistema.ElencoTabelle()


        ' The keys are copied into a new list, so the loop works on a snapshot of the dictionary's
        ' keys.
        For Each tabella As String In New List(Of String)(listaTabelle.Keys)
            If Not SuperU = True Then
                ' Non-superusers do not see names whose first three characters are so_ or lo_ in
                ' any case: "SO_users" is hidden, "orders" is shown. Names shorter than three
                ' characters are compared whole.
                If LCase(Mid(tabella, 1, 3)) <> "so_" And LCase(Mid(tabella, 1, 3)) <> "lo_" Then
                    Dim NewR As DataRow = NuovaTabella.NewRow
                    NewR("tablename") = tabella
                    NewR("NN") = False
                    NewR("CC") = 0
                    NuovaTabella.Rows.Add(NewR)
                End If
            Else
                Dim NewR As DataRow = NuovaTabella.NewRow
                NewR("tablename") = tabella
                NewR("NN") = False
                NewR("CC") = 0
                NuovaTabella.Rows.Add(NewR)
            End If
        Next

        FS.CTabella1.TabellaDati = NuovaTabella
        FS.ShowDialog()
        If FS.ChiusoConX = True Then
            Return ""
        Else
            Return FS.RigaSelezionata("tablename")
        End If


    End Function

    ''' <summary>
    ''' Shows each CCampo in Lista as a name and label row, with an auto-filter row for searching,
    ''' and returns the chosen field name or "" on cancel.
    ''' </summary>
    Public Function SceltaCampo(ByVal NomeTabella As String, ByVal Lista As List(Of CDati.CCampo)) As String

        Dim FS As New FSceltaSuTabella
        FS.Text = TR("FIELDTABLE") & " " & NomeTabella
        Dim NuovaTabella As New DataTable
        Dim NuovaColonna As New DataColumn
        NuovaColonna.Caption = TR("FIELD")
        NuovaColonna.ColumnName = "nomecampo"
        NuovaColonna.DataType = System.Type.GetType("System.String")
        NuovaTabella.Columns.Add(NuovaColonna)
        NuovaColonna = New DataColumn
        NuovaColonna.Caption = TR("LABELFIELD")
        NuovaColonna.ColumnName = "etichettacampo"
        NuovaColonna.DataType = System.Type.GetType("System.String")
        NuovaTabella.Columns.Add(NuovaColonna)

        If IsNothing(DB.AggiungiColonnaGriglia(Sistema, FS.CTabella1.VistaGriglia, FS.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "nomecampo", TR("FIELDNAME"), 100), False, Errore, False)) Then
            FM.VisualizzaErrore(Errore.MessaggioErrore)
            Return ""
        End If
        If IsNothing(DB.AggiungiColonnaGriglia(Sistema, FS.CTabella1.VistaGriglia, FS.CTabella1, New CDati.CCampo(CDati.TipoCampo.Testo, "etichettacampo", TR("LABELFIELD"), 100), False, Errore, False)) Then
            FM.VisualizzaErrore(Errore.MessaggioErrore)
            Return ""
        End If

        FS.SelezioneSingola = True
        FS.CTabella1.TabellaDati = NuovaTabella
        FS.CTabella1.VistaGriglia.OptionsView.ShowAutoFilterRow = True
        For Each camp As CDati.CCampo In Lista
            Dim NewR As DataRow = FS.CTabella1.TabellaDati.NewRow
            NewR("gguid") = System.Guid.NewGuid().ToString()
            NewR("NN") = False
            NewR("CC") = 0
            ' In VB, = treats Nothing as equal to "", so a Nothing name or label is stored as an
            ' empty string.
            If camp.NomeCampo = "" Then
                NewR("nomecampo") = ""
            Else
                NewR("nomecampo") = camp.NomeCampo
            End If
            If camp.EtichettaCampo = "" Then
                NewR("etichettacampo") = ""
            Else
                NewR("etichettacampo") = camp.EtichettaCampo
            End If
            FS.CTabella1.TabellaDati.Rows.Add(NewR)
        Next

        FS.ShowDialog()
        If FS.ChiusoConX = True Then
            Return ""
        Else
            Return FS.RigaSelezionata("nomecampo")
        End If

    End Function
    ''' <summary>
    ''' Hides the editor and greys the wrapper background and the label text, so the field shows as
    ''' unavailable.
    ''' </summary>
    Public Sub StileControlloCampoNONVisualizzabile(ByVal ControlloCampo As Object, ByVal ControlloEtichetta As LabelControl, ByVal Controllo As IControlloCampo)
        ControlloCampo.visible = False
        Controllo.ColoreSfondoCampo = Color.LightGray
        ControlloEtichetta.ForeColor = Color.Gray
    End Sub
    ''' <summary>
    ''' ControlloCampo is late-bound, so it must expose Properties.Appearance at run time. Style
    ''' keys override the defaults: CDT editor text, CDS editor background, CTE label text, CBO
    ''' border, TF font (1 bold, 2 italic).
    ''' </summary>
    Public Sub StileControlloCampoMobile(ByVal ControlloCampo As Object, ByVal ControlloEtichetta As LabelControl, ByVal Campo As CDati.CCampoControllo, ByVal Controllo As IControlloCampo)
        ControlloCampo.Properties.Appearance.Options.UseForeColor = True
        ControlloCampo.Properties.Appearance.Options.UseBackColor = True
        ControlloCampo.Properties.Appearance.Options.UseFont = True
        ControlloEtichetta.ToolTip = "[" & Campo.NomeCampo & "]"

        If Campo.Stile.ContainsKey("CDT") Then
            ControlloCampo.Properties.Appearance.ForeColor = COLORE(Campo.Stile("CDT"))
        Else
            ControlloCampo.Properties.Appearance.ForeColor = ColoreTestoCampo
        End If
        If Campo.Stile.ContainsKey("CDS") Then
            ControlloCampo.Properties.Appearance.BackColor = COLORE(Campo.Stile("CDS"))
        Else
            ControlloCampo.Properties.Appearance.BackColor = ColoreSfondoCampo
        End If
        ' The final background is copied to the wrapper so it matches the editor, whether it came
        ' from the style or the default.
        Controllo.ColoreSfondoCampo = ControlloCampo.Properties.Appearance.BackColor

        If Campo.Stile.ContainsKey("CTE") Then
            ControlloEtichetta.ForeColor = COLORE(Campo.Stile("CTE"))
        Else
            ControlloEtichetta.ForeColor = ColoreEtichettaCampo
        End If
        If Campo.Stile.ContainsKey("CBO") Then
            Controllo.ColoreBordo = COLORE(Campo.Stile("CBO"))
        Else
            Controllo.ColoreBordo = ColoreBordoControllo
        End If

        ' A missing TF counts as 0, which matches no case, so the editor keeps its current font.
        Select Case If(Campo.Stile.ContainsKey("TF"), Campo.Stile("TF"), 0)
            Case 1
                ControlloCampo.Properties.Appearance.Font = New Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Bold)
            Case 2
                ControlloCampo.Properties.Appearance.Font = New Font(FontCampoMobile.Name, FontCampoMobile.Size, FontStyle.Italic)
        End Select
        ' The label text is the field's label passed through NT.TRD; the tooltip set above shows
        ' the raw field name in brackets.
        ControlloEtichetta.Text = NT.TRD(Campo.EtichettaCampo)


    End Sub

    ''' <summary>
    ''' Applies the shared look to a field: focus background and text colours, skin, a borderless
    ''' editor, the mobile fonts and a top-aligned label.
    ''' </summary>
    Public Sub InizializzaControlloCampo(ByVal ControlloCampo As Object, ByVal ControlloEtichetta As LabelControl, ByVal ControlloPadre As Control)

        ControlloCampo.Properties.AppearanceFocused.Options.UseBackColor = True
        ControlloCampo.Properties.AppearanceFocused.Options.UseForeColor = True
        ControlloCampo.Properties.AppearanceFocused.BackColor = ColoreFocusCampo
        ControlloCampo.Properties.AppearanceFocused.ForeColor = ColoreTestoFocusCampo
        ControlloCampo.Properties.LookAndFeel.SkinName = SkinControllo
        ControlloCampo.BorderStyle = BorderStyles.NoBorder

        ControlloEtichetta.Appearance.Font = FontEtichettaMobile
        ControlloCampo.Font = FontCampoMobile
        ControlloEtichetta.ForeColor = ColoreEtichettaCampo
        ControlloEtichetta.Appearance.TextOptions.HAlignment = HorzAlignment.Default
        ControlloEtichetta.Appearance.Options.UseTextOptions = True
        ControlloEtichetta.Appearance.TextOptions.VAlignment = VertAlignment.Top


    End Sub

    ''' <summary>
    ''' Brings the field's tab page to the front in whichever detail container owns it (CDettaglio
    ''' or CDettaglioMobile). It does nothing when the page or the detail is missing.
    ''' </summary>
    Public Sub TabCampo(ByVal ControlloCampo As IControlloCampo)

        If Not IsNothing(ControlloCampo.PaginaTab) AndAlso Not IsNothing(ControlloCampo.Dettaglio) Then
            If TypeOf (ControlloCampo.Dettaglio) Is CDettaglio Then
                DirectCast(ControlloCampo.Dettaglio, CDettaglio).ContenitoreTAB.SelectedTabPage = ControlloCampo.PaginaTab
            End If
            If TypeOf (ControlloCampo.Dettaglio) Is CDettaglioMobile Then
                DirectCast(ControlloCampo.Dettaglio, CDettaglioMobile).ContenitoreTAB.SelectedTabPage = ControlloCampo.PaginaTab
            End If


        End If

    End Sub

    ''' <summary>
    ''' AutoScrollPosition reads back negative offsets, hence Math.Abs, but is set with positive
    ''' ones. Traced as the code compares: Top 800, height 40, offset 200, Bottom 500 gives 840 &gt;
    ''' 700, so it scrolls to 790. Top 100 with offset 200 is above the view and also scrolls to Top
    ''' - 10.
    ''' </summary>
    Public Sub FocusCampo(ByVal ControlloCampo As Control, ByVal ControlloFocus As Object, ByVal ContenitoreScroll As XtraScrollableControl)
        ControlloCampo.BackColor = ControlloFocus.Properties.AppearanceFocused.BackColor

        If Not IsNothing(ContenitoreScroll) Then
            If (ControlloCampo.Top + ControlloFocus.Height) > (Math.Abs(ContenitoreScroll.AutoScrollPosition.Y) + ContenitoreScroll.Bottom) Then
                ContenitoreScroll.AutoScrollPosition = New System.Drawing.Point(0, ControlloCampo.Top - 10)
            Else

                If ControlloCampo.Top < Math.Abs(ContenitoreScroll.AutoScrollPosition.Y) Then
                    ContenitoreScroll.AutoScrollPosition = New System.Drawing.Point(0, ControlloCampo.Top - 10)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' On Error Resume Next makes any failing assignment be skipped while the rest still run.
    ''' </summary>
    Public Sub RidimensionaCampo(ByVal ControlloCampo As Control, ByVal ControlloEtichetta As LabelControl, ByVal ControlloPadre As Control)

        On Error Resume Next

        ' A CCheck parent gets a fixed 50-pixel editor at left 20, while the label spans the
        ' parent. Any other parent gets an editor that fills its width minus 1-pixel margins.
        If TypeOf (ControlloPadre) Is CCheck Then
            ControlloCampo.Left = 20
            ControlloCampo.Width = 50
            ControlloEtichetta.Width = ControlloPadre.Width - 2
        Else
            ControlloCampo.Left = 1
            ControlloCampo.Width = ControlloPadre.Width - 2
            ControlloEtichetta.Width = ControlloCampo.Width - 2
        End If


        ControlloEtichetta.Height = 16
        ControlloEtichetta.Left = 5
        ControlloEtichetta.Top = 2
        ' The label is 16 pixels high at top 2, so the editor starts at 19; a parent 60 high gives
        ' an editor 60 - 19 - 1 = 40 high.
        ControlloCampo.Top = ControlloEtichetta.Top + ControlloEtichetta.Height + 1
        ControlloCampo.Height = ControlloPadre.Height - ControlloCampo.Top - 1


    End Sub


End Class 'CPocketSell
