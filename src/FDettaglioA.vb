' Hosts a CDettaglioMobile as its first control and remembers the window size for each table in
' the user parameter array "FORM". The table-name constructor restores a stored height and width.
' Closing asks whether to save when data changed, and cancels the close while the popup is open.
' Closed writes the size back, removes the menu entry, disposes the detail control and unregisters
' the form from MMain. Shown grows the height from the section heights only when no stored size
' was applied.
Imports Newtonsoft.Json.Linq

Friend Class FDettaglioA
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set to True only when the table-name constructor applied a stored size, so Shown then leaves
    ''' the height alone.
    ''' </summary>
    Private DimensioniSalvate As Boolean = False

    Public Sub New()

        ' Questa chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()
        MMain.FormAttivi.Add(Me)
        ' Aggiungere tutte le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    ''' <summary>
    ''' The first entry with T = "FORM" and S equal to the upper-cased table name ends the search,
    ''' even when its size is unusable, in which case the designer size is kept.
    ''' </summary>
    Public Sub New(ByVal tablename As String)

        InitializeComponent()
        ' Aggiungere tutte le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        DimensioniSalvate = False
        If MMain.NT.Sistema.ParametriUtente.TryGetValue("FORM", Nothing) Then
            For Each item As JObject In MMain.NT.Sistema.ParametriUtente("FORM")
                If item("T") IsNot Nothing AndAlso item("S") IsNot Nothing AndAlso item("T").ToString = "FORM" AndAlso item("S").ToString = UCase(tablename) Then
                    Dim memh As Integer = 0
                    Dim memw As Integer = 0
                    ' For example, HEIGHT "600" and WIDTH "800" are applied, while a missing,
                    ' non-numeric or zero value leaves both dimensions unchanged.
                    If Integer.TryParse(Convert.ToString(item("HEIGHT")), memh) AndAlso Integer.TryParse(Convert.ToString(item("WIDTH")), memw) AndAlso memh > 0 AndAlso memw > 0 Then
                        Me.Height = memh
                        Me.Width = memw
                        DimensioniSalvate = True
                    End If
                    Exit For
                End If
            Next
        End If
        MMain.FormAttivi.Add(Me)
    End Sub
    Private Sub FDettaglioA_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' The first control is cast directly, and its NomeTabella, upper-cased as in the
        ' constructor, is the key for the stored size.
        Dim cdet As CDettaglioMobile = Controls(0)
        ' Size is stored only in the Normal state, so maximized or minimized dimensions never
        ' overwrite the saved ones.
        If Me.WindowState = FormWindowState.Normal Then
            Dim tProllo As Boolean = False
            ' Creates the "FORM" array when absent, so both the loop and the later Add have a
            ' target.
            If MMain.NT.Sistema.ParametriUtente.TryGetValue("FORM", Nothing) = False Then
                Dim novo2 As New JArray
                MMain.NT.Sistema.ParametriUtente.Add("FORM", novo2)
            End If
            For Each item As JObject In MMain.NT.Sistema.ParametriUtente("FORM")
                If item("T") IsNot Nothing AndAlso item("S") IsNot Nothing AndAlso item("T").ToString = "FORM" AndAlso item("S").ToString = UCase(cdet.NomeTabella) Then
                    item("HEIGHT") = Me.Height
                    item("WIDTH") = Me.Width

                    tProllo = True
                    Exit For
                End If
            Next

            ' When no entry matched, a new one is appended with the same T and S keys that the
            ' constructor searches for.
            If Not tProllo Then
                Dim novo As New JObject
                novo.Add("T", "FORM")
                novo.Add("S", UCase(cdet.NomeTabella))
                novo.Add("HEIGHT", Me.Height)
                novo.Add("WIDTH", Me.Width)
                CType(MMain.NT.Sistema.ParametriUtente("FORM"), JArray).Add(novo)
            End If
        End If

        ' Removes this form's entry from the open-menu group, and removes and disposes the group
        ' itself once it is empty.
        If IsNothing(cdet.VoceMenu) = False Then
            MMain.FM.MenuAperti.Elements.Remove(cdet.VoceMenu)
            cdet.VoceMenu.Dispose()
            cdet.VoceMenu = Nothing
            If MMain.FM.MenuAperti.Elements.Count = 0 Then
                MMain.FM.AccordionControl1.Elements.Remove(MMain.FM.MenuAperti)
                MMain.FM.MenuAperti.Dispose()
                MMain.FM.MenuAperti = Nothing
            End If
        End If
        ' After disposal the current-detail reference is cleared and the form leaves the active
        ' list it joined in its constructor.
        cdet.Dispose()
        MMain.DettaglioAttuale = Nothing
        MMain.FormAttivi.Remove(Me)
    End Sub

    Private Sub FDettaglioA_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim cdet As CDettaglioMobile = Controls(0)
        ' The prompt appears only when the control is editable, saving is enabled, and the main or
        ' additional tables report changes.
        If cdet.Editabile AndAlso cdet.AbilitaSalva Then
            If cdet.MODATT OrElse cdet.MODATTTabelleAggiuntive() Then
                MMain.FM.ResettaPopMenu()
                MMain.FM.AggiungiTestoPopMenu(MMain.NT.TR("SAVE?"), My.Resources.Resources.diskette32, True)
                AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("YES"), {cdet, "SALVAECHIUDI"}, My.Resources.Resources.checkmark32, True).ItemClick, AddressOf MMain.NT.PremoBottonePOPDettaglio
                AddHandler MMain.FM.AggiungiVocePopMenu(MMain.NT.TR("NO"), {cdet, "CHIUDI"}, My.Resources.Resources.close32, True).ItemClick, AddressOf MMain.NT.PremoBottonePOPDettaglio
                MMain.FM.PM.AddItems(MMain.FM.BottoniMenuPop.ToArray)
                MMain.FM.PM.ShowPopup(Control.MousePosition)
                ' Closing stops here; the popup items pass cdet with "SALVAECHIUDI" or "CHIUDI" to
                ' PremoBottonePOPDettaglio, which handles the choice.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub FDettaglioA_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A wait cursor is shown on both the main form and this form while RiallineaCampi realigns
        ' the fields.
        MMain.FM.Cursor = Cursors.WaitCursor
        Me.Cursor = Cursors.WaitCursor
        If TypeOf Controls(0) Is CDettaglioMobile Then
            CType(Controls(0), CDettaglioMobile).RiallineaCampi()
        End If
        MMain.FM.Cursor = Cursors.Default
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub FDettaglioA_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activating the form marks its detail control as current; Closed resets this to Nothing.
        MMain.DettaglioAttuale = Controls(0)
    End Sub

    Private Sub FDettaglioA_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If DimensioniSalvate = False Then
            Dim cm = TryCast(Controls(0), CDettaglioMobile)
            If Not cm Is Nothing Then
                Dim maxAltezzaSezioni As Single = 0

                For Each item As CSezioneMobile In cm.Sezioni
                    If item.AltezzaMassima > maxAltezzaSezioni Then
                        maxAltezzaSezioni = item.AltezzaMassima
                    End If
                Next
                ' Calcola l'altezza ottimale del form in base all'altezza massima delle sezioni
                If maxAltezzaSezioni > 0 Then
                    ' Aggiungere uno spazio extra per il titolo, bordi, etc.
                    Dim spazioExtra As Single = 100 ' Valore stimato per il titolo e i bordi
                    ' For example, a tallest section of 450 gives 550. With a 1000-pixel working
                    ' area the cap is 900, so the final height is 550. It is applied only when it
                    ' exceeds the current height, so the form never shrinks.
                    Dim altezzaOttimale As Integer = CInt(Math.Ceiling(maxAltezzaSezioni + spazioExtra))

                    ' Limita l'altezza massima per non occupare tutto lo spazio
                    Dim areaLavoro = Screen.FromControl(Me).WorkingArea
                    Dim altezzaMaxConsentita As Integer = CInt(Math.Floor(areaLavoro.Height * 0.9)) ' 90% dell'altezza dello schermo

                    Dim altezzaFinale As Integer = Math.Min(altezzaOttimale, altezzaMaxConsentita)
                    If altezzaFinale > Me.Height Then
                        Me.Height = altezzaFinale
                        ' Centra il form dopo il ridimensionamento
                        Me.CenterToScreen()
                    End If
                End If
            End If
        End If
    End Sub

End Class
