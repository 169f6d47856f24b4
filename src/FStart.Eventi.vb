Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

	Private Sub WebBrowser1_Navigating(sender As System.Object, e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
		Dim strURL As String
		strURL = e.Url.ToString

		Dim IndiceIN As Integer
		IndiceIN = InStr(strURL, "install://")
		If IndiceIN > 0 Then
			e.Cancel = True

			strURL = Replace(strURL, "install://", "https://")
			Try
				Dim cliente As New System.Net.WebClient
				' The package stream is opened before any database is created. If the download
				' fails, control jumps to the Catch, and nothing has been created yet.
				Dim miStreamReader As New System.IO.StreamReader(cliente.OpenRead(strURL))

				VisualizzaAttesa(MMain.NT.TR("CREATEDB"), MMain.NT.TR("PROGRAMCREATEDB")) = True

				Dim ID, pass As String
				' DbLocale False means the database is created on the server through Sincro.
				' Otherwise it is created as a local Access system.
				If DbLocale = False Then
					ID = ""
					pass = ""
					' The credentials come from the same fields CreaSistemaLocale uses. These are
					' the login fields for an existing account, or the sign-up fields for a new
					' one.
					If NuovoAccount = False Then
						ID = CTestone2.TestoInserito
						pass = CTestone3.TestoInserito
					Else
						ID = CTestone5.TestoInserito
						pass = CTestone4.TestoInserito
					End If
					Dim tokenac As String = SAccount.TokenAccount
					' A stored account token is preferred over the typed ID and password.
					If tokenac <> "" Then
						SSistema = Sincro.CreaDataBasePocketSell(tokenac, CTestone7.TestoInserito, Errore)
					Else
						SSistema = Sincro.CreaDataBasePocketSell(ID, pass, CTestone7.TestoInserito, Errore)
					End If
					If IsNothing(DB) = False Then
						SSistema.IDUtente = SAccount.IdAccount
						SAccount.Sistemi.Add(SSistema)
					End If

					' The account settings are linked before CreaDataBaseBase runs. The base
					' database is built single-user, with the typed credentials as admin.
					SSistema.Settaggi = SAccount
					If DB.CreaDataBaseBase(SSistema, ID, pass, True, Errore, False) = False Then
						VisualizzaErrore(Errore.MessaggioErrore)
						VisualizzaAttesa("", "") = False
						Exit Sub
					End If
					' The server is told about the new cloud database only after the base database
					' has been built.
					Sincro.InformaCreazionedbCloud(SAccount, SSistema)
				Else

					' Makes sure the parameters carry a DBTYPE key before CreaSistemaLocale gets
					' them.
					If ParametriDataBase.ContainsKey("DBTYPE") = False Then
						ParametriDataBase.Add("DBTYPE", "")
					End If
					' The Cloud argument is Not DbLocale, which is always False in this branch.
					SSistema = CreaSistemaLocale(SAccount, ParametriDataBase, Not DbLocale, Errore, "", CDati.TipoDataBase.Access)
				End If

				' This check covers both the cloud branch and the local branch.
				If IsNothing(SSistema) Then
					VisualizzaErrore(Errore.MessaggioErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

				Dim validjson As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(miStreamReader.ReadToEnd())
				' The package's SEED replaces the seed set at creation, before the package is
				' installed. A response with no "data" or "SEED" key throws, and the Catch shows
				' the message.
				SSistema.Seme = validjson("data")("SEED").ToString

				Dim err As String
				' Settings written at creation are cleared, so the package installs its own.
				err = SSistema.EseguiSQL("DELETE FROM so_settings", Errore, "XXX", False)

				If Sincro.InstallaPacchetto(SAccount, SSistema, True, validjson, False, False, False, False, Errore, Nothing, Nothing, False) = False Then
					VisualizzaErrore(Errore.MessaggioErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

				If Sincro.CambiaCampiValuta(SSistema, Errore) = False Then
					VisualizzaAttesa("", "") = False
					VisualizzaErrore(Errore.MessaggioErrore)
					Exit Sub
				End If
				If SSistema.SalvaSettaggiSO(Errore) = False Then
					VisualizzaErrore(Errore.CodiceErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

				' The account is removed and added back, so Dictionary.Add does not throw on a
				' duplicate key.
				If NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then NT.AccountMCP.Remove(SAccount.NomeAccount)
				NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

				If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) = False Then

					VisualizzaErrore(Errore.CodiceErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

				VisualizzaAttesa("", "") = False
				' On success, this path always goes on to database configuration.
				ConfiguraDataBase()
			Catch ex As Exception
				VisualizzaErrore(ex.Message)
				VisualizzaAttesa("", "") = False
			End Try

		End If
	End Sub




	Private Sub RadioGroup2_EditValueChanged(sender As Object, e As EventArgs) Handles RadioGroup2.EditValueChanged

	End Sub

	Private Sub NavChiudi_ElementClick(sender As Object, e As DevExpress.XtraBars.Navigation.NavElementEventArgs) Handles NavChiudi.ElementClick
		Me.Close()
	End Sub

	Private Sub FStart_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		' When the form is closing from XtraTabPage11, Info must save first. If the save fails,
		' closing is cancelled and the form stays open.
		If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage11) Then
			If Info.Salva(Errore) = False Then
				VisualizzaErrore(Errore.MessaggioErrore)
				e.Cancel = True
				Exit Sub
			End If
		End If

		MMain.SaltaControlloGratis = False
		Dim SistemaAttivo As CSistema = Nothing
		' If the form was opened over another system, that system is reopened by name with its
		' saved credentials. This happens only when the current system has a different name.
		If VecchioSistema <> "" Then
			If NT.Sistema.NomeSistema <> VecchioSistema Then

				Dim S As CSistema
				For Each S In NT.AccountMCP(NT.AccountAttuale).Sistemi
					If S.NomeSistema = VecchioSistema Then
						SistemaAttivo = S
						Exit For
					End If
				Next
				' A system no longer in the account's list, or one that fails to open, leaves the current one.
				If Not IsNothing(SistemaAttivo) Then
					If SistemaAttivo.ApriSistema(UserVecchioSistema, PasswordVecchioSistema, Errore, False, False) = False Then
						VisualizzaErrore(Errore.MessaggioErrore)
					Else
						' The reopened system becomes current, and the SuperU and SuperW flags are
						' cleared.
						NT.Sistema = SistemaAttivo
						NT.SuperU = False
						NT.SuperW = False
					End If
				End If
			End If
		End If

		' A new installation is reported only when the form closes from XtraTabPage14 and NUOVO is
		' set.
		If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage14) Then
			If NUOVO Then
				NT.InformaNuovaInstallazione()
			End If
		End If


	End Sub


	Private Sub CTestone9_PremutoBottone() Handles CTestone9.PremutoBottone
		Dim Scelta As New OpenFileDialog
		' The translated filter text holds the placeholder "*n*", which is replaced by the package
		' extension.
		Scelta.Filter = Replace(NT.TR("FILETYPE2"), "*n*", MMain.EstensionePacchetto)

		Scelta.Title = NT.TR("SELECTPATHTEMPLATEDB")
		Scelta.FileName = ""
		' The dialog starts in the template\database folder under the program path.
		Scelta.InitialDirectory = MMain.NT.PercorsoProgramma & "template\database"

		If Scelta.ShowDialog() = System.Windows.Forms.DialogResult.OK And Scelta.FileName <> "" Then
			CTestone9.TestoInserito = Scelta.FileName
		End If
	End Sub

	Private Sub CTestone8_PremutoBottone() Handles CTestone8.PremutoBottone
		Dim Scelta As New OpenFileDialog
		Scelta.Filter = MMain.NT.TR("FILEMDB")

		Scelta.Title = MMain.NT.TR("")
		Scelta.FileName = ""
		' A starting folder is set only in DebugMode. Otherwise the dialog chooses its own.
		If DebugMode Then Scelta.InitialDirectory = NT.PercorsoProgramma & "data"

		If Scelta.ShowDialog() = System.Windows.Forms.DialogResult.OK And Scelta.FileName <> "" Then
			CTestone8.TestoInserito = Scelta.FileName
		End If
	End Sub

	Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged

		If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage11) Then
			Info.RiallineaCampi()
		End If
	End Sub

	''' <summary>
	''' These are the values of Storia, which pick the flow the form follows. For example,
	''' ConvertiAccountLocale makes both the mail-code path and the OTP path close the form after
	''' conversion.
	''' </summary>
	Enum TipoStoria
		Nessuna = 0
		AggiungiDataBase = 1
		AggiuntaNuovoAccount = 2
		NuovaInstallazione = 3
		AggiungiTemplate = 4
		AggiungiTemplateDAFile = 5
		NuovoDataBaseCloud = 6
		TrasformaInSQLServer = 7
		ConvertiAccountLocale = 8
		AggiuntoUtenteCloud = 9

	End Enum


	Private Sub HyperlinkLabelControl1_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl1.Click
		Sincro.RecuperaPassword()
	End Sub

	''' <summary>
	''' Pressing Enter in any of these nine fields advances the wizard, the same as the Forward
	''' button.
	''' </summary>
	Private Sub CTestone1_PremutoInvio() Handles CTestone1.PremutoInvio, CTestone2.PremutoInvio, CTestone3.PremutoInvio, CTestone7.PremutoInvio, CTestone8.PremutoInvio, CTestone9.PremutoInvio, CTestone5.PremutoInvio, CTestone4.PremutoInvio, CTestone12.PremutoInvio
		Avanti()
	End Sub

	Private Sub RadioGroup3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioGroup3.SelectedIndexChanged
		' The template file field is enabled only for option 3.
		If RadioGroup3.SelectedIndex = 3 Then
			CTestone9.Enabled = True
		Else
			CTestone9.Enabled = False
		End If

	End Sub

	Private Sub HyperlinkLabelControl2_Click_1(sender As Object, e As EventArgs) Handles HyperlinkLabelControl2.Click
		' With no constants to review, the form closes at once. If this is a new account on a new
		' installation, the system is converted to cloud and both settings stores are saved first.
		If EsisteCostanti = False Then
			If (NuovoAccount And NUOVO) Then

				VisualizzaAttesa(NT.TR("SYNC"), NT.TR("SYNCPROGRESS")) = True
				If Sincro.TrasformaInCloudZero(SAccount, SSistema, Errore) = False Then
					VisualizzaAttesa("", "") = False
					VisualizzaErrore(Errore.MessaggioErrore)
					Exit Sub
				End If

				VisualizzaAttesa("", "") = False

				If SSistema.SalvaSettaggiSO(Errore) = False Then
					VisualizzaAttesa("", "") = False
					VisualizzaErrore(Errore.MessaggioErrore)
					Exit Sub
				End If

				If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) = False Then
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

			End If


			Me.Close()
			Exit Sub
		End If

		' Otherwise the wizard moves to XtraTabPage13 so the values can be checked, and Back is
		' hidden.
		Titolo = NT.TR("CHECKVALUECOUNTER")
		NavIndietro.Visible = False
		XtraTabControl1.SelectedTabPage = XtraTabPage13

		VisualizzaAttesa("", "") = False
		NavAvanti.Caption = NT.TR("FORWARD")
	End Sub

	Private Sub WebBrowser2_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser2.DocumentCompleted
		' The timer starts polling the scroll position once the page has loaded.
		Timer3.Enabled = True
	End Sub

	Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
		' Forward is enabled once the view is within 70 pixels of the bottom. For example, a body
		' 2000 pixels tall in a 500-pixel control gives 1500, so ScrollTop 1430 is enough.
		Dim scrollHeight As Integer = WebBrowser2.Document.GetElementsByTagName("body")(0).ScrollTop
		Dim inPageHeight As Integer = WebBrowser2.Document.Body.ScrollRectangle.Height - WebBrowser2.Height
		If scrollHeight >= inPageHeight - 70 Then
			NavAvanti.Appearance.BackColor = NavIndietro.Appearance.BackColor
			NavAvanti.Enabled = True
		End If
	End Sub

	Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
		Dim LINK As String
		LINK = NT.TRI("LICWINDOWS")
		' When the translation lookup gives back something other than the key itself, that value
		' is opened as a link. Otherwise NT.LinkRedirect opens the page for the topic. Errors from
		' Process.Start are ignored.
		If LINK <> "LICWINDOWS" Then
			Try
				Process.Start(LINK)
			Catch ex As Exception
			End Try

		Else
			If NT.LinkRedirect("privacy", Errore) = False Then
				VisualizzaErrore(Errore.MessaggioErrore)
			End If
		End If
	End Sub

	Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
		' Clicking the label text toggles its checkbox, as a click on the box itself would.
		CheckEdit1.Checked = Not CheckEdit1.Checked
	End Sub

	Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
		Dim LINK As String
		LINK = NT.TRI("LICWINDOWS")
		If LINK <> "LICWINDOWS" Then
			Try
				Process.Start(LINK)
			Catch ex As Exception
			End Try
		Else
			If NT.LinkRedirect("contractual", Errore) = False Then
				VisualizzaErrore(Errore.MessaggioErrore)
			End If
		End If
	End Sub

	Private Sub LinkLabel2_Click(sender As Object, e As EventArgs) Handles LinkLabel2.Click
		CheckEdit2.Checked = Not CheckEdit2.Checked
	End Sub

	Private Sub LinkLabel32_Click(sender As Object, e As EventArgs) Handles LinkLabel32.Click
		CheckEdit4.Checked = Not CheckEdit4.Checked
	End Sub

	Private Sub LinkLabel3_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
		Dim LINK As String
		LINK = NT.TRI("LICWINDOWS")
		If LINK <> "LICWINDOWS" Then
			Try
				Process.Start(LINK)
			Catch ex As Exception
			End Try
		Else
			If NT.LinkRedirect("marketing", Errore) = False Then
				VisualizzaErrore(Errore.MessaggioErrore)
			End If
		End If
	End Sub

	Private Sub HyperlinkLabelControl3_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl3.Click
		If Sincro.RinviaCodiceMail(CTestone5.TestoInserito, Errore) = True Then
			VisualizzaConferma(NT.TR("RESENDCODEMAIL"))
		Else
			VisualizzaErrore(Errore.MessaggioErrore)
		End If
		' The resend link is disabled for 120 ticks whether or not the resend worked. Timer4
		' counts down and enables it again.
		HyperlinkLabelControl3.Enabled = False
		contasecondimail = 120
		LabelControl21.Text = "-02:00"
		Timer4.Enabled = True
	End Sub

	Private Sub Timer4_Tick(sender As Object, e As EventArgs) Handles Timer4.Tick
		contasecondimail = contasecondimail - 1
		Dim f1 As Single
		' 0.0166667 is about 1/60, so this turns the remaining count into minutes. For example,
		' 119 gives f1 about 1.983, so minuti is 1 and f2 rounds to 59, and the label reads
		' "-01:59".
		f1 = contasecondimail * 0.0166667
		Dim minuti As Integer
		minuti = CInt(Fix(f1))
		Dim f2 As Single
		f2 = (f1 - minuti) * 60
		LabelControl21.Text = "-" & Format(minuti, "00") & ":" & Format(f2, "00")


		' At zero the link comes back, the label resets, and the timer stops.
		If contasecondimail <= 0 Then
			HyperlinkLabelControl3.Enabled = True
			LabelControl21.Text = "00:00"
			Timer4.Enabled = False
		End If
	End Sub

	Private Sub CTestone11_PremutoInvio() Handles CTestone11.PremutoInvio
		ControlloCodiceMail()
	End Sub

	Private Sub LinkLabel4_Click(sender As Object, e As EventArgs) Handles LinkLabel4.Click
		' Fills the new-account password field with a generated 12-character password and shows it
		' in clear.
		CTestone4.TestoInserito = GenerateStrongPassword(12)
		CTestone4.VediPassword(True)

	End Sub

	Private Sub LinkLabel5_Click(sender As Object, e As EventArgs) Handles LinkLabel5.Click
		Dim testo As String = CTestone4.TestoInserito
		' An empty or whitespace-only password is not copied.
		If String.IsNullOrWhiteSpace(testo) Then
			MessageBox.Show(NT.TR("NOTHING_COPY_PASSWORD"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return
		End If

		Clipboard.SetText(testo)
		MessageBox.Show(NT.TR("COPY_PASSWORD_IN_CLIP"), "OK", MessageBoxButtons.OK, MessageBoxIcon.Information)

	End Sub
	Private Sub HyperlinkLabelControl4_Click(sender As Object, e As EventArgs) Handles HyperlinkLabelControl4.Click

		Try


			' Answering No to the confirmation stops before any code is requested.
			If NT.CBOX(NT.TR("SENDACCESSCODE"), FMessaggio.TipoPulsanti.SINO, FMessaggio.TipoIcona.Domanda, "OK") = FMessaggio.TipoMessaggio.No Then
				Exit Sub
			End If

			' The one-time-code login uses the existing-account name field. A missing account
			' shows an error only when the message is not empty.
			SAccount = Sincro.LoginOTP(CTestone2.TestoInserito, MMain.Errore)
			If IsNothing(SAccount) Then
				If MMain.Errore.MessaggioErrore <> "" Then
					VisualizzaErrore(MMain.Errore.MessaggioErrore)
				End If

				Exit Sub
			End If

			MMain.TipoNuovo = 1
			VisualizzaAttesa(NT.TR("ACCOUNTD"), NT.TR("ICONNECT")) = True
			If Storia = TipoStoria.ConvertiAccountLocale Then
				VisualizzaAttesa("", "") = False
				If Sincro.ConvertiAccountinPocketSell(NT.AccountMCP(NT.AccountAttuale), SAccount, "", Errore) = False Then
					VisualizzaErrore(MMain.Errore.MessaggioErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If
				VisualizzaAttesa("", "") = False

				MMain.PrimaPartenza = False
				NuovoUtenteCloud = True
				Me.Close()
				Exit Sub
			End If
			' The account becomes the default one the start opens, as a password login makes it (CSincro.AggiungiAccountPocketSell).
			NT.AccountDefault = SAccount.NomeAccount
			' The default database is the label of the account's first system, or empty when it
			' has none.
			NT.DBDefault = If(SAccount.Sistemi.Count > 0, SAccount.Sistemi(0).Etichetta, "")
			Dim Par As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

			Dim path As String = ""

			VisualizzaAttesa("", "") = False

			' An account with no systems needs a database. On a new installation, the default
			' online template is tried first, and CreaDBDaTemplate converts the result to cloud.
			If SAccount.Sistemi.Count = 0 Then

				If NUOVO Then
					VisualizzaAttesa(NT.TR("LOADTEMPLATEONLINE"), NT.TR("UPLOADTEMPONLINE")) = True

					path = CercaTemplateDefault()
					VisualizzaAttesa("", "") = False

					If path <> "" Then
						CTestone7.TestoInserito = NT.TR("DBSTANDARD")
						CTestone10.TestoInserito = NT.TR("DBSTANDARD")
						If CreaDBDaTemplate(path, True, Errore) = False Then
							VisualizzaErrore(Errore.MessaggioErrore)
							VisualizzaAttesa("", "") = False
							Exit Sub
						End If
					Else
						' With no single default template, the user picks a model on XtraTabPage2,
						' with option 2 preselected.
						Titolo = NT.TR("SELECTMODELDB")
						CTestone7.TestoInserito = NT.TR("DBSTANDARD")
						CTestone10.TestoInserito = NT.TR("DBSTANDARD")
						NavIndietro.Visible = False
						RadioGroup3.SelectedIndex = 2
						XtraTabControl1.SelectedTabPage = XtraTabPage2
					End If
				Else
					Titolo = ""
					NavIndietro.Visible = False
					XtraTabControl1.SelectedTabPage = XtraTabPage8
				End If
			Else

				' An account that already has systems is stored, the MCP settings are saved, and
				' the form closes.
				If NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then NT.AccountMCP.Remove(SAccount.NomeAccount)
				NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

				If NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) = False Then

					VisualizzaErrore(Errore.CodiceErrore)
					VisualizzaAttesa("", "") = False
					Exit Sub
				End If

				MMain.PrimaPartenza = False
				Me.Close()
			End If

		Catch ex As Exception
			VisualizzaAttesa("", "") = False
			VisualizzaErrore(ex.Message)

		End Try
	End Sub

	Private Sub LinkLabel29_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel31.LinkClicked, LinkLabel29.LinkClicked
		Try
			Process.Start(LinkEmailAccount)
		Catch ex As Exception

		End Try
	End Sub


	Public Function CercaTemplateDefault() As String

		Try
			Dim Sincr As New CSincro
			' Templates are asked for first with an empty language, then with "EN" if none come
			' back. If the second request returns Nothing, the empty first list remains, and the
			' method returns "".
			Dim risposta As Dictionary(Of String, Object) = Sincr.RecuperaTemplate(MMain.Errore, "")
			If IsNothing(risposta) Then
				Return ""
			End If
			Dim prodotto As JArray = risposta("products")
			If prodotto.Count = 0 Then
				risposta = Sincr.RecuperaTemplate(MMain.Errore, "EN")
				If Not IsNothing(risposta) Then prodotto = risposta("products")
			End If
			If prodotto.Count = 0 Then
				Return ""
			End If
			' Only exactly one product is downloaded. Zero or several products give "".
			If prodotto.Count = 1 Then

				' Any earlier download is deleted first, so a failed download cannot leave a stale
				' package to be returned.
				If System.IO.File.Exists(MMain.NT.PercorsoTempUpdate & "pack.zenrerex") Then System.IO.File.Delete(MMain.NT.PercorsoTempUpdate & "pack.zenrerex")
				Dim address As String = prodotto(0)("sync_json").ToString
				' The seed and name are stored before the download and stay set even if the
				' download fails.
				SemeSceltaTemplate = prodotto(0)("seed").ToString
				NomeSceltaTemplate = prodotto(0)("name").ToString
				Try
					Dim cliente As New System.Net.WebClient
					cliente.DownloadFile(address, MMain.NT.PercorsoTempUpdate & "pack.zenrerex")
				Catch ex As Exception
					Return ""
				End Try
				Return MMain.NT.PercorsoTempUpdate & "pack.zenrerex"
			End If
			Return ""
		Catch ex As Exception
			Return ""
		End Try
	End Function

	Public Async Sub InizializzaWeb()
		Try
			' The handlers and settings can be attached only after CoreWebView2 is ready. Any
			' failure leaves the view without them, and no error is reported.
			Await WebView21.EnsureCoreWebView2Async(Nothing, Nothing)
			WebView21.DefaultBackgroundColor = Color.White
			AddHandler WebView21.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
			AddHandler WebView21.CoreWebView2.ContextMenuRequested, AddressOf WebView_ContextMenuRequested
			AddHandler WebView21.CoreWebView2.NewWindowRequested, AddressOf Core_NewWindowRequested
			AddHandler WebView21.CoreWebView2.FrameNavigationStarting, AddressOf Core_FrameNavigationStarting
			WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
			WebView21.CoreWebView2.Settings.IsZoomControlEnabled = False
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' This is a default write-only property used as VisualizzaAttesa(title, description) = True or
	''' False. True closes any visible wait form and opens a new one with the given text. Any other
	''' value only closes it.
	''' </summary>
	Default Friend WriteOnly Property VisualizzaAttesa(Titolo As String, Descrizione As String) As Object
		Set(Value As Object)
			If Value = True Then
				If SplashScreenManager1.IsSplashFormVisible = True Then
					SplashScreenManager1.CloseWaitForm()
				End If
				SplashScreenManager1.ShowWaitForm()
				SplashScreenManager1.SetWaitFormCaption(Titolo)
				SplashScreenManager1.SetWaitFormDescription(Descrizione)
			Else
				If SplashScreenManager1.IsSplashFormVisible = True Then
					SplashScreenManager1.CloseWaitForm()
				End If
			End If
		End Set
	End Property

End Class
