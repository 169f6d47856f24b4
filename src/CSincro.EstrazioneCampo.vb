' Gathers everything a client needs to sync one field definition: the field's row from so_fields
' plus whatever that field depends on, chosen by its field type. The JSON in the row's "param"
' column names the dependency: a tree, a shared list, a global counter, or one or more sub-tables.
' Results go into three lists, "tables", "fields" and "sync_box". The class-level TabelleEstratte
' list is shared state that records lists and tables already extracted, so repeated calls don't
' add them twice.
Imports System.Net.Http
Imports System.Runtime.ConstrainedExecution
Imports BCrypt.Net
Imports Ionic.Zip
Imports System.Data.Common

Partial Friend Class CSincro

    Public Function EstraiCampo(Sistema As CSistema, NomeTabella As String, NomeCampo As String, ByRef errore As CPocketSell.CErrore) As Dictionary(Of String, Object)
        Dim R As Dictionary(Of String, Object)
        Dim Ritorno As List(Of Object)
        Dim Riga As DataRow
        Dim RigaD As Dictionary(Of String, Object)
        Dim Colonna As DataColumn

        ' The error object is cleared up front. Helper calls below receive the same errore, so
        ' when one of them returns Nothing, this method returns Nothing and leaves whatever error
        ' the helper set.
        errore.Reset()
        Try

            ' TabelleEstratte is created lazily and lives beyond this call. Resetting it between
            ' runs is up to the caller, since entries accumulate across fields and tables.
            If IsNothing(TabelleEstratte) Then
                TabelleEstratte = New List(Of String)
            End If

            ' Each key holds a List(Of Object). Sub-table extraction appends lists of the same
            ' shape into these.
            R = New Dictionary(Of String, Object)

            R.Add("tables", New List(Of Object))
            R.Add("fields", New List(Of Object))
            R.Add("sync_box", New List(Of Object))

            ' Single quotes in both names are doubled before being placed in the SQL literal. Zero
            ' matching rows yields the three empty lists.
            Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_fields where tablename='" & Replace(NomeTabella, "'", "''") & "' and fieldname='" & Replace(NomeCampo, "'", "''") & "'")

            For Each Riga In T.Rows
                RigaD = New Dictionary(Of String, Object)
                For Each Colonna In T.Columns
                    ' Each column value is passed through ControllaNull with its column before
                    ' being stored. The field row goes into "fields" under its column names.
                    RigaD.Add(Colonna.ColumnName, MMain.DB.ControllaNull(Colonna, Riga(Colonna.ColumnName)))
                Next
                R("fields").Add(RigaD)

                Dim tf As CDati.TipoCampo

                ' The stored field type is converted to the TipoCampo enum. A null or
                ' non-convertible value throws and ends in the E275B handler.
                tf = Riga("fieldtype")

                Select Case tf
                    Case CDati.TipoCampo.Albero

                        Dim ParametriCampo As Dictionary(Of String, Object)

                        ParametriCampo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga("param"))

                        Dim Ritorno_Albero As List(Of Object)
                        Ritorno_Albero = New List(Of Object)

                        ' Tree fields read the "TREE" key from param. Unlike lists and tables,
                        ' trees are not checked against TabelleEstratte here, so every tree field
                        ' appends its tree rows.
                        EstraiAlbero(Sistema, ParametriCampo("TREE"), Ritorno_Albero)

                        For Each RigaA As Object In Ritorno_Albero

                            R("sync_box").add(RigaA)

                        Next


                    Case CDati.TipoCampo.Elenco, CDati.TipoCampo.ElencoCheck

                        Dim ParametriCampo As Dictionary(Of String, Object)

                        ParametriCampo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga("param"))

                        If ParametriCampo.ContainsKey("glist") Then

                            ' Example: two fields whose param is {"glist":"G1"}. The first call
                            ' extracts the so_lists rows for G1 and records G1. The second finds
                            ' G1 in TabelleEstratte and adds nothing.
                            If Not TabelleEstratte.Contains(ParametriCampo("glist")) Then
                                Ritorno = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_lists WHERE gguid='" & Replace(CStr(ParametriCampo("glist")), "'", "''") & "'", "so_lists", errore)

                                If IsNothing(Ritorno) Then
                                    EstraiCampo = Nothing
                                    Exit Function
                                End If

                                For Each RigaA As Object In Ritorno
                                    R("sync_box").add(RigaA)
                                Next

                                TabelleEstratte.Add(ParametriCampo("glist"))


                            End If

                        End If

                    Case CDati.TipoCampo.ContatoreGlobale

                        Dim ParametriCampo As Dictionary(Of String, Object)

                        ParametriCampo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga("param"))

                        ' The "gcounter" key must be present, otherwise the lookup throws. Counter
                        ' rows are appended on every call without consulting TabelleEstratte.
                        Ritorno = Estrai_RigheXSynBOX(Sistema, "SELECT * FROM so_counters WHERE gguid='" & Replace(CStr(ParametriCampo("gcounter")), "'", "''") & "'", "so_counters", errore)


                        If IsNothing(Ritorno) Then
                            EstraiCampo = Nothing
                            Exit Function
                        End If
                        For Each RigaA As Object In Ritorno
                            R("sync_box").add(RigaA)
                        Next

                    Case CDati.TipoCampo.SottoTabella
                        Dim ParametriCampo As Dictionary(Of String, Object)

                        ParametriCampo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(Riga("param"))

                        If ParametriCampo.ContainsKey("ntab") Then
                            ' The main sub-table named by "ntab" is extracted only once per run.
                            ' Its tables, fields and sync rows are merged into this result.
                            If Not TabelleEstratte.Contains(ParametriCampo("ntab")) Then
                                Dim Ritorno_Tabella As Dictionary(Of String, Object)

                                Ritorno_Tabella = EstraiTabella(Sistema, ParametriCampo("ntab"), True, False, errore, True, True, True, True, True)

                                If IsNothing(Ritorno_Tabella) Then
                                    EstraiCampo = Nothing
                                    Exit Function
                                End If

                                For Each Item As Object In Ritorno_Tabella("tables")
                                    R("tables").add(Item)
                                Next
                                For Each Item As Object In Ritorno_Tabella("fields")
                                    R("fields").add(Item)
                                Next
                                For Each Item As Object In Ritorno_Tabella("sync_box")
                                    R("sync_box").add(Item)
                                Next
                            End If

                            Dim JA As Newtonsoft.Json.Linq.JArray
                            ' "subtab" is read only when "ntab" exists. It must deserialize to a
                            ' JArray of objects, each carrying its own "ntab".
                            JA = ParametriCampo("subtab")
                            For Each JO As Newtonsoft.Json.Linq.JObject In JA

                                ' Entries with an empty "ntab" are skipped, as are tables already
                                ' in TabelleEstratte.
                                If JO("ntab").ToString <> "" And Not TabelleEstratte.Contains(JO("ntab").ToString) Then
                                    Dim Ritorno_Tabella As Dictionary(Of String, Object)

                                    Ritorno_Tabella = EstraiTabella(Sistema, JO("ntab").ToString, True, False, errore, True, True, True, True, True)

                                    If IsNothing(Ritorno_Tabella) Then
                                        EstraiCampo = Nothing
                                        Exit Function
                                    End If

                                    For Each Item As Object In Ritorno_Tabella("tables")
                                        R("tables").add(Item)
                                    Next
                                    For Each Item As Object In Ritorno_Tabella("fields")
                                        R("fields").add(Item)
                                    Next
                                    For Each Item As Object In Ritorno_Tabella("sync_box")
                                        R("sync_box").add(Item)
                                    Next
                                End If
                            Next
                        End If

                End Select

            Next

            Return R


        Catch ex As Exception
            ' Any exception, such as a missing param key, bad JSON or a failed cast, discards the
            ' partial result. The error is reported as E275B with the exception message.
            errore.CodiceErrore = "E275B"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try


    End Function


End Class
