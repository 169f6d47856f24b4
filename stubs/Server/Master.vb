' Stands in for the vendor's /_master/ service: accounts, codes, databases, guests' invitations, templates, geocoding, packages, statistics, messages.
Imports System.Collections.Specialized

Module Master

    Private ReadOnly Property A As CArchivio
        Get
            Return Programma.Archivio
        End Get
    End Property

    Public Function Esegui(Azione As String, Q As NameValueCollection, Testo As String) As Object
        Dim B As JObject = Corpo(Testo)
        Select Case Azione
            Case "user_signup_precheck"
                Dim U As JObject = A.Utente(B("email"))
                If Not IsNothing(U) AndAlso Vero(U("confirmed")) Then Return Errore("user_duplicate", "The e-mail address already has an account")
                Return Fatto()
            Case "user_signup" : Return Iscrivi(B)
            Case "user_signup_confirm"
                Dim U As JObject = A.Utente(B("email"))
                If IsNothing(U) OrElse U("confirm_code").ToString = "" OrElse U("confirm_code").ToString <> Trim(B("code")) Then Return Errore("user_invalid_confirm_code", "The code is not valid")
                U("confirmed") = True
                U("confirm_code") = ""
                A.Salva("utenti")
                Return Fatto()
            Case "user_signup_resend_confirmation"
                Dim U As JObject = A.Utente(B("email"))
                If IsNothing(U) OrElse Vero(U("confirmed")) Then Return Errore("user_not_found", "No account waits for confirmation")
                MandaCodiceConferma(U)
                Return Fatto()
            Case "user_login"
                Dim U As JObject
                If Not IsNothing(Q("token")) Then
                    U = A.UtenteDaToken(Q("token"))
                Else
                    U = A.Utente(Q("email"))
                    If Not IsNothing(U) AndAlso Not BCrypt.Net.BCrypt.Verify(If(Q("password"), ""), U("password").ToString) Then U = Nothing
                End If
                If IsNothing(U) Then Return Errore("not_logged", "Wrong e-mail or password")
                If Not Vero(U("confirmed")) Then Return Errore("not_logged_unconfirmed", "The e-mail address is not confirmed yet")
                Return Accesso(U)
            Case "user_login_state"
                Dim U As JObject = A.Utente(Q("email"))
                Dim R As JObject = Fatto()
                R("signup") = Not IsNothing(U) AndAlso Vero(U("confirmed"))
                R("password_temporary") = Not IsNothing(U) AndAlso Vero(U("confirmed")) AndAlso Vero(U("password_temporary"))
                Return R
            Case "user_otp"
                Dim U As JObject = A.Utente(Q("email"))
                If IsNothing(U) OrElse Not Vero(U("confirmed")) Then Return Errore("USERNOTFOUND", "No account has this e-mail address")
                U("otp") = Codice()
                U("otp_until") = Tid(Date.UtcNow.AddMinutes(10))
                A.Salva("utenti")
                A.Posta(U("email"), "one-time code", U("otp"))
                Return Fatto()
            Case "user_otp_verify"
                Dim U As JObject = A.Utente(Q("email"))
                If IsNothing(U) OrElse U("otp").ToString = "" OrElse U("otp").ToString <> Trim(B("otp")) OrElse CDbl(U("otp_until")) < Tid() Then Return Errore("OTPNOTVALID", "The code is not valid")
                U("otp") = ""
                A.Salva("utenti")
                Return Accesso(U)
            Case "user_password_set"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                If Trim(B("password")) = "" Then Return Errore("password_empty", "The password is empty")
                U("password") = BCrypt.Net.BCrypt.HashPassword(B("password").ToString)
                U("password_temporary") = False
                If Not IsNothing(B("telephone")) Then U("telephone") = B("telephone")
                If Not IsNothing(B("privacy_flags")) Then U("privacy_flags") = B("privacy_flags")
                A.Salva("utenti")
                Return Fatto()
            Case "user_resend_invitation"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                Dim D As JObject = A.DatabaseDi(U, Q("db"))
                Dim Ospite As JObject = A.Utente(Q("email"))
                If IsNothing(D) Then Return Errore("not_logged", "No such database for this account")
                If IsNothing(Ospite) OrElse IsNothing(A.UtenteDb(D, CInt(Ospite("id")))) Then Return Errore("user_not_found", "The user is not in this database")
                Invita(Ospite, U, D)
                Dim R As JObject = Fatto()
                R("password_temporary") = Ospite("password_temporary")
                R("invitation_from") = U("email")
                Return R
            Case "db_create"
                Dim U As JObject
                If Not IsNothing(Q("token")) Then
                    U = A.UtenteDaToken(Q("token"))
                Else
                    U = A.Utente(Q("email"))
                    If Not IsNothing(U) AndAlso Not BCrypt.Net.BCrypt.Verify(If(Q("password"), ""), U("password").ToString) Then U = Nothing
                End If
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                Dim D As JObject = NuovoDatabase(U, B("label").ToString, "")
                Dim R As JObject = Fatto()
                R("db") = New JObject From {{"name", D("name")}, {"label", D("label")}, {"admin", True}}
                R("owner") = New JObject From {{"id", U("id")}, {"email", U("email")}}
                Return R
            Case "db_create_cloud_zero"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                Dim O As JObject = B("options")
                Dim D As JObject = NuovoDatabase(U, O("dblabel").ToString, If(B("seed"), "").ToString)
                ' A new database (not a local one moved up) of a template the server offers starts with its tables, fields and rows.
                Dim Pacchetto As JObject = If(CBool(If(O("upgrade"), False)), Nothing, Modello(D("seed").ToString, Q("lang")))
                If Not IsNothing(Pacchetto) Then Sync.Spedisci(D, Pacchetto, True)
                Dim R As JObject = Fatto()
                R("db") = New JObject From {{"seed", D("seed")}, {"name", D("name")}, {"label", D("label")}, {"size", D("size")},
                                            {"scadenza_tid", D("scadenza_tid")}, {"owner", New JObject From {{"id", U("id")}, {"email", U("email")}}}}
                Return R
            Case "db_check_label"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                If EtichettaUsata(U, Q("label")) Then
                    Dim R As JObject = Errore("label_duplicate", "The label is in use")
                    R("label_duplicate") = True
                    Return R
                End If
                Return Fatto()
            Case "db_rename", "db_delete_flag"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                Dim D As JObject = A.DatabaseDi(U, Q("db"))
                If IsNothing(D) OrElse CInt(D("owner")) <> CInt(U("id")) Then Return Errore("not_admin", "Only the owner can do this")
                If Azione = "db_rename" Then D("label") = Q("label") Else D("deleted") = True
                A.Salva("database")
                Return Fatto()
            Case "products_template" : Return Catalogo(Q)
            Case "template_download"
                Return PacchettoTemplate(Q("seed"), Q("lang"))
            Case "geocoding" : Return Luoghi.Geocodifica(B, Q)
            Case "mynios_package_list"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                Dim R As JObject = Fatto()
                R("packages") = New JArray(A.Leggi("pacchetti").Properties.Select(Function(p) p.Value).Where(Function(p) CInt(p("owner")) = CInt(U("id"))).Select(Function(p) Intestazione(p)))
                Return R
            Case "mynios_package_use"
                ' Nothing is ever bought here, so no package can be marked as used.
                Return Errore("not_purchased", "The package has not been purchased")
            Case "mynios_package_upload"
                Dim U As JObject = A.UtenteDaToken(Q("token"))
                If IsNothing(U) Then Return Errore("not_logged", "Log in again")
                Dim G As String = If(String.IsNullOrEmpty(Q("gguid")), Gguid(), Q("gguid"))
                File.WriteAllText(A.PercorsoFile("pacchetti", "mynios", G & ".json"), Testo)
                Dim P As New JObject From {{"gguid", G}, {"tid", Tid()}, {"url", Base & "_master/?action=mynios_package_download&gguid=" & G},
                    {"name", Q("name")}, {"seed", Q("seed")}, {"released", Q("released") = "1"}, {"system", Q("system")},
                    {"product_code", ""}, {"type", CInt(Val(Q("type")))}, {"used", False}, {"owner", U("id")}}
                A.Leggi("pacchetti")(G) = P
                A.Salva("pacchetti")
                Dim R As JObject = Fatto()
                R("package") = Intestazione(P)
                Return R
            Case "mynios_package_download"
                Dim P As String = A.PercorsoFile("pacchetti", "mynios", Q("gguid") & ".json")
                If Not File.Exists(P) Then Return Nothing
                Return File.ReadAllBytes(P)
            Case "stat", "stat_error"
                Dim S As JObject = A.Leggi("statistiche")
                Dim Chiave As String = If(Azione = "stat", Q("event"), "error " & Q("error_code"))
                S(Chiave) = If(IsNothing(S(Chiave)), 0, CInt(S(Chiave))) + 1
                A.Salva("statistiche")
                Return Fatto()
            Case "client_message" : Return Messaggio(Q)
            Case "support_request"
                Dim S As JObject = A.Leggi("assistenza")
                Dim N As String = (S.Count + 1).ToString
                S(N) = New JObject From {{"tid", Tid()}, {"token", Q("token")}, {"request", B}}
                A.Salva("assistenza")
                Dim R As JObject = Fatto()
                R("url") = Base & "_master/?action=support_view&id=" & N
                Return R
            Case "support_view"
                Return A.Leggi("assistenza")(If(Q("id"), ""))
            Case "product_template_details"
                ' Shop prices: nothing is sold here.
                Return Errore("not_for_sale", "Templates are not sold by this server")
        End Select
        Return Errore("unknown_action", "Unknown action " & Azione)
    End Function

    Private Function Iscrivi(B As JObject) As JObject
        Dim Email As String = LCase(Trim(B("email")))
        If Email = "" OrElse Not Email.Contains("@") Then Return Errore("email_not_valid", "The e-mail address is not valid")
        Dim U As JObject = A.Utente(Email)
        If Not IsNothing(U) AndAlso Vero(U("confirmed")) Then Return Errore("user_duplicate", "The e-mail address already has an account")
        Dim Hash As String = B("password").ToString
        If Not Vero(B("password_is_hash")) Then Hash = BCrypt.Net.BCrypt.HashPassword(Hash)
        Dim Id As Integer = If(IsNothing(U), If(A.Utenti.Count = 0, 1, A.Utenti.Properties.Max(Function(p) CInt(p.Value("id"))) + 1), CInt(U("id")))
        U = New JObject From {{"id", Id}, {"email", Email}, {"password", Hash}, {"token", Casuale("0123456789abcdef", 40)},
            {"confirmed", Vero(B("no_email_confirmation"))}, {"confirm_code", ""}, {"otp", ""}, {"otp_until", 0},
            {"password_temporary", False}, {"telephone", B("telephone")}, {"privacy_flags", B("privacy_flags")}}
        A.Utenti(Email) = U
        If Not Vero(U("confirmed")) Then
            MandaCodiceConferma(U)
            Return Errore("user_requires_confirm_code", "Enter the code sent to " & Email)
        End If
        A.Salva("utenti")
        Return Fatto()
    End Function

    Private Sub MandaCodiceConferma(U As JObject)
        U("confirm_code") = Codice()
        A.Salva("utenti")
        A.Posta(U("email"), "confirmation code", U("confirm_code"))
    End Sub

    ''' <summary>A guest gets a new temporary password while it has not set its own.</summary>
    Public Sub Invita(Ospite As JObject, Da As JObject, D As JObject)
        Dim Testo As String = "invited by " & Da("email").ToString & " to " & D("label").ToString
        If Vero(Ospite("password_temporary")) Then
            Dim Temporanea As String = Casuale("abcdefghijkmnpqrstuvwxyz23456789", 10)
            Ospite("password") = BCrypt.Net.BCrypt.HashPassword(Temporanea)
            A.Salva("utenti")
            Testo &= ", temporary password " & Temporanea
        End If
        A.Posta(Ospite("email"), "invitation", Testo)
    End Sub

    ''' <summary>The login object: the account and the databases it owns or is a guest of.</summary>
    Public Function Accesso(U As JObject) As JObject
        Dim Elenco As New JArray
        For Each P As JProperty In A.Database.Properties
            Dim D As JObject = A.DatabaseDi(U, P.Name)
            If IsNothing(D) Then Continue For
            Dim Proprietario As JObject = A.UtenteDaId(CInt(D("owner")))
            Elenco.Add(New JObject From {{"name", D("name")}, {"label", D("label")}, {"seed", D("seed")}, {"size", D("size")},
                {"admin", CInt(D("owner")) = CInt(U("id")) OrElse CInt(A.UtenteDb(D, CInt(U("id")))("admin")) = 1}, {"deleted", False},
                {"owner", New JObject From {{"id", Proprietario("id")}, {"email", Proprietario("email")}}}})
        Next
        Dim R As JObject = Fatto()
        R("user") = New JObject From {{"id", U("id")}, {"email", U("email")}, {"password", U("password")}, {"token", U("token")},
            {"su", 0}, {"password_temporary", U("password_temporary")}, {"white_label", False}, {"assistenza_minuti", 0}}
        R("db") = Elenco
        Return R
    End Function

    Private Function EtichettaUsata(U As JObject, Etichetta As String) As Boolean
        Return A.Database.Properties.Any(Function(p) Not Vero(p.Value("deleted")) AndAlso CInt(p.Value("owner")) = CInt(U("id")) AndAlso LCase(p.Value("label").ToString) = LCase(Etichetta))
    End Function

    ''' <summary>A new cloud database. Nothing is paid here, so it is always the free size "0" with no paid period.</summary>
    Private Function NuovoDatabase(U As JObject, Etichetta As String, Seme As String) As JObject
        Dim Nome As String = "db" & Casuale("0123456789abcdef", 16)
        Dim Proprietario As String = Gguid()
        Dim D As New JObject From {{"name", Nome}, {"label", Etichetta}, {"seed", Seme}, {"size", "0"}, {"scadenza_tid", 0},
            {"owner", U("id")}, {"deleted", False}, {"tid", Tid()}, {"counters", New JObject},
            {"users", New JObject From {{Proprietario, New JObject From {{"gguid", Proprietario}, {"username", U("email")}, {"id", U("id")}, {"eli", 0},
                {"admin", 1}, {"categories", -1}, {"param", "{""is_admin"":1,""is_user"":0}"}, {"tid", Tid()}}}}}}
        A.Database(Nome) = D
        A.Salva("database")
        Return D
    End Function

    Private Function Intestazione(P As JToken) As JObject
        Dim R As JObject = P.DeepClone
        R.Remove("owner")
        Return R
    End Function

    ''' <summary>The basic template the server ships (template/BASICEN.json beside it: a contacts table and its module), as a package.</summary>
    Private Function TemplateBase(Seme As String) As Byte()
        Using M As New MemoryStream
            Using Z As New IO.Compression.ZipArchive(M, IO.Compression.ZipArchiveMode.Create, True)
                Using W As New StreamWriter(Z.CreateEntry("estrazione.txt").Open())
                    W.Write(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template", Seme & ".json")))
                End Using
            End Using
            Return M.ToArray
        End Using
    End Function

    ''' <summary>The package file of a template the server offers (its catalogue's in the language, else in English, else the basic one it ships), or Nothing.</summary>
    Private Function PacchettoTemplate(Seme As String, Lingua As String) As Byte()
        Dim P As String = Path.Combine(A.CartellaTemplate(If(Lingua, "EN")), Path.GetFileName(Seme & ".zenrerex"))
        If Not File.Exists(P) Then P = Path.Combine(A.CartellaTemplate("EN"), Path.GetFileName(Seme & ".zenrerex"))
        If File.Exists(P) Then Return File.ReadAllBytes(P)
        If Seme = "BASICEN" Then Return TemplateBase(Seme)
        Return Nothing
    End Function

    ''' <summary>The contents of a template's package (PacchettoTemplate), or Nothing.</summary>
    Private Function Modello(Seme As String, Lingua As String) As JObject
        Dim Dati As Byte() = PacchettoTemplate(Seme, Lingua)
        If IsNothing(Dati) Then Return Nothing
        Using Z As New IO.Compression.ZipArchive(New MemoryStream(Dati))
            Using L As New StreamReader(Z.GetEntry("estrazione.txt").Open())
                Return JObject.Parse(L.ReadToEnd)
            End Using
        End Using
    End Function

    ''' <summary>Templates are the &lt;seed&gt;.zenrerex files under template\&lt;LANG&gt;\ in the data folder.</summary>
    Private Function Catalogo(Q As NameValueCollection) As JObject
        Dim Lingua As String = UCase(If(Q("lang"), "EN"))
        Dim Prodotti As New JArray
        Dim Cartella As String = A.CartellaTemplate(Lingua)
        If Directory.Exists(Cartella) Then
            For Each F As String In Directory.GetFiles(Cartella, "*.zenrerex").OrderBy(Function(x) x)
                Dim Seme As String = Path.GetFileNameWithoutExtension(F)
                Prodotti.Add(New JObject From {{"seed", Seme}, {"name", Seme}, {"sync_json", Base & "_master/?action=template_download&lang=" & Lingua & "&seed=" & Uri.EscapeDataString(Seme)}})
            Next
        End If
        ' With no template of its own, English offers the basic one the server ships (BASICEN).
        If Prodotti.Count = 0 AndAlso Lingua = "EN" Then
            Prodotti.Add(New JObject From {{"seed", "BASICEN"}, {"name", "BASICEN"}, {"sync_json", Base & "_master/?action=template_download&lang=EN&seed=BASICEN"}})
        End If
        Dim R As JObject = Fatto()
        R("url") = "https://templates.example/templates?system=" & Q("system") & "&lang=" & Lingua & "&country=" & Q("country")
        R("products") = Prodotti
        Return R
    End Function

    ''' <summary>
    ''' Messages are the entries of messaggi.json in the data folder ({"id": {type, message, link, seed?}}); each
    ''' installation (ida) gets each message once.
    ''' </summary>
    Private Function Messaggio(Q As NameValueCollection) As JObject
        Dim Messaggi As JObject = A.Leggi("messaggi")
        Dim Visti As JObject = A.Leggi("messaggi_visti")
        Dim Ida As String = If(Q("ida"), "")
        If IsNothing(Visti(Ida)) Then Visti(Ida) = New JArray
        Dim R As New JObject From {{"message", Nothing}}
        For Each P As JProperty In Messaggi.Properties
            If CType(Visti(Ida), JArray).Any(Function(x) x.ToString = P.Name) Then Continue For
            If Not IsNothing(P.Value("seed")) AndAlso P.Value("seed").ToString <> If(Q("seed"), "") Then Continue For
            CType(Visti(Ida), JArray).Add(P.Name)
            A.Salva("messaggi_visti")
            R("message") = New JObject From {{"type", P.Value("type")}, {"message", P.Value("message")}, {"link", If(P.Value("link"), "")}}
            Exit For
        Next
        Return R
    End Function

End Module
