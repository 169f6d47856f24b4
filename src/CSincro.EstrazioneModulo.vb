Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports System.Xml
Imports Newtonsoft

Partial Friend Class CSincro

#Region "Estrazione per Ricostruire"
    ''' <summary>
    ''' Estrae il modulo passato in input e tutto quello che gli serve per essere
    ''' reso completamente funzionante. E' usata prevalentemente per gestire il copia/incolla 
    ''' di un modulo nei Zenrerex Basic in qualsiasi database e sistema, 
    ''' a prescindere dalle tabelle in ingresso che devono già esistere.
    ''' </summary>
    Public Function EstraiModulo(Sistema As CSistema, GGUIDModulo As String, EsportazioneProfonda As Boolean, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        errore.Reset()
        Try
            Dim isc As New Dictionary(Of String, Object) 'Informazioni sullo schema completo...

            Dim l_tabelle As New List(Of Object)
            Dim l_campi As New List(Of Object)
            Dim l_sync_box As New List(Of Object)

            isc.Add("tables", l_tabelle)
            isc.Add("fields", l_campi)
            isc.Add("sync_box", l_sync_box)

            Dim dt As DataTable

            ' Single quotes are doubled so the GUID stays inside the SQL string literal.
            dt = Sistema.Tabella("SELECT * FROM so_forms WHERE gguid='" & Replace(GGUIDModulo, "'", "''") & "'")
            ' An unknown GUID returns a dictionary with empty lists, not Nothing.
            If dt.Rows.Count > 0 Then
                'Creo sbx (o i sbx) che servono a rendere il modulo funzionante sul database di destinazione...
                Dim lsbx = Estrai_RigheXSynBOX(Sistema, dt, "so_forms", errore)
                If IsNothing(lsbx) Then Return Nothing
                For Each sbx In lsbx
                    isc("sync_box").add(sbx)
                Next
                TabelleEstratte = New List(Of String)

                'Solo se è una pagina di lista o un dettaglios, non una DashBoard...
                If dt.Rows(0)("formtype") <> CDati.TipoModulo.DashBoard AndAlso dt.Rows(0)("tablename") <> "" Then
                    Dim itab = EstraiTabella(Sistema, dt.Rows(0)("tablename"), EsportazioneProfonda, False, errore)
                    If IsNothing(itab) Then Return Nothing
                    For Each l_t In itab("tables")
                        isc("tables").add(l_t)
                    Next
                    For Each l_t In itab("fields")
                        isc("fields").add(l_t)
                    Next
                    For Each l_t In itab("sync_box")
                        isc("sync_box").add(l_t)
                    Next
                End If

                If dt.Rows(0)("formtype") = CDati.TipoModulo.DashBoard Then
                    'Prende ogni sbx appena inserito, lo analizza e per ogni tablename, prende solo il campo di tipo utente ed inserisco come parametro di recntrazione...
                    Dim sbx As New List(Of Object)
                    For Each cmd In isc("sync_box")
                        ' If cvalues has no param key, or param has no USERS key, the exception is
                        ' caught below and the call returns Nothing with E276.
                        Dim din = Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(cmd("cvalues").ToString())
                        Dim dp = Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(din("param").ToString())
                        Dim l_users As Json.Linq.JObject = dp("USERS")

                        'Solo l'utente loggato...
                        Dim u As Json.Linq.JObject = l_users(MMain.NT.Sistema.NomeUtente)
                        ' If the signed-in user has no entry, the command is kept with all users'
                        ' settings.
                        If Not IsNothing(u) Then
                            l_users.RemoveAll()
                            ' The user's settings are stored under "*" in place of the user name.
                            l_users.Add("*", u)
                            ' param is a JSON string nested inside cvalues, so it is serialized
                            ' first and then cvalues.
                            din("param") = Json.JsonConvert.SerializeObject(dp)
                            cmd("cvalues") = Json.JsonConvert.SerializeObject(din)
                        End If
                        sbx.Add(cmd)
                    Next
                    ' The list is rebuilt from sbx, which holds every command in its original
                    ' order, whether it was narrowed or not.
                    isc("sync_box").clear()
                    For Each s In sbx
                        isc("sync_box").add(s)
                    Next
                End If
            End If


            Return isc

        Catch ex As Exception
            errore.CodiceErrore = "E276"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function

#End Region

End Class
