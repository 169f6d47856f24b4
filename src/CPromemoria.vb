' Shows the open reminder notifications of one detail record as items in an accordion menu, and
' lets the user create or edit them through the FPromemoria dialog. Setting Dettaglio runs the
' query and rebuilds the items, and Aggiorna simply sets it again to reload. Each entry point
' (popup menu item, context button, item click) follows the same steps: the dialog runs modally,
' and only if it was confirmed are title and description resolved against the detail. The
' notification is then saved with DB.SalvaNotifica, the list is reloaded, and FM is asked to
' refresh its notifications.
Imports DevExpress.XtraBars.Navigation
Imports Newtonsoft.Json.Linq

Friend Class CPromemoria

    Private _Dettaglio As IDettaglio = Nothing
    ''' <summary>
    ''' Templates for new reminders. When it is not empty, the context button offers a popup menu
    ''' instead of opening the dialog directly, and each object supplies DES, CDATA, CTITLE and
    ''' CDESC.
    ''' </summary>
    Public TemplatePromemoria As JArray = New JArray
    ''' <summary>
    ''' Holds only the elements added by the setter, so a reload removes those and leaves designer
    ''' elements such as AccordionControlElement5 in place.
    ''' </summary>
    Private Elenco As List(Of AccordionControlElement) = New List(Of AccordionControlElement)  'lista del Menu Promemoria

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AccordionControlElement5.Text = NT.TR("REMINDER")

    End Sub

    ''' <summary>
    '''  Riferimento al dettaglio che contiene  questo pannello Promemoria ( sono colelgati 1:1).
    ''' </summary>
    ''' <returns></returns>
    Public Property Dettaglio() As IDettaglio
        Get
            Return _Dettaglio
        End Get
        Set(ByVal value As IDettaglio)
            ' A Nothing value is ignored, which keeps the previous detail and its list.
            If Not IsNothing(value) Then
                _Dettaglio = value
                ' With an empty GGUID the detail is stored but nothing is removed or loaded, so
                ' any items from the previous detail stay visible.
                If _Dettaglio.GGUID = "" Then
                    Exit Property
                End If
                Dim dtPromemoria As DataTable

                'Barra Collassabile menu
                AccordionControl2.BeginUpdate()
                ' The Finally block makes EndUpdate always pair with BeginUpdate; a failing query
                ' still throws out of the setter, and Aggiorna catches it.
                Try

                'Rimuovo le voci se già presenti caricate precedentemente
                For Each c As AccordionControlElement In Elenco
                    AccordionControl2.Elements.Remove(c)
                Next c
                Elenco.Clear()

                ' Single quotes in the table name and GGUID are doubled so the values fit inside
                ' the SQL literals. Rows arrive newest noticedate first, and items are added in
                ' that order.
                dtPromemoria = NT.Sistema.Tabella("SELECT * FROM so_notifications WHERE tap='" & Replace(_Dettaglio.NomeTabella, "'", "''") & "' AND gguidp='" & Replace(_Dettaglio.GGUID, "'", "''") & "' AND eli = 0 and arc < 9000 and dsp='' ORDER by noticedate DESC")

                For Each dr As DataRow In dtPromemoria.Rows
                    Dim grp As AccordionControlElement = AccordionControl2.Elements.Add
                    ' Puts the title on the first line and the description below it in smaller
                    ' gray text, using the control's markup tags.
                    grp.Text = String.Format("{0}<br><size=9><color=gray>{1}", dr("notificationtitle"), dr("notificationdescription"))
                    grp.Style = ElementStyle.Item
                    grp.Appearance.Normal.Font = New Font("Calibri", 11)
                    grp.Appearance.Normal.BackColor = Color.FromArgb(229, 230, 236)

                    grp.Appearance.Hovered.Font = New Font("Calibri", 11)
                    grp.Appearance.Hovered.BackColor = Color.LightSlateGray
                    grp.Appearance.Hovered.ForeColor = Color.White

                    grp.Appearance.Pressed.Font = New Font("Calibri", 11)
                    ' The row is kept so that ElementClick can turn it back into a notification.
                    grp.Tag = dr
                    Elenco.Add(grp)
                Next dr

                Finally
                    AccordionControl2.EndUpdate()
                End Try

            End If

        End Set
    End Property

    ''' <summary>
    ''' Gestione menu contestualizzato  underline click pulsante rimando da promeoria
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub PremoBottonePOP(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)

        ' Tag is the Object array built in the context button handler, holding the marker and
        ' either a template JObject or Nothing.
        If e.Item.Tag(0) = "NUOVOP" Then
            Dim FPromemoria As New FPromemoria
            FPromemoria.TabellaPadre = _Dettaglio.NomeTabella
            FPromemoria.GGUIDPadre = _Dettaglio.GGUID

            FPromemoria.TabellaDettaglio = _Dettaglio.NomeTabella
            FPromemoria.GGUIDDettaglio = _Dettaglio.GGUID
            FPromemoria.Dettaglio = _Dettaglio
            FPromemoria.GGUIDPadre = _Dettaglio.GGUID
            'Template per Apertura nuovo promemoria
            If Not IsNothing(e.Item.Tag(1)) Then
                Dim oD As JObject = CType(e.Item.Tag(1), JObject)
                FPromemoria.CapoData = oD.Item("CDATA").ToString
                FPromemoria.Titolo = oD.Item("CTITLE").ToString
                FPromemoria.Descrizione = oD.Item("CDESC").ToString
            End If
            FPromemoria.ShowDialog()
            If FPromemoria.PromemoriaCorretto Then
                'Per collegare la notifica anche al dettaglio se è un utlizzo da dettaglio
                If Not IsNothing(Me.Dettaglio) Then
                    ' Title and description are rebuilt from the notification's templates using
                    ' the values of the current detail.
                    FPromemoria.Notifica.Titolo = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateTitolo)
                    FPromemoria.Notifica.Descrizione = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateDescrizione)
                End If


                ' If the save fails, the error is shown and the list is not reloaded.
                If Not DB.SalvaNotifica(NT.Sistema, FPromemoria.Notifica, Errore) Then
                    FM.VisualizzaErrore(Errore.MessaggioErrore)
                    Exit Sub
                End If
                If Not Aggiorna(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
                If Not IsNothing(FM) Then FM.AggiornaNotifiche()
            End If
        End If

    End Sub

    Private Sub AccordionControl2_ContextButtonClick(sender As Object, e As DevExpress.Utils.ContextItemClickEventArgs) Handles AccordionControl2.ContextButtonClick
        Dim PM As AccordionControl = CType(sender, AccordionControl)
        ' Only context buttons without a Tag are handled; any other button does nothing.
        If IsNothing(e.Item.Tag) Then
            If TemplatePromemoria.Count > 0 Then
                ' The popup is rebuilt from a reset menu on each click, with a blank entry first
                ' and then one entry per template, all routed to PremoBottonePOP.
                FM.ResettaPopMenu()
                AddHandler FM.AggiungiVocePopMenu(NT.TR("NEWREMINDER"), New Object() {"NUOVOP", Nothing}, My.Resources.Resources.push_pin, True).ItemClick, AddressOf PremoBottonePOP
                Dim o As JObject
                For Each o In TemplatePromemoria
                    AddHandler FM.AggiungiVocePopMenu(o.Item("DES").ToString(), New Object() {"NUOVOP", o}, My.Resources.Resources.push_pin, True).ItemClick, AddressOf PremoBottonePOP
                Next
                FM.PM.AddItems(FM.BottoniMenuPop.ToArray)
                FM.PM.ShowPopup(MousePosition)
            Else
                ' With no templates the dialog opens directly. This path sets only Dettaglio on
                ' the form, not the parent and detail table/GGUID properties.
                Dim FPromemoria As New FPromemoria
                FPromemoria.Dettaglio = _Dettaglio
                FPromemoria.ShowDialog()
                If FPromemoria.PromemoriaCorretto Then
                    'Per collegare la notifica anche al dettaglio se è un utlizzo da dettaglio
                    If Not IsNothing(Me.Dettaglio) Then
                        FPromemoria.Notifica.Titolo = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateTitolo)
                        FPromemoria.Notifica.Descrizione = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateDescrizione)
                    End If

                    If Not DB.SalvaNotifica(NT.Sistema, FPromemoria.Notifica, Errore) Then
                        FM.VisualizzaErrore(Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    If Not Aggiorna(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
                    If Not IsNothing(FM) Then FM.AggiornaNotifiche()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reloads the list by assigning the current detail back to the property, which reruns the
    ''' setter's query. The error is reset first, and any exception from the reload is reported as
    ''' E320 with a False result.
    ''' </summary>
    Public Function Aggiorna(ByRef errore As CPocketSell.CErrore) As Boolean
        errore.Reset()
        Try
            Me.Dettaglio = _Dettaglio
        Catch ex As Exception
            errore.CodiceErrore = "E320"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Sub CPromemoria_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub AccordionControl2_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.ElementClickEventArgs) Handles AccordionControl2.ElementClick
        ' Reminder items carry a DataRow in Tag. Elements tagged with an Integer are skipped.
        If TypeOf (e.Element.Tag) Is Integer Then
            Exit Sub
        End If
        Dim FPromemoria As New FPromemoria
        FPromemoria.Dettaglio = _Dettaglio

        ' If the row cannot be converted into a notification, the error is shown and no dialog
        ' opens.
        Dim [not] As CDati.CNotifica = DB.CreaCNotifica(CType(e.Element.Tag, DataRow), Errore)
        If IsNothing([not]) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
        FPromemoria.Notifica = [not]
        FPromemoria.ShowDialog()
        If FPromemoria.PromemoriaCorretto Then
            'Per collegare la notifica anche al dettaglio se è un utlizzo da dettaglio
            If Not IsNothing(Me.Dettaglio) Then
                FPromemoria.Notifica.Titolo = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateTitolo)
                FPromemoria.Notifica.Descrizione = DB.CreaAbbinamenti(NT.Sistema, Me.Dettaglio, FPromemoria.Notifica.TemplateDescrizione)
            End If

            If Not DB.SalvaNotifica(NT.Sistema, FPromemoria.Notifica, Errore) Then
                FM.VisualizzaErrore(Errore.MessaggioErrore)
                Exit Sub
            End If
            If Not Aggiorna(Errore) Then FM.VisualizzaErrore(Errore.MessaggioErrore) : Exit Sub
            If Not IsNothing(FM) Then FM.AggiornaNotifiche()
        End If
    End Sub
End Class
