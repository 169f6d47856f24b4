' Stand-in for System.Data.OleDb's connection (Jet 4.0 / SQLOLEDB): opens the file its Data Source names as a SQLite database.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Open reads only the Data Source key and opens that file with SQLite, whatever Provider the
    ''' string names. GetOleDbSchemaTable answers only Tables and Columns, throwing
    ''' NotSupportedException where OleDb answers many more schemas.
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Private _ConnectionString As String = ""

        Friend Property Motore As SqliteConnection

        Public Sub New()
        End Sub

        Public Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                _ConnectionString = If(value, "")
            End Set
        End Property

        ''' <summary>The provider the connection string names (Microsoft.Jet.OLEDB.4.0, SQLOLEDB ...).</summary>
        Public ReadOnly Property Provider As String
            Get
                Return Parte("provider")
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If IsNothing(Motore) Then Return ConnectionState.Closed
                Return Motore.State
            End Get
        End Property

        ''' <summary>The value of one key of the connection string ("" when it has none).</summary>
        Private Function Parte(Chiave As String) As String
            For Each Pezzo As String In _ConnectionString.Split(";"c)
                Dim Uguale As Integer = Pezzo.IndexOf("="c)
                If Uguale > 0 AndAlso String.Equals(Pezzo.Substring(0, Uguale).Trim, Chiave, StringComparison.OrdinalIgnoreCase) Then Return Pezzo.Substring(Uguale + 1).Trim
            Next
            Return ""
        End Function

        ''' <summary>Opens the Data Source file (backslashes read as the program's own file calls read them); a missing file fails as Jet does.</summary>
        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Dim Percorso As String = Parte("data source").Replace("\"c, "/"c)
            ' A missing file throws InvalidOperationException here, where Jet raises
            ' OleDbException.
            If Percorso = "" OrElse Not IO.File.Exists(Percorso) Then Throw New InvalidOperationException("Could not find file '" & Percorso & "'.")
            JetSql.RegistraFunzioni()
            Motore = New SqliteConnection("Data Source=" & Percorso & ";FailIfMissing=True;Default Timeout=10")
            Motore.Open()
        End Sub

        Public Sub Close()
            If Not IsNothing(Motore) Then Motore.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not IsNothing(Motore) Then Motore.Dispose()
            Motore = Nothing
        End Sub

        ''' <summary>
        ''' Tables (restrictions: catalog, schema, table name, table type) or Columns (catalog, schema,
        ''' table name, column name) of the open database; names compare without case, as Jet's do.
        ''' </summary>
        Public Function GetOleDbSchemaTable(Schema As Guid, Restrizioni As Object()) As DataTable
            Dim R(3) As String
            If Not IsNothing(Restrizioni) Then
                For i As Integer = 0 To Math.Min(3, Restrizioni.Length - 1)
                    If Not IsNothing(Restrizioni(i)) AndAlso Not IsDBNull(Restrizioni(i)) Then R(i) = CStr(Restrizioni(i))
                Next
            End If
            Dim Risultato As New DataTable
            Risultato.Columns.Add("TABLE_CATALOG")
            Risultato.Columns.Add("TABLE_SCHEMA")
            Risultato.Columns.Add("TABLE_NAME")
            Dim Tabelle As New List(Of String)
            Using Cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%' ORDER BY name", Motore)
                Using Lettore As SqliteDataReader = Cmd.ExecuteReader()
                    While Lettore.Read()
                        If IsNothing(R(2)) OrElse String.Equals(Lettore.GetString(0), R(2), StringComparison.OrdinalIgnoreCase) Then Tabelle.Add(Lettore.GetString(0))
                    End While
                End Using
            End Using
            If Schema = OleDbSchemaGuid.Tables Then
                ' Rows hold only these four columns and type TABLE; OleDb's Tables schema also
                ' lists views and system tables and adds columns such as DESCRIPTION.
                Risultato.Columns.Add("TABLE_TYPE")
                If Not IsNothing(R(3)) AndAlso R(3) <> "TABLE" Then Return Risultato
                For Each Nome As String In Tabelle
                    Risultato.Rows.Add(Nothing, Nothing, Nome, "TABLE")
                Next
            ElseIf Schema = OleDbSchemaGuid.Columns Then
                ' Columns rows hold only these four columns, where OleDb's add DATA_TYPE,
                ' ORDINAL_POSITION and more.
                Risultato.Columns.Add("COLUMN_NAME")
                For Each Nome As String In Tabelle
                    Using Cmd As New SqliteCommand("PRAGMA table_info([" & Nome & "])", Motore)
                        Using Lettore As SqliteDataReader = Cmd.ExecuteReader()
                            While Lettore.Read()
                                Dim Colonna As String = Lettore.GetString(1)
                                If IsNothing(R(3)) OrElse String.Equals(Colonna, R(3), StringComparison.OrdinalIgnoreCase) Then Risultato.Rows.Add(Nothing, Nothing, Nome, Colonna)
                            End While
                        End Using
                    End Using
                Next
            Else
                Throw New NotSupportedException("Schema " & Schema.ToString)
            End If
            Return Risultato
        End Function

    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("5a1c0001-0000-4000-8000-000000000001")
        Public Shared ReadOnly Columns As New Guid("5a1c0001-0000-4000-8000-000000000002")
    End Class

End Namespace
