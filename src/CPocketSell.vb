' Converts values and builds UI pieces for CPocketSell. It checks whether the internet can be
' reached, and it recursively turns Newtonsoft JSON tokens and MoonSharp Lua values into plain
' .NET dictionaries, lists and scalars. It also lays out the labels of a Lua help panel. The
' converter calls itself for each nested object, array or table, so nested levels come back as
' dictionaries, lists or scalars. Dates found as dictionary values become seconds since 1/1/1970.
' The help builder returns two labels through ByRef parameters and registers the third in a list
' the caller supplies.
Imports System.CodeDom.Compiler
Imports System.Runtime.InteropServices
Imports DevExpress.Data.WcfLinq.Helpers
Imports DevExpress.Office.Crypto
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports FastColoredTextBoxNS
Imports Ionic.Zip
Imports MoonSharp.Interpreter
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils, DevExpress.XtraEditors, DevExpress.XtraGrid, DevExpress.XtraRichEdit

Partial Friend Class CPocketSell

    Public MailEsterna As IMailE

    Public Property SINCRONIZZO() As Boolean
        Get
            Return _SINCRONIZZO
        End Get
        Set(ByVal value As Boolean)
            _SINCRONIZZO = value
        End Set
    End Property


    ''' <summary>
    ''' Blocks the calling thread on an HTTPS GET with a three-second timeout. Any exception,
    ''' whether from DNS, timeout or TLS, is caught and reported as False, so the method itself
    ''' never throws.
    ''' </summary>
    Public Function IsInternetAvailable() As Boolean
        Try
            Using client As New System.Net.Http.HttpClient()
                client.Timeout = TimeSpan.FromSeconds(3) ' timeout breve

                ' The endpoint answers with an empty success status, which IsSuccessStatusCode
                ' accepts, so the response body is never read.
                Using response = client.GetAsync("https://www.google.com/generate_204").GetAwaiter().GetResult()
                    Return response.IsSuccessStatusCode
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works in place on a Dictionary(Of String, Object) and otherwise returns a new object built
    ''' from the JSON or Lua input. Input of any other type comes back unchanged. Numbers from Lua
    ''' arrive as Double.
    ''' </summary>
    Public Function SistemaDizionario(Dizionario As Object)
        Try
            If TypeOf Dizionario Is Dictionary(Of String, Object) Then
                ' The keys are copied first because values are reassigned inside the loop, and
                ' changing the dictionary while enumerating its live Keys collection would throw.
                Dim Chiavi As New List(Of String)(CType(Dizionario, Dictionary(Of String, Object)).Keys)
                For Each chiave In Chiavi
                    Try
                        ' These checks are separate Ifs, not ElseIf, so a value unwrapped here can
                        ' be handled again below; for example, a JValue holding a date becomes a
                        ' Date and is then turned into seconds. An exception for one key is
                        ' swallowed and leaves that key's value as it was.
                        If TypeOf Dizionario(chiave) Is JValue Then
                            Dizionario(chiave) = CType(Dizionario(chiave), JValue).Value
                        End If
                        If TypeOf Dizionario(chiave) Is JObject Then
                            Dizionario(chiave) = SistemaDizionario(CType(CType(Dizionario(chiave), JObject).ToObject(GetType(Dictionary(Of String, Object))), Dictionary(Of String, Object)))
                        End If
                        If TypeOf Dizionario(chiave) Is JArray Then
                            Dim Nuovo As New List(Of Object)
                            For Each elemento In CType(Dizionario(chiave), JArray)
                                Nuovo.Add(SistemaDizionario(elemento))
                            Next
                            Dizionario(chiave) = Nuovo
                        End If
                        If TypeOf Dizionario(chiave) Is Date Then
                            Dim Data As Date = Dizionario(chiave)
                            Dim IsDST As Boolean = Data.IsDaylightSavingTime()
                            ' Counts whole seconds with no time-zone adjustment; for example,
                            ' 1/1/1970 00:01:00 becomes 60.
                            Dizionario(chiave) = DateDiff(DateInterval.Second, #1/1/1970#, Data)
                        End If
                        If TypeOf Dizionario(chiave) Is Table Then
                            Dim Temporaneo As New Dictionary(Of String, Object)
                            ' A single string-typed key is enough to turn the whole table into a
                            ' dictionary. A table with only numeric keys becomes a list of its
                            ' values in table order.
                            Dim SonoChiavi As Boolean = False
                            For X As Integer = 0 To CType(Dizionario(chiave), Table).Values.Count - 1
                                If CType(Dizionario(chiave), Table).Keys(X).Type = DataType.String Then
                                    SonoChiavi = True
                                End If
                                Dim Val As DynValue = CType(Dizionario(chiave), Table).Values(X)
                                If Val.Type = DataType.Table Then
                                    ' The key's text has its quote characters removed. If two keys
                                    ' end up as the same text, such as numeric 1 and string "1",
                                    ' Add throws and the per-key Catch keeps the original Table.
                                    Temporaneo.Add(Replace(CType(Dizionario(chiave), Table).Keys(X).ToString, """", ""), SistemaDizionario(Val))
                                Else
                                    If Val.Type = DataType.Number Then
                                        Temporaneo.Add(Replace(CType(Dizionario(chiave), Table).Keys(X).ToString, """", ""), Val.Number)
                                    Else
                                        If Val.Type = DataType.Boolean Then
                                            Temporaneo.Add(Replace(CType(Dizionario(chiave), Table).Keys(X).ToString, """", ""), Val.Boolean)
                                        Else
                                            Temporaneo.Add(Replace(CType(Dizionario(chiave), Table).Keys(X).ToString, """", ""), Val.String)
                                        End If
                                    End If
                                End If
                            Next
                            ' Example: Lua {10, 20} has numeric keys only and becomes a List
                            ' holding 10.0 and 20.0, while {a = 1} becomes a dictionary mapping
                            ' "a" to 1.0.
                            If SonoChiavi Then
                                Dizionario(chiave) = Temporaneo
                            Else
                                Dim Nuovo As New List(Of Object)
                                For Each el In Temporaneo.Values
                                    Nuovo.Add(el)
                                Next

                                Dizionario(chiave) = Nuovo
                            End If


                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
            If TypeOf Dizionario Is JObject Then
                ' A top-level JObject is first converted to a dictionary, then each of its entries
                ' is normalised through the dictionary branch above.
                Dizionario = SistemaDizionario(CType(CType(Dizionario, JObject).ToObject(GetType(Dictionary(Of String, Object))), Dictionary(Of String, Object)))
                SistemaDizionario(Dizionario)
            Else
                If TypeOf Dizionario Is JValue Then
                    Dizionario = CType(Dizionario, JValue).Value
                Else
                    ' Unlike the Table branch, this one always builds a dictionary, whatever the
                    ' key types are. Because nested tables reach this branch as DynValue, a nested
                    ' Lua array comes back keyed "1", "2" and so on instead of as a list.
                    If TypeOf Dizionario Is DynValue Then
                        Dim Ritorno As New Dictionary(Of String, Object)
                        Dim Dizio As DynValue = CType(Dizionario, DynValue)
                        For X As Integer = 0 To Dizio.Table.Values.Count - 1
                            Dim Val As DynValue = Dizio.Table.Values(X)
                            If Val.Type = DataType.Table Then
                                Ritorno.Add(Replace(Dizio.Table.Keys(X).ToString, """", ""), SistemaDizionario(Val))
                            Else
                                If Val.Type = DataType.Number Then
                                    Ritorno.Add(Replace(Dizio.Table.Keys(X).ToString, """", ""), Val.Number)
                                Else
                                    If Val.Type = DataType.Boolean Then
                                        Ritorno.Add(Replace(Dizio.Table.Keys(X).ToString, """", ""), Val.Boolean)
                                    Else
                                        Ritorno.Add(Replace(Dizio.Table.Keys(X).ToString, """", ""), Val.String)
                                    End If
                                End If
                            End If

                        Next
                        Dizionario = Ritorno

                    Else
                        ' Uses the same string-key rule as inside dictionaries. A duplicate
                        ' stripped key here is not caught per key; it reaches the outer Catch, and
                        ' the whole call returns Nothing.
                        If TypeOf Dizionario Is Table Then
                            Dim Ritorno As New Dictionary(Of String, Object)
                            Dim SonoChiavi As Boolean = False
                            Dim Dizio As Table = CType(Dizionario, Table)
                            For X As Integer = 0 To Dizio.Values.Count - 1
                                If Dizio.Keys(X).Type = DataType.String Then
                                    SonoChiavi = True
                                End If
                                Dim Val As DynValue = Dizio.Values(X)
                                If Val.Type = DataType.Table Then
                                    Ritorno.Add(Replace(Dizio.Keys(X).ToString, """", ""), SistemaDizionario(Val))
                                Else
                                    If Val.Type = DataType.Number Then
                                        Ritorno.Add(Replace(Dizio.Keys(X).ToString, """", ""), Val.Number)
                                    Else
                                        If Val.Type = DataType.Boolean Then
                                            Ritorno.Add(Replace(Dizio.Keys(X).ToString, """", ""), Val.Boolean)
                                        Else
                                            Ritorno.Add(Replace(Dizio.Keys(X).ToString, """", ""), Val.String)
                                        End If
                                    End If
                                End If

                            Next
                            If SonoChiavi Then
                                Dizionario = Ritorno
                            Else
                                Dim Nuovo As New List(Of Object)
                                For Each el In Ritorno.Values
                                    Nuovo.Add(el)
                                Next

                                Dizionario = Nuovo
                            End If

                        End If
                    End If

                End If
            End If
            Return Dizionario
        Catch ex As Exception
            ' Any failure outside the per-key handling makes the result Nothing rather than a
            ' partly converted value.
            Return Nothing
        End Try


    End Function
    Public Sistema As CSistema

    Public CNMCP As OleDb.OleDbConnection
    Public CNPRINTER As OleDb.OleDbConnection


    Public TraduzioniDataBase As Dictionary(Of String, String)




    Public GlossarioComandiLUA As JObject
    ''' <summary>
    ''' The label built here is created and added to Contenitore, then handed back through ByRef so
    ''' the caller can later set its text. Its width follows the container's width at the time of
    ''' the call, minus 30 pixels.
    ''' </summary>
    Public Sub InizializzaHelpLUA(Contenitore As XtraScrollableControl, ByRef Etichetta_Oggetto As Label, ByRef Etichetta_Metodo As Label, ControlliHelp As List(Of Control))
        Etichetta_Oggetto = New Label
        Etichetta_Oggetto.AutoSize = False
        Etichetta_Oggetto.Font = New Font("Arial", 12, FontStyle.Bold)
        Etichetta_Oggetto.Top = 10
        Etichetta_Oggetto.ForeColor = Color.SlateGray
        Etichetta_Oggetto.Left = 10
        Etichetta_Oggetto.Width = Contenitore.Width - 30
        Contenitore.Controls.Add(Etichetta_Oggetto)
        Etichetta_Metodo = New Label
        Etichetta_Metodo.AutoSize = False
        Etichetta_Metodo.Font = New Font("Arial", 12, FontStyle.Bold)
        Etichetta_Metodo.Cursor = Cursors.Hand
        ' Stacks this label 5 pixels below the first one, using the first label's default height,
        ' since AutoSize is off.
        Etichetta_Metodo.Top = Etichetta_Oggetto.Top + Etichetta_Oggetto.Height + 5
        Etichetta_Metodo.Left = 10
        Etichetta_Metodo.Width = Contenitore.Width - 30
        Contenitore.Controls.Add(Etichetta_Metodo)
        Dim Etichetta3 As New Label
        Etichetta3.Left = 10
        Etichetta3.Width = 260
        Etichetta3.AutoSize = False
        Etichetta3.Height = 50
        ' The prompt text comes from NT.TR with the key SELECTLUAHELP. The label is placed 50
        ' pixels below the method label and centred within a fixed 260-pixel width.
        Etichetta3.Text = NT.TR("SELECTLUAHELP")
        Etichetta3.TextAlign = ContentAlignment.MiddleCenter
        Etichetta3.Top = Etichetta_Metodo.Top + Etichetta_Metodo.Height + 50
        Contenitore.Controls.Add(Etichetta3)
        ' Only the prompt label goes into ControlliHelp, so code that clears that list's controls
        ' leaves the two ByRef labels in place.
        ControlliHelp.Add(Etichetta3)
    End Sub

End Class
