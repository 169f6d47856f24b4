' Drives the last steps and the back navigation of a multi-page wizard built on XtraTabControl
' pages. CreazioneFinaleUtente saves the account and then builds a database from a default
' template, or opens the online template picker through CaricaTemplateOnLine. InstallaLicenza
' downloads a key and adds it to the system key ring. The NavIndietro handler chooses the previous
' page from the current page and Storia. Shared state runs through MMain.Errore,
' SchermataCaricatura, Titolo, the NavIndietro/NavAvanti visibility and the ListaLinkTemplate
' history of picker URLs.
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraTab

Partial Friend Class FStart
    Inherits XtraForm

    ''' <summary>
    ''' Saving runs only when NUOVO is set. If the save fails, the method returns on XtraTabPage11
    ''' before NuovoAccount is set. Otherwise NuovoAccount becomes True on both the new and the
    ''' existing-account paths.
    ''' </summary>
    Private Sub CreazioneFinaleUtente()

        If NUOVO Then

            MMain.TipoNuovo = 1
            MMain.NuovoUsername = CTestone5.TestoInserito
            MMain.NuovaPassword = CTestone4.TestoInserito
            ' Removing any entry under the same name first means a repeat run replaces the stored
            ' account instead of meeting an existing key in Add.
            If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
            End If
            MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)
            If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                VisualizzaErrore(MMain.Errore.CodiceErrore)
                Me.SchermataCaricatura("", "") = False
                GesMsgBox(MMain.NT.TR("INSERTFINALCREATEDERROR").ToString, MMain.NT.TR("INSERTFINALCREATED").ToString, MsgStyle.BottoneOK, MMain.NT.TR("INSERTFINAL2").ToString, Nothing, MMain.NomePiccolo)
                NavIndietro.Visible = False
                XtraTabControl1.SelectedTabPage = XtraTabPage11
                Exit Sub
            End If
        End If
        Me.SchermataCaricatura("", "") = False
        NuovoAccount = True

        If NUOVO Then
            Me.SchermataCaricatura(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
            ' An empty link means no default template was found, so the user is sent to the online
            ' picker instead.
            Dim LinkTemplate As String = CercaTemplateDefault()
            Me.SchermataCaricatura("", "") = False

            If LinkTemplate <> "" Then
                ' Both database-name fields get the translated standard name before the database
                ' is created from the template.
                CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")

                If CreaDBDaTemplate(LinkTemplate, True, MMain.Errore) = False Then
                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                    Me.SchermataCaricatura("", "") = False
                    Exit Sub
                End If
            Else
                Me.NavIndietro.Visible = False
                ' The Boolean result is ignored. On failure CaricaTemplateOnLine has already shown
                ' the error, and the current page stays selected with NavIndietro hidden.
                CaricaTemplateOnLine()
                Exit Sub
            End If
        Else
            ' An existing account skips template handling and goes straight to XtraTabPage8 with
            ' an empty title.
            Me.SchermataCaricatura("", "") = False
            Titolo = ""
            Me.NavIndietro.Visible = False
            Me.XtraTabControl1.SelectedTabPage = XtraTabPage8
        End If

    End Sub
    ''' <summary>
    ''' Returns True only after the WebView points at the template URL and XtraTabPage16 is
    ''' selected. LinkInizialeSceltaTemplate is cleared first, so every failure leaves it empty.
    ''' </summary>
    Private Function CaricaTemplateOnLine() As Boolean

        Try
            LinkInizialeSceltaTemplate = ""
            Me.SchermataCaricatura(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
            ListaTemplate = Sincro.RecuperaTemplate(MMain.Errore, "")
            Me.SchermataCaricatura("", "") = False
            ' A Nothing list is reported with the message that RecuperaTemplate left in
            ' MMain.Errore. No error code is set here.
            If IsNothing(ListaTemplate) Then
                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                Return False
            End If
            ' A template list without "url" throws here. The catch stores E337X, shows the
            ' message and the caller sees False.
            LinkInizialeSceltaTemplate = ListaTemplate("url").ToString
            ' A malformed URL makes New Uri throw, which also ends in the E337X catch.
            Me.WebView21.Source = New Uri(LinkInizialeSceltaTemplate)
            ' NavAvanti stays hidden while the picker is shown. The back handler shows it again
            ' when leaving XtraTabPage16.
            Me.NavAvanti.Visible = False
            Me.XtraTabControl1.SelectedTabPage = XtraTabPage16

        Catch ex As Exception
            MMain.Errore.CodiceErrore = "E337X"
            MMain.Errore.MessaggioErrore = ex.Message
            VisualizzaErrore(MMain.Errore.MessaggioErrore)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns True and does nothing when either LinkAcquisto or GGUIDAcquisto is empty. The remote
    ''' package is marked as used before the key is added locally, so a failed mark leaves the key
    ''' ring unchanged. Any exception, including a reply without KEY, becomes E337V.
    ''' </summary>
    Public Function InstallaLicenza(ByRef errore As CPocketSell.CErrore) As Boolean

        errore.Reset()

        If LinkAcquisto = "" Or GGUIDAcquisto = "" Then Return True

        Try
            Dim client As New System.Net.WebClient
            Dim reader As New StreamReader(client.OpenRead(LinkAcquisto))
            Dim str As String = reader.ReadToEnd()
            Dim Dati = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(str)
            Dim Trovato As Boolean = False
            ' Each key-ring entry pairs a machine serial (PC) with a key (CH). A duplicate is only
            ' an entry whose CH equals the downloaded KEY and whose PC equals this machine's
            ' serial. The same key stored for another PC does not match.
            For Each Elemento As JObject In SSistema.PortaChiavi
                If Elemento.Item("CH").ToString = Dati.Item("KEY").ToString And Elemento.Item("PC").ToString = MMain.NT.SerialePC Then
                    Trovato = True
                    Exit For
                End If
            Next
            If Trovato Then
                ' The caller receives False even though the code is E000, with the message saying
                ' the license is already installed.
                errore.CodiceErrore = "E000"
                errore.MessaggioErrore = MMain.NT.TR("LICENSEALREADYINSTALL")
                Return False
            End If

            If Sincro.MarcaPacchettoMyNiosUsato(SAccount, GGUIDAcquisto, errore) = False Then Return False

            Dim NuovaChiave As New JObject
            NuovaChiave.Add("PC", MMain.NT.SerialePC)
            NuovaChiave.Add("CH", Dati.Item("KEY").ToString)
            SSistema.PortaChiavi.Add(NuovaChiave)
            MMain.NT.ControllaChiavi(SSistema)
            If SSistema.SalvaSettaggiSO(errore) = False Then Return False
        Catch ex As Exception
            errore.CodiceErrore = "E337V"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Both timers are stopped and the pane colour is reset on every back click. The branches then
    ''' test the current page, and several of them exit early so that later checks cannot act on a
    ''' page changed above.
    ''' </summary>
    Private Sub NavIndietro_ElementClick(sender As Object, e As NavElementEventArgs) Handles NavIndietro.ElementClick
        Timer1.Stop()
        Timer3.Stop()

        TileNavPane1.Appearance.BackColor = Color.FromArgb(255, 70, 73, 88)


        If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage20) Then
            CaricaPrefissi()
            XtraTabControl1.SelectedTabPage = XtraTabPage9
            Titolo = MMain.NT.TR("INSERTACCOUNTNEW")
            NavIndietro.Visible = True
            HyperlinkLabelControl3.Enabled = False
            ' The countdown restarts at 120 seconds, which the label shows as -02:00. Timer4 stays
            ' off until the page is reopened.
            contasecondimail = 120
            LabelControl21.Text = "-02:00"
            Timer4.Enabled = False
        ElseIf Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage16) Then
            If Storia = TipoStoria.NuovoDataBaseCloud Then
                NavIndietro.Visible = False
            End If

            ' ListaLinkTemplate works as the picker's URL history. With [A, B, C] the WebView
            ' loads B and C is removed, leaving [A, B]. With one entry or none, the picker is
            ' closed and the wizard returns to XtraTabPage2.
            If ListaLinkTemplate.Count > 1 Then
                WebView21.Source = New Uri(ListaLinkTemplate(ListaLinkTemplate.Count - 2))
                ListaLinkTemplate.RemoveAt(ListaLinkTemplate.Count - 1)
            Else
                Me.NavAvanti.Visible = True
                Me.XtraTabControl1.SelectedTabPage = XtraTabPage2
            End If
            Exit Sub
        Else
            ' For a new cloud database, XtraTabPage10 goes back to the picker and XtraTabPage18
            ' goes back to XtraTabPage10 with the chosen template name filled in. Any other page
            ' does nothing, and the handler exits either way.
            If Storia = TipoStoria.NuovoDataBaseCloud Then
                If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                    Me.NavIndietro.Visible = False
                    Me.NavAvanti.Visible = False
                    Titolo = MMain.NT.TR("SELECTMODELDB")
                    CaricaTemplateOnLine()
                Else
                    If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage18) Then
                        Me.NavIndietro.Visible = True
                        Me.NavAvanti.Visible = True
                        Titolo = MMain.NT.TR("INSERTNAMEDBTOCREATE")
                        Me.PictureBox17.Image = My.Resources.Resources.database256
                        CTestone7.TestoInserito = NomeSceltaTemplate
                        CTestone10.TestoInserito = NomeSceltaTemplate
                        CTestone8.Visible = False
                        Me.XtraTabControl1.SelectedTabPage = XtraTabPage10
                    End If
                End If
                Exit Sub
            End If

            ' When adding a template, only XtraTabPage3 has a back step, to XtraTabPage10.
            If Storia = TipoStoria.AggiungiTemplate Then
                If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage3) Then
                    Me.NavIndietro.Visible = False
                    Titolo = ""
                    Me.XtraTabControl1.SelectedTabPage = XtraTabPage10
                End If
                Exit Sub
            End If

            If Storia = TipoStoria.NuovaInstallazione Or Storia = TipoStoria.AggiungiDataBase Or Storia = TipoStoria.ConvertiAccountLocale Or Storia = TipoStoria.AggiungiTemplateDAFile Then
                If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage4) Then
                    Me.NavIndietro.Visible = True
                    Me.XtraTabControl1.SelectedTabPage = XtraTabPage2

                ElseIf Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage3) Then
                    If NUOVO Then
                        Me.NavIndietro.Visible = False
                    End If
                    Me.XtraTabControl1.SelectedTabPage = XtraTabPage2
                ElseIf Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage13) Then
                    ' When counters exist, the handler goes to XtraTabPage12, and NavIndietro
                    ' stays visible only if EsisteInfo is set. With neither counters nor info, the
                    ' click leaves XtraTabPage13 unchanged.
                    If EsisteContatori = True Then
                        Titolo = MMain.NT.TR("INSERTVALUECOUNTER")
                        NavIndietro.Visible = False
                        Me.XtraTabControl1.SelectedTabPage = XtraTabPage12
                        If EsisteInfo = False Then
                            NavIndietro.Visible = False
                        Else
                            NavIndietro.Visible = True
                        End If
                    Else
                        If EsisteInfo = True Then
                            Titolo = MMain.NT.TR("INSERTYOURDATA")
                            NavIndietro.Visible = False
                            Me.XtraTabControl1.SelectedTabPage = XtraTabPage11
                            NavIndietro.Visible = False
                        End If
                    End If
                Else
                    ' After moving to XtraTabPage11, the checks below see page 11. That page
                    ' matches none of them, so nothing else changes.
                    If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage12) Then
                        If EsisteInfo = True Then
                            Titolo = MMain.NT.TR("INSERTYOURDATA")
                            NavIndietro.Visible = False
                            Me.XtraTabControl1.SelectedTabPage = XtraTabPage11
                            NavIndietro.Visible = False
                        End If
                    End If
                    ' XtraTabPage6, 7 and 9 all return to the account-type choice on XtraTabPage5.
                    If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage6) Or Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage7) Or Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage9) Then
                        Titolo = MMain.NT.TR("SELECTTYPEACCOUNTTOC")
                        NavIndietro.Visible = False
                        Me.XtraTabControl1.SelectedTabPage = XtraTabPage5


                    Else

                        ' For an unregistered account on XtraTabPage10, a new installation has no
                        ' back step. Adding a database returns to XtraTabPage8. Other stories fall
                        ' through and match nothing below.
                        If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) And Not SAccount.UtenteRegistrato Then
                            If Storia = TipoStoria.NuovaInstallazione Then

                                Exit Sub
                            Else
                                If Storia = TipoStoria.AggiungiDataBase Then

                                    Titolo = ""
                                    Me.NavIndietro.Visible = False
                                    Me.XtraTabControl1.SelectedTabPage = XtraTabPage8

                                    Exit Sub
                                End If
                            End If
                        End If

                        ' For a registered account, RadioGroup2 index 0 with RadioGroup3 index 2
                        ' reopens the picker. Index 0 with another RadioGroup3 choice returns to
                        ' XtraTabPage2, forcing index 2 when NUOVO. Any other RadioGroup2 choice
                        ' returns to XtraTabPage8.
                        If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) And SAccount.UtenteRegistrato Then
                            If Me.RadioGroup2.SelectedIndex = 0 Then
                                If Me.RadioGroup3.SelectedIndex = 2 Then

                                    ' On success the page becomes XtraTabPage16, so the
                                    ' XtraTabPage2 check below does not fire. On failure the page
                                    ' stays at XtraTabPage10.
                                    CaricaTemplateOnLine()

                                Else
                                    Titolo = MMain.NT.TR("SELECTMODELDB")
                                    If NUOVO Then Me.RadioGroup3.SelectedIndex = 2
                                    Me.XtraTabControl1.SelectedTabPage = XtraTabPage2

                                    Exit Sub

                                End If
                            Else
                                Titolo = ""
                                Me.NavIndietro.Visible = False
                                Me.XtraTabControl1.SelectedTabPage = XtraTabPage8

                                Exit Sub
                            End If
                        End If

                        ' The loading screen is cleared here in case it was left on when the
                        ' wizard moved to XtraTabPage2.
                        If Me.XtraTabControl1.SelectedTabPage.Equals(XtraTabPage2) Then
                            Me.SchermataCaricatura("", "") = False
                            Titolo = ""
                            Me.NavIndietro.Visible = False
                            Me.XtraTabControl1.SelectedTabPage = XtraTabPage8
                        End If
                    End If

                End If

            End If

        End If
    End Sub

End Class
