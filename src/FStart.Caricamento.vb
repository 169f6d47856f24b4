' Runs the start wizard form: it generates and checks passwords, builds mailto links, creates a
' default local account, and picks the wizard page to show on load from the value of Storia.
' GenerateStrongPassword and IsStrongPasswordCompliant share the Upper, Lower, Digits and Specials
' sets. Both keep the same rule of at least one uppercase letter, one lowercase letter and one
' digit, plus exactly one special character. All randomness goes through SecureNextInt, which
' draws bytes from rng. FStart_Load reads shared state such as Storia, NT.Sistema and
' EmailAccount, and it writes VecchioSistema, Titolo and AggiuntaAccount for the later wizard
' steps.
Imports System.Environment
Imports DevExpress.Utils
Imports System.IO
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Mail

Partial Friend Class FStart
    Inherits DevExpress.XtraEditors.XtraForm

#Region "VariabiliVeloci"
#End Region

#Region "GeneraEValutaPassWord"


    ''' <summary>
    ''' Genera una password robusta che rispetta le regole richieste.
    ''' </summary>
    Public Function GenerateStrongPassword(Optional ByVal length As Integer = 12) As String
        ' The minimum of 4 exists because one character from each of the four sets is added before
        ' the loop.
        If length < 4 Then Throw New ArgumentOutOfRangeException("length")

        ' Costruiamo una lista di caratteri (char) per poter fare lo shuffle
        Dim pwd As New List(Of Char)()

        ' Aggiungiamo almeno uno di ciascun tipo richiesto
        pwd.Add(RandomCharFrom(Upper))   ' 1 maiuscolo
        pwd.Add(RandomCharFrom(Lower))   ' 1 minuscolo
        pwd.Add(RandomCharFrom(Digits))  ' 1 cifra
        pwd.Add(RandomCharFrom(Specials)) ' 1 speciale

        ' Per i rimanenti caratteri scegliamo in modo bilanciato,
        ' assicurandoci che non compaia mai più di UNO special.
        Dim specialUsed As Integer = 1
        ' specialUsed starts at 1, so the special branch's condition is always false. Every
        ' remaining character therefore comes from letters and digits, which keeps exactly one
        ' special character, as IsStrongPasswordCompliant demands. With length 12, the loop adds 8
        ' characters.
        While pwd.Count < length
            ' Probabilità di aggiungere un carattere speciale, solo se non ne è già stato usato uno
            Dim probDigit As Boolean = (specialUsed < 1) AndAlso (SecureNextInt(6) = 0)

            If probDigit Then
                ' aggiungiamo un carattere speciale
                pwd.Add(RandomCharFrom(Specials))
                specialUsed += 1
            Else
                ' aggiungiamo una lettera (minuscola o maiuscola) o una cifra
                Dim upperChars As String = Upper & Lower & Digits
                pwd.Add(RandomCharFrom(upperChars))
            End If
        End While

        ' Shuffle (Fisher–Yates) usando byte random per assicurarci che le prime 4 pos non siano sempre fisse
        Shuffle(pwd)

        ' Restituisce la password come stringa
        Return New String(pwd.ToArray())
    End Function

    ''' <summary>
    ''' Verifica se la password soddisfa le regole richieste.
    ''' Ritorna True se compliant.
    ''' </summary>
    Public Function IsStrongPasswordCompliant(ByVal input As String, Optional ByVal minLength As Integer = 12) As Boolean
        If String.IsNullOrEmpty(input) Then Return False
        If input.Length < minLength Then Return False

        ' Contiamo i tipi di caratteri
        Dim upperFound As Boolean = False
        Dim lowerFound As Boolean = False
        Dim digitFound As Boolean = False
        Dim specialCount As Integer = 0

        ' The sets are tested in order, so a character found in more than one set counts only for
        ' the first one that matches. Any character found in none of them rejects the whole input.
        For Each ch As Char In input
            If Upper.IndexOf(ch) >= 0 Then
                upperFound = True
            ElseIf Lower.IndexOf(ch) >= 0 Then
                lowerFound = True
            ElseIf Digits.IndexOf(ch) >= 0 Then
                digitFound = True
            ElseIf Specials.IndexOf(ch) >= 0 Then
                specialCount += 1
            Else
                ' caratteri non ammessi
                Return False
            End If
        Next

        ' Esattamente un carattere speciale
        If specialCount = 0 Then Return False
        ' Two special characters fail just like none, so a string such as "Abcdefghij1!" passes,
        ' but "Abcdefghi1!!" does not.
        If specialCount > 1 Then Return False

        If Not upperFound OrElse Not lowerFound OrElse Not digitFound Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ritorna un carattere casuale scelto dal charset dato.
    ''' </summary>
    Private Function RandomCharFrom(ByVal charset As String) As Char
        ' The index is uniform in [0, charset.Length). An empty charset makes SecureNextInt throw.
        Dim idx As Integer = SecureNextInt(charset.Length)
        Return charset(idx)
    End Function

    ''' <summary>
    ''' Shuffle (Fisher–Yates) usando SecureNextInt per indici.
    ''' </summary>
    Private Sub Shuffle(ByVal list As List(Of Char))
        ' Fisher–Yates: j ranges over [0, i], and i itself is included, so an element may stay in
        ' place. Without the shuffle, the first four positions would always be uppercase,
        ' lowercase, digit, special.
        For i As Integer = list.Count - 1 To 1 Step -1
            Dim j As Integer = SecureNextInt(i + 1)
            Dim temp As Char = list(i)
            list(i) = list(j)
            list(j) = temp
        Next
    End Sub

    ''' <summary>
    ''' Restituisce un Integer casuale in [0, maxExclusive), usando RandomNumberGenerator.
    ''' </summary>
    Private Function SecureNextInt(ByVal maxExclusive As Integer) As Integer
        If maxExclusive <= 0 Then Throw New ArgumentOutOfRangeException("maxExclusive")

        ' Se maxExclusive = 1 ritorna sempre 0
        If maxExclusive = 1 Then Return 0

        Dim maxVal As ULong = CULng(maxExclusive)
        ' evita bias calcolando su più byte
        Dim limit As ULong = (ULong.MaxValue \ maxVal) * maxVal - 1UL

        Dim buffer(7) As Byte ' 8 byte per un ULong
        Dim value As ULong

        Do
            rng.GetBytes(buffer)
            value = BitConverter.ToUInt64(buffer, 0)
        Loop While value > limit

        ' The result is below maxExclusive, so CInt cannot overflow.
        Return CInt(value Mod maxVal)
    End Function

