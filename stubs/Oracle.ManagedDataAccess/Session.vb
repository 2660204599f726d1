' Stands in for an Oracle server session: database file, logon, current schema, running statements over SQLite.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    ' A materialized result: column names and .NET types and rows, or the number of rows changed.
    Friend Class ResultRows
        Public Names As New List(Of String), Types As New List(Of Type), Rows As New List(Of Object()), Affected As Integer = -1
    End Class

    Friend Class OracleSession
        Implements IDisposable
        <ThreadStatic> Friend Shared Current As OracleSession
        Friend ReadOnly Property Db As SqliteConnection
        Friend ReadOnly Property DatabaseName As String
        Friend ReadOnly Property UserName As String
        Friend Property CurrentSchema As String
        Friend CurrVals As New Dictionary(Of String, Object), TxnOpen As Boolean
        Private _wrap As Integer   ' the running statement's own transaction: 1 BEGIN..COMMIT, 2 a savepoint in an OracleTransaction

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(OraFn))
            SqliteFunction.RegisterFunction(GetType(OraListAgg))
        End Sub

        Friend Sub New(dataSource As String, user As String, password As String)
            DatabaseName = ResolveName(If(dataSource, "").Trim())
            Dim dir = Environment.GetEnvironmentVariable("ORACLE_STANDIN_DATA")
            If String.IsNullOrEmpty(dir) Then dir = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".oracle-standin")
            Directory.CreateDirectory(dir)
            Db = New SqliteConnection("Data Source=" & Path.Combine(dir, DatabaseName & ".db") & ";Journal Mode=WAL")
            Db.Open()
            Try
                Exec("PRAGMA busy_timeout=20000; PRAGMA case_sensitive_like=ON; PRAGMA foreign_keys=ON; CREATE TABLE IF NOT EXISTS STANDIN_USERS(USERNAME TEXT PRIMARY KEY, PASSWORD TEXT)")
                Catalog.EnsureDictionary(Db)
                Dim u = If(user, "").Trim()
                u = If(u.Length > 1 AndAlso u.StartsWith("""") AndAlso u.EndsWith(""""), u.Trim(""""c), u.ToUpperInvariant())
                Dim pw = If(u = "", Nothing, Scalar("SELECT PASSWORD FROM STANDIN_USERS WHERE USERNAME = @p0", u))
                ' A user unknown to the database is created at its first logon, with that password.
                If u = "" OrElse String.IsNullOrEmpty(password) OrElse (pw IsNot Nothing AndAlso CStr(pw) <> password) Then Throw Ora(1017, "invalid username/password; logon denied")
                ' Oracle rejects a logon by an unknown user with ORA-01017. This insert instead
                ' registers the name with the given password, so any first logon succeeds and
                ' creates the user.
                If pw Is Nothing Then Scalar("INSERT INTO STANDIN_USERS VALUES (@p0, @p1)", u, password)
                UserName = u : CurrentSchema = u
            Catch
                Db.Dispose() : Throw
            End Try
        End Sub

        ' Data Source: an alias of tnsnames.ora in TNS_ADMIN, or a (DESCRIPTION=...) naming its SERVICE_NAME or SID.
        Shared Function ResolveName(ds As String) As String
            Dim f = Path.Combine(If(Environment.GetEnvironmentVariable("TNS_ADMIN"), ""), "tnsnames.ora")
            If ds <> "" AndAlso Not ds.StartsWith("(") AndAlso File.Exists(f) Then
                Dim txt = Regex.Replace(File.ReadAllText(f), "#[^\n]*", ""), depth = 0, start = 0
                For i = 0 To txt.Length - 1
                    If txt(i) = "("c AndAlso depth = 0 Then
                        Dim names = txt.Substring(start, i - start).Trim().TrimEnd("="c).Split(","c).Select(Function(n) n.Trim())
                        If names.Any(Function(n) String.Equals(n, ds, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(n.Split("."c)(0), ds, StringComparison.OrdinalIgnoreCase)) Then ds = txt.Substring(i) : Exit For
                    End If
                    depth += If(txt(i) = "("c, 1, If(txt(i) = ")"c, -1, 0))
                    If txt(i) = ")"c AndAlso depth = 0 Then start = i + 1
                Next
            End If
            Dim m = Regex.Match(ds, "^\(.*?\(\s*(SERVICE_NAME|SID)\s*=\s*([^)\s]+)\s*\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then Return m.Groups(2).Value.ToUpperInvariant()
            ' An EZ Connect data source such as host:port/service is not matched here, because the
            ' pattern needs a leading parenthesis and tnsnames.ora holds no such alias. It
            ' therefore ends in ORA-12154, although ODP.NET accepts that form directly.
            Throw Ora(12154, "TNS:could not resolve the connect identifier specified")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If TxnOpen Then Exec("ROLLBACK")
            Catch
            End Try
            Db.Dispose()
        End Sub

        Friend Sub Exec(sql As String)
            Using c = Db.CreateCommand() : c.CommandText = sql : c.ExecuteNonQuery() : End Using
        End Sub

        Friend Function Scalar(sql As String, ParamArray args() As Object) As Object
            Using c = Cmd(sql, args.Select(AddressOf SqliteWriter.Norm).ToList())
                Dim r = c.ExecuteScalar()
                Return If(TypeOf r Is DBNull, Nothing, r)
            End Using
        End Function

        Friend Function ObjExists(name As String) As Boolean
            Return Scalar("SELECT 1 FROM sqlite_master WHERE type IN ('table','view') AND name = @p0 COLLATE NOCASE", name) IsNot Nothing
        End Function

        Friend Function Columns(table As String) As HashSet(Of String)
            If table.StartsWith("(") Then Return New HashSet(Of String) From {"DUMMY"}
            Return New HashSet(Of String)(Query("SELECT name FROM pragma_table_info(@p0)", New List(Of Object) From {table.Trim("["c, "]"c)}, "S").Rows.Select(Function(r) CStr(r(0))), StringComparer.OrdinalIgnoreCase)
        End Function

        ' Oracle SELECT/DML -> SQLite for this session, with no binds (for view texts and column defaults).
        Function TranslateSql(oracleSql As String) As String
            Dim em As New SqliteWriter(Me, Nothing)
            Return em.Stmt(New SqlParser(Lexer.Lex(oracleSql)).Stmt())
        End Function

        ' Runs a command's statement; outside an OracleTransaction each statement commits (ODP.NET's autocommit).
        Friend Function Run(c As OracleCommand) As ResultRows
            Dim prev = Current : Current = Me
            Try
                If c.CommandType = CommandType.StoredProcedure Then Return Wrapped(Function() Plsql.CallProc(Me, c))
                Dim text = c.CommandText.Trim(), toks = Lexer.Lex(text), w = toks(0).T
                If w = "BEGIN" OrElse w = "DECLARE" Then Return Wrapped(Function() Plsql.RunBlock(Me, toks, New CmdResolver(c, toks, True), c.Parameters))
                Dim r = New CmdResolver(c, toks, False)
                If w = "SELECT" OrElse w = "WITH" Then Return RunSql(text, r, toks)
                Return Wrapped(Function() RunSql(text, r, toks))
            Finally
                Current = prev
            End Try
        End Function

        Function Wrapped(f As Func(Of ResultRows)) As ResultRows
            Dim mode = If(TxnOpen, 2, 1), old = _wrap
            Exec(If(mode = 1, "BEGIN IMMEDIATE", "SAVEPOINT ora_stmt"))
            _wrap = mode
            Try
                Dim r = f()
                Exec(If(mode = 1, "COMMIT", "RELEASE ora_stmt"))
                Return r
            Catch ex As Exception
                ' ORA-24344 (unit created with compilation errors) keeps what the DDL stored.
                Dim keep = TypeOf ex Is OracleException AndAlso DirectCast(ex, OracleException).Number = 24344
                Try
                    Exec(If(keep, If(mode = 1, "COMMIT", "RELEASE ora_stmt"), If(mode = 1, "ROLLBACK", "ROLLBACK TO ora_stmt; RELEASE ora_stmt")))
                Catch
                End Try
                Throw
            Finally
                _wrap = old
            End Try
        End Function

        ' COMMIT / ROLLBACK issued from PL/SQL.
        Friend Sub EndTxn(commit As Boolean)
            If _wrap = 0 Then Return
            Exec(If(commit, "COMMIT", "ROLLBACK") & "; BEGIN IMMEDIATE" & If(_wrap = 2, "; SAVEPOINT ora_stmt", ""))
        End Sub

        ' One SQL statement (not PL/SQL): DDL goes to Catalog; ALTER SESSION SET CURRENT_SCHEMA; else SELECT/DML.
        Friend Function RunSql(text As String, r As Resolver, Optional toks As List(Of Token) = Nothing) As ResultRows
            If Catalog.TryExecuteDdl(Me, text) Then Return New ResultRows
            If text.TrimEnd().EndsWith(";") Then Throw Ora(911, "invalid character")
            toks = If(toks, Lexer.Lex(text))
            If toks(0).T = "ALTER" AndAlso toks(1).T = "SESSION" Then
                If toks(3).T = "CURRENT_SCHEMA" Then
                    Dim s = toks(5).T
                    If toks(4).T <> "=" OrElse (toks(5).K <> "I"c AndAlso toks(5).K <> "Q"c) OrElse toks(6).K <> "E"c Then Throw Ora(922, "missing or invalid option")
                    If Scalar("SELECT 1 FROM STANDIN_USERS WHERE USERNAME = @p0 UNION SELECT 1 FROM ALL_OBJECTS WHERE OWNER = @p0", s) Is Nothing Then Throw Ora(1435, "user does not exist")
                    CurrentSchema = s
                End If
                ' Any ALTER SESSION clause other than CURRENT_SCHEMA is accepted and silently
                ' ignored. Oracle would apply it, so settings such as NLS_DATE_FORMAT have no
                ' effect on later statements here.
                Return New ResultRows
            End If
            Dim p As New SqlParser(toks), st = p.Stmt()
            If p.Pk().K <> "E"c Then Throw p.Bad()
            Return RunSt(st, r)
        End Function

        Friend Function RunSt(st As SqlStatement, r As Resolver, Optional schema As String = Nothing) As ResultRows
            Dim em As New SqliteWriter(Me, r, schema), sql = em.Stmt(st)
            If st.K = "SELECT" Then Return Query(sql, em.Prm, em.Hints)
            Try
                Using c = Cmd(sql, em.Prm) : Return New ResultRows With {.Affected = c.ExecuteNonQuery()} : End Using
            Catch ex As SqliteException
                Throw Map(ex)
            End Try
        End Function

        Function Cmd(sql As String, prm As List(Of Object)) As SqliteCommand
            Dim c = Db.CreateCommand()
            c.CommandText = sql
            For i = 0 To prm.Count - 1 : c.Parameters.AddWithValue("@p" & i, prm(i)) : Next
            Return c
        End Function

        ' Reads all rows; each column gets one .NET type from its declared type, else the hint, else its values.
        Friend Function Query(sql As String, prm As List(Of Object), hints As String) As ResultRows
            Dim rs As New ResultRows, decl As New List(Of String)
            Try
                Using c = Cmd(sql, prm), r = c.ExecuteReader()
                    For i = 0 To r.FieldCount - 1 : rs.Names.Add(r.GetName(i)) : decl.Add(If(r.GetDataTypeName(i), "").ToUpperInvariant()) : Next
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        For i = 0 To row.Length - 1
                            Try
                                row(i) = r.GetValue(i)
                            Catch
                                row(i) = r.GetString(i)
                            End Try
                        Next
                        rs.Rows.Add(row)
                    End While
                End Using
            Catch ex As SqliteException
                Throw Map(ex)
            End Try
            For i = 0 To rs.Names.Count - 1
                Dim d = decl(i), k = If(hints IsNot Nothing AndAlso i < hints.Length, hints(i), "?"c)
                If d <> "" Then k = If(d.Contains("DATE") OrElse d.Contains("TIME"), "D"c, If(d.Contains("CHAR") OrElse d.Contains("CLOB") OrElse d.Contains("TEXT") OrElse d = "LONG", "S"c, "N"c))
                rs.Types.Add(OracleFunctions.NormColumn(rs.Rows, i, k))
            Next
            Return rs
        End Function

        Shared Function Map(ex As SqliteException) As OracleException
            Dim m = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim()
            Dim g = Function(p As String) Regex.Match(m, p).Groups(1).Value.ToUpperInvariant()
            If m.StartsWith("no such table") Then Return Ora(942, "table or view does not exist")
            If m.StartsWith("no such column") Then Return Ora(904, """" & g("column: (?:.*\.)?(\S+)") & """: invalid identifier")
            ' Oracle names the violated constraint as owner.constraint in ORA-00001. This message
            ' carries the table.column pair from the SQLite error text instead.
            If m.StartsWith("UNIQUE constraint") Then Return Ora(1, "unique constraint (" & g("failed: ([^.,]+\.[^.,]+)") & ") violated")
            If m.StartsWith("NOT NULL constraint") Then Return Ora(1400, "cannot insert NULL into (" & g("failed: (.*)") & ")")
            ' SQLite reports every foreign-key failure with the same text, so deleting a parent
            ' row that still has children also gives ORA-02291. Oracle raises ORA-02292 in that
            ' case and names the constraint in both messages.
            If m.StartsWith("FOREIGN KEY") Then Return Ora(2291, "integrity constraint violated - parent key not found")
            If m.StartsWith("CHECK constraint") Then Return Ora(2290, "check constraint violated")
            If m.StartsWith("no such function") Then Return Ora(904, """" & g("function: (\S+)") & """: invalid identifier")
            If m.Contains("syntax error") Then Return Ora(933, "SQL command not properly ended (" & m & ")")
            ' Oracle waits on a row lock without limit unless NOWAIT or WAIT is given. Here a lock
            ' held past the 20-second busy_timeout set at logon turns into ORA-00054.
            If m.Contains("locked") OrElse m.Contains("busy") Then Return Ora(54, "resource busy and acquire with NOWAIT specified or timeout expired")
            Return Ora(604, "error occurred at recursive SQL level 1: " & m)
        End Function
    End Class

    ' Binds of a command's text: by name with BindByName, else by position (in PL/SQL: by position of the distinct names).
    Friend Class CmdResolver
        Inherits Resolver
        ReadOnly Ps As OracleParameterCollection, ByName, Pl As Boolean, Names As New List(Of String)

        Sub New(c As OracleCommand, toks As List(Of Token), plsql As Boolean)
            Ps = c.Parameters : ByName = c.BindByName : Pl = plsql
            For Each t In toks
                If t.K = "B"c AndAlso (Not plsql OrElse Not Names.Contains(t.T)) Then Names.Add(t.T)
            Next
        End Sub

        Function Param(name As String, Optional ix As Integer = -1) As OracleParameter
            Dim i = If(ByName, Ps.Find(name), If(Pl OrElse ix < 0, Names.IndexOf(name), ix))
            If i < 0 OrElse i >= Ps.Count Then Throw Ora(1008, "not all variables bound")
            Return Ps(i)
        End Function

        Overrides Function BindVal(b As Node) As Object
            Return Param(b.S, b.Ix).InValue()
        End Function
    End Class

End Namespace
