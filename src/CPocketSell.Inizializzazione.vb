' Holds the application-wide settings of CPocketSell: theme colors, proxy and update options,
' paths, copy buffers, translation tables and the loaded accounts. The constructor fills
' ColoriDefault with numbered default colors, builds the character-replacement table and lists the
' supported language codes. Setting PercorsoCNP or PercorsoMCP closes the matching Jet connection
' and reopens it on the new file. SalvaSettaggiMCP turns the global options and every account,
' with its systems, into JSON, passes it through CRIPTA and stores the bytes in table MCP.
' ControllaChiavi reads the same AccountMCP accounts to set a system's Standard and PRO flags.
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet
Imports System.IO
Imports TXTextControl
Imports DevExpress.XtraRichEdit
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.DataProcessing
Imports DevExpress.Diagram.Core
Imports DevExpress.Utils
Imports System.Drawing
Imports System.Reflection.Emit
Imports DevExpress.XtraReports.Wizards
Imports TXTextControl.Document.Layout
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports System.Runtime.CompilerServices
Imports DevExpress.Internal.WinApi

Partial Class CPocketSell

    Public ElencoMessaggiErrori As New List(Of Dictionary(Of String, String))
    Public _SINCRONIZZO As Boolean = False 'serve per controllare che non si faccino piu sincronizzazioni in simultanea

    ''' <summary>
    ''' Default theme colors. Color is a structure, so the constructor copies each value into
    ''' ColoriDefault; changing one of these fields later does not change the dictionary.
    ''' </summary>
    Public ColoreBordoControllo As System.Drawing.Color = System.Drawing.Color.Silver
    Public ColoreSfondoFinestre As System.Drawing.Color = System.Drawing.Color.FromArgb(250, 250, 250)
    Public ColoreSfondo As System.Drawing.Color = System.Drawing.Color.FromArgb(242, 242, 252)
    Public ColoreSfondoCampo As System.Drawing.Color = System.Drawing.Color.White
    Public ColoreTestoCampo As System.Drawing.Color = System.Drawing.Color.Black
    Public ColoreEtichettaCampo As System.Drawing.Color = System.Drawing.Color.RoyalBlue
    Public ColoreSfondoColonna As System.Drawing.Color = System.Drawing.Color.White
    Public ColoreTestoColonna As System.Drawing.Color = System.Drawing.Color.Black
    Public ColoreFiltro As System.Drawing.Color = System.Drawing.Color.Honeydew
    Public ColoreColonnaIND As System.Drawing.Color = System.Drawing.Color.Teal
    Public ColoreTestoColonnaIND As System.Drawing.Color = System.Drawing.Color.White
    Public ColoreFocusSfondoRiga As System.Drawing.Color = System.Drawing.Color.Moccasin
    Public ColoreFocusTestoRiga As System.Drawing.Color = System.Drawing.Color.Black
    Public ColoreSelezioneSfondoRiga As System.Drawing.Color = System.Drawing.Color.Moccasin
    Public ColoreSelezioneTestoRiga As System.Drawing.Color = System.Drawing.Color.Black
    Public ColoreDisattivatoCampo As System.Drawing.Color = System.Drawing.Color.WhiteSmoke
    Public ColoreFocusCampo As System.Drawing.Color = System.Drawing.Color.Moccasin
    Public ColoreTestoFocusCampo As System.Drawing.Color = System.Drawing.Color.Black

    ''' <summary>
    ''' Menu colors, stored in ColoriDefault under numbers 19 to 22.
    ''' </summary>
    Public ColoreSfondoMenu As System.Drawing.Color = System.Drawing.Color.FromArgb(42, 54, 66)
    ''' <summary>
    ''' The explicit alpha of &amp;HFF makes this color fully opaque, the same as the three-argument
    ''' FromArgb calls around it.
    ''' </summary>
    Public ColoreVoceGruppo As System.Drawing.Color = System.Drawing.Color.FromArgb(&HFF, &H6B, &H78, &H8B)
    Public ColoreVoceHover As System.Drawing.Color = System.Drawing.Color.FromArgb(70, 73, 88)
    Public ColoreVoceSelezionata As System.Drawing.Color = System.Drawing.Color.FromArgb(80, 100, 124)

    ''' <summary>
    ''' Keyed 1 to 22 by the constructor, in a fixed order that does not follow the order of the
    ''' field declarations above.
    ''' </summary>
    Public ColoriDefault As New Dictionary(Of Integer, System.Drawing.Color)
    ''' <summary>
    ''' SalvaSettaggiMCP saves Proxy and PortaProxy under PROXY and PPROXY; UserProxy and PassProxy
    ''' are not part of that record.
    ''' </summary>
    Public Proxy As String = ""
    ''' <summary>
    ''' Integer flags, saved by SalvaSettaggiMCP as DOWNBETA and DOWNAGG.
    ''' </summary>
    Public ScaricaBeta As Integer = 0
    Public ScaricaAggiornamenti As Integer = 1
    Public PortaProxy As String = ""
    Public UserProxy As String = ""
    Public PassProxy As String = ""
    ''' <summary>
    ''' Saved together with SerialePC as one "serial|count" string under CLCOUNT.
    ''' </summary>
    Public ContaCloud As Integer = 0
    Public UtenteIterno As Integer = 0

    Public DatiSwitch As New Dictionary(Of String, Object)

    Public AttivaLogErrori As Boolean = False
    Public SalvaFileInDB As Boolean = True
    Public PercorsoFileStandard As String = "*"

    Public ScaricaFileSubito As Boolean = False
    Public DimensioneThumb As Integer = 120
    Public CreaThumb As Boolean = True

    Public BloccaSalvataggioFile As Boolean = False

    Public NomeCollezioneChatAI As String = "chat_zenrerex"

    Public TipoDatiChatAI As String = "tutto"

    Public LinkPromo As String = ""

    Public RigheCopiate As New List(Of DataRow)
    Public RigheTabelleCopiate As New List(Of List(Of Dictionary(Of String, Object)))
    Public TabellaCopiata As String = ""

    Dim _PercorsoDesktop As String = ""
  Dim _PercorsoRewind As String = ""
  Dim _PercorsoProgramma As String = ""

  Public VolumeProgramma As String = ""

  Public PercorsoTemp As String = ""
    Public PercorsoTempUpdate As String = ""

    Public PercorsoDataBase As String = ""
    Public PercorsoReport As String = ""
    Public PercorsoTool As String = ""

    Public SuffissoRighe As String = "_rows"
    Public SuperU As Boolean = False
    Public SuperW As Boolean = False

    Public Valuta As String = ""
    Public SeparatoreDecimale As String = "."

    Dim _Localita As String = ""
    Dim _Lingua As String = ""

    Dim Traduzioni As New Dictionary(Of String, String)
    Dim TraduzioniInterne As New Dictionary(Of String, String)

    ''' <summary>
    ''' Accounts keyed by string; ControllaChiavi walks every system of every entry here, not only
    ''' the system it is given.
    ''' </summary>
    Public AccountMCP As New Dictionary(Of String, CSettaggi)
    Public AccountAttuale As String = ""
    Public AccountDefault As String = ""
    Public DBDefault As String = ""
    ''' <summary>
    ''' Stays empty until the first SalvaSettaggiMCP call creates a value; later saves reuse it.
    ''' </summary>
    Public IDAnonimo As String = ""


    Public _PercorsoMCP As String = ""
    Public _PercorsoCNP As String = ""

    Public SerialePC As String = ""

    ''' <summary>
    ''' Filled by the constructor: accented letters map to plain ASCII letters, and most punctuation
    ''' and symbols map to an empty string, which removes them.
    ''' </summary>
    Dim RimpiazzaCaratteri As New Dictionary(Of String, String)

    Public Lingue As New List(Of String)

    Public ListaTipiScript As New Dictionary(Of Integer, Object())

    Private ElencoComandiLUA As New Dictionary(Of String, List(Of TipComandoLua))

    ''' <summary>
    ''' Assigning a path replaces CNPRINTER: any open connection is closed first, then a new one is
    ''' built. After the setter CNPRINTER is open, is a new closed connection without a connection
    ''' string, or is Nothing.
    ''' </summary>
    Public Property PercorsoCNP As String
        Get
            Return _PercorsoCNP
        End Get
        Set(value As String)
            _PercorsoCNP = value
            Try
                ' State 0 is ConnectionState.Closed, so only a connection that is not closed gets
                ' Close.
                If CNPRINTER IsNot Nothing AndAlso CNPRINTER.State <> 0 Then CNPRINTER.Close()
                CNPRINTER = New OleDbConnection
                ' If the file is missing, CNPRINTER stays a new, unopened connection with no
                ' connection string, not Nothing.
                If IO.File.Exists(_PercorsoCNP) Then
                    CNPRINTER.ConnectionString = "Provider= Microsoft.Jet.OLEDB.4.0;Data Source=" & _PercorsoCNP & ";Persist Security Info=False;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"
                    CNPRINTER.Open()
                End If
            Catch ex As Exception
                ' Any failure in closing, building or opening leaves CNPRINTER as Nothing, so
                ' callers must test for Nothing before use.
                CNPRINTER = Nothing
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as PercorsoCNP, applied to CNMCP: close any open connection, rebuild, open only
    ''' if the file exists, and set Nothing on any exception.
    ''' </summary>
    Public Property PercorsoMCP As String
        Get
            Return _PercorsoMCP
        End Get
        Set(value As String)
            _PercorsoMCP = value
            Try
                If CNMCP IsNot Nothing AndAlso CNMCP.State <> 0 Then CNMCP.Close()
                CNMCP = New OleDbConnection
                If IO.File.Exists(_PercorsoMCP) Then
                    CNMCP.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _PercorsoMCP & ";Persist Security Info=False;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"
                    CNMCP.Open()
                End If
            Catch ex As Exception
                CNMCP = Nothing
            End Try
        End Set
    End Property

    Public Sub New()
        ' Numbers 1 to 22 identify the default colors. Dictionary.Add throws on a repeated key, so
        ' each number may appear only once.
        ColoriDefault.Add(1, ColoreSfondo)
        ColoriDefault.Add(2, ColoreSfondoFinestre)
        ColoriDefault.Add(3, ColoreTestoCampo)
        ColoriDefault.Add(4, ColoreSfondoCampo)
        ColoriDefault.Add(5, ColoreTestoFocusCampo)
        ColoriDefault.Add(6, ColoreFocusCampo)
        ColoriDefault.Add(7, ColoreEtichettaCampo)
        ColoriDefault.Add(8, ColoreBordoControllo)
        ColoriDefault.Add(9, ColoreDisattivatoCampo)
        ColoriDefault.Add(10, ColoreTestoColonna)
        ColoriDefault.Add(11, ColoreSfondoColonna)
        ColoriDefault.Add(12, ColoreFocusTestoRiga)
        ColoriDefault.Add(13, ColoreFocusSfondoRiga)
        ColoriDefault.Add(14, ColoreSelezioneTestoRiga)
        ColoriDefault.Add(15, ColoreSelezioneSfondoRiga)
        ColoriDefault.Add(16, ColoreTestoColonnaIND)
        ColoriDefault.Add(17, ColoreColonnaIND)
        ColoriDefault.Add(18, ColoreFiltro)
        ColoriDefault.Add(19, ColoreSfondoMenu)
        ColoriDefault.Add(20, ColoreVoceGruppo)
        ColoriDefault.Add(21, ColoreVoceHover)
        ColoriDefault.Add(22, ColoreVoceSelezionata)

        RimpiazzaCaratteri.Add("Š", "S")
        RimpiazzaCaratteri.Add("š", "s")
        RimpiazzaCaratteri.Add("Ž", "Z")
        RimpiazzaCaratteri.Add("ž", "z")
        RimpiazzaCaratteri.Add("À", "A")
        RimpiazzaCaratteri.Add("Á", "A")
        RimpiazzaCaratteri.Add("Â", "A")
        RimpiazzaCaratteri.Add("Ã", "A")
        RimpiazzaCaratteri.Add("Ä", "A")
        RimpiazzaCaratteri.Add("Å", "A")
        RimpiazzaCaratteri.Add("Æ", "A")
        RimpiazzaCaratteri.Add("Ç", "C")
        RimpiazzaCaratteri.Add("È", "E")
        RimpiazzaCaratteri.Add("É", "E")
    RimpiazzaCaratteri.Add("Ê", "E")
    RimpiazzaCaratteri.Add("Ë", "E")
    RimpiazzaCaratteri.Add("Ì", "I")
    RimpiazzaCaratteri.Add("Í", "I")
    RimpiazzaCaratteri.Add("Î", "I")
    RimpiazzaCaratteri.Add("Ï", "I")
    RimpiazzaCaratteri.Add("Ñ", "N")
    RimpiazzaCaratteri.Add("Ò", "O")
    RimpiazzaCaratteri.Add("Ó", "O")
    RimpiazzaCaratteri.Add("Ô", "O")
    RimpiazzaCaratteri.Add("Õ", "O")
    RimpiazzaCaratteri.Add("Ö", "O")
    RimpiazzaCaratteri.Add("Ø", "O")
    RimpiazzaCaratteri.Add("Ù", "U")
    RimpiazzaCaratteri.Add("Ú", "U")
    RimpiazzaCaratteri.Add("Û", "U")
    RimpiazzaCaratteri.Add("Ü", "U")
    RimpiazzaCaratteri.Add("Ý", "Y")
    RimpiazzaCaratteri.Add("Þ", "B")
    ' ß is the only letter mapped to two characters, so the cleaned text can grow by one character
    ' per ß.
    RimpiazzaCaratteri.Add("ß", "Ss")
    RimpiazzaCaratteri.Add("à", "a")
    RimpiazzaCaratteri.Add("á", "a")
    RimpiazzaCaratteri.Add("â", "a")
    RimpiazzaCaratteri.Add("ã", "a")
    RimpiazzaCaratteri.Add("ä", "a")
    RimpiazzaCaratteri.Add("å", "a")
    RimpiazzaCaratteri.Add("æ", "a")
    RimpiazzaCaratteri.Add("ç", "c")
    RimpiazzaCaratteri.Add("è", "e")
    RimpiazzaCaratteri.Add("é", "e")
    RimpiazzaCaratteri.Add("ê", "e")
    RimpiazzaCaratteri.Add("ë", "e")
    RimpiazzaCaratteri.Add("ì", "i")
    RimpiazzaCaratteri.Add("í", "i")
    RimpiazzaCaratteri.Add("î", "i")
    RimpiazzaCaratteri.Add("ï", "i")
    RimpiazzaCaratteri.Add("ð", "o")
    RimpiazzaCaratteri.Add("ñ", "n")
    RimpiazzaCaratteri.Add("ò", "o")
    RimpiazzaCaratteri.Add("ó", "o")
    RimpiazzaCaratteri.Add("ô", "o")
    RimpiazzaCaratteri.Add("õ", "o")
    RimpiazzaCaratteri.Add("ö", "o")
    RimpiazzaCaratteri.Add("ø", "o")
    RimpiazzaCaratteri.Add("ù", "u")
    RimpiazzaCaratteri.Add("ú", "u")
    RimpiazzaCaratteri.Add("û", "u")
    RimpiazzaCaratteri.Add("ü", "u")
    RimpiazzaCaratteri.Add("ý", "y")
    RimpiazzaCaratteri.Add("þ", "b")
    RimpiazzaCaratteri.Add("ÿ", "y")
    ' Punctuation and symbols from here on map to an empty string and are dropped; Ð and × are the
    ' only exceptions and map to a letter.
    RimpiazzaCaratteri.Add("!", "")
    RimpiazzaCaratteri.Add("""", "")
    RimpiazzaCaratteri.Add("#", "")
    RimpiazzaCaratteri.Add("$", "")
    RimpiazzaCaratteri.Add("%", "")
    RimpiazzaCaratteri.Add("&", "")
    RimpiazzaCaratteri.Add("'", "")
    RimpiazzaCaratteri.Add("*", "")
    RimpiazzaCaratteri.Add("+", "")
    RimpiazzaCaratteri.Add(",", "")
    RimpiazzaCaratteri.Add("-", "")
    RimpiazzaCaratteri.Add(".", "")
    RimpiazzaCaratteri.Add("/", "")
    RimpiazzaCaratteri.Add(":", "")
    RimpiazzaCaratteri.Add(";", "")
    RimpiazzaCaratteri.Add("<", "")
    RimpiazzaCaratteri.Add("=", "")
    RimpiazzaCaratteri.Add(">", "")
    RimpiazzaCaratteri.Add("?", "")
    RimpiazzaCaratteri.Add("@", "")
    RimpiazzaCaratteri.Add("[", "")
    RimpiazzaCaratteri.Add("\", "")
    RimpiazzaCaratteri.Add("]", "")
    RimpiazzaCaratteri.Add("^", "")
    RimpiazzaCaratteri.Add("`", "")
    RimpiazzaCaratteri.Add("{", "")
    RimpiazzaCaratteri.Add("|", "")
    RimpiazzaCaratteri.Add("}", "")
    RimpiazzaCaratteri.Add("~", "")
    RimpiazzaCaratteri.Add("¡", "")
    RimpiazzaCaratteri.Add("¢", "")
    RimpiazzaCaratteri.Add("£", "")
    RimpiazzaCaratteri.Add("¤", "")
    RimpiazzaCaratteri.Add("¥", "")
    RimpiazzaCaratteri.Add("¦", "")
    RimpiazzaCaratteri.Add("§", "")
    RimpiazzaCaratteri.Add("¨", "")
    RimpiazzaCaratteri.Add("©", "")
    RimpiazzaCaratteri.Add("ª", "")
    RimpiazzaCaratteri.Add("«", "")
    RimpiazzaCaratteri.Add("¬", "")
    RimpiazzaCaratteri.Add("®", "")
    RimpiazzaCaratteri.Add("¯", "")
    RimpiazzaCaratteri.Add("°", "")
    RimpiazzaCaratteri.Add("±", "")
    RimpiazzaCaratteri.Add("²", "")
    RimpiazzaCaratteri.Add("³", "")
    RimpiazzaCaratteri.Add("´", "")
    RimpiazzaCaratteri.Add("µ", "")
    RimpiazzaCaratteri.Add("¶", "")
    RimpiazzaCaratteri.Add("·", "")
    RimpiazzaCaratteri.Add("¸", "")
    RimpiazzaCaratteri.Add("¹", "")
    RimpiazzaCaratteri.Add("º", "")
    RimpiazzaCaratteri.Add("»", "")
    RimpiazzaCaratteri.Add("¼", "")
    RimpiazzaCaratteri.Add("½", "")
    RimpiazzaCaratteri.Add("¾", "")
    RimpiazzaCaratteri.Add("¿", "")
    RimpiazzaCaratteri.Add("Ð", "D")
    RimpiazzaCaratteri.Add("×", "x")
    RimpiazzaCaratteri.Add("÷", "")
    RimpiazzaCaratteri.Add("(", "")
    RimpiazzaCaratteri.Add(")", "")

        ' The five language codes offered by the program.
        Lingue.Add("en")
        Lingue.Add("es")
        Lingue.Add("it")
        Lingue.Add("fr")
        Lingue.Add("ro")


    End Sub


    ''' <summary>
    ''' Builds a database file name from a label: lowercase, spaces removed, then
    ''' RimpiazzaCaratteriVietati. A cleaned name longer than 10 characters is cut to 10 and gets
    ''' "_loc", e.g. "negoziocentrale" becomes "negoziocen_loc". The result has no ".mdb" extension.
    ''' A Nothing label throws at ToLower.
    ''' </summary>
    Public Function CreaNomeSistema(ByVal Etichetta As String) As String
        Dim r As String = RimpiazzaCaratteriVietati(Replace(Etichetta.ToLower, " ", ""))
        If Len(r) > 10 Then r = Mid(r, 1, 10) & "_loc"

        ' PercorsoDataBase is joined directly to the name, so it must already end with a path
        ' separator.
        If IO.File.Exists(PercorsoDataBase & r & ".mdb") Then
            Dim pos As Integer = 0
            Dim dd As Boolean = True
            ' Tries suffixes 0, 1, 2 and so on until a free name is found. E.g. if
            ' negoziocen_loc.mdb and negoziocen_loc0.mdb exist but negoziocen_loc1.mdb does not,
            ' the result is negoziocen_loc1.
            While dd = True
                dd = False
                If IO.File.Exists(PercorsoDataBase & r & pos.ToString & ".mdb") Then
                    pos = pos + 1
                    dd = True
                Else
                    ' Appending the free index and leaving dd False ends the loop on this pass.
                    r = r & pos.ToString
                End If
            End While
        End If
        Return r
    End Function


    ''' <summary>
    ''' Returns True if the record was written. On any exception it copies the message into errore
    ''' and returns False, so errore must be a live object. CN must already be open for the fill and
    ''' the insert or update to run.
    ''' </summary>
    Public Function SalvaSettaggiMCP(Account As Dictionary(Of String, CSettaggi), CN As OleDbConnection, ByRef errore As CErrore) As Boolean

        Try

            Dim Dati As New Dictionary(Of String, Object)
            Dati.Add("ADEF", AccountDefault)
            Dati.Add("DBDEF", DBDefault)

            ' In debug mode the ID is the fixed "D1". Otherwise it is the first 10 hex digits of a
            ' new GUID with its dashes removed, kept in IDAnonimo so later saves reuse it.
            If IDAnonimo = "" Then
                If DebugMode = True Then
                    IDAnonimo = "D1"
                Else
                    IDAnonimo = Mid(Replace(System.Guid.NewGuid.ToString, "-", ""), 1, 10)
                End If

            End If
            Dati.Add("IDA", IDAnonimo)

            Dati.Add("PROXY", Proxy)
            Dati.Add("PPROXY", PortaProxy)
            Dati.Add("LANGUAGE", Lingua)

            Dati.Add("DOWNBETA", ScaricaBeta)
            Dati.Add("DOWNAGG", ScaricaAggiornamenti)

            ' E.g. serial "ABC" with ContaCloud 3 gives "ABC|3".
            Dati.Add("CLCOUNT", SerialePC.ToString & "|" & ContaCloud.ToString)

            Dim ListAccount As New List(Of Object)

            Dim listkey As New List(Of String)(Account.Keys)
            For Each k In listkey

                Dim Dati2 As New Dictionary(Of String, Object)
                ' Short keys stand for CSettaggi fields, and any reader of this record must use
                ' the same keys.
                Dati2.Add("NU", Account(k).NomeAccount)
                Dati2.Add("PU", Account(k).PasswordAccount)
                Dati2.Add("MU", Account(k).MailAccount)
                Dati2.Add("IU", Account(k).IdAccount)
                Dati2.Add("TK", Account(k).TokenAccount)
                Dati2.Add("SU", Account(k).UtenteInterno)
                Dati2.Add("ISP", Account(k).UtenteRegistrato)
                Dati2.Add("MIN", Account(k).MinutiAssistenza)
                Dati2.Add("WLABEL", Account(k).WhiteLabel)
                ' CustomData is serialized to a JSON string here, so it ends up as a string inside
                ' the outer JSON document.
                Dati2.Add("CDATA", JsonConvert.SerializeObject(Account(k).CustomData))

                Dim listSistemi As New List(Of Object)
                ' One dictionary per system, with short keys in the same style as the account
                ' entries; the list is stored under SIS.
                For Each l In Account(k).Sistemi

                    Dim Dati3 As New Dictionary(Of String, Object)
                    Dati3.Add("CH", l.PortaChiavi)
                    Dati3.Add("N", l.NomeSistema)
                    Dati3.Add("NF", l.NomeFile)
                    Dati3.Add("NU", l.NomeUtente)
                    Dati3.Add("SEED", l.Seme)
                    Dati3.Add("E", l.Etichetta)
                    Dati3.Add("COL", NT.CONVBO(l.DBCollegato))
                    Dati3.Add("S", l.StringaDataBase)
                    Dati3.Add("A", l.Amministratore)
                    Dati3.Add("ISP", l.Cloud)
                    Dati3.Add("T", l.TipoDB)
                    Dati3.Add("TID", l.TID)
                    Dati3.Add("TIDR", l.TIDRecord)
                    Dati3.Add("TIDXF", l.TIDXFile)
                    Dati3.Add("UTDEF", l.UtenteDefault)
                    Dati3.Add("CSCAD", l.ScadenzaTid)
                    Dati3.Add("TCLOUD", l.TaglioCloud)
                    ' LimitiDati and ChiaveCifratura pass through NT.CRIPTA here and then again as
                    ' part of the whole record.
                    Dati3.Add("LIM", NT.CRIPTA(JsonConvert.SerializeObject(l.LimitiDati), ""))
                    Dati3.Add("CRIP", NT.CRIPTA(l.ChiaveCifratura, ""))
                    Dati3.Add("FOLBK", l.CartellaBackup)
                    Dati3.Add("TBK", l.TipoBackup)

                    Dati3.Add("VPRO", NT.CONVBO(l.VersionePRO))
                    Dati3.Add("VSTD", NT.CONVBO(l.VersioneStandard))
                    Dati3.Add("CLOUD", NT.CONVBO(l.Cloud))
                    Dati3.Add("PRUSER", NT.CONVBO(l.Prezzo_Per_Utenti))
                    Dati3.Add("QTUSER", l.Quota_Utenti)

                    Dati3.Add("USEROWNER", l.MailPropietario)
                    Dati3.Add("IDOWNER", l.IDPropietario)

                    listSistemi.Add(Dati3)
                Next
                Dati2.Add("SIS", listSistemi)
                ListAccount.Add(Dati2)
            Next

            Dati.Add("SIST", ListAccount)

            ' The CRIPTA output is read as Base64. Text that is not valid Base64 raises
            ' FormatException, which the catch turns into a False result.
            Dim rec As String = JsonConvert.SerializeObject(Dati)
            Dim bytes As Byte() = Convert.FromBase64String(CRIPTA(rec, ""))

            Dim Tabella As New DataTable
            Dim cmd As OleDbCommand = New OleDbCommand

            ' The whole MCP table is read only to find whether a row exists and, if so, the id of
            ' the first one.
            cmd = New OleDbCommand("SELECT * FROM MCP", CN)
            cmd.CommandType = CommandType.Text
            ' create data adapter

            Dim da As New OleDbDataAdapter(cmd)
            ' this will query your database And return the result To your datatable
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            da.Fill(Tabella)

            ' An empty table gets one new row. Otherwise only the first row is updated, and any
            ' further rows are left as they are.
            If Tabella.Rows.Count = 0 Then
                Dim cmdi As New OleDbCommand("INSERT INTO MCP([Data])VALUES(@valori)", CN)
                Dim ptyp1 As OleDbParameter = New OleDbParameter("@valori", SqlDbType.Binary)
                ptyp1.Value = bytes.ToArray
                cmdi.Parameters.Add(ptyp1)
                cmdi.ExecuteNonQuery()
            Else
                ' OleDb binds parameters by position, not by name, so @valori must be added before
                ' @id to match the order of the placeholders.
                Dim cmdi As New OleDbCommand("UPDATE MCP SET [Data]=@valori WHERE id=@id", CN)
                Dim ptyp1 As OleDbParameter = New OleDbParameter("@valori", SqlDbType.Binary)
                ptyp1.Value = bytes.ToArray
                cmdi.Parameters.Add(ptyp1)
                cmdi.Parameters.AddWithValue("@id", Tabella.Rows.Item(0).Item("id"))
                cmdi.ExecuteNonQuery()
            End If


        Catch ex As Exception
            errore.MessaggioErrore = ex.Message
            Return False
        End Try

        ' Reached only when no step above threw.
        Return True


    End Function

    ''' <summary>
    ''' Returns the text after "data source" (matched case-insensitively), skipping the one
    ''' character that follows it, normally "=". E.g. "Provider=X;Data Source=C:\db\a.mdb;Persist
    ''' Security Info=False" gives "C:\db\a.mdb". The path ends at the next ";" or at the end; a
    ''' string without a data source (a cloud system not yet downloaded) gives "".
    ''' </summary>
    Public Function EstraiPercorsoDBAcces(ByVal StringaConnessione As String) As String
        ' The value 11 is the length of "data source", and Mid counts from 1. E.g. for "Data
        ' Source=C:\a.mdb", InStr gives 1, so Mid starts at 12 and returns "=C:\a.mdb". Trim then
        ' removes any spaces before the "=".
        Dim r As String = Trim(Mid(StringaConnessione, InStr(LCase(StringaConnessione), "data source") + 11))
        ' Drops the separator character. For "Data Source = x" the remaining space is removed by
        ' the Trim on the next line.
        r = Mid(r, 2)
        r = Trim(Split(r, ";")(0))
        Return r
    End Function

    ''' <summary>
    ''' Resets both flags, then looks at every key of every system in every account of AccountMCP.
    ''' Only keys whose "PC" value matches NT.SerialePC count. Inside the loops flags are only set
    ''' to True, so one matching key anywhere is enough and order does not matter.
    ''' </summary>
    Public Sub ControllaChiavi(ByRef Sistema As CSistema)
        Sistema.VersioneStandard = False
        Sistema.VersionePRO = False
        Dim listkey As New List(Of String)(AccountMCP.Keys)
        For Each k In listkey
            For Each l In AccountMCP(k).Sistemi
                ' Each PortaChiavi entry must be a JObject with "PC" and "CH" members. A missing
                ' member gives Nothing from the indexer, and ToString on it throws.
                For Each chiave As JObject In l.PortaChiavi
                    Dim ComputerChiave As String = chiave("PC").ToString
                    If ComputerChiave = NT.SerialePC Then
                        Dim uchiave As String = chiave("CH").ToString
                        ' One fixed key value grants Standard, the other grants Standard and PRO;
                        ' any other value changes nothing.
                        Select Case uchiave
                            Case "32a9cc9d-d8b5-41f9-bc96-7536e6005b61"
                                Sistema.VersioneStandard = True
                            Case "0c7aa758-74c8-4aba-8825-a9a4d15e03ed"
                                Sistema.VersioneStandard = True
                                Sistema.VersionePRO = True
                        End Select
                    End If
                Next
            Next
        Next

        ' A cloud system always ends with both flags True, whatever keys were found.
        If Sistema.Cloud = True Then Sistema.VersioneStandard = True : Sistema.VersionePRO = True
    End Sub

End Class
