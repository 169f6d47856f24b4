Imports System.Data.OleDb
Imports DevExpress.XtraBars.Navigation
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The sync engine and the packet installer that the other CSincro pieces call.
''' </summary>
Partial Class CSincro

    ''' <summary>
    ''' One sync pass from TID: downloads and applies the server's rows, uploads the local ones,
    ''' fills ListaNuoviDati/ListaAggiornamentiDati/ListaEliminatiDati, and sets RipristinoDatabase
    ''' when the server asks for a full reload.
    ''' </summary>
    Public Function Sincronizza(Settaggi As CPocketSell.CSettaggi, Sistema As CSistema, ByRef errore As CPocketSell.CErrore, ByRef RipristinoDatabase As Boolean, TID As Double, NavEtichetta As NavButton, BarraEtichetta As TileNavPane, Invisibile As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Installs a packet or template {data, tables, fields, users, sync_box} into a system's
    ''' database: so_tables rows (and their tables), so_fields rows (and their columns), users, and
    ''' the sync_box rows (insert/update/delete by gguid). It fills ListaNuoviDati and
    ''' ListaAggiornamentiDati ({"so_tables", table}, {"so_fields", "table|field"}, {"so_users", id},
    ''' {table, gguid}), ListaEliminatiDati, NuoviCampiValuta, and, unless DataBaseNuovo, the
    ''' AntiPacchetto with the rows as they were. SenzaUtenti leaves the users out.
    ''' The packet's files are loaded by the caller (NT.CaricaFileDaPacchetto).
    ''' </summary>
    Public Function InstallaPacchetto(Settaggi As CPocketSell.CSettaggi, ByRef Sistema As CSistema, DataBaseNuovo As Boolean, Pacchetto As Dictionary(Of String, Object), Opzione5 As Boolean, SenzaUtenti As Boolean, Opzione7 As Boolean, Opzione8 As Boolean, ByRef errore As CPocketSell.CErrore, Optional NavEtichetta As NavButton = Nothing, Optional BarraEtichetta As TileNavPane = Nothing, Optional Opzione12 As Boolean = False) As Boolean
        errore.Reset()
        ListaNuoviDati.Clear()
        ListaAggiornamentiDati.Clear()
        ListaEliminatiDati.Clear()
        NuoviCampiValuta.Clear()
        AntiPacchetto = New Dictionary(Of String, Object) From {{"tables", New List(Of Object)}, {"fields", New List(Of Object)}, {"sync_box", New List(Of Object)}}
        AntiPacchettoCreato = False
        Try
            If Pacchetto.ContainsKey("tables") AndAlso Not IsNothing(Pacchetto("tables")) Then
                For Each T As JObject In ElencoRighe(Pacchetto("tables"))
                    Dim Nome As String = T("tablename").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_tables WHERE tablename=?", Nome)
                    If IsNothing(Prima) Then Throw New Exception("so_tables")
                    Dim Chiave As New List(Of String) From {"so_tables", Nome}
                    If Prima.Rows.Count > 0 Then
                        If Not DataBaseNuovo Then AntiPacchetto("tables").Add(RigaInDizionario(Prima.Rows(0)))
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_tables", T, "tablename=?", {Nome}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_tables", T, Nothing, Nothing, errore) Then Return False
                    End If
                    If Not MMain.DB.CreaTabellaBase(Sistema, Nome, CDati.ColonneRecord, errore) Then Return False
                    Mostra(NavEtichetta, BarraEtichetta, Nome)
                Next
            End If

            If Pacchetto.ContainsKey("fields") AndAlso Not IsNothing(Pacchetto("fields")) Then
                For Each F As JObject In ElencoRighe(Pacchetto("fields"))
                    Dim Tab As String = F("tablename").ToString
                    Dim Nome As String = F("fieldname").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_fields WHERE tablename=? AND fieldname=?", Tab, Nome)
                    If IsNothing(Prima) Then Throw New Exception("so_fields")
                    Dim Chiave As New List(Of String) From {"so_fields", Tab & "|" & Nome}
                    If Prima.Rows.Count > 0 Then
                        If Not DataBaseNuovo Then AntiPacchetto("fields").Add(RigaInDizionario(Prima.Rows(0)))
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_fields", F, "tablename=? AND fieldname=?", {Tab, Nome}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_fields", F, Nothing, Nothing, errore) Then Return False
                    End If
                    Dim Campo As New CDati.CCampo(Nome, "", CInt(F("fieldtype")))
                    If Campo.TipoCampo = CDati.TipoCampo.Valuta Then NuoviCampiValuta.Add(LCase(Tab & "|" & Nome))
                    If MMain.DB.EsisteTabella(Tab, Sistema) Then
                        For Each Colonna As String() In MMain.DB.ColonneCampo(Campo, Sistema.TipoDB)
                            If Not MMain.DB.EsisteCampo(Tab, Colonna(0), Sistema) Then
                                If Not Sistema.EseguiSQL("ALTER TABLE " & Tab & " ADD [" & Colonna(0) & "] " & Colonna(1), errore, "IP01", True) Then Return False
                            End If
                        Next
                    End If
                Next
            End If

            If Not SenzaUtenti AndAlso Pacchetto.ContainsKey("users") AndAlso Not IsNothing(Pacchetto("users")) Then
                For Each U As JObject In ElencoRighe(Pacchetto("users"))
                    Dim Id As String = U("id").ToString
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM so_users WHERE id=?", CInt(Id))
                    If IsNothing(Prima) Then Throw New Exception("so_users")
                    Dim Chiave As New List(Of String) From {"so_users", Id}
                    If Prima.Rows.Count > 0 Then
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_users", U, "id=?", {CInt(Id)}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, "so_users", U, Nothing, Nothing, errore) Then Return False
                    End If
                Next
            End If

            If Pacchetto.ContainsKey("sync_box") AndAlso Not IsNothing(Pacchetto("sync_box")) Then
                For Each R As JObject In ElencoRighe(Pacchetto("sync_box"))
                    Dim Tab As String = R("tablename").ToString
                    Dim GGUID As String = R("gguid").ToString
                    If Not MMain.DB.EsisteTabella(Tab, Sistema) Then Continue For
                    Dim Chiave As New List(Of String) From {Tab, GGUID}
                    Dim Comando As String = If(R.ContainsKey("command"), R("command").ToString, "insert")
                    Dim Prima As DataTable = Sistema.Tabella("SELECT * FROM " & Tab & " WHERE gguid=?", GGUID)
                    If IsNothing(Prima) Then Throw New Exception(Tab)
                    If Prima.Rows.Count > 0 AndAlso Not DataBaseNuovo Then AntiPacchetto("sync_box").Add(New Dictionary(Of String, Object) From {{"tablename", Tab}, {"gguid", GGUID}, {"command", "update"}, {"cvalues", JsonConvert.SerializeObject(RigaInDizionario(Prima.Rows(0)))}})
                    If Comando = "delete" Then
                        If Prima.Rows.Count > 0 Then
                            If Not MMain.DB.EliminaDefinitivamenteLight(Sistema, Tab, GGUID, errore) Then Return False
                            ListaEliminatiDati.Add(Chiave)
                        End If
                        Continue For
                    End If
                    Dim Valori As JObject
                    If R.ContainsKey("cvalues") AndAlso R("cvalues").Type = JTokenType.String Then
                        Valori = JObject.Parse(R("cvalues").ToString)
                    ElseIf R.ContainsKey("cvalues") AndAlso R("cvalues").Type = JTokenType.Object Then
                        Valori = R("cvalues")
                    Else
                        Continue For
                    End If
                    Valori("gguid") = GGUID
                    If Prima.Rows.Count > 0 Then
                        ListaAggiornamentiDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, Tab, Valori, "gguid=?", {GGUID}, errore) Then Return False
                    Else
                        ListaNuoviDati.Add(Chiave)
                        If Not ScriviRiga(Sistema, Tab, Valori, Nothing, Nothing, errore) Then Return False
                    End If
                Next
            End If

            MMain.DB.Inizializza()
            AntiPacchettoCreato = Not DataBaseNuovo AndAlso (AntiPacchetto("tables").Count + AntiPacchetto("fields").Count + AntiPacchetto("sync_box").Count) > 0
        Catch ex As Exception
            errore.CodiceErrore = "E373IP"
            errore.MessaggioErrore = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The rows of a packet section (a JArray, or a list of dictionaries) as JObjects.</summary>
    Private Function ElencoRighe(Sezione As Object) As List(Of JObject)
        Dim Lista As New List(Of JObject)
        For Each X As Object In CType(Sezione, IEnumerable)
            If TypeOf X Is JObject Then Lista.Add(X) Else Lista.Add(JObject.FromObject(X))
        Next
        Return Lista
    End Function

    Private Function RigaInDizionario(Riga As DataRow) As Dictionary(Of String, Object)
        Dim D As New Dictionary(Of String, Object)
        For Each C As DataColumn In Riga.Table.Columns
            D.Add(C.ColumnName, MMain.DB.ControllaNull(C, Riga(C.ColumnName)))
        Next
        Return D
    End Function

    ''' <summary>
    ''' Writes the values of a packet row into a table, for the columns the table has: an UPDATE
    ''' where Condizione (with its values) matches, else an INSERT.
    ''' </summary>
    Private Function ScriviRiga(Sistema As CSistema, NomeTabella As String, Valori As JObject, Condizione As String, ValoriCondizione As Object(), ByRef errore As CPocketSell.CErrore) As Boolean
        Dim Schema As DataTable = Sistema.Tabella("SELECT * FROM " & NomeTabella & " WHERE 1=0")
        If IsNothing(Schema) Then
            errore.CodiceErrore = "E373IR"
            errore.MessaggioErrore = NomeTabella
            Return False
        End If
        Dim Colonne As New List(Of DataColumn)
        For Each P As JProperty In Valori.Properties
            If Schema.Columns.Contains(P.Name) Then Colonne.Add(Schema.Columns(P.Name))
        Next
        If Colonne.Count = 0 Then Return True
        Dim SQL As String
        If IsNothing(Condizione) Then
            SQL = "INSERT INTO " & NomeTabella & " (" & Join(Colonne.Select(Function(c) "[" & c.ColumnName & "]").ToArray, ",") & ") VALUES (" & Join(Colonne.Select(Function(c) "?").ToArray, ",") & ")"
        Else
            SQL = "UPDATE " & NomeTabella & " SET " & Join(Colonne.Select(Function(c) "[" & c.ColumnName & "]=?").ToArray, ",") & " WHERE " & Condizione
        End If
        Try
            Using Cmd As New OleDbCommand(SQL, Sistema.CN)
                For Each C As DataColumn In Colonne
                    Dim V As JToken = Valori(C.ColumnName)
                    Dim Valore As Object = DBNull.Value
                    If Not IsNothing(V) AndAlso V.Type <> JTokenType.Null Then
                        Try
                            If C.DataType Is GetType(Byte()) Then
                                Valore = Convert.FromBase64String(V.ToString)
                            Else
                                Valore = V.ToObject(C.DataType)
                            End If
                        Catch ex As Exception
                            Valore = V.ToString
                        End Try
                    End If
                    Cmd.Parameters.AddWithValue("@" & C.ColumnName, Valore)
                Next
                If Not IsNothing(ValoriCondizione) Then
                    For Each V As Object In ValoriCondizione
                        Cmd.Parameters.AddWithValue("@c" & Cmd.Parameters.Count, V)
                    Next
                End If
                Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            errore.CodiceErrore = "E373IW"
            errore.MessaggioErrore = NomeTabella & ": " & ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Sub Mostra(NavEtichetta As NavButton, BarraEtichetta As TileNavPane, Testo As String)
        If IsNothing(NavEtichetta) Then Exit Sub
        NavEtichetta.Caption = Testo
        If Not IsNothing(BarraEtichetta) Then BarraEtichetta.Refresh()
    End Sub

End Class
