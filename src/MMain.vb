''' <summary>
''' The program's globals: the core objects, names and codes, links, flags, fonts and colours.
''' </summary>
Friend Module MMain

#Region "Core objects"

    Public NT As CPocketSell
    Public FM As FMain
    Public DB As CDati
    Public LUA As CLUA
    Public CE As CEspressioni
    Public Errore As CPocketSell.CErrore

    ''' <summary>The card windows open (FDettaglioA) and the card that has the focus.</summary>
    Public FormAttivi As New List(Of FDettaglioA)
    Public DettaglioAttuale As IDettaglio

#End Region

#Region "Names and codes"

    Public NomeProgramma As String = "Zenrerex"
    Public SiglaProgramma As String = "zenrerex"
    Public NomePiccolo As String = "Zenrerex"
    Public SiglaAccount As String = "Zenrerex"
    Public Distributore As String = "Zenrerex"
    ''' <summary>Packet file extension, lower case without the dot.</summary>
    Public EstensionePacchetto As String = "zrx"
    Public NomeDatabaseStandard As String = "Zenrerex"
    Public SuperSEME As CPocketSell.SuperSemi = CPocketSell.SuperSemi.Zenrerex
    ''' <summary>The AI model offered in the settings.</summary>
    Public ModelloAI_DONE As String = "zenrerex-ai"
    ''' <summary>Program script events run on entering and leaving a cloud sync.</summary>
    Public EventoScriptEntrataSincroCloud As Integer = CPocketSell.TipoScript.InizioSincronizzazione
    Public EventoScriptUscitaSincroCloud As Integer = CPocketSell.TipoScript.FineSincronizzazione

    ''' <summary>
    ''' The master passwords are secrets this copy does not hold: each is made at start from random
    ''' values nobody can type, so no typed password (and no empty one) matches them.
    ''' </summary>
    Public ReadOnly SuperPassword As String = Guid.NewGuid.ToString("N") & Guid.NewGuid.ToString("N")
    Public ReadOnly WhiteLabelPassword As String = Guid.NewGuid.ToString("N") & Guid.NewGuid.ToString("N")

#End Region

#Region "Links"

    Public LinkLicenza As String = "https://www.example/license"
    Public LinkResetPW As String = "https://www.example/reset-password"
    Public LinkManuale As String = "https://www.example/manual"
    Public LinkSupporto As String = "https://www.example/support"
    Public LinkSupportoOnLine As String = "https://www.example/remote-support"
    Public LinkCanaleYOUTUBE As String = "https://www.example/videos"
    Public LinkUpdate As String = "https://www.example/update"
    ''' <summary>The shop address; callers append "&amp;token=..." to it.</summary>
    Public LinkEcommerce As String = "https://shop.example/?action=buy"

#End Region

