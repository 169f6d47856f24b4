' Stands in for the vendor's /_sync/ service: sync rows by tid, guest users, counters, files, quota and GPS tracks of a cloud database.
Imports System.Collections.Specialized

''' <summary>
''' Esegui finds the caller from token and the database from db, and answers 401 in the shape each
''' action's client reads when either is missing. It then decides admin rights (the owner, or a user
''' row with admin 1) and dispatches on action. Rows live in a per-database "righe_" document with
''' sections sync_box, tables, fields, del_tables and del_fields, keyed by tablename|gguid or
''' tablename|fieldname. Each change takes a fresh stamp from NuovoTid and is written through Salva.
''' Ricevi returns rows stamped after the client's tid_sync and pages only sync_box; the other
''' sections and users come on the first page only. It also hands out a new stamp for the client to
''' keep. Spedisci checks the record limit and admin rights before changing anything, then stamps
''' every incoming change with one tid. Counters, guest users, files, quota and GPS tracks are
''' handled inline in Esegui.
''' </summary>
Module Sync

    ''' <summary>Nothing is paid here, so every database keeps the free tier's limits.</summary>
    Public Const LimiteRecord As Integer = 5000
    Public Const LimiteUtenti As Integer = 3

    Private ReadOnly Property A As CArchivio
        Get
            Return Programma.Archivio
        End Get
    End Property

    Public Function Esegui(Azione As String, Q As NameValueCollection, Testo As String) As Object
        Dim U As JObject = A.UtenteDaToken(Q("token"))
        Dim D As JObject = A.DatabaseDi(U, Q("db"))
        If IsNothing(D) Then
            If Azione = "file_download" Then Return Nothing
            If Azione = "counter_increment" Then Return New JObject From {{"error", True}, {"code", "401"}, {"message", "Log in again"}}
            If Azione = "geo_track_query" Then Return Errore("401", "Log in again")
            Return KO("401", "Log in again")
        End If
        Dim Admin As Boolean = CInt(D("owner")) = CInt(U("id")) OrElse CInt(A.UtenteDb(D, CInt(U("id")))("admin")) = 1
        Select Case Azione
            Case "sync_all"
                If IsNothing(Q("partial_send")) Then Return Ricevi(D, Q)
                Return Spedisci(D, Corpo(Testo), Admin)
            Case "user_add"
                If Not Admin Then Return KO("403", "Only an administrator can add users")
                Dim B As JObject = Corpo(Testo)
                Dim Email As String = LCase(Trim(B("username")))
                Dim Utenti As JObject = D("users")
                If Utenti.Properties.Count(Function(p) CInt(p.Value("eli")) = 0) >= LimiteUtenti Then Return KO("415", "The database has reached its number of users")
                Dim Ospite As JObject = A.Utente(Email)
                If IsNothing(Ospite) Then
                    Ospite = New JObject From {{"id", A.Utenti.Properties.Max(Function(p) CInt(p.Value("id"))) + 1}, {"email", Email}, {"password", ""},
                        {"token", Casuale("0123456789abcdef", 40)}, {"confirmed", True}, {"confirm_code", ""}, {"otp", ""}, {"otp_until", 0}, {"password_temporary", True}}
                    A.Utenti(Email) = Ospite
                End If
                If Not IsNothing(A.UtenteDb(D, CInt(Ospite("id")))) Then Return KO("user_duplicate", "The user is already in this database")
                Dim Param As JToken = If(B("param"), New JObject)
                Dim G As String = Gguid()
                Dim T As Double = A.NuovoTid(D)
                Utenti(G) = New JObject From {{"gguid", G}, {"username", Email}, {"id", Ospite("id")}, {"eli", 0}, {"admin", CInt(Val(If(Param("is_admin"), 0)))},
                    {"categories", CDbl(Val(If(B("categories"), 0)))}, {"param", Param.ToString(Formatting.None)}, {"tid", T}}
                Master.Invita(Ospite, U, D)
                A.Salva("utenti")
                A.Salva("database")
                Dim R As JObject = OK()
                R("gguid") = G
                R("tid_sync") = T
                R("user_grant") = New JObject From {{"email", Email}, {"password", Ospite("password")}, {"id", Ospite("id")}, {"password_temporary", Ospite("password_temporary")}}
                Return R
            Case "user_remove"
                If Not Admin Then Return KO("403", "Only an administrator can remove users")
                Dim Riga As JObject = D("users")(Corpo(Testo)("gguid").ToString)
                If IsNothing(Riga) Then Return KO("404", "No such user")
                If CInt(Riga("id")) = CInt(D("owner")) Then Return KO("403", "The owner cannot be removed")
                Riga("eli") = 1
                Riga("tid") = A.NuovoTid(D)
                A.Salva("database")
                Return OK()
            Case "counters_set"
                Dim Contatori As JObject = D("counters")
                For Each C As JObject In JArray.Parse(Testo)
                    Dim G As String = C("gguid").ToString
                    If IsNothing(Contatori(G)) OrElse Val(C("tid")) >= CDbl(Contatori(G)("tid")) Then
                        Contatori(G) = New JObject From {{"gguid", G}, {"tid", A.NuovoTid(D)}, {"countervalue", CDbl(C("countervalue"))},
                            {"countermask", If(C("countermask"), "").ToString}, {"counterlabel", If(C("counterlabel"), "").ToString}}
                    End If
                Next
                A.Salva("database")
                Return OK()
            Case "counter_increment"
                Dim C As JObject = D("counters")(If(Q("gguid"), ""))
                If IsNothing(C) Then Return New JObject From {{"error", True}, {"code", "404"}, {"message", "No such counter"}}
                C("countervalue") = CDbl(C("countervalue")) + 1
                C("tid") = A.NuovoTid(D)
                A.Salva("database")
                Return New JObject From {{"error", False}, {"code", ""}, {"message", ""}, {"counter", C.DeepClone}}
            Case "counters_get"
                Dim R As JObject = OK()
                R("counters") = New JArray(CType(D("counters"), JObject).Properties.Select(Function(p) p.Value))
                Return R
            Case "file_download"
                Dim P As String = A.PercorsoFile(D("name"), Q("tablename"), Q("gguid"))
                If Not File.Exists(P) Then Return Nothing
                Return File.ReadAllBytes(P)
            Case "quota"
                Dim R As JObject = OK()
                R("records") = Vive(D)
                R("records_limit") = LimiteRecord
                R("users") = CType(D("users"), JObject).Properties.Count(Function(p) CInt(p.Value("eli")) = 0)
                R("users_limit") = LimiteUtenti
                R("size") = D("size")
                Return R
            Case "quota_exceeded"
                ' The offer to buy more space is mailed to the account; nothing is sold here.
                A.Posta(U("email"), "cloud space", D("label").ToString & ": " & Vive(D) & " of " & LimiteRecord & " records used" &
                    If(IsNothing(Q("sync_box_new_total")), "", ", " & Q("sync_box_new_total") & " new waiting"))
                Dim R As JObject = OK()
                R("email_sent") = True
                R("url") = ""
                Return R
            Case "geo_track_query"
                Dim Da As Double = Val(If(Q("tid_from"), "0")), Fino As Double = Val(If(Q("tid_to"), "0"))
                Dim R As JObject = Fatto()
                R("track") = New JArray(A.Leggi("tracce_" & D("name").ToString).Properties.Select(Function(p) p.Value).Where(Function(p) CDbl(p("tid")) >= Da AndAlso CDbl(p("tid")) <= Fino))
                Return R
        End Select
        Return KO("unknown_action", "Unknown action " & Azione)
    End Function

    Private Function Righe(D As JObject) As JObject
        Dim R As JObject = A.Leggi("righe_" & D("name").ToString)
        For Each Sezione As String In {"sync_box", "tables", "fields", "del_tables", "del_fields"}
            If IsNothing(R(Sezione)) Then R(Sezione) = New JObject
        Next
        Return R
    End Function

    Private Function Vive(D As JObject) As Integer
        ' The configuration tables' rows (so_forms, so_lists ...) are not records of the space.
        Return CType(Righe(D)("sync_box"), JObject).Properties.Count(Function(p) p.Value("command").ToString <> "delete" AndAlso Not p.Value("tablename").ToString.StartsWith("so_"))
    End Function

    Private Function Dopo(Sezione As JToken, T As Double) As IOrderedEnumerable(Of JToken)
        Return CType(Sezione, JObject).Properties.Select(Function(p) p.Value).Where(Function(r) CDbl(r("tid")) > T).OrderBy(Function(r) CDbl(r("tid")))
    End Function

    ''' <summary>
    ''' Receive: every row stamped after tid_sync, the sync_box rows one page (partial, partial_from) at a time.
    ''' restore asks the client for a full reload when it claims a stamp this database never gave.
    ''' </summary>
    Private Function Ricevi(D As JObject, Q As NameValueCollection) As JObject
        Dim T As Double = Math.Max(0, Val(If(Q("tid_sync"), "0")))
        Dim Da As Integer = CInt(Val(If(Q("partial_from"), "0")))
        Dim Quante As Integer = CInt(Val(If(Q("partial"), "1000")))
        Dim R As JObject = Righe(D)
        Dim Riga As List(Of JToken) = Dopo(R("sync_box"), T).ThenBy(Function(x) x("tablename").ToString & "|" & x("gguid").ToString).ToList
        Dim Risposta As JObject = OK()
        Risposta("restore") = T > CDbl(D("tid"))
        ' The stamp of this sync, which the client keeps as its last sync: what is written later is stamped after it.
        Risposta("tid_sync") = A.NuovoTid(D)
        A.Salva("database")
        Risposta("sync_box_total") = Riga.Count
        Risposta("sync_box") = New JArray(Riga.Skip(Da).Take(Quante))
        For Each Sezione As String In {"tables", "fields", "del_tables", "del_fields"}
            Risposta(Sezione) = New JArray(If(Da = 0, Dopo(R(Sezione), T), Enumerable.Empty(Of JToken)))
        Next
        If Q("users") = "1" AndAlso Da = 0 Then
            Risposta("users") = New JArray(Dopo(D("users"), T).Select(Function(x)
                                                                         Dim Utente As JObject = x.DeepClone
                                                                         Utente("password_hash") = A.UtenteDaId(CInt(x("id")))("password")
                                                                         Return Utente
                                                                     End Function))
        End If
        Return Risposta
    End Function

    ''' <summary>
    ''' Send: the client's tables, fields, users, deletions, sync_box rows and files, all stamped with one new tid.
    ''' New records beyond the free tier's limit are refused with 413.
    ''' </summary>
    Friend Function Spedisci(D As JObject, B As JObject, Admin As Boolean) As JObject
        Dim R As JObject = Righe(D)
        Dim Box As JObject = R("sync_box")
        Dim Nuove As Integer = 0
        For Each X As JObject In If(B("sync_box"), New JArray)
            If X("command").ToString <> "delete" AndAlso Not X("tablename").ToString.StartsWith("so_") AndAlso IsNothing(Box(X("tablename").ToString & "|" & X("gguid").ToString)) Then Nuove += 1
        Next
        If Nuove > 0 AndAlso Vive(D) + Nuove > LimiteRecord Then Return KO("413", "The free cloud space holds " & LimiteRecord & " records")
        If Not Admin AndAlso (Not IsNothing(B("tables")) OrElse Not IsNothing(B("fields")) OrElse Not IsNothing(B("del_tables")) OrElse Not IsNothing(B("del_fields"))) Then
            Return KO("403", "Only an administrator can change tables and fields")
        End If
        Dim Prima As Double = CDbl(D("tid"))
        Dim T As Double = A.NuovoTid(D)
        For Each X As JObject In If(B("tables"), New JArray)
            X("tid") = T
            R("tables")(X("tablename").ToString) = X
            CType(R("del_tables"), JObject).Remove(X("tablename").ToString)
        Next
        For Each X As JObject In If(B("fields"), New JArray)
            X("tid") = T
            R("fields")(X("tablename").ToString & "|" & X("fieldname").ToString) = X
            CType(R("del_fields"), JObject).Remove(X("tablename").ToString & "|" & X("fieldname").ToString)
        Next
        For Each X As JObject In If(B("del_tables"), New JArray)
            CType(R("tables"), JObject).Remove(X("tablename").ToString)
            R("del_tables")(X("tablename").ToString) = New JObject From {{"tid", T}, {"tablename", X("tablename")}}
        Next
        For Each X As JObject In If(B("del_fields"), New JArray)
            Dim K As String = X("tablename").ToString & "|" & X("fieldname").ToString
            CType(R("fields"), JObject).Remove(K)
            R("del_fields")(K) = New JObject From {{"tid", T}, {"tablename", X("tablename")}, {"fieldname", X("fieldname")}}
        Next
        For Each X As JObject In If(B("users"), New JArray)
            Dim Riga As JObject = D("users")(If(X("gguid"), "").ToString)
            If IsNothing(Riga) OrElse Not Admin Then Continue For
            For Each Campo As String In {"categories", "param", "admin", "eli"}
                If Not IsNothing(X(Campo)) Then Riga(Campo) = X(Campo)
            Next
            Riga("tid") = T
        Next
        For Each X As JObject In If(B("sync_box"), New JArray)
            Dim K As String = X("tablename").ToString & "|" & X("gguid").ToString
            If X("command").ToString = "delete" Then
                Box(K) = New JObject From {{"gguid", X("gguid")}, {"tablename", X("tablename")}, {"command", "delete"}, {"tid", T}, {"ut", X("ut")}}
            Else
                X("tid") = T
                Box(K) = X
            End If
        Next
        For Each X As JObject In If(B("files"), New JArray)
            File.WriteAllBytes(A.PercorsoFile(D("name"), X("tablename"), X("gguid")), Convert.FromBase64String(X("data").ToString))
        Next
        A.Salva("righe_" & D("name").ToString)
        A.Salva("database")
        Dim Risposta As JObject = OK()
        Risposta("tid_sync") = T
        Risposta("tid_before") = Prima
        Return Risposta
    End Function

End Module
