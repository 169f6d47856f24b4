Imports Newtonsoft.Json
Imports TXTextControl
Imports System.IO
Imports System.Data.OleDb

Partial Class CPocketSell

    ''' <summary>
    ''' Holds the current error code and message, and queues reportable errors for support.
    ''' </summary>
    Friend Class CErrore
        Private CodiciInterni As New List(Of String)
        Private _CodiceErrore As String = "E000"
        ''' <summary>
        ''' The properties never clear each other, so Reset is the only way back to "E000" and an
        ''' empty message.
        ''' </summary>
        Public Sub Reset()
            _CodiceErrore = "E000"
            _MessaggioErrore = ""
        End Sub
        Public Sub New()
            ' codici d'errore che non devono segnalare errori interni
            CodiciInterni.Add("EAAA")
            CodiciInterni.Add("E312")
            CodiciInterni.Add("401")
            CodiciInterni.Add("409")
            CodiciInterni.Add("415")
            CodiciInterni.Add("420")
            CodiciInterni.Add("413")
            CodiciInterni.Add("EDOP")
            CodiciInterni.Add("E076C")

            CodiciInterni.Add("eLUA3")
            CodiciInterni.Add("eLUA4")
            CodiciInterni.Add("eLUA5")
            CodiciInterni.Add("E245")
            CodiciInterni.Add("E285")
            CodiciInterni.Add("E286")
            CodiciInterni.Add("E246")
            CodiciInterni.Add("243")
            CodiciInterni.Add("E296")
            CodiciInterni.Add("E998")
            CodiciInterni.Add("E044")
            CodiciInterni.Add("E289")
            CodiciInterni.Add("E327")
            CodiciInterni.Add("E388")
            CodiciInterni.Add("E074")

            CodiciInterni.Add("E331")
            CodiciInterni.Add("LIMIT_DEMO")

            CodiciInterni.Add("-")
            CodiciInterni.Add("E279AA")
            CodiciInterni.Add("LIMIT_DEMO")
        End Sub
        ''' <summary>
        ''' Legge o imposta il codice di errore. Non è in grado di eseguire il Reset dei dati
        ''' </summary>
        Public Property CodiceErrore() As String
            Get
                Return _CodiceErrore
            End Get
            Set(ByVal value As String)
                _CodiceErrore = value
            End Set
        End Property
        Dim _MessaggioErrore As String = ""
        ''' <summary>
        ''' Legge o imposta il messaggio d'errore. Si presume che il messaggio sia localizzato al momento 
        ''' dell'impostazione. Non è in grado di eseguire il Reset dei dati
        ''' </summary>
        ''' <remarks>Il messaggio verrà memorizzato anche nella pila degli errori che possono essere comunicati 
        ''' al supporto per il miglioramento del software</remarks>
        Public Property MessaggioErrore() As String
            Get
                Return _MessaggioErrore
            End Get
            Set(ByVal value As String)
                ' An empty value is ignored and the previous message is kept.
                If value = "" Then
                    Exit Property
                End If
                ' Any code other than "E000" or "AAA" is put in front of the text. For example,
                ' code "E120" and text "disk full" give "E120 - disk full".
                If _CodiceErrore <> "E000" And _CodiceErrore <> "AAA" Then
                    _MessaggioErrore = _CodiceErrore & " - " & value
                Else

                    _MessaggioErrore = value
                End If

                Dim Segnala As Boolean = False
                If _CodiceErrore <> "E000" And _CodiceErrore <> "AAA" And _CodiceErrore <> "" Then
                    Segnala = True
                End If

                ' se è un account di development non segnalare
                If InStr(NT.AccountAttuale, "@devteam.example") > 0 Then
                    Segnala = False
                End If

                If CodiciInterni.Contains(Trim(_CodiceErrore)) Then
                    Segnala = False
                End If

                ' Reporting needs all of these: a code that is not empty, "E000" or "AAA"; an
                ' account outside the development domain; and a code missing from CodiciInterni.
                If Segnala Then
                    Try
                        ' The log line is written before the account check, so it is logged even
                        ' when no account is signed in. Only the support queue entry needs an
                        ' account.
                        ScriviErrorLog("!! " & _MessaggioErrore, True)
                        If NT.AccountAttuale = "" Then
                            Exit Property
                        End If
                        Dim Errore As Dictionary(Of String, String) = New Dictionary(Of String, String)
                        Errore.Add("codice", _CodiceErrore)
                        Errore.Add("descrizione", System.Windows.Forms.Application.ProductVersion.ToString & " - " & _MessaggioErrore)
                        Errore.Add("ida", NT.IDAnonimo)
                        Errore.Add("user", NT.AccountAttuale)
                        Errore.Add("seme", NT.Sistema.Seme)
                        Errore.Add("lingua", NT.Lingua)
                        NT.ElencoMessaggiErrori.Add(Errore)
                    Catch ex As Exception

                    End Try

                End If
            End Set
        End Property


    End Class
    ''' <summary>
    ''' Classe che identifica una determinata installazione del programma con accesso ai dati su strato Replicato. 
    ''' Nel DB di riferimento, lo strato Replicato di norma è indicato come seconda Linea
    ''' </summary>
    ''' <remarks>Nella sezione di parametro sono contenuti al momento i tre parametri di identificazione:
    ''' account, password e token.                                    
    ''' </remarks>
    Friend Class CSettaggi
        ''' <summary>
        ''' Token dell'account se connesso
        ''' </summary>
        Public TokenAccount As String = ""
        ''' <summary>
        ''' Identificativo interno dell'operatore in fase di lavoro sullo strato Proprietario. 
        ''' Verrà attribuito automaticamente in fase di connessione con lo strato proprietario
        ''' dall'identificativo della persona in lavoro all'interno del database
        ''' </summary>
        Public UtenteInterno As Integer = 0
        ''' <summary>
        ''' Nome cliente della connessione
        ''' </summary>
        Public NomeAccount As String = ""
        ''' <summary>
        ''' Password dell'utente
        ''' </summary>
        Public PasswordAccount As String = ""
        ''' <summary>
        ''' Indica se è stata rilasciata password temporanea
        ''' </summary>
        Public PasswordTemporanea As Boolean = False
        ''' <summary>
        ''' Mail dell'account
        ''' </summary>
        Public MailAccount As String = ""
        ''' <summary>
        ''' Identificativo interno dell'account
        ''' </summary>
        Public IdAccount As Integer = -1
        ''' <summary>
        ''' Elenco delle istanze disponibili nella rete per la connessione
        ''' </summary>
        Public Sistemi As New List(Of CSistema)
        ''' <summary>
        ''' Indica se l'utente è registrato
        ''' </summary>
        Public UtenteRegistrato As Boolean = False

        Public MinutiAssistenza As Single = 0

        ''' <summary>
        ''' Indica se il sistema è compatibile con il WhiteLabeling
        ''' </summary>
        Public WhiteLabel As Boolean = False

        ''' <summary>
        ''' Raccoglie dati in forma libera con chiave e valore associato.
        ''' Può ospitare anche dati complessi come array.
        ''' </summary>
        Public CustomData As New Dictionary(Of String, Object)

    End Class

    Public Structure DatPercorsoFile
        Public PercorsoCompleto As String
        Public PercorsoFile As String
        Public NomeFile As String
        Public NomeFileCompleto As String
        Public EstensioneFile As String
    End Structure

    Public Enum SuperSemi

        Zenrerex = 12324348
        Ardesya = 348270402
        PocketSell = 470378633
        ReportOne = 274927132
        GATrasporti = 238096191
        LinkTools = 932712398
        Dtec = 36849561
        GPulizie = 54632987
        Wipee = 595281234
        OneOrder = 238261246
        Invoice4Nios = 753689412
        PayO = 982643940
        TMaker = 476389287
        DigitCSM = 348961238
        Tallulah = 275027264
        Invoice4Cloud = 753689412
        MiniMes = 965873654
        Alea = 986327683
        Sarba = 354778324


    End Enum

    Public Structure TipComandoLua
        Public Comando As String
        Public Descrizione As String
        Public SoloWindows As Integer
    End Structure

    ''' <summary>
    ''' Tipi di script a disposizione
    ''' </summary>
    ''' <remarks>Gli script prevedono eventi legati alle schede, ai gestori ed ai programmi.
    ''' La sezione successiva indica "dove" mettere il proprio codice per intercettare
    ''' l'evento.</remarks>
    Public Enum TipoScript
        Nessuno = 0
        NuovaScheda = 1
        ApriScheda = 2
        PreSalvataggioScheda = 3
        PostSalvataggioScheda = 4
        PreCestinoScheda = 5
        PostCestinoScheda = 6
        RipristinoScheda = 7
        PreEliminazioneScheda = 8
        PostEliminazioneScheda = 9
        PreStampaScheda = 10
        PostStampaScheda = 11
        S08_DeleteDefinitivoCard = 8
        S09_DeleteCard = 9
        S10_EsecuzioneStampa = 10
        S11_InvioStampaMail = 11
        AzioneScheda = 12
        ChiudiScheda = 13
        AzioneStampaScheda = 41
        ValoreInModificaScheda = 14
        ValoreCambiatoScheda = 15
        PreArchiviazioneScheda = 30
        PostArchiviazioneScheda = 31
        AggiuntaRigaTabella = 16
        PreSalvataggioRigaTabella = 17
        PostSalvataggioRigaTabella = 18
        PreCestinoRitaTabella = 19
        PostCestinoRigaTabella = 20
        RipristinoRigaTabella = 21
        PreEliminazioneRigaTabella = 22
        PostEliminazioneRigaTabella = 23
        AzioneRigaTabella = 24
        ValoreCambiatoRigaTabella = 25
        PreArchiviazioneRiga = 32
        PostArchiviazioneRiga = 33
        AperturaDataBase = 26
        AperturaProgramma = 27
        ChiusuraProgramma = 28
        AzioneProgramma = 29
        RicezioneNuoviDatiSync = 34
        RicezioneAggiornamentiDatiSync = 35
        InizioSincronizzazione = 36
        FineSincronizzazione = 37
        RicezioneEliminazioneDatiSync = 38
        AcquisizioneContatoreScheda = 39
        AcquisizioneContatoreRiga = 40  'acquisizione del contatore progressivo su tabella
        PreStampaRiga = 42
        PostStampaRiga = 43
        PulsanteScheda = 44
        PulsanteProgramma = 45
        ModificaUtenti = 46
        ImportazioneDati = 47
        SuSezione = 48
        Funzione = 49
        CreazioneDataBase = 50

    End Enum

    ''' <summary>
    ''' Builds a PDF in the temp folder from Documento and its sub-documents and returns its full
    ''' path. Returns an empty string when FM is not set or when any step throws, so callers must
    ''' check for "" rather than catch.
    ''' </summary>
    Public Function CreaDocumentoPDF(NomeFile As String, Documento As CLUA.Document) As String
        Try
            If IsNothing(FM) Then
                Return ""
            End If


            With Documento
                With FM
                    Dim NomeDestinazione As String = NomeFile
                    ' TestoCopia is shared and is overwritten here, so any content loaded into it
                    ' earlier is lost.
                    .TestoCopia.ResetContents()
                    .TestoCopia.ViewMode = TXTextControl.ViewMode.PrintLayout
                    .TestoCopia.Load(Documento.Stampa, TXTextControl.BinaryStreamType.InternalUnicodeFormat)
                    .TestoCopia.Landscape = Documento.landscape
                    ' PageUnit is set before the sizes so that pagewidth and pageheight are read
                    ' as points.
                    .TestoCopia.PageUnit = TXTextControl.MeasuringUnit.Point
                    .TestoCopia.PageSize.Width = Documento.pagewidth
                    .TestoCopia.PageSize.Height = Documento.pageheight
                    Documento.pagenumber = 0
                    Dim Pages As TXTextControl.PageCollection.PageEnumerator
                    Pages = .TestoCopia.GetPages.GetEnumerator
                    Pages.MoveNext()
                    ' A page holding a single character is treated as empty, and the character
                    ' just before its start is deleted. The enumerator only advances on a page
                    ' that is kept, so pagenumber counts the kept pages with content.
                    For i = 0 To .TestoCopia.GetPages.Count - 1
                        Dim Page As Page = Pages.Current()
                        If Page.Length = 1 Then
                            .TestoCopia.Select(Page.Start - 1, 1)
                            .TestoCopia.Selection.Text = ""
                        Else
                            If Page.Length <> 0 Then
                                Documento.pagenumber = Documento.pagenumber + 1
                                Pages.MoveNext()
                            End If
                        End If
                    Next
                    Documento.SistemaPagine(.TestoCopia)

                    ' npagine is added to on every call, so it keeps a running total across calls
                    ' on the same Documento.
                    Documento.npagine += Documento.pagenumber
                    ' calcolato makes sure sub-documents are appended and page fields filled only
                    ' once for each Documento. Later calls export the main text only.
                    If Documento.calcolato = False Then
                        ' Pagina becomes the total page count. For example, a 3-page main document
                        ' with sub-documents of 2 and 4 pages gives 9.
                        Dim Pagina As Integer = CInt(Documento.pagenumber)
                        For Each Doc In Documento.Stampe
                            .TestoCopia.Append(Doc.Stampa, BinaryStreamType.InternalUnicodeFormat, AppendSettings.StartWithNewSection)
                            Documento.SistemaPagine(.TestoCopia)
                            Documento.npagine += Doc.pagenumber
                            Pagina = Pagina + Doc.pagenumber
                        Next

                        'adesso devo cancellare il field di numero pagine:
                        Dim bFine = True
                        ' The scan starts over after each field whose name begins with "<",
                        ' because removing a field changes the collection being indexed. It stops
                        ' after a full pass finds no such field.
                        Do While bFine
                            bFine = False
                            For qq = 0 To .TestoCopia.TextFields.Count - 1
                                Dim Field As TextField = CType(.TestoCopia.TextFields(CInt(qq)), TextField)
                                If Mid(Field.Name, 1, 1) = "<" Then
                                    'provo a cancellare:
                                    If Field.Name = "<P>" Then
                                        ' The "<P>" field is given the final page total before it
                                        ' is removed.
                                        Field.Text = Pagina.ToString()
                                        .TestoCopia.TextFields.Remove(Field, True)
                                    End If
                                    bFine = True
                                    Exit For
                                End If
                            Next
                        Loop
                    End If

                    Documento.calcolato = True
                    ' An empty file name falls back to a new GUID, so every export gets a distinct
                    ' name.
                    If NomeDestinazione = "" Then
                        NomeDestinazione = Guid.NewGuid.ToString
                    End If
                    NomeDestinazione = RimpiazzaCaratteriVietati(NomeDestinazione) & ".pdf"
                    ' If the old file cannot be deleted the error is ignored. A failure in the
                    ' Save that follows then makes the function return "".
                    If File.Exists(PercorsoTemp & NomeDestinazione) Then
                        Try
                            File.Delete(NT.PercorsoTemp & NomeDestinazione)
                        Catch ex As Exception

                        End Try
                    End If
                    .TestoCopia.Save(NT.PercorsoTemp & NomeDestinazione, StreamType.AdobePDF)

                    Return NT.PercorsoTemp & NomeDestinazione
                End With
            End With
        Catch ex As Exception
            Return ""
        End Try
    End Function


End Class