#Region "Flags"

    Public DebugMode As Boolean = False
    Public PrimaPartenza As Boolean = False
    Public PresenzaAggiornamentiEXE As Boolean = False
    Public BloccaPagamenti As Boolean = False
    Public BloccaNuoviDB As Boolean = False
    Public DistributoreDOne As Boolean = False
    Public ControllaMail As Boolean = True
    Public SaltaControlloGratis As Boolean = False
    Public OpzioniTotali As Boolean = True
    ''' <summary>The new account being made by the start wizard.</summary>
    Public TipoNuovo As Integer = 0
    Public NuovoUsername As String = ""
    Public NuovaPassword As String = ""

#End Region

#Region "Appearance"

    Public SkinFinestra As String = "Office 2019 Colorful"
    Public SkinControllo As String = "Office 2019 Colorful"
    Public SkinTabella As String = "Office 2019 Colorful"
    Public FontEtichetta As New Font("Segoe UI", 9)
    Public FontCampoMobile As New Font("Segoe UI", 10)
    Public FontEtichettaMobile As New Font("Segoe UI", 8)
    ''' <summary>Gaps between field controls in a cell, and margins inside a label.</summary>
    Public GapControlloH As Integer = 3
    Public GapControlloW As Integer = 3
    Public MargineControlloH As Integer = 2
    Public MargineControlloW As Integer = 4
    Public ColoreSfondoBenvenuto As Color = Color.White
    ''' <summary>The start slides: how many, and their text (fc) and back (bk) colours.</summary>
    Public SchermateIniziali As Integer = 3
    Public SchermataInizialefc1 As Color = Color.White
    Public SchermataInizialebk1 As Color = Color.FromArgb(0, 122, 204)
    Public SchermataInizialefc2 As Color = Color.White
    Public SchermataInizialebk2 As Color = Color.FromArgb(16, 124, 16)
    Public SchermataInizialefc3 As Color = Color.White
    Public SchermataInizialebk3 As Color = Color.FromArgb(202, 80, 16)

#End Region

    ''' <summary>Appends a line to the error log in the program folder (ErrorLog.txt).</summary>
    Public Sub ScriviErrorLog(Testo As String, Mostra As Boolean)
        Try
            Dim Cartella As String = AppDomain.CurrentDomain.BaseDirectory
            If Not IsNothing(NT) AndAlso NT.PercorsoProgramma <> "" Then Cartella = NT.PercorsoProgramma
            IO.File.AppendAllText(IO.Path.Combine(Cartella, "ErrorLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Testo & Environment.NewLine)
        Catch ex As Exception
        End Try
        If Mostra And Not IsNothing(FM) Then FM.VisualizzaErrore(Testo)
    End Sub

    ''' <summary>
    ''' Creates the core objects, reads the language, the paths and the stored accounts, then opens the default
    ''' account's default database, or runs the start wizard when there is none to open, and runs the main window.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        NT = New CPocketSell
        Errore = New CPocketSell.CErrore
        NT.PercorsoProgramma = Application.StartupPath & "\"
        NT.Lingua = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
        NT.Localita = LCase(Globalization.RegionInfo.CurrentRegion.TwoLetterISORegionName)
        NT.PercorsoTemp = NT.PercorsoProgramma & "Temp\"
        NT.PercorsoTempUpdate = NT.PercorsoProgramma & "Update\"
        NT.PercorsoDataBase = NT.PercorsoProgramma & "Data\"
        NT.PercorsoRewind = NT.PercorsoProgramma & "Rewind\"
        ' The installation's working folders, which the program writes into without creating them.
        For Each Cartella As String In {NT.PercorsoTemp, NT.PercorsoTempUpdate, NT.PercorsoRewind}
            IO.Directory.CreateDirectory(Cartella)
        Next
        DB = New CDati
        LUA = New CLUA
        CE = New CEspressioni
        NT.PercorsoMCP = NT.PercorsoDataBase & "MCP.mdb"
        If Not IsNothing(NT.CNMCP) AndAlso NT.CNMCP.State = ConnectionState.Open Then
            Dim Account As Dictionary(Of String, CPocketSell.CSettaggi) = NT.CaricaSettaggiMCP(NT.CNMCP, Errore)
            If Not IsNothing(Account) Then NT.AccountMCP = Account
        End If

        Dim Sistema As CSistema = SistemaDefault()
        If IsNothing(Sistema) OrElse Not Sistema.ApriSistema("", "", Errore, True, False) Then
            Dim F As New FStart
            F.Storia = FStart.TipoStoria.NuovaInstallazione
            F.ShowDialog()
            ' The database the wizard created and closed on (an empty template), as the account's list holds it after the
            ' server refreshed it (FStart.CreaDBDaTemplate), or after a login that closed it on none the default one, is
            ' opened as the start opens one.
            If IsNothing(NT.Sistema) AndAlso NT.AccountMCP.ContainsKey(NT.AccountDefault) Then
                If IsNothing(F.SSistema) Then
                    Sistema = SistemaDefault()
                Else
                    Sistema = F.SSistema
                    For Each S As CSistema In NT.AccountMCP(NT.AccountDefault).Sistemi
                        If S.NomeSistema = F.SSistema.NomeSistema Then Sistema = S
                    Next
                    If Sistema IsNot F.SSistema AndAlso Not IsNothing(F.SSistema.CN) Then F.SSistema.CN.Close()
                End If
                If Not IsNothing(Sistema) AndAlso Sistema.ApriSistema("", "", Errore, True, False) Then
                    NT.AccountAttuale = NT.AccountDefault
                    NT.Sistema = Sistema
                    NT.ControllaChiavi(NT.Sistema)
                End If
            End If
            If IsNothing(NT.Sistema) Then Exit Sub
        Else
            NT.AccountAttuale = NT.AccountDefault
            NT.Sistema = Sistema
            NT.ControllaChiavi(NT.Sistema)
        End If
        ' The main window is made first: the system's sections (the map) build their panels on it.
        FM = New FMain
        ' The system's compiled and Lua scripts, tables and constants, which the main window's load runs from.
        NT.Sistema.ProcedureInizio(NT.SuperU, Errore)
        Application.Run(FM)
    End Sub

    ''' <summary>
    ''' The default account's default database (DBDefault holds the label of its first one, CSincro; "" when it had
    ''' none then). A cloud database with no local copy yet (the account's, logged in on another machine) first gets
    ''' one, filled by a full download, as FMain.ApriDatabase does. Nothing when there is none, or on an error.
    ''' </summary>
    Friend Function SistemaDefault() As CSistema
        If Not NT.AccountMCP.ContainsKey(NT.AccountDefault) Then Return Nothing
        Dim Account As CPocketSell.CSettaggi = NT.AccountMCP(NT.AccountDefault)
        ' The account's list is refreshed from the server first: a database no longer shared with it loses its local copy there.
        If Account.UtenteRegistrato Then Call New CSincro().AggiornaAccount(Account, , Errore)
        Dim Sistema As CSistema = Nothing
        For Each S As CSistema In Account.Sistemi
            If S.Etichetta = NT.DBDefault OrElse IsNothing(Sistema) Then Sistema = S
        Next
        If IsNothing(Sistema) OrElse Not Sistema.Cloud OrElse Sistema.StringaDataBase <> "" Then Return Sistema
        Sistema.PercorsoDataBase = NT.PercorsoDataBase & Sistema.NomeSistema & ".mdb"
        Sistema.TipoDB = CDati.TipoDataBase.Access
        Sistema.StringaDataBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Sistema.PercorsoDataBase & ";Persist Security Info=False;Jet OLEDB:Database Password=<DB_PASSWORD>"
        If Not IO.File.Exists(Sistema.PercorsoDataBase) Then IO.File.Copy(NT.PercorsoProgramma & "Data\DUMMY.mdb", Sistema.PercorsoDataBase)
        ' Its user is the account, as on the machine that made it (CSincro.CreaNuovoCloudZero); an owner gets the users too.
        Sistema.NomeUtente = Account.NomeAccount
        Sistema.UtenteDefault = Account.NomeAccount
        Sistema.OpzioniAdmin = Sistema.Amministratore
        Dim Sincro As New CSincro
        DB.DASINCRONIZZARE = True
        If Not DB.CreaDataBaseBase(Sistema, "", "", True, Errore, True) OrElse Not Sincro.Sincronizza(Account, Sistema, Errore) OrElse
            Not DB.CreaDataBaseBase(Sistema, "", "", True, Errore, True) Then Return Nothing
        Sistema.LeggiSettaggiSO(Errore)
        Sincro.ScaricaWelcome(Account, Sistema)
        If Not Sistema.SalvaSettaggiSO(Errore) OrElse Not NT.SalvaSettaggiMCP(NT.AccountMCP, NT.CNMCP, Errore) Then Return Nothing
        Return Sistema
    End Function

End Module
