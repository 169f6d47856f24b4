' Stand-in for System.Data.OleDb's command and parameters: runs the command's Jet SQL on SQLite, binding the parameters by position as OleDb does.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' OleDbType has only Date and LongVarBinary here, and a parameter's declared type is never
    ''' read: each value alone is bound by position, where OleDb converts it to that type.
    ''' </summary>
    Public Enum OleDbType
        [Date] = 7
        LongVarBinary = 205
    End Enum

    Public NotInheritable Class OleDbParameter
        Public Property ParameterName As String = ""
        Public Property OleDbType As OleDbType
        Public Property Value As Object

        Public Sub New()
        End Sub

        Public Sub New(Nome As String, Valore As Object)
            ParameterName = Nome
            Value = Valore
        End Sub

        Public Sub New(Nome As String, Tipo As OleDbType)
            ParameterName = Nome
            OleDbType = Tipo
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Overloads Function Add(Parametro As OleDbParameter) As OleDbParameter
            MyBase.Add(Parametro)
            Return Parametro
        End Function

        Public Overloads Function Add(Nome As String, Tipo As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(Nome, Tipo))
        End Function

        Public Function AddWithValue(Nome As String, Valore As Object) As OleDbParameter
            Return Add(New OleDbParameter(Nome, Valore))
        End Function
    End Class

    Public NotInheritable Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        ''' <summary>
        ''' CommandType is never read, so each command runs as SQL text, where OleDb also runs
        ''' stored procedures and TableDirect.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(SQL As String, Connessione As OleDbConnection)
            CommandText = SQL
            Connection = Connessione
        End Sub

        ''' <summary>The SQLite command: the SQL turned into SQLite's, each parameter bound to its "?" in the order added.</summary>
        Friend Function Comando() As SqliteCommand
            If IsNothing(Connection) OrElse Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            Dim Cmd As New SqliteCommand(JetSql.Traduci(CommandText), Connection.Motore)
            For Each P As OleDbParameter In Parameters
                Cmd.Parameters.Add(New SqliteParameter With {.Value = If(IsNothing(P.Value), DBNull.Value, P.Value)})
            Next
            Return Cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using Cmd As SqliteCommand = Comando()
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using Cmd As SqliteCommand = Comando()
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly _Comando As OleDbCommand

        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add

        Public Sub New(Comando As OleDbCommand)
            _Comando = Comando
        End Sub

        Public Function Fill(Tabella As DataTable) As Integer
            Using Cmd As SqliteCommand = _Comando.Comando()
                Using DA As New SqliteDataAdapter(Cmd)
                    DA.MissingSchemaAction = MissingSchemaAction
                    Return DA.Fill(Tabella)
                End Using
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