#End Region

    ''' <summary>
    ''' Each part is escaped with Uri.EscapeDataString, so spaces become %20. With subject "A B" and
    ''' body "C", the result ends with "?subject=A%20B&amp;body=C". With an empty subject it ends
    ''' with "?body=C".
    ''' </summary>
    Public Function BuildMailToLink(ByVal email As String, ByVal subject As String, ByVal body As String) As String
        If String.IsNullOrWhiteSpace(email) Then
            Throw New ArgumentException("L'indirizzo email è obbligatorio.", "email")
        End If

        Dim sb As New StringBuilder()
        sb.Append("mailto:")
        sb.Append(Uri.EscapeDataString(email))

        Dim haParametri As Boolean = False
        If Not String.IsNullOrEmpty(subject) Then
            sb.Append("?subject=")
            sb.Append(Uri.EscapeDataString(subject))
            haParametri = True
        End If

        If Not String.IsNullOrEmpty(body) Then
            ' The first parameter present opens with "?", and any later one with "&".
            If Not haParametri Then
                sb.Append("?")
            Else
                sb.Append("&")
            End If
            sb.Append("body=")
            sb.Append(Uri.EscapeDataString(body))
        End If

        Return sb.ToString()
    End Function

#Region "AccountNuoviLocali"
    ''' <summary>
    ''' errore is reset before the Try, so callers can check it after the call. If an exception
    ''' occurs, the method returns Nothing with code E109 and the exception message.
    ''' </summary>
    Public Function CreaAccountLocale(ByRef errore As CPocketSell.CErrore) As CPocketSell.CSettaggi
        errore.Reset()
        Try


            ' The account is local only: no token, no mail, id 0, an empty system list, and a
            ' password taken from the NT.TR text for key ADMINB.
            Dim Account As CPocketSell.CSettaggi = New CPocketSell.CSettaggi With {
                .TokenAccount = "",
                .NomeAccount = "LOCAL",
                .IdAccount = 0,
                .MailAccount = "",
                .PasswordAccount = NT.TR("ADMINB"),
                .Sistemi = New List(Of CSistema),
                .UtenteRegistrato = False
            }

            Return Account
        Catch ex As Exception

            errore.CodiceErrore = "E109"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Setting the template text also selects option index 3 of RadioGroup3.
    ''' </summary>
    Public WriteOnly Property FileTemplate As String
        Set
            CTestone9.TestoInserito = Value
            RadioGroup3.SelectedIndex = 3
        End Set
    End Property

    Private Sub FStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        MMain.SaltaControlloGratis = True


        ' Tab headers are hidden, so page changes happen only through code and the Nav buttons.
        XtraTabControl1.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
        If Storia = TipoStoria.AggiuntoUtenteCloud Then
            XtraTabControl1.SelectedTabPage = XtraTabPage15
            NavIndietro.Visible = False
            NavAvanti.Visible = False
            NavChiudi.Visible = True
            NavTesto.Caption = ""


            Dim Testo As String = ""
            Dim Inizio As Integer = 0
            Dim Fine As Integer = 0
            Dim TestoPulito As String = ""
            ' A maximum width with height 0 makes the labels wrap at LinkLabel28's width and grow
            ' in height. Their PreferredHeight is then used below to stack them.
            LinkLabel28.MaximumSize = New Size(LinkLabel28.Width, 0)
            LinkLabel29.MaximumSize = New Size(LinkLabel28.Width, 0)
            LinkLabel30.MaximumSize = New Size(LinkLabel28.Width, 0)
            LinkLabel31.MaximumSize = New Size(LinkLabel28.Width, 0)

            LinkLabel28.Text = NT.TR("ADDUSERCORRECT")
            Dim SubjectEmail As String = Replace(NT.TR("SUBJECTMAILNEWACCOUNT"), "*SYSTEM*", SiglaProgramma)
            Dim BodyEmail As String = ""

            If PasswordTemporanea Then
                Testo = NT.TR("INFOEMAILTONEWACCOUNT")

                BodyEmail = Replace(NT.TR("BODYMAILNEWACCOUNT"), "*SYSTEM*", SiglaProgramma)
                BodyEmail = Replace(BodyEmail, "*MAIL*", Mail_Invito)

            Else
                Testo = NT.TR("INFOEMAILACCOUNT")

                BodyEmail = Replace(NT.TR("BODYMAILACCOUNT"), "*SYSTEM*", SiglaProgramma)
                BodyEmail = Replace(BodyEmail, "*MAIL*", Mail_Invito)

            End If

            LinkEmailAccount = BuildMailToLink(EmailAccount, SubjectEmail, BodyEmail)


            ' The address is wrapped in asterisks so that the steps below can mark it as the link
            ' span. The text is expected to hold exactly two asterisks around that span.
            Testo = Replace(Testo, "*EMAIL*", "*" & EmailAccount & "*")
            Inizio = Testo.IndexOf("*") + 1
            Fine = Testo.LastIndexOf("*")
            TestoPulito = Testo.Replace("*", "")
            LinkLabel29.Text = TestoPulito
            ' Example: for "Send to *x* now", Inizio = 9 and Fine = 10, and the cleaned text is
            ' "Send to x now". The link starts at 8 with length 1 and covers "x". Subtracting 1
            ' makes up for the first asterisk being removed.
            LinkLabel29.Links.Add(Inizio - 1, Fine - Inizio, "https://www.google.com")


            LinkLabel30.Text = Replace(NT.TR("INFOSPAM"), "*MAIL*", Mail_Invito)

            Testo = NT.TR("SENDEMAILTOACCOUNT")
            Inizio = Testo.IndexOf("*") + 1
            Fine = Testo.LastIndexOf("*")
            TestoPulito = Testo.Replace("*", "")
            LinkLabel31.Text = TestoPulito
            LinkLabel31.Links.Add(Inizio - 1, Fine - Inizio, "https://www.google.com")
            LinkLabel28.Height = LinkLabel28.PreferredHeight
            LinkLabel29.Height = LinkLabel29.PreferredHeight
            LinkLabel30.Height = LinkLabel30.PreferredHeight
            LinkLabel31.Height = LinkLabel31.PreferredHeight
            ' Each label is placed 10 pixels below the previous one, starting under PictureBox22,
            ' so that wrapped text never overlaps.
            LinkLabel28.Top = PictureBox22.Top + PictureBox22.Height + 10
            LinkLabel29.Top = LinkLabel28.Top + LinkLabel28.Height + 10
            LinkLabel30.Top = LinkLabel29.Top + LinkLabel29.Height + 10
            LinkLabel31.Top = LinkLabel30.Top + LinkLabel30.Height + 10

        End If

        ' AggiuntaNuovoAccount is rewritten to NuovaInstallazione. Later checks of Storia then
        ' treat it as a fresh installation, while AggiuntaAccount keeps note that an account is
        ' being added. Exit Sub stops the branches below from running in this load.
        If Storia = TipoStoria.AggiuntaNuovoAccount Or Storia = TipoStoria.ConvertiAccountLocale Then
            XtraTabControl1.SelectedTabPage = XtraTabPage5
            Titolo = ""
            NavIndietro.Visible = False
            If Storia = TipoStoria.AggiuntaNuovoAccount Then
                Storia = TipoStoria.NuovaInstallazione

            End If

            AggiuntaAccount = True
            Exit Sub
        End If


        If Storia = TipoStoria.AggiungiDataBase Then
            ' The current system name, user and password are saved before the wizard switches
            ' systems. The same copy is made in the template and cloud branches.
            If Not IsNothing(NT.Sistema) Then
                VecchioSistema = NT.Sistema.NomeSistema
                UserVecchioSistema = NT.Sistema.NomeUtente
                PasswordVecchioSistema = NT.Sistema.PassWordUtente

            End If

            If NT.AccountMCP(NT.AccountAttuale).MailAccount <> "" Then


                ' The Waiting overlay is shown only while the remote data is fetched, and it is
                ' cleared right after.
                Waiting(True, NT.TR("MYSECTION"), NT.TR("DOWNLOADMYNIOS"), WProgresso)
                Dim DatiMySistema As Dictionary(Of String, Object) = Sincro.RecuperMyNios(NT.AccountMCP(NT.AccountAttuale), MMain.Errore)
                Waiting(False)
                If IsNothing(DatiMySistema) Then

                End If
            End If

            Titolo = ""
            NavIndietro.Visible = False


            XtraTabControl1.SelectedTabPage = XtraTabPage8
            Exit Sub
        End If

        ' This branch has no Exit Sub, but none of the later Storia checks match these values.
        If Storia = TipoStoria.AggiungiTemplate Or Storia = TipoStoria.AggiungiTemplateDAFile Then

            If Not IsNothing(NT.Sistema) Then
                VecchioSistema = NT.Sistema.NomeSistema
                UserVecchioSistema = NT.Sistema.NomeUtente
                PasswordVecchioSistema = NT.Sistema.PassWordUtente

            End If

            Titolo = ""
            RadioGroup2.SelectedIndex = 0
            NavIndietro.Visible = False
            CTestone8.Visible = False
            XtraTabControl1.SelectedTabPage = XtraTabPage10

        End If

        If Storia = TipoStoria.NuovaInstallazione Then

            NUOVO = True
            ' When SchermateIniziali is 0, the welcome page is skipped and the wizard goes
            ' straight to XtraTabPage5.
            If MMain.SchermateIniziali = 0 Then
                XtraTabControl1.SelectedTabPage = XtraTabPage5
            Else
                XtraTabControl1.SelectedTabPage = XtraTabPage1
            End If

            NavIndietro.Visible = False
            Titolo = NT.TR("PRESSFORWTOGO")
            Label1.Text = NT.TRI("WELCOME1")
            Label2.Text = NT.TRI("WELCOMEDESC1")
            Label2.Text = Replace(Label2.Text, "*A*", vbCrLf)
            Label1.ForeColor = MMain.SchermataInizialefc1
            Label1.BackColor = MMain.SchermataInizialebk1
            TableLayoutPanel3.BackColor = Label1.BackColor
            Panel11.BackColor = Label1.BackColor
            Label2.BackColor = Label1.BackColor
            Label2.ForeColor = Label1.ForeColor
            Exit Sub
        End If

        If Storia = TipoStoria.NuovoDataBaseCloud Then
            If Not IsNothing(NT.Sistema) Then
                VecchioSistema = NT.Sistema.NomeSistema
                UserVecchioSistema = NT.Sistema.NomeUtente
                PasswordVecchioSistema = NT.Sistema.PassWordUtente

            End If

            NavIndietro.Visible = False
            Waiting(True, NT.TR("LOADTEMPLATEONLINE"), NT.TR("UPLOADTEMPONLINE"), WProgresso)
            ' An empty result means no default template was found. In that case the online
            ' template list is loaded, and if loading fails the error is shown and the form
            ' closes.
            Dim FileTemplate As String = CercaTemplateDefault()

            Waiting(False)
            If FileTemplate = "" Then
                Titolo = NT.TR("SELECTMODELDB")
                If CaricaTemplateOnLine() = False Then
                    VisualizzaErrore(Errore.MessaggioErrore)
                    Me.Close()
                End If
            Else

                ' The temp folder is emptied before extraction, so estrazione.txt can only come
                ' from this template.
                NT.SvuotaTEMP()

                Using zip As ZipFile = ZipFile.Read(FileTemplate)

                    zip.ExtractAll(NT.PercorsoTemp)
                End Using
                Dim DatiLetti As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(File.ReadAllText(NT.PercorsoTemp & "estrazione.txt"))
                ' Reading Seme here needs NT.Sistema to be set. A SEED value under the "data" key
                ' of the template replaces it.
                Dim EsportazioneDb As String = NT.Sistema.Seme

                If DatiLetti.ContainsKey("data") Then
                    ' Newtonsoft deserializes nested JSON objects into JObject when the target
                    ' type is Object, which makes this cast valid.
                    Dim databobj As JObject = DatiLetti("data")
                    If databobj.ContainsKey("SEED") Then
                        EsportazioneDb = databobj("SEED")

                    End If


                End If



                Titolo = ""
                PictureBox17.Image = My.Resources.Resources.database256
                CTestone7.TestoInserito = ""

                CTestone10.TestoInserito = ""
                CTestone8.Visible = False
                XtraTabControl1.SelectedTabPage = XtraTabPage10
            End If

        End If

        If Storia = TipoStoria.TrasformaInSQLServer Then
            ' When converting to SQL Server, the existing label is filled in and locked so that it
            ' cannot be edited.
            CTestone10.TestoInserito = SSistema.Etichetta
            CTestone10.Enabled = False
            XtraTabControl1.SelectedTabPage = XtraTabPage4

        End If
    End Sub

End Class
