Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Data.OleDb
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Ionic.Zip


Partial Friend Class FStart
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Avanti is the single forward step of the multi-page setup form. It looks at Storia and the
    ''' selected tab page, checks that page's inputs and does the page's work: login, registration,
    ''' database creation, template download or install. It then moves XtraTabControl1 to another
    ''' page, hands over to VaiAConferma or ConfiguraDataBase, or closes the form. A failed check
    ''' shows a message through VisualizzaErrore and returns on the same page.
    ''' </summary>
    Private Sub Avanti()

        ' The NuovoDataBaseCloud story handles only pages 16 and 10 here. Every other story goes
        ' through the Else branch, where several story checks can run in sequence on a single
        ' press.
        If Storia = TipoStoria.NuovoDataBaseCloud Then
            If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                If CTestone7.TestoInserito = "" Then
                    VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                    Exit Sub
                Else
                    'Controllo l'esistenza di un database con nome identico...
                    SAccount = MMain.NT.AccountMCP(MMain.NT.AccountAttuale)
                    For Each Sof As CSistema In SAccount.Sistemi
                        If Sof.Etichetta.ToLower = CTestone7.TestoInserito.ToLower Then
                            VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                            Exit Sub
                        End If
                    Next
                    Me.Cursor = Cursors.WaitCursor
                    ' GeneraCloudZero gets the seed picked on page 16 (SemeSceltaTemplate) and the
                    ' typed name. The wait cursor is restored on both outcomes, and on failure the
                    ' shown text is whatever MMain.Errore holds after the call.
                    If MMain.FM.GeneraCloudZero(MMain.NT.Sistema, False, SemeSceltaTemplate, CTestone7.TestoInserito, MMain.Errore) = False Then

                        Me.Cursor = Cursors.Default
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Exit Sub
                    End If
                    Me.Cursor = Cursors.Default

                    VecchioSistema = "" ' come fosse un NUOVO DataBase

                End If


                ' Close does not end the Sub. Execution carries on through the checks below while
                ' XtraTabPage10 is still selected.
                Me.Close()

            End If


            ' Leaving the template list requires a chosen seed. Both name boxes are then prefilled
            ' with the template name and the path box CTestone8 is hidden before the naming page
            ' opens.
            If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage16) Then
                If SemeSceltaTemplate = "" Then
                    VisualizzaErrore(MMain.NT.TR("SELECTPATHTEMPLATEDB"))
                    Exit Sub
                End If

                NavIndietro.Visible = True
                NavAvanti.Visible = True
                Titolo = ""

                PictureBox17.Image = My.Resources.database256
                CTestone7.TestoInserito = NomeSceltaTemplate
                CTestone10.TestoInserito = NomeSceltaTemplate
                CTestone8.Visible = False

                XtraTabControl1.SelectedTabPage = XtraTabPage10
                Exit Sub
            End If

            ' This block runs only after the Close above, because the earlier page-10 block leaves
            ' the Sub on every other path. It repeats the name checks on a freshly read account
            ' and changes no page.
            If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                If CTestone7.TestoInserito = "" Then
                    VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                    Exit Sub
                Else
                    'Controllo l'esistenza di un database con nome identico...
                    SAccount = MMain.NT.AccountMCP(MMain.NT.AccountAttuale)
                    For Each Sof As CSistema In SAccount.Sistemi
                        If Sof.Etichetta.ToLower = CTestone7.TestoInserito.ToLower Then
                            VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                            Exit Sub
                        End If
                    Next

                End If

            End If

        Else
            ' Page 17 opens the first optional page that has content, in the order info (page 11),
            ' counters (page 12), constants (page 13), with Back hidden. If none has content the
            ' form closes.
            If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage17) Then

                If EsisteInfo = True Then
                    Titolo = ""
                    NavIndietro.Visible = False
                    XtraTabControl1.SelectedTabPage = XtraTabPage11
                    ' Me(title, description) is the form's default indexed property. Setting it
                    ' False with empty texts switches the wait window off; setting it True with
                    ' translated texts switches it on around slow steps.
                    Me("", "") = False

                    NavAvanti.Caption = MMain.NT.TR("FORWARD")
                    Exit Sub

                Else
                    If EsisteContatori = True Then
                        Titolo = MMain.NT.TR("INSERTVALUECOUNTER")
                        NavIndietro.Visible = False
                        XtraTabControl1.SelectedTabPage = XtraTabPage12
                        Me("", "") = False
                        NavAvanti.Caption = MMain.NT.TR("FORWARD")
                        Exit Sub
                    Else
                        If EsisteCostanti = True Then
                            Titolo = MMain.NT.TR("CHECKVALUECOUNTER")
                            NavIndietro.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage13
                            Me("", "") = False

                            NavAvanti.Caption = MMain.NT.TR("FORWARD")
                            Exit Sub
                        Else

                            ' Close does not leave the Sub, so the story checks below still run
                            ' while page 17 stays selected.
                            Me.Close()
                        End If
                    End If

                End If

            End If

            ' For a template loaded from a file, page 10 checks the name against the reloaded
            ' account and then builds the database from the package path typed in CTestone9.
            If Storia = TipoStoria.AggiungiTemplateDAFile Then
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                    If CTestone7.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                        Exit Sub
                    Else
                        'Controllo l'esistenza di un database con nome identico...
                        SAccount = MMain.NT.AccountMCP(MMain.NT.AccountAttuale)
                        For Each Sof As CSistema In SAccount.Sistemi
                            If Sof.Etichetta.ToLower = CTestone7.TestoInserito.ToLower Then
                                VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                                Exit Sub
                            End If
                        Next

                    End If

                    ' CreaDBDaTemplate gets False as its second argument here and in the other
                    ' add-database paths. It gets True only where NUOVO is set or the story is
                    ' NuovaInstallazione.
                    If CreaDBDaTemplate(CTestone9.TestoInserito, False, MMain.Errore) = False Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Me("", "") = False
                        Exit Sub
                    End If

                    Exit Sub
                End If

            Else
                ' In AggiungiTemplate the duplicate check uses SAccount as it already stands,
                ' without reloading it from AccountMCP. SAccount must therefore be set before page
                ' 10 is reached in this story.
                If Storia = TipoStoria.AggiungiTemplate Then

                    If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                        If CTestone7.TestoInserito = "" Then
                            VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                            Exit Sub
                        Else
                            'Controllo l'esistenza di un database con nome identico...
                            For Each Sof As CSistema In SAccount.Sistemi
                                If Sof.Etichetta.ToLower = CTestone7.TestoInserito.ToLower Then
                                    VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                                    Exit Sub
                                End If
                            Next

                        End If

                        NavIndietro.Visible = True
                        ' Once the name passes, CaricaTemplateOnLine takes over and Back becomes
                        ' visible again.
                        CaricaTemplateOnLine()
                        Exit Sub
                    Else
                        ' On page 3, RadioGroup2 index 2 skips the download and goes to the
                        ' connection-string page 4. Any other index needs a chosen template seed.
                        If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage3) Then

                            If RadioGroup2.SelectedIndex = 2 Then
                                PictureBox17.Image = My.Resources.database256
                                CTestone8.Visible = False
                                XtraTabControl1.SelectedTabPage = XtraTabPage4
                                Exit Sub
                            End If

                            If SemeSceltaTemplate = "" Then
                                VisualizzaErrore(MMain.NT.TR("SELECTPATHTEMPLATEDB"))
                                Exit Sub
                            End If

                            CTestone7.TestoInserito = NomeSceltaTemplate
                            CTestone10.TestoInserito = NomeSceltaTemplate


                            ' A leftover package is deleted before the new download. The download
                            ' uses the same fixed temp file name, pack.zenrerex, that pages 16 and
                            ' 10 and option 2 on page 4 also use.
                            If IO.File.Exists(MMain.NT.PercorsoTempUpdate & "pack.zenrerex") Then IO.File.Delete(MMain.NT.PercorsoTempUpdate & "pack.zenrerex")

                            Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("DOWNTEMPLATESEL")) = True


                            Try
                                ' WebClient.DownloadFile is synchronous, so the form waits until
                                ' the whole file is written. Any network or file error is caught,
                                ' the wait window is switched off and the exception text is shown.
                                Dim DonwClient As New Net.WebClient
                                DonwClient.DownloadFile(LinkSceltaTemplate, MMain.NT.PercorsoTempUpdate & "pack.zenrerex")
                            Catch ex As Exception
                                Me("", "") = False
                                VisualizzaErrore(ex.Message)
                                Exit Sub
                            End Try

                            Me("", "") = False

                            If CreaDBDaTemplate(MMain.NT.PercorsoTempUpdate & "pack.zenrerex", False, MMain.Errore) = False Then
                                Me("", "") = False
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Exit Sub
                            End If
                            ' After this, Storia is AggiungiDataBase, so later presses of Avanti
                            ' are handled by the add-database branch further down instead of this
                            ' one.
                            Storia = TipoStoria.AggiungiDataBase
                            Exit Sub
                        End If
                    End If

                End If

            End If


            ' To convert the current database to SQL Server, page 4 needs a name and an OLE DB
            ' connection string. The connection is opened first, so a bad string stops the flow
            ' before anything is exported or created.
            If Storia = TipoStoria.TrasformaInSQLServer Then


                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage4) Then
                    If CTestone10.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                        Exit Sub
                    End If

                    If MemoEdit1.Text = "" Then
                        VisualizzaErrore(MMain.NT.TR("NOSTRINGCON"))
                        Exit Sub
                    End If

                    Me(MMain.NT.TR("CREATEDB"), MMain.NT.TR("PROGRAMCREATEDB")) = True

                    Dim CC As New OleDbConnection

                    Try
                        CC.ConnectionString = MemoEdit1.Text
                        CC.Open()
                    Catch ex As Exception
                        Me("", "") = False
                        VisualizzaErrore(ex.Message)
                        Exit Sub
                    End Try

                    ' EstraiDataBase exports the currently open system, MMain.NT.Sistema, into a
                    ' dictionary that is installed into the new database below. Nothing means the
                    ' export failed.
                    Dim Dizionar As Dictionary(Of String, Object) = Sincro.EstraiDataBase(MMain.NT.Sistema, True, MMain.Errore)

                    If IsNothing(Dizionar) = True Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Me("", "") = False
                        Exit Sub
                    End If

                    ' The new system copies the user name and TID identifiers from the current
                    ' one. It is marked non-cloud SQL Server and keeps the already-open connection
                    ' CC as its CN.
                    Dim SSof As New CSistema
                    SSof.Cloud = False
                    SSof.NomeUtente = MMain.NT.Sistema.NomeUtente
                    SSof.TID = MMain.NT.Sistema.TID
                    SSof.TIDServer = MMain.NT.Sistema.TIDServer
                    SSof.IDUtente = MMain.NT.Sistema.IDUtente
                    SSof.TipoDB = CDati.TipoDataBase.SQLServer
                    SSof.DBCollegato = True
                    SSof.Etichetta = CTestone10.TestoInserito
                    SSof.NomeSistema = MMain.NT.CreaNomeSistema(CTestone10.TestoInserito)
                    SSof.NomeFile = ""
                    SSof.PercorsoDataBase = ""
                    SSof.CN = CC
                    SSof.StringaDataBase = MemoEdit1.Text


                    ' The base structure is created in the target before the exported content is
                    ' installed into it. If creation fails, nothing is installed and the current
                    ' system is left as it was.
                    If MMain.DB.CreaDataBaseBase(SSof, SSof.NomeUtente, SSof.PassWordUtente, True, MMain.Errore, True) = False Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Me("", "") = False
                        Exit Sub
                    End If

                    ' A Json.NET serialise and deserialise round trip turns the export into a
                    ' separate dictionary whose nested values are Json.NET tokens. This is the
                    ' same shape the file-based paths get when they read estrazione.txt.
                    Dim Dizionario As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(JsonConvert.SerializeObject(Dizionar))

                    If Sincro.InstallaPacchetto(SAccount, SSof, False, Dizionario, False, False, False, False, MMain.Errore, Nothing, Nothing, False) = False Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Me("", "") = False
                        Exit Sub
                    End If


                    ' The current system is switched to the SQL Server connection only after the
                    ' install succeeds, and its Access path is cleared.
                    MMain.NT.Sistema.StringaDataBase = SSof.StringaDataBase
                    MMain.NT.Sistema.TipoDB = CDati.TipoDataBase.SQLServer
                    MMain.NT.Sistema.PercorsoDataBase = ""
                    MMain.NT.Sistema.CN = CC

                    Me("", "") = False
                    ' The account list is persisted next. On failure CodiceErrore is shown, as in
                    ' most of this method's SalvaSettaggiMCP checks.
                    If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                        VisualizzaErrore(MMain.Errore.CodiceErrore)
                        Me("", "") = False

                        Exit Sub
                    End If

                    ' Conferma is set only on this successful conversion path, just before the
                    ' form closes.
                    Conferma = True
                    Me.Close()
                End If

            End If


            ' The page handlers inside this branch are shared by the new-installation,
            ' add-database, template-from-file and local-account-conversion stories.
            If Storia = TipoStoria.NuovaInstallazione Or Storia = TipoStoria.AggiungiDataBase Or Storia = TipoStoria.AggiungiTemplateDAFile Or Storia = TipoStoria.ConvertiAccountLocale Then

                ' On page 4 the name in CTestone10 is checked against the freshly read account. It
                ' is then copied into CTestone7, which the later steps use as the label.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage4) Then
                    If CTestone10.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                        Exit Sub
                    Else
                        'Controllo l'esistenza di un database con nome identico...
                        SAccount = MMain.NT.AccountMCP(MMain.NT.AccountAttuale)
                        For Each Sof As CSistema In SAccount.Sistemi
                            If Sof.Etichetta.ToLower = CTestone10.TestoInserito.ToLower Then
                                VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                                Exit Sub
                            End If
                        Next
                        CTestone7.TestoInserito = CTestone10.TestoInserito
                    End If


                    If MemoEdit1.Text = "" Then
                        VisualizzaErrore(MMain.NT.TR("NOSTRINGCON"))
                        Exit Sub
                    End If


                    ' The connection is opened only to prove the string works and to read its
                    ' provider, then it is closed again. A provider of SQLOLEDB, in any letter
                    ' case, selects SQL Server; any other provider is treated as Access.
                    Dim CCO As New OleDbConnection


                    Try
                        CCO.ConnectionString = MemoEdit1.Text
                        CCO.Open()
                    Catch ex As Exception
                        VisualizzaErrore(ex.Message)
                        Exit Sub
                    End Try

                    Dim TipoDBX As CDati.TipoDataBase = CDati.TipoDataBase.Access
                    If UCase(CCO.Provider) = UCase("SQLOLEDB") Then TipoDBX = CDati.TipoDataBase.SQLServer

                    CCO.Close()

                    ' Option 4 links an existing SQL Server database as it is. The system gets
                    ' zero IDs, is appended to the account and the account is saved, with no
                    ' structure created and no content installed. Page 8 enables this option when
                    ' RadioGroup2 index is 2.
                    If RadioGroup3.SelectedIndex = 4 Then


                        Dim SSof As New CSistema
                        SSof.Cloud = False
                        SSof.NomeUtente = MMain.NT.AccountMCP(MMain.NT.AccountAttuale).NomeAccount
                        SSof.TID = 0
                        SSof.TIDServer = 0
                        SSof.IDUtente = 0
                        SSof.TipoDB = CDati.TipoDataBase.SQLServer
                        SSof.DBCollegato = True
                        SSof.Etichetta = CTestone7.TestoInserito
                        SSof.NomeSistema = MMain.NT.CreaNomeSistema(CTestone7.TestoInserito)
                        SSof.NomeFile = ""
                        SSof.PercorsoDataBase = ""
                        SSof.StringaDataBase = MemoEdit1.Text

                        SAccount.Sistemi.Add(SSof)

                        ' Removing and then adding the entry under NomeAccount makes AccountMCP
                        ' point at this SAccount instance, whether or not a different object was
                        ' stored under that key. The same pattern recurs below before every save.
                        If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                            MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                        End If
                        MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                        If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False

                            Exit Sub
                        End If

                        SSistema = SSof

                        ' After this Close, none of the RadioGroup3 checks below matches index 4,
                        ' so nothing else runs.
                        Me.Close()

                    Else

                        Me(MMain.NT.TR("CREATEDB"), MMain.NT.TR("PROGRAMCREATEDB")) = True


                        ' The system is created from the typed connection string with the
                        ' provider-derived type. Nothing signals failure, with the details left in
                        ' MMain.Errore.
                        Dim SSof As CSistema = CreaSistemaLocale(SAccount, ParametriDataBase, Not DbLocale, MMain.Errore, MemoEdit1.Text, TipoDBX)

                        If IsNothing(SSof) = True Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                            MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                        End If
                        MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                        If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        SSistema = SSof
                    End If

                    ' Option 0 installs nothing more and goes straight to the confirmation step.
                    If RadioGroup3.SelectedIndex = 0 Then
                        Me("", "") = False

                        VaiAConferma()
                        Exit Sub
                    End If


                    ' Option 3 installs a template package from a file. The temp folder is
                    ' emptied, the zip named in CTestone9 is extracted there, and its
                    ' estrazione.txt is read as the package dictionary.
                    If RadioGroup3.SelectedIndex = 3 Then

                        MMain.NT.SvuotaTEMP()

                        EstraiPacchetto(CTestone9.TestoInserito, MMain.NT.PercorsoTemp)

                        ' The so_settings rows written when the database was created are removed
                        ' before the package is installed into it.
                        SSistema.EseguiSQL("DELETE FROM so_settings", MMain.Errore, "XXX", False)
                        Dim Dizio As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(File.ReadAllText(MMain.NT.PercorsoTemp & "estrazione.txt"))

                        If Sincro.InstallaPacchetto(SAccount, SSistema, True, Dizio, False, False, False, False, MMain.Errore, Nothing, Nothing, False) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If
                        If Sincro.CambiaCampiValuta(SSistema, MMain.Errore) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        ' If the package's data section has a SEED, it becomes the system's Seme
                        ' before the settings are saved. The JObject cast relies on Json.NET
                        ' having produced a JObject for that entry.
                        If Dizio.ContainsKey("data") Then
                            Dim DATA As JObject = Dizio("data")
                            If DATA.TryGetValue("SEED", Nothing) Then SSistema.Seme = DATA("SEED")
                        End If
                        If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        Me("", "") = False
                        ' This path ends in ConfiguraDataBase rather than VaiAConferma.
                        ConfiguraDataBase()
                        Exit Sub
                    End If

                    ' Option 1 copies the currently open database. Its Seme is carried over and
                    ' its content is exported; after the same so_settings clear and JSON copy as
                    ' above, the content is installed into the new system.
                    If RadioGroup3.SelectedIndex = 1 Then

                        Dim SistemaR = MMain.NT.Sistema

                        If IsNothing(SistemaR) = True Then
                            VisualizzaErrore(MMain.NT.TR("NOFINDDB"))
                            Me("", "") = False
                            Exit Sub
                        End If

                        SSistema.Seme = SistemaR.Seme

                        Dim Dizionario As Dictionary(Of String, Object) = Sincro.EstraiDataBase(SistemaR, True, MMain.Errore)

                        If IsNothing(Dizionario) = True Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        SSistema.EseguiSQL("DELETE FROM so_settings", MMain.Errore, "XXX", False)
                        Dim DizioN As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(JsonConvert.SerializeObject(Dizionario))

                        If Sincro.InstallaPacchetto(SAccount, SSistema, True, DizioN, False, False, False, False, MMain.Errore, Nothing, Nothing, False) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If
                        If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False


                            Exit Sub

                        End If

                        Me("", "") = False
                        VaiAConferma()
                        Exit Sub
                    End If

                    ' Option 2 downloads the online template picked earlier (LinkSceltaTemplate)
                    ' into the fixed pack.zenrerex file. It then extracts and installs the
                    ' template into the new system.
                    If RadioGroup3.SelectedIndex = 2 Then


                        Me("", "") = False

                        If LinkSceltaTemplate = "" Then
                            VisualizzaErrore(MMain.NT.TR("SELECTPATHTEMPLATEDB"))
                            Exit Sub
                        End If

                        ' This uses the same fixed download file as pages 3 and 16, so an earlier
                        ' package is removed first.
                        If IO.File.Exists(MMain.NT.PercorsoTempUpdate & "pack.zenrerex") Then IO.File.Delete(MMain.NT.PercorsoTempUpdate & "pack.zenrerex")

                        Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("DOWNTEMPLATESEL")) = True


                        Try
                            Dim DonwClient As New Net.WebClient
                            DonwClient.DownloadFile(LinkSceltaTemplate, MMain.NT.PercorsoTempUpdate & "pack.zenrerex")
                        Catch ex As Exception
                            Me("", "") = False
                            VisualizzaErrore(ex.Message)
                            Exit Sub
                        End Try

                        Me("", "") = False


                        Me(MMain.NT.TR("CREATEDB"), MMain.NT.TR("PROGRAMCREATEDB")) = True

                        MMain.NT.SvuotaTEMP()
                        EstraiPacchetto(MMain.NT.PercorsoTempUpdate & "pack.zenrerex", MMain.NT.PercorsoTemp)

                        Dim Dizio As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(File.ReadAllText(MMain.NT.PercorsoTemp & "estrazione.txt"))

                        ' Dropping the users section keeps the template's user records out of the
                        ' new database.
                        If Dizio.ContainsKey("users") Then Dizio.Remove("users")

                        If Sincro.InstallaPacchetto(SAccount, SSistema, False, Dizio, False, True, False, False, MMain.Errore, Nothing, Nothing, False) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        If Sincro.CambiaCampiValuta(SSistema, MMain.Errore) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        'devo forzare che alla prossma partenza faccia aggiornamento db
                        If SSistema.EseguiSQL("DELETE FROM so_dbversion", MMain.Errore, "214", False) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        ' A licence is installed only when a purchase GUID is set. If that fails,
                        ' the error is shown but the settings are still saved and setup continues.
                        If GGUIDAcquisto <> "" Then
                            If InstallaLicenza(MMain.Errore) = False Then
                                Me("", "") = False
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            End If
                        End If


                        If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        Me("", "") = False

                        ConfiguraDataBase()
                        Exit Sub
                    End If

                End If

                ' Page 13 (constants) is the last optional page. The data is saved, then the form
                ' closes for an existing setup, or goes to confirmation when NUOVO is True.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage13) Then

                    If SalvaDati(MMain.Errore) = False Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Exit Sub
                    End If

                    If NUOVO = False Then
                        Me.Close()
                    Else
                        VaiAConferma()
                    End If


                End If

                ' Page 12 (counters) leads to the constants page when there are constants.
                ' Otherwise the data is saved and the flow ends as it does on page 13.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage12) Then


                    If EsisteInfo = False And EsisteCostanti = False Then

                        If SalvaDati(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        If NUOVO = False Then
                            Me.Close()
                        Else
                            VaiAConferma()
                        End If
                    End If


                    If EsisteCostanti = True Then
                        Titolo = MMain.NT.TR("CHECKVALUECOSTANT")
                        NavIndietro.Visible = True
                        XtraTabControl1.SelectedTabPage = XtraTabPage13
                        Exit Sub

                    Else


                        If SalvaDati(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        If NUOVO = False Then
                            Me.Close()
                        Else
                            VaiAConferma()

                        End If
                    End If

                End If

                ' Page 11 (info) saves the info first, then opens counters if there are any, or
                ' finishes when there are neither counters nor constants.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage11) Then

                    ' Widening Info by 10 and narrowing it back leaves its width unchanged. The
                    ' control still goes through two size changes before its fields are realigned.
                    Info.Width = Info.Width + 10
                    Info.Width = Info.Width - 10
                    Info.RiallineaCampi()

                    ' Info is saved before the next page is chosen, so its content is stored even
                    ' when counter or constant pages follow.
                    If EsisteInfo = True Then
                        If Info.Salva(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    End If

                    If EsisteContatori = False And EsisteCostanti = False Then

                        If SalvaDati(MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        If NUOVO = False Then
                            Me.Close()
                        Else
                            VaiAConferma()
                        End If

                    End If

                    If EsisteContatori = True Then
                        Titolo = MMain.NT.TR("INSERTVALUECOUNTER")
                        NavIndietro.Visible = True
                        XtraTabControl1.SelectedTabPage = XtraTabPage12
                        Exit Sub

                    End If
                End If


                ' Page 8 (database type) looks for a default template. CercaTemplateDefault
                ' returns a package path, or an empty string when there is none, and the branches
                ' below differ on that result.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage8) Then

                    Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True

                    Dim PP2 As String = CercaTemplateDefault()
                    Me("", "") = False
                    If PP2 <> "" Then

                        ' With a default template and RadioGroup2 index 0, RadioGroup3 is forced
                        ' to 3 and CTestone9 is given the path. Page 10 then installs that file as
                        ' if the user had chosen it.
                        If RadioGroup2.SelectedIndex = 0 Then
                            NUOVO = True
                            RadioGroup3.SelectedIndex = 3
                            CTestone9.TestoInserito = PP2
                            PictureBox17.Image = My.Resources.database256
                            CTestone8.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage10
                        Else
                            If RadioGroup2.SelectedIndex = 1 Then
                                PictureBox17.Image = My.Resources.connect_to_database256
                                CTestone8.Visible = True
                                XtraTabControl1.SelectedTabPage = XtraTabPage10
                                Exit Sub
                            End If

                            If RadioGroup2.SelectedIndex = 2 Then
                                PictureBox17.Image = My.Resources.database256
                                CTestone8.Visible = False
                                XtraTabControl1.SelectedTabPage = XtraTabPage2
                            End If

                        End If


                    Else
                        If RadioGroup2.SelectedIndex = 0 Then
                            DbLocale = True
                        End If

                        ' RadioGroup3 item 4, which links an existing SQL Server database, is
                        ' offered only for RadioGroup2 index 2.
                        If RadioGroup2.SelectedIndex = 2 Then
                            RadioGroup3.Properties.Items(4).Enabled = True
                        Else
                            RadioGroup3.Properties.Items(4).Enabled = False
                        End If

                        Titolo = ""
                        ' An empty name falls back to the translated DBSTANDARD text, and both
                        ' name boxes are kept equal.
                        If CTestone7.TestoInserito = "" Then CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                        CTestone10.TestoInserito = CTestone7.TestoInserito


                        NavIndietro.Visible = True


                        If RadioGroup2.SelectedIndex = 0 Then
                            Titolo = ""
                            ' For a new setup, template option 2 is preselected on page 2.
                            If NUOVO = True Then RadioGroup3.SelectedIndex = 2

                            XtraTabControl1.SelectedTabPage = XtraTabPage2
                        End If

                        If RadioGroup2.SelectedIndex = 1 Then
                            PictureBox17.Image = My.Resources.connect_to_database256
                            CTestone8.Visible = True
                            XtraTabControl1.SelectedTabPage = XtraTabPage10
                        End If

                        If RadioGroup2.SelectedIndex = 2 Then
                            PictureBox17.Image = My.Resources.database256
                            CTestone8.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage2
                        End If
                    End If


                    Exit Sub
                End If


                ' Page 20 is opened when account creation needs a confirmation code. Everything on
                ' that page is left to ControlloCodiceMail.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage20) Then
                    ControlloCodiceMail()
                    Exit Sub
                End If

                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage9) Then
                    ' Page 9 checks, in order: e-mail, password, password strength, then the three
                    ' consent boxes. Only the first failure is shown.
                    If CTestone5.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTMAILA"))
                        Exit Sub
                    End If

                    If CTestone4.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTPASS"))
                        Exit Sub
                    End If

                    If IsStrongPasswordCompliant(CTestone4.TestoInserito, 12) = False Then
                        VisualizzaErrore(MMain.NT.TR("PASSWORD_NON_COMPLIANT_ERROR"))
                        Exit Sub
                    End If

                    If CheckEdit1.Checked = False Then
                        VisualizzaErrore(MMain.NT.TR("ACCEPTPRIVACY"))
                        Exit Sub
                    End If


                    If CheckEdit2.Checked = False Then
                        VisualizzaErrore(MMain.NT.TR("ACCEPTCONDITION2"))
                        Exit Sub
                    End If


                    If CheckEdit4.Checked = False Then
                        VisualizzaErrore(MMain.NT.TR("ACCEPTCONDITION3"))
                        Exit Sub
                    End If

                    ' The consent dictionary sent to the server has a fixed 0 for every key except
                    ' invio_commerciali, which is 1 when CheckEdit3 is ticked and 0 otherwise.
                    Dim DizioP As New Dictionary(Of String, Object)

                    DizioP.Add("informazioni_promozionali", 0)
                    If CheckEdit3.Checked = True Then
                        DizioP.Add("invio_commerciali", 1)
                    Else
                        DizioP.Add("invio_commerciali", 0)
                    End If
                    DizioP.Add("indagini_mercato", 0)
                    DizioP.Add("soddisfazione", 0)
                    DizioP.Add("vendita_corrispondenza", 0)
                    DizioP.Add("aws", 0)
                    DizioP.Add("centrale_rischi", 0)
                    DizioP.Add("intermediari", 0)
                    DizioP.Add("subfornitori", 0)


                    Dim PPin As String = ""
                    ' PPin is built only when both parts are filled: the trimmed second
                    ' space-separated token of TextEdit1 followed by CTestone6. For example, "AB
                    ' 12" and "345" give "12345". TextEdit1 text without a space would make index
                    ' (1) throw.
                    If TextEdit1.Text <> "" And CTestone6.TestoInserito <> "" Then
                        PPin = Trim(Split(TextEdit1.Text, " ")(1)) & CTestone6.TestoInserito
                    End If


                    ' A Nothing SAccount means a brand-new registration. A set SAccount, as page 6
                    ' leaves it when the password is temporary, takes the password-change branch
                    ' below.
                    If IsNothing(SAccount) = True Then


                        Me(MMain.NT.TR("ACCOUNTD"), MMain.NT.TR("ICONNECT")) = True

                        Dim Esiste As Boolean = Sincro.ControllaEsistenzaAccount(CTestone5.TestoInserito, MMain.Errore)
                        Me("", "") = False

                        ' Any non-empty MMain.Errore message after the existence check counts as
                        ' failure, whatever flag was returned.
                        If MMain.Errore.MessaggioErrore <> "" Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If

                        If Esiste = True Then
                            VisualizzaErrore(MMain.NT.TR("NEWUSERALREADYEX"))
                            Exit Sub
                        End If

                        SAccount = Sincro.CreaAccountPocketSell(CTestone5.TestoInserito, CTestone4.TestoInserito, PPin, DizioP, MMain.Errore)

                        Me(MMain.NT.TR("CREATEACCOUNT"), MMain.NT.TR("CREATEACCOUNTD")) = True


                        If IsNothing(SAccount) = True Then
                            ' The code user_requires_confirm_code opens page 20 instead of an
                            ' error. It starts a 120-second countdown, shown as -02:00, driven by
                            ' Timer4, with HyperlinkLabelControl3 disabled meanwhile.
                            If MMain.Errore.CodiceErrore = "user_requires_confirm_code" Then
                                LabelControl21.Text = "-02:00"
                                LabelControl19.Text = CTestone5.TestoInserito
                                XtraTabControl1.SelectedTabPage = XtraTabPage20

                                contasecondimail = 120

                                Timer4.Enabled = True
                                HyperlinkLabelControl3.Enabled = False

                                Me("", "") = False
                                Exit Sub
                            End If

                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub

                        Else

                            NuovoUtenteCloud = True

                            CreazioneFinaleUtente()
                        End If

                    Else
                        Me(MMain.NT.TR("ACCOUNTD"), MMain.NT.TR("ICONNECT")) = True


                        ' For an existing account, the new password, PIN and consents go to
                        ' CambiaPassword first. The account is then added through Sincro and read
                        ' back from AccountMCP under its e-mail key, so that call must have stored
                        ' it there.
                        If Sincro.CambiaPassword(SAccount, CTestone4.TestoInserito, PPin, DizioP, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        If Sincro.AggiungiAccountPocketSell(CTestone5.TestoInserito, CTestone4.TestoInserito, MMain.Errore) = False Then

                            ' The code not_logged_unconfirmed sends the user back to registration
                            ' page 9, with the e-mail copied from the login box CTestone2.
                            If MMain.Errore.CodiceErrore = "not_logged_unconfirmed" Then
                                VisualizzaErrore(MMain.NT.TR("REPEATREGISTERMAIL"))
                                CTestone5.TestoInserito = CTestone2.TestoInserito
                                CaricaPrefissi()
                                XtraTabControl1.SelectedTabPage = XtraTabPage9
                                Me("", "") = False
                                Exit Sub

                            End If

                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        NuovoUtenteCloud = True

                        ' For a new setup, the credentials are copied to MMain together with
                        ' TipoNuovo = 1.
                        If NUOVO = True Then
                            MMain.TipoNuovo = 1
                            MMain.NuovoUsername = CTestone5.TestoInserito
                            MMain.NuovaPassword = CTestone4.TestoInserito

                        End If

                        SAccount = MMain.NT.AccountMCP(CTestone5.TestoInserito)

                        Me("", "") = False

                        ' An account with no databases either gets one straight away from the
                        ' default template (new setup) or is sent to template choice or page 8. An
                        ' account that already has databases is re-registered and saved,
                        ' PrimaPartenza is cleared and the form closes.
                        If SAccount.Sistemi.Count = 0 Then
                            If NUOVO = True Then

                                Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
                                Dim PP2 As String = CercaTemplateDefault()
                                Me("", "") = False

                                If PP2 <> "" Then
                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    If CreaDBDaTemplate(PP2, True, MMain.Errore) = False Then
                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        Me("", "") = False
                                        Exit Sub
                                    End If
                                Else

                                    ' With no default template, page 2 opens with the
                                    ' online-template option (RadioGroup3 index 2) preselected and
                                    ' Back hidden.
                                    Titolo = MMain.NT.TR("SELECTMODELDB")
                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    NavIndietro.Visible = False
                                    RadioGroup3.SelectedIndex = 2
                                    XtraTabControl1.SelectedTabPage = XtraTabPage2
                                    Exit Sub

                                End If

                                Exit Sub
                            End If


                            Titolo = ""
                            NavIndietro.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage8
                        Else
                            If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                                MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                            End If

                            MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                            If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            MMain.PrimaPartenza = False
                            Me.Close()

                        End If

                    End If

                    Exit Sub
                End If


                ' Page 7 logs into an existing online account with the e-mail in CTestone2 and the
                ' password in CTestone3.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage7) Then
                    If CTestone2.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTMAILA"))
                        Exit Sub
                    End If

                    If CTestone3.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTPASS"))
                        Exit Sub
                    End If

                    Me(MMain.NT.TR("ACCOUNTD"), MMain.NT.TR("ICONNECT")) = True


                    ' When a local account is being converted, the current account is turned into
                    ' an online one with these credentials. The form then closes without any of
                    ' the database routing below.
                    If Storia = TipoStoria.ConvertiAccountLocale Then
                        'devo convertire un account standard in onLine


                        If Sincro.ConvertiAccountinPocketSell(MMain.NT.AccountMCP(MMain.NT.AccountAttuale), CTestone2.TestoInserito, CTestone3.TestoInserito, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If


                        Me("", "") = False

                        MMain.PrimaPartenza = False
                        NuovoUtenteCloud = True

                        Me.Close()


                    Else
                        ' Otherwise the account is added through Sincro and routed exactly as
                        ' after registration on page 9, including the not_logged_unconfirmed
                        ' return to page 9.
                        If Sincro.AggiungiAccountPocketSell(CTestone2.TestoInserito, CTestone3.TestoInserito, MMain.Errore) = False Then

                            If MMain.Errore.CodiceErrore = "not_logged_unconfirmed" Then
                                VisualizzaErrore(MMain.NT.TR("REPEATREGISTERMAIL"))
                                CTestone5.TestoInserito = CTestone2.TestoInserito
                                CaricaPrefissi()
                                XtraTabControl1.SelectedTabPage = XtraTabPage9
                                Me("", "") = False
                                Exit Sub

                            End If

                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        If NUOVO = True Then
                            MMain.TipoNuovo = 1
                            MMain.NuovoUsername = CTestone2.TestoInserito
                            MMain.NuovaPassword = CTestone3.TestoInserito

                        End If

                        SAccount = MMain.NT.AccountMCP(CTestone2.TestoInserito)

                        Me("", "") = False

                        If SAccount.Sistemi.Count = 0 Then
                            If NUOVO = True Then

                                Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
                                Dim PP2 As String = CercaTemplateDefault()
                                Me("", "") = False

                                If PP2 <> "" Then

                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    If CreaDBDaTemplate(PP2, True, MMain.Errore) = False Then
                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        Me("", "") = False
                                        Exit Sub
                                    End If
                                Else

                                    Titolo = MMain.NT.TR("SELECTMODELDB")
                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    NavIndietro.Visible = False
                                    RadioGroup3.SelectedIndex = 2
                                    XtraTabControl1.SelectedTabPage = XtraTabPage2
                                    Exit Sub

                                End If

                                Exit Sub
                            End If


                            Titolo = ""
                            NavIndietro.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage8
                        Else
                            If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                                MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                            End If

                            MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                            If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            MMain.PrimaPartenza = False
                            Me.Close()
                        End If

                    End If


                    Exit Sub
                End If

                ' Page 1 is the welcome slideshow, and ContaSlide counts the slides already
                ' advanced. With SchermateIniziali = 3: at 0 slide 2 is shown, at 1 slide 3, and
                ' at 2 (which is >= 3 - 1) login page 5 opens. With SchermateIniziali = 1, the
                ' first press goes straight to page 5.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage1) Then

                    If ContaSlide >= MMain.SchermateIniziali - 1 Then
                        Titolo = ""
                        NavIndietro.Visible = False
                        XtraTabControl1.SelectedTabPage = XtraTabPage5
                    Else
                        If ContaSlide = 0 Then
                            Label1.ForeColor = MMain.SchermataInizialefc2
                            Label1.BackColor = MMain.SchermataInizialebk2
                            TableLayoutPanel3.BackColor = Label1.BackColor
                            Panel11.BackColor = Label1.BackColor
                            Label2.BackColor = Label1.BackColor
                            Label2.ForeColor = Label1.ForeColor
                            Label1.Text = MMain.NT.TRI("WELCOME2")
                            Label2.Text = MMain.NT.TRI("WELCOMEDESC2")
                            ' In the translated welcome texts, *A* marks a line break.
                            Label2.Text = Replace(Label2.Text, "*A*", vbCrLf)
                            PictureBox3.Image = My.Resources.start2

                            ContaSlide += 1
                        Else
                            If ContaSlide = 1 Then

                                Label1.ForeColor = MMain.SchermataInizialefc3
                                Label1.BackColor = MMain.SchermataInizialebk3
                                TableLayoutPanel3.BackColor = Label1.BackColor
                                Panel11.BackColor = Label1.BackColor
                                Label2.BackColor = Label1.BackColor
                                Label2.ForeColor = Label1.ForeColor
                                Label1.Text = MMain.NT.TRI("WELCOME3")
                                Label2.Text = MMain.NT.TRI("WELCOMEDESC3")
                                Label2.Text = Replace(Label2.Text, "*A*", vbCrLf)
                                PictureBox3.Image = My.Resources.start3

                                ContaSlide += 1
                            Else
                                ' This is reached when ContaSlide is 2 or more but still below
                                ' SchermateIniziali - 1. It opens page 5 with a title and puts
                                ' focus on the e-mail box.
                                Titolo = MMain.NT.TR("SELECTTYPEACCOUNTTOC")
                                XtraTabControl1.SelectedTabPage = XtraTabPage5

                                CTestone12.Focus()

                            End If
                        End If

                    End If

                    Exit Sub
                End If

                ' Page 5 asks the server for the state of the typed e-mail through UserLoginState.
                ' A temporary password leads to page 6, signup True to login page 7, and anything
                ' else to registration page 9; in the last two the e-mail is copied and locked.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage5) Then
                    Dim Minimale As Boolean = False

                    If Storia = TipoStoria.ConvertiAccountLocale Then
                        Minimale = False
                    End If

                    If Minimale = False Then
                        If CTestone12.TestoInserito = "" Then
                            VisualizzaErrore(MMain.NT.TR("INSERTMAILTOLOGIN"))
                            Exit Sub
                        End If

                        Dim Stato As Dictionary(Of String, Object) = Sincro.UserLoginState(CTestone12.TestoInserito, MMain.Errore)

                        If IsNothing(Stato) = True Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If


                        ' Stato is indexed directly, so password_temporary, and signup when it is
                        ' read, must be present in the returned dictionary; a missing key throws.
                        If Stato("password_temporary") = True Then

                            Titolo = ""
                            NavIndietro.Visible = True
                            XtraTabControl1.SelectedTabPage = XtraTabPage6

                        Else
                            If Stato("signup") = True Then
                                Titolo = ""
                                NavIndietro.Visible = True
                                CTestone2.TestoInserito = CTestone12.TestoInserito
                                CTestone2.Enabled = False
                                XtraTabControl1.SelectedTabPage = XtraTabPage7

                            Else
                                Titolo = MMain.NT.TR("INSERTACCOUNTNEW")
                                CTestone5.TestoInserito = CTestone12.TestoInserito
                                CTestone5.Enabled = False

                                NavIndietro.Visible = True

                                CaricaPrefissi()

                                XtraTabControl1.SelectedTabPage = XtraTabPage9
                            End If
                        End If
                    Else

                        If NUOVO = False Then

                            Titolo = ""
                            If CTestone1.TestoInserito = "" Then CTestone1.TestoInserito = MMain.NT.TR("ANONYMOUS") 'Anonymous
                            NavIndietro.Visible = True
                            XtraTabControl1.SelectedTabPage = XtraTabPage6

                        Else
                            NavIndietro.Visible = False

                            Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
                            Dim PP2 As String = CercaTemplateDefault()

                            Me("", "") = False

                            Me(MMain.NT.TR("CREATEACCOUNT"), MMain.NT.TR("CREATEACCOUNTD")) = True

                            CTestone7.TestoInserito = MMain.NomeDatabaseStandard
                            CTestone10.TestoInserito = MMain.NomeDatabaseStandard

                            CTestone1.TestoInserito = MMain.NT.TR("ANONYMOUS")

                            SAccount = CreaAccountLocale(MMain.Errore)

                            If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                                MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                            End If

                            MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                            If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False

                                Exit Sub
                            End If

                            Me("", "") = False

                            If PP2 <> "" Then

                                CTestone7.TestoInserito = MMain.NomeDatabaseStandard
                                CTestone10.TestoInserito = MMain.NomeDatabaseStandard

                                If CreaDBDaTemplate(PP2, True, MMain.Errore) = False Then
                                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                    Me("", "") = False
                                    Exit Sub
                                End If
                            Else
                                Me("", "") = False

                                Titolo = MMain.NT.TR("SELECTMODELDB")

                                NavIndietro.Visible = False
                                RadioGroup3.SelectedIndex = 2
                                XtraTabControl1.SelectedTabPage = XtraTabPage2
                                Exit Sub

                            End If
                        End If

                    End If

                    Exit Sub
                End If

                ' Page 6 logs in through LoginServer with the e-mail from page 5 and the password
                ' typed in CTestone1.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage6) Then
                    If CTestone1.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERT_TEMPORARYPASSWORD"))
                        Exit Sub
                    End If

                    SAccount = Sincro.LoginServer(CTestone12.TestoInserito, CTestone1.TestoInserito, MMain.Errore)

                    If IsNothing(SAccount) = True Then
                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                        Exit Sub
                    End If

                    ' A non-temporary password continues like a normal login on page 7. A
                    ' temporary one leaves SAccount set and sends the user to page 9, where the
                    ' password-change branch applies.
                    If SAccount.PasswordTemporanea = False Then

                        Me(MMain.NT.TR("ACCOUNTD"), MMain.NT.TR("ICONNECT")) = True

                        If Sincro.AggiungiAccountPocketSell(CTestone12.TestoInserito, CTestone1.TestoInserito, MMain.Errore) = False Then
                            If MMain.Errore.CodiceErrore = "not_logged_unconfirmed" Then
                                VisualizzaErrore(MMain.NT.TR("REPEATREGISTERMAIL"))
                                CTestone5.TestoInserito = CTestone2.TestoInserito
                                CaricaPrefissi()
                                XtraTabControl1.SelectedTabPage = XtraTabPage9
                                Me("", "") = False
                                Exit Sub
                            End If

                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        If NUOVO = True Then
                            MMain.TipoNuovo = 1
                            MMain.NuovoUsername = CTestone12.TestoInserito
                            MMain.NuovaPassword = CTestone1.TestoInserito
                        End If

                        SAccount = MMain.NT.AccountMCP(CTestone12.TestoInserito)

                        Me("", "") = False
                        If SAccount.Sistemi.Count = 0 Then
                            If NUOVO = True Then

                                Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("UPLOADTEMPONLINE")) = True
                                Dim PP2 As String = CercaTemplateDefault()


                                Me("", "") = False

                                If PP2 <> "" Then

                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    If CreaDBDaTemplate(PP2, True, MMain.Errore) = False Then
                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)

                                        Me("", "") = False

                                        Exit Sub
                                    End If
                                Else

                                    Titolo = MMain.NT.TR("SELECTMODELDB")
                                    CTestone7.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    CTestone10.TestoInserito = MMain.NT.TR("DBSTANDARD")
                                    NavIndietro.Visible = False
                                    RadioGroup3.SelectedIndex = 2
                                    XtraTabControl1.SelectedTabPage = XtraTabPage2
                                    Exit Sub

                                End If

                                Exit Sub
                            End If


                            Titolo = ""
                            NavIndietro.Visible = False
                            XtraTabControl1.SelectedTabPage = XtraTabPage8
                        Else
                            If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                                MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                            End If
                            MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)

                            If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            MMain.PrimaPartenza = False
                            Me.Close()

                        End If

                    Else

                        CTestone5.TestoInserito = CTestone12.TestoInserito
                        CTestone5.Enabled = False
                        NavIndietro.Visible = False
                        CaricaPrefissi()
                        XtraTabControl1.SelectedTabPage = XtraTabPage9

                    End If

                    Exit Sub
                End If

                ' Page 10 names and creates the new database. The duplicate check uses SAccount as
                ' it stands, so an earlier page must have set it.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage10) Then
                    If CTestone7.TestoInserito = "" Then
                        VisualizzaErrore(MMain.NT.TR("INSERTNAMEDBTOCREATE"))
                        Exit Sub
                    Else
                        'Controllo l'esistenza di un database con nome identico...
                        For Each Sof As CSistema In SAccount.Sistemi
                            If Sof.Etichetta.ToLower = CTestone7.TestoInserito.ToLower Then
                                VisualizzaErrore(MMain.NT.TR("NAMEDBALREADYEX"))
                                Exit Sub
                            End If
                        Next


                    End If

                    ' RadioGroup2 index 0 or 2 creates a new database. Index 1 links an existing
                    ' Access file further down.
                    If RadioGroup2.SelectedIndex = 0 Or RadioGroup2.SelectedIndex = 2 Then
                        NavIndietro.Visible = True

                        Me(MMain.NT.TR("CREATEDB"), MMain.NT.TR("PROGRAMCREATEDB")) = True


                        ' A cloud database (DbLocale False) is created with the account token when
                        ' there is one. Otherwise it uses the e-mail and password from the login
                        ' page or, when NuovoAccount is set, from the registration page.
                        If DbLocale = False Then
                            Dim User As String = ""
                            Dim PassWord As String = ""
                            If NuovoAccount = False Then
                                User = CTestone2.TestoInserito
                                PassWord = CTestone3.TestoInserito

                            Else
                                User = CTestone5.TestoInserito
                                PassWord = CTestone4.TestoInserito

                            End If

                            If SAccount.TokenAccount <> "" Then
                                SSistema = Sincro.CreaDataBasePocketSell(SAccount.TokenAccount, CTestone7.TestoInserito, MMain.Errore)
                            Else
                                SSistema = Sincro.CreaDataBasePocketSell(User, PassWord, CTestone7.TestoInserito, MMain.Errore)
                            End If

                            If IsNothing(SSistema) = True Then
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            ' The new system gets the account's ID and is appended to the account
                            ' only when MMain.DB is set. Settaggi is linked back to the account in
                            ' every case.
                            If IsNothing(MMain.DB) = False Then
                                SSistema.IDUtente = SAccount.IdAccount
                                SAccount.Sistemi.Add(SSistema)
                            End If

                            SSistema.Settaggi = SAccount

                            If MMain.DB.CreaDataBaseBase(SSistema, User, PassWord, True, MMain.Errore, False) = False Then
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Me("", "") = False
                                Exit Sub

                            End If

                            Sincro.InformaCreazionedbCloud(SAccount, SSistema)

                        Else
                            ' For a local database, template option 2 installs the package
                            ' downloaded on page 16 (pack.zenrerex). Other options create an
                            ' Access system through CreaSistemaLocale with no connection string.
                            If RadioGroup3.SelectedIndex = 2 Then
                                If CreaDBDaTemplate(MMain.NT.PercorsoTempUpdate & "pack.zenrerex", False, MMain.Errore) = False Then
                                    Me("", "") = False
                                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                    Exit Sub
                                End If
                            Else
                                SSistema = CreaSistemaLocale(SAccount, ParametriDataBase, Not DbLocale, MMain.Errore, "", CDati.TipoDataBase.Access)
                            End If
                        End If

                        If IsNothing(SSistema) = True Then
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Me("", "") = False
                            Exit Sub
                        End If

                        ' Option 3 installs the extracted file package and takes SEED from its
                        ' data section. It then loads any files listed under the file key through
                        ' CaricaFileDaPacchetto, saves the settings and finally runs
                        ' LanciaScriptSetup.
                        If RadioGroup3.SelectedIndex = 3 Then

                            MMain.NT.SvuotaTEMP()
                            EstraiPacchetto(CTestone9.TestoInserito, MMain.NT.PercorsoTemp)

                            Dim Dizio As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(File.ReadAllText(MMain.NT.PercorsoTemp & "estrazione.txt"))

                            If Sincro.InstallaPacchetto(SAccount, SSistema, True, Dizio, False, True, False, False, MMain.Errore, Nothing, Nothing, True) = False Then
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Me("", "") = False

                                Exit Sub

                            End If

                            If Dizio.ContainsKey("data") Then
                                Dim DATA As JObject = Dizio("data")
                                If DATA.TryGetValue("SEED", Nothing) Then SSistema.Seme = DATA("SEED")
                            End If


                            If Dizio.ContainsKey("file") Then
                                If MMain.NT.CaricaFileDaPacchetto(SAccount, SSistema, Dizio("file"), MMain.Errore) = False Then
                                    VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                    Me("", "") = False
                                    Exit Sub
                                End If
                            End If

                            If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            LanciaScriptSetup(SSistema)

                        End If


                        ' Option 1 copies the currently open database. It carries its Seme over
                        ' and installs a JSON copy of its export into the new system.
                        If RadioGroup3.SelectedIndex = 1 Then


                            Dim SistemaR = MMain.NT.Sistema

                            If IsNothing(SistemaR) = True Then
                                VisualizzaErrore(MMain.NT.TR("NOFINDDB"))
                                Me("", "") = False
                                Exit Sub
                            End If

                            SSistema.Seme = SistemaR.Seme

                            Dim Dizionario As Dictionary(Of String, Object) = Sincro.EstraiDataBase(SistemaR, True, MMain.Errore)

                            If IsNothing(Dizionario) = True Then
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                            Dim DizioN As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(JsonConvert.SerializeObject(Dizionario))

                            If Sincro.InstallaPacchetto(SAccount, SSistema, True, DizioN, False, False, False, False, MMain.Errore, Nothing, Nothing, False) = False Then
                                VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                Me("", "") = False
                                Exit Sub
                            End If


                            If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                                VisualizzaErrore(MMain.Errore.CodiceErrore)
                                Me("", "") = False
                                Exit Sub
                            End If

                        End If


                        ' Every path that gets this far re-registers the account in AccountMCP and
                        ' saves it before the final step, whichever option filled the database.
                        If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                            MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                        End If

                        MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)


                        If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False

                            Exit Sub
                        End If

                        Me("", "") = False

                        ' Option 0 goes to confirmation for a new setup and closes the form
                        ' otherwise. Every other option continues in ConfiguraDataBase.
                        If RadioGroup3.SelectedIndex = 0 Then

                            If NUOVO = False Then
                                If NuovoAccount = True And NUOVO = True Then
                                    Me(MMain.NT.TR("SYNC"), MMain.NT.TR("SYNCPROGRESS")) = True
                                    'Qui fare il primo sync

                                    If Sincro.TrasformaInCloudZero(SAccount, SSistema, MMain.Errore) = False Then
                                        Me("", "") = False

                                        VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                        Exit Sub
                                    Else
                                        Me("", "") = False

                                        If SSistema.SalvaSettaggiSO(MMain.Errore) = False Then
                                            Me("", "") = False

                                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                                            Exit Sub
                                        End If

                                        If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                                            Me("", "") = False

                                            Exit Sub
                                        End If

                                    End If

                                End If

                                Me.Close()
                            Else

                                VaiAConferma()
                            End If

                        Else

                            ConfiguraDataBase()

                        End If

                        Exit Sub
                    End If

                    ' RadioGroup2 index 1 links an existing Access file named in CTestone8, opened
                    ' through the Jet OLE DB provider. The file is accepted only if it contains a
                    ' so_settings table.
                    If RadioGroup2.SelectedIndex = 1 Then
                        If CTestone8.TestoInserito = "" Then
                            VisualizzaErrore(MMain.NT.TR(""))
                            Exit Sub

                        End If
                        Dim Sof As New CSistema
                        Sof.Cloud = False
                        Sof.NomeUtente = MMain.NT.AccountMCP(MMain.NT.AccountAttuale).NomeAccount
                        Sof.TID = 0
                        Sof.TIDServer = 0
                        Sof.IDUtente = 0
                        Sof.TipoDB = CDati.TipoDataBase.Access
                        Sof.DBCollegato = True
                        Sof.Etichetta = CTestone7.TestoInserito
                        Sof.NomeSistema = MMain.NT.CreaNomeSistema(CTestone7.TestoInserito)
                        Sof.NomeFile = Sof.NomeSistema
                        Sof.PercorsoDataBase = CTestone8.TestoInserito
                        Sof.StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CTestone8.TestoInserito & ";Persist Security Info=False;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"

                        Try
                            Sof.Seme = ""
                            Dim CO As New OleDbConnection
                            CO.ConnectionString = Sof.StringaDataBase
                            CO.Open()

                            ' The TABLE restriction limits the schema list to user tables, and
                            ' names are compared ignoring case.
                            Dim tabella As DataTable = CO.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

                            Dim TrovatoIndex As Boolean = False

                            For i As Integer = 0 To tabella.Rows.Count - 1
                                If UCase(tabella.Rows(i)!TABLE_NAME.ToString) = UCase("so_settings") Then
                                    TrovatoIndex = True
                                    Exit For
                                End If
                            Next

                            If TrovatoIndex = False Then
                                VisualizzaErrore(MMain.NT.TRI("NODBCORRECT"))
                                Exit Sub
                            End If

                            Dim TB As New DataTable
                            Dim CmData As New OleDbCommand

                            ' Ordering by TID descending makes row 0 the settings row with the
                            ' highest TID. Its param column holds JSON whose SEED, if present,
                            ' becomes Seme.
                            CmData = New OleDbCommand("SELECT * FROM so_settings ORDER BY TID DESC", CO)
                            CmData.CommandType = CommandType.Text
                            Dim DtData As New OleDbDataAdapter(CmData)

                            DtData.MissingSchemaAction = MissingSchemaAction.AddWithKey
                            DtData.Fill(TB)

                            ' A file with no settings rows is refused unless MMain.NT.SuperU is
                            ' set.
                            If TB.Rows.Count > 0 Then
                                Dim DIZI As JObject = JsonConvert.DeserializeObject(Of JObject)(TB.Rows(0)("param"))
                                If DIZI.TryGetValue("SEED", Nothing) Then Sof.Seme = DIZI("SEED").ToString
                            Else
                                If MMain.NT.SuperU = False Then
                                    VisualizzaErrore(MMain.NT.TR("NOLICPROFORCON"))
                                    Exit Sub
                                End If
                            End If

                            TB.Dispose()
                            TB = Nothing
                            CO.Close()
                            CO = Nothing

                        Catch ex As Exception
                            VisualizzaErrore(ex.Message)
                            Exit Sub
                        End Try

                        ' The system is added, saved and made SSistema only after all the file
                        ' checks pass.
                        SAccount.Sistemi.Add(Sof)

                        If MMain.NT.AccountMCP.ContainsKey(SAccount.NomeAccount) Then
                            MMain.NT.AccountMCP.Remove(SAccount.NomeAccount)
                        End If

                        MMain.NT.AccountMCP.Add(SAccount.NomeAccount, SAccount)


                        If MMain.NT.SalvaSettaggiMCP(MMain.NT.AccountMCP, MMain.NT.CNMCP, MMain.Errore) = False Then
                            VisualizzaErrore(MMain.Errore.CodiceErrore)
                            Me("", "") = False

                            Exit Sub
                        End If

                        SSistema = Sof

                        Me.Close()


                    End If


                End If

                ' For the non-cloud stories, page 16 (online template list) copies the template
                ' name into both name boxes.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage16) Then

                    CTestone7.TestoInserito = NomeSceltaTemplate
                    CTestone10.TestoInserito = NomeSceltaTemplate
                    ' RadioGroup2 index 2 skips the download here and asks for a connection string
                    ' on page 4, where option 2 downloads the template.
                    If RadioGroup2.SelectedIndex = 2 Then


                        PictureBox17.Image = My.Resources.database256
                        CTestone8.Visible = False
                        NavAvanti.Visible = True
                        XtraTabControl1.SelectedTabPage = XtraTabPage4
                        Exit Sub
                    End If

                    If LinkSceltaTemplate = "" Then
                        VisualizzaErrore(MMain.NT.TR("SELECTPATHTEMPLATEDB"))
                        Exit Sub
                    End If

                    NavAvanti.Visible = True

                    If IO.File.Exists(MMain.NT.PercorsoTempUpdate & "pack.zenrerex") Then IO.File.Delete(MMain.NT.PercorsoTempUpdate & "pack.zenrerex")

                    Me(MMain.NT.TR("LOADTEMPLATEONLINE"), MMain.NT.TR("DOWNTEMPLATESEL")) = True

                    Try
                        Dim DonwClient As New Net.WebClient
                        DonwClient.DownloadFile(LinkSceltaTemplate, MMain.NT.PercorsoTempUpdate & "pack.zenrerex")
                    Catch ex As Exception
                        Me("", "") = False
                        VisualizzaErrore(ex.Message)
                        Exit Sub
                    End Try


                    ' A new installation builds the database from the downloaded package straight
                    ' away. Other stories go to page 10, where template option 2 installs this
                    ' same file.
                    If Storia = TipoStoria.NuovaInstallazione Then
                        If CreaDBDaTemplate(MMain.NT.PercorsoTempUpdate & "pack.zenrerex", True, MMain.Errore) = False Then
                            Me("", "") = False
                            VisualizzaErrore(MMain.Errore.MessaggioErrore)
                            Exit Sub
                        End If
                    Else

                        Me("", "") = False
                        PictureBox17.Image = My.Resources.database256
                        CTestone8.Visible = False
                        XtraTabControl1.SelectedTabPage = XtraTabPage10
                        Me("", "") = False

                    End If

                End If

                ' Page 2 acts on RadioGroup3. Index 2 loads the online template list. RadioGroup2
                ' index 2 always goes to page 4, and when copying it suggests the current label
                ' plus " (COPY)", e.g. "Shop (COPY)". Index 3 checks the chosen package before
                ' page 10.
                If XtraTabControl1.SelectedTabPage.Equals(XtraTabPage2) Then


                    If RadioGroup3.SelectedIndex = 2 Then

                        'Carica Template....
                        CaricaTemplateOnLine()

                        Exit Sub


                    End If

                    If RadioGroup2.SelectedIndex = 2 Then

                        If RadioGroup3.SelectedIndex = 1 Then
                            CTestone10.TestoInserito = MMain.NT.Sistema.Etichetta & " (COPY)"
                        End If
                        PictureBox17.Image = My.Resources.database256
                        CTestone8.Visible = False
                        XtraTabControl1.SelectedTabPage = XtraTabPage4
                        Exit Sub

                    End If

                    If RadioGroup3.SelectedIndex = 3 Then


                        If CTestone9.TestoInserito = "" Then
                            VisualizzaErrore(MMain.NT.TR("SELECTPATHTEMPLATEDB"))
                            Exit Sub
                        End If

                        If IO.File.Exists(CTestone9.TestoInserito) = False Then
                            VisualizzaErrore(MMain.NT.TR("IMPOSSIBLEFINDTEMDB"))
                            Exit Sub

                        End If


                        MMain.NT.SvuotaTEMP()

                        EstraiPacchetto(CTestone9.TestoInserito, MMain.NT.PercorsoTemp)

                        Try
                            ' The package counts as a template only if data.TEMPLATE converts to
                            ' 1. A missing data section, a missing key or any other value is
                            ' refused, and unreadable or invalid JSON is reported through the
                            ' Catch.
                            Dim Dizio As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(IO.File.ReadAllText(MMain.NT.PercorsoTemp & "estrazione.txt"))

                            Dim Trovato As Boolean = False

                            If Dizio.ContainsKey("data") Then

                                Dim DIZI As JObject = Dizio("data")
                                If DIZI.TryGetValue("TEMPLATE", Nothing) Then
                                    If CInt(DIZI("TEMPLATE")) = 1 Then Trovato = True
                                End If
                            End If

                            If Trovato = False Then
                                VisualizzaErrore(MMain.NT.TR("NOTEMPLATEDB"))
                                Exit Sub
                            End If

                        Catch ex As Exception
                            VisualizzaErrore(ex.Message)
                            Exit Sub
                        End Try

                    End If


                    PictureBox17.Image = My.Resources.database256
                    CTestone8.Visible = False
                    XtraTabControl1.SelectedTabPage = XtraTabPage10


                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' EstraiPacchetto extracts a zip package into Destinazione only after checking every entry.
    ''' Each entry's full target path must stay inside the destination folder, otherwise an
    ''' IOException naming the entry is thrown. Callers in Avanti empty the temp folder first and
    ''' call this outside any Try, so such an exception leaves Avanti.
    ''' </summary>
    Private Sub EstraiPacchetto(ByVal PercorsoPacchetto As String, ByVal Destinazione As String)
        ' An empty destination resolves to the current directory. The trailing separator stops the
        ' prefix check from matching a sibling folder: base C:\T\ rejects C:\Tmp\a.txt, while a
        ' plain C:\T would accept it.
        Dim Base As String = Path.GetFullPath(If(Destinazione = "", ".", Destinazione))
        If Not Base.EndsWith(Path.DirectorySeparatorChar.ToString) Then Base &= Path.DirectorySeparatorChar
        Using zip1 As ZipFile = ZipFile.Read(PercorsoPacchetto)
            For Each Voce As ZipEntry In zip1
                Dim Destino As String = Path.GetFullPath(Path.Combine(Base, Voce.FileName))
                If Not Destino.StartsWith(Base, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException(Voce.FileName)
                End If
            Next
            ' ExtractAll runs only after the whole loop has passed, so a single bad entry means
            ' this method extracts no file of the package.
            zip1.ExtractAll(Destinazione)
        End Using
    End Sub


End Class
