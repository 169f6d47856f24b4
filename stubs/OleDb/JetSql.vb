' Stand-in for the Jet engine's SQL dialect: turns the Jet (and T-SQL) that the program sends into SQLite's, and gives SQLite the Jet functions the program's SQL calls.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSql

        Private FunzioniRegistrate As Boolean = False

        Friend Sub RegistraFunzioni()
            If FunzioniRegistrate Then Return
            For Each Tipo As Type In {GetType(FunzioneLeft), GetType(FunzioneRight), GetType(FunzioneYear), GetType(FunzioneMonth), GetType(FunzioneDay)}
                SqliteFunction.RegisterFunction(Tipo)
            Next
            FunzioniRegistrate = True
        End Sub

        ''' <summary>
        ''' Jet SQL into SQLite's, outside quotes and [names]: "?" and "@name" markers become positional "?",
        ''' "&amp;" concatenation "||", #date# literals ISO text, LEFT( and RIGHT( (keywords in SQLite) the
        ''' registered JETLEFT/JETRIGHT, a LIKE pattern's [x] an escaped x; in CREATE and ALTER, MEMO becomes
        ''' TEXT (MEMO's numeric affinity would turn "007" into 7), LONGBINARY BLOB (read back as bytes, as Jet gives
        ''' an OLE object column) and T-SQL's (MAX) is dropped.
        ''' </summary>
        Friend Function Traduci(SQL As String) As String
            Dim Esito As New StringBuilder
            Dim Definizione As Boolean = Regex.IsMatch(SQL, "^\s*(CREATE|ALTER)\s", RegexOptions.IgnoreCase)
            Dim UltimaParola As String = ""
            Dim i As Integer = 0
            While i < SQL.Length
                Dim c As Char = SQL(i)
                If c = "'"c Then
                    Dim Fine As Integer = i + 1
                    While Fine < SQL.Length
                        If SQL(Fine) = "'"c Then
                            If Fine + 1 < SQL.Length AndAlso SQL(Fine + 1) = "'"c Then Fine += 1 Else Exit While
                        End If
                        Fine += 1
                    End While
                    Dim Testo As String = SQL.Substring(i, Math.Min(Fine + 1, SQL.Length) - i)
                    If UltimaParola = "LIKE" AndAlso Testo.Contains("[") Then
                        ' Only a one-character class such as [%] or [_] is rewritten as an escaped
                        ' character. A set or range such as [a-c] passes through unchanged, and
                        ' SQLite's LIKE has no character classes, so it matches those brackets
                        ' literally where Jet would match any one character of the class.
                        Esito.Append(Regex.Replace(Testo, "\[(.)\]", "\$1")).Append(" ESCAPE '\'")
                    Else
                        Esito.Append(Testo)
                    End If
                    i = Fine + 1
                    UltimaParola = ""
                ElseIf c = "["c Then
                    Dim Fine As Integer = SQL.IndexOf("]"c, i)
                    If Fine < 0 Then Fine = SQL.Length - 1
                    Esito.Append(SQL, i, Fine - i + 1)
                    i = Fine + 1
                ElseIf c = "#"c AndAlso SQL.IndexOf("#"c, i + 1) > i Then
                    Dim Fine As Integer = SQL.IndexOf("#"c, i + 1)
                    Dim Data As DateTime
                    If DateTime.TryParse(SQL.Substring(i + 1, Fine - i - 1), CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, Data) Then
                        Esito.Append("'" & Data.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
                        i = Fine + 1
                    Else
                        Esito.Append(c)
                        i += 1
                    End If
                ElseIf c = "@"c AndAlso i + 1 < SQL.Length AndAlso (Char.IsLetter(SQL(i + 1)) OrElse SQL(i + 1) = "_"c) Then
                    i += 1
                    While i < SQL.Length AndAlso (Char.IsLetterOrDigit(SQL(i)) OrElse SQL(i) = "_"c)
                        i += 1
                    End While
                    Esito.Append("?")
                ElseIf c = "&"c Then
                    ' Results differ when a side is Null: Jet's & treats Null as an empty string,
                    ' so 'a' & Null gives 'a', but SQLite's || gives NULL whenever either operand
                    ' is NULL.
                    Esito.Append("||")
                    i += 1
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim Inizio As Integer = i
                    While i < SQL.Length AndAlso (Char.IsLetterOrDigit(SQL(i)) OrElse SQL(i) = "_"c)
                        i += 1
                    End While
                    Dim Parola As String = SQL.Substring(Inizio, i - Inizio)
                    UltimaParola = Parola.ToUpperInvariant
                    Dim Seguito As String = SQL.Substring(i).TrimStart
                    If (UltimaParola = "LEFT" OrElse UltimaParola = "RIGHT") AndAlso Seguito.StartsWith("(") Then
                        Esito.Append("JET" & UltimaParola)
                    ElseIf Definizione AndAlso UltimaParola = "MEMO" Then
                        Esito.Append("TEXT")
                    ElseIf Definizione AndAlso UltimaParola = "LONGBINARY" Then
                        Esito.Append("BLOB")
                    ElseIf Definizione AndAlso Seguito.StartsWith("(MAX)", StringComparison.OrdinalIgnoreCase) Then
                        Esito.Append(Parola)
                        i = SQL.IndexOf("(", i) + 5
                    Else
                        Esito.Append(Parola)
                    End If
                Else
                    Esito.Append(c)
                    i += 1
                End If
            End While
            Return Esito.ToString
        End Function

        ''' <summary>A date argument as SQLite hands it over (ISO text, or a number), or Nothing.</summary>
        Friend Function Data(Valore As Object) As DateTime?
            Dim Risultato As DateTime
            If IsNothing(Valore) OrElse IsDBNull(Valore) Then Return Nothing
            If TypeOf Valore Is DateTime Then Return CType(Valore, DateTime)
            If DateTime.TryParse(Convert.ToString(Valore, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, Risultato) Then Return Risultato
            Return Nothing
        End Function

    End Module

    <SqliteFunction(Name:="JETLEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FunzioneLeft
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim Testo As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            ' A negative length is clamped to 0 and yields an empty string here, while Jet's Left
            ' raises an error for a negative length.
            Return Testo.Substring(0, Math.Max(0, Math.Min(Convert.ToInt32(args(1)), Testo.Length)))
        End Function
    End Class

    <SqliteFunction(Name:="JETRIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FunzioneRight
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim Testo As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Dim N As Integer = Math.Max(0, Math.Min(Convert.ToInt32(args(1)), Testo.Length))
            Return Testo.Substring(Testo.Length - N)
        End Function
    End Class

    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FunzioneYear
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim D As DateTime? = JetSql.Data(args(0))
            Return If(D.HasValue, CObj(D.Value.Year), DBNull.Value)
        End Function
    End Class

    <SqliteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FunzioneMonth
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim D As DateTime? = JetSql.Data(args(0))
            Return If(D.HasValue, CObj(D.Value.Month), DBNull.Value)
        End Function
    End Class

    <SqliteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FunzioneDay
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim D As DateTime? = JetSql.Data(args(0))
            Return If(D.HasValue, CObj(D.Value.Day), DBNull.Value)
        End Function
    End Class

End Namespace
