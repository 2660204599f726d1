' Stands in for an Oracle server session: database file, logon, current schema, running statements over SQLite.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    ' A materialized result: column names and .NET types, rows, or the number of rows changed.
    Friend Class Rs
        Public Names As New List(Of String), Types As New List(Of Type), Rows As New List(Of Object())
        Public Affected As Integer = -1
    End Class

    Friend Class OracleSession
        Implements IDisposable
        <ThreadStatic> Friend Shared Current As OracleSession
        Friend ReadOnly Property Db As SqliteConnection
        Friend ReadOnly Property DatabaseName As String
        Friend ReadOnly Property UserName As String
        Friend Property CurrentSchema As String
        Friend CurrVals As New Dictionary(Of String, Object)
        Friend PkgState As New Dictionary(Of String, Dictionary(Of String, PVar)), PkgKey As New Dictionary(Of String, String)
        Friend TxnOpen As Boolean      ' an OracleTransaction is active
        Private _wrap As Integer       ' 1 = statement runs in its own BEGIN..COMMIT, 2 = in a savepoint

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(OraFn))
            SqliteFunction.RegisterFunction(GetType(OraListAgg))
        End Sub

        Friend Sub New(dataSource As String, user As String, password As String)
            DatabaseName = ResolveName(If(dataSource, ""))
            Dim dir = Environment.GetEnvironmentVariable("ORACLE_STANDIN_DATA")
            If String.IsNullOrEmpty(dir) Then dir = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".oracle-standin")
            Directory.CreateDirectory(dir)
            Db = New SqliteConnection("Data Source=" & Path.Combine(dir, DatabaseName & ".db") & ";Journal Mode=WAL")
            Db.Open()
            Try
                Exec("PRAGMA busy_timeout=20000; PRAGMA case_sensitive_like=ON; PRAGMA foreign_keys=ON")
                Catalog.EnsureDictionary(Db)
                Exec("CREATE TABLE IF NOT EXISTS STANDIN_USERS(USERNAME TEXT PRIMARY KEY, PASSWORD TEXT)")
                Dim u = If(user, "").Trim()
                u = If(u.StartsWith("""") AndAlso u.EndsWith("""") AndAlso u.Length > 1, u.Trim(""""c), u.ToUpperInvariant())
                If u = "" OrElse String.IsNullOrEmpty(password) Then Throw New OracleException(1017, "invalid username/password; logon denied")
                Dim pw = Scalar("SELECT PASSWORD FROM STANDIN_USERS WHERE USERNAME = @p0", u)
                If pw Is Nothing Then
                    Scalar("INSERT INTO STANDIN_USERS VALUES (@p0, @p1)", u, password)
                ElseIf CStr(pw) <> password Then
                    Throw New OracleException(1017, "invalid username/password; logon denied")
                End If
                UserName = u : CurrentSchema = u
            Catch
                Db.Dispose() : Throw
            End Try
        End Sub

        Shared Function ResolveName(ds As String) As String
            ds = ds.Trim()
            If Not ds.StartsWith("(") Then
                Dim dir = Environment.GetEnvironmentVariable("TNS_ADMIN"), f = If(dir Is Nothing, Nothing, Path.Combine(dir, "tnsnames.ora"))
                If ds <> "" AndAlso f IsNot Nothing AndAlso File.Exists(f) Then
                    Dim txt = Regex.Replace(File.ReadAllText(f), "#[^\n]*", ""), i = 0, depth = 0, aliasStart = 0
                    For i = 0 To txt.Length - 1
                        If txt(i) = "("c Then
                            If depth = 0 Then
                                Dim names = txt.Substring(aliasStart, i - aliasStart).Trim().TrimEnd("="c)
                                Dim j = i, d = 0
                                Do
                                    If txt(j) = "("c Then d += 1
                                    If txt(j) = ")"c Then d -= 1
                                    j += 1
                                Loop While d > 0 AndAlso j < txt.Length
                                If names.Split(","c).Any(Function(n) String.Equals(n.Trim(), ds, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(n.Trim().Split("."c)(0), ds, StringComparison.OrdinalIgnoreCase)) Then
                                    ds = txt.Substring(i, j - i) : Exit For
                                End If
                            End If
                            depth += 1
                        ElseIf txt(i) = ")"c Then
                            depth -= 1 : If depth = 0 Then aliasStart = i + 1
                        End If
                    Next
                End If
            End If
            If ds.StartsWith("(") Then
                Dim m = Regex.Match(ds, "\(\s*(SERVICE_NAME|SID)\s*=\s*([^)\s]+)\s*\)", RegexOptions.IgnoreCase)
                If m.Success Then Return m.Groups(2).Value.ToUpperInvariant()
            End If
            Throw New OracleException(12154, "TNS:could not resolve the connect identifier specified")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If TxnOpen Then Exec("ROLLBACK")
            Catch
            End Try
            Db.Dispose()
        End Sub

        ' ---- raw SQLite helpers ----
        Friend Sub Exec(sql As String)
            Using c = Db.CreateCommand() : c.CommandText = sql : c.ExecuteNonQuery() : End Using
        End Sub

        Friend Function Scalar(sql As String, ParamArray args() As Object) As Object
            Using c = Db.CreateCommand()
                c.CommandText = sql
                For i = 0 To args.Length - 1 : c.Parameters.AddWithValue("@p" & i, Em.Norm(args(i))) : Next
                Dim r = c.ExecuteScalar()
                Return If(TypeOf r Is DBNull, Nothing, r)
            End Using
        End Function

        Friend Function ObjExists(name As String) As Boolean
            Return Scalar("SELECT 1 FROM sqlite_master WHERE type IN ('table','view') AND name = @p0 COLLATE NOCASE", name) IsNot Nothing
        End Function

        Friend Function Columns(sqliteName As String) As HashSet(Of String)
            Dim hs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If sqliteName.StartsWith("(") Then hs.Add("DUMMY") : Return hs
            Using c = Db.CreateCommand()
                c.CommandText = "PRAGMA table_info(" & sqliteName & ")"
                Using r = c.ExecuteReader()
                    While r.Read() : hs.Add(CStr(r.GetValue(1))) : End While
                End Using
            End Using
            Return hs
        End Function

        ' Stored function called from SQL: returns "OWNER.PACKAGE.NAME" (package may be empty) or Nothing.
        Friend Function FindFunction(nm As List(Of String), schema As String) As String
            Dim u = Plsql.FindUnit(Me, nm, schema)
            Return If(u Is Nothing, Nothing, u.Item1 & "." & u.Item2 & "." & nm.Last)
        End Function

        ' Oracle SELECT/DML -> SQLite for this session, with no binds (for view texts and column defaults).
        Function TranslateSql(oracleSql As String) As String
            Dim em As New Em(Me, Nothing)
            Dim sql = em.Stmt(New SqlParser(Lexer.Lex(oracleSql)).Stmt())
            If em.Prm.Count > 0 Then Throw New OracleException(1027, "bind variables not allowed for data definition operations")
            Return sql
        End Function

        ' ---- statement runner ----
        Friend Function Run(cmd As OracleCommand) As Rs
            Dim prev = Current : Current = Me
            Try
                If cmd.CommandType = CommandType.StoredProcedure Then Return Wrapped(Function() Plsql.CallProc(Me, cmd))
                Dim text = cmd.CommandText.Trim()
                Dim toks = Lexer.Lex(text)
                If toks(0).K = "I"c AndAlso (toks(0).T = "BEGIN" OrElse toks(0).T = "DECLARE") Then
                    Return Wrapped(Function() Plsql.RunBlock(Me, text, toks, New CmdResolver(cmd, toks, True), cmd.Parameters))
                End If
                If toks(0).K = "I"c AndAlso (toks(0).T = "SELECT" OrElse toks(0).T = "WITH") Then Return RunSql(text, toks, New CmdResolver(cmd, toks, False))
                Return Wrapped(Function() RunSql(text, toks, New CmdResolver(cmd, toks, False)))
            Finally
                Current = prev
            End Try
        End Function

        Function Wrapped(f As Func(Of Rs)) As Rs
            Dim mode = If(TxnOpen, 2, 1)
            Exec(If(mode = 1, "BEGIN IMMEDIATE", "SAVEPOINT ora_stmt"))
            Dim old = _wrap : _wrap = mode
            Try
                Dim r = f()
                Exec(If(mode = 1, "COMMIT", "RELEASE ora_stmt"))
                Return r
            Catch ex As Exception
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
            Exec(If(commit, "COMMIT", "ROLLBACK"))
            Exec("BEGIN IMMEDIATE" & If(_wrap = 2, "; SAVEPOINT ora_stmt", ""))
        End Sub

        ' Runs one SQL statement (not PL/SQL) given as text, with binds from the resolver.
        Friend Function RunSql(text As String, toks As List(Of Tk), r As Resolver) As Rs
            If Catalog.TryExecuteDdl(Me, text) Then Return New Rs
            If text.TrimEnd().EndsWith(";") Then Throw New OracleException(911, "invalid character")
            Dim t0 = toks(0).T, t1 = toks(1).T
            If t0 = "ALTER" AndAlso t1 = "SESSION" Then
                If toks(2).T = "SET" AndAlso toks(3).T = "CURRENT_SCHEMA" AndAlso toks(4).T = "=" Then
                    Dim s = toks(5).T
                    If Not (toks(5).K = "I"c OrElse toks(5).K = "Q"c) OrElse toks(6).K <> "E"c Then Throw New OracleException(922, "missing or invalid option")
                    If Scalar("SELECT 1 FROM STANDIN_USERS WHERE USERNAME = @p0", s) Is Nothing AndAlso Scalar("SELECT 1 FROM sqlite_master WHERE name LIKE @p0", s & ".%") Is Nothing Then
                        Throw New OracleException(1435, "user does not exist")
                    End If
                    CurrentSchema = s
                End If
                Return New Rs
            End If
            If t0 = "TRUNCATE" AndAlso t1 = "TABLE" Then toks = Lexer.Lex("DELETE FROM " & text.Substring(text.IndexOf("TABLE", StringComparison.OrdinalIgnoreCase) + 5))
            Dim p As New SqlParser(toks), st = p.Stmt()
            If p.Pk().K <> "E"c Then Throw p.Bad()
            Return RunSt(st, r)
        End Function

        Friend Function RunSt(st As St, r As Resolver, Optional schema As String = Nothing) As Rs
            Dim em As New Em(Me, r)
            If schema IsNot Nothing Then em.Schema = schema
            Dim sql = em.Stmt(st)
            If st.K = "SELECT" OrElse st.RetE IsNot Nothing Then Return Query(sql, em.Prm, em.Hints)
            Return New Rs With {.Affected = NonQuery(sql, em.Prm)}
        End Function

        Function Cmd(sql As String, prm As List(Of Object)) As SqliteCommand
            Dim c = Db.CreateCommand()
            c.CommandText = sql
            For i = 0 To prm.Count - 1 : c.Parameters.AddWithValue("@p" & i, prm(i)) : Next
            Return c
        End Function

        Friend Function NonQuery(sql As String, prm As List(Of Object)) As Integer
            Try
                Using c = Cmd(sql, prm) : Return c.ExecuteNonQuery() : End Using
            Catch ex As SqliteException
                Throw Map(ex)
            End Try
        End Function

        Friend Function Query(sql As String, prm As List(Of Object), hints As String) As Rs
            Dim rs As New Rs, decl As New List(Of String)
            Try
                Using c = Cmd(sql, prm)
                    Using r = c.ExecuteReader()
                        For i = 0 To r.FieldCount - 1
                            rs.Names.Add(r.GetName(i)) : decl.Add(If(r.GetDataTypeName(i), "").ToUpperInvariant())
                        Next
                        While r.Read()
                            Dim row(r.FieldCount - 1) As Object
                            For i = 0 To row.Length - 1
                                Try
                                    row(i) = r.GetValue(i)
                                Catch
                                    Try
                                        row(i) = r.GetString(i)
                                    Catch
                                        row(i) = DBNull.Value
                                    End Try
                                End Try
                            Next
                            rs.Rows.Add(row)
                        End While
                        rs.Affected = r.RecordsAffected
                    End Using
                End Using
            Catch ex As SqliteException
                Throw Map(ex)
            End Try
            For i = 0 To rs.Names.Count - 1
                Dim d = decl(i), k = If(hints IsNot Nothing AndAlso i < hints.Length, hints(i), "?"c)
                If d.Contains("DATE") OrElse d.Contains("TIME") Then
                    k = "D"c
                ElseIf d.Contains("CHAR") OrElse d.Contains("CLOB") OrElse d.Contains("TEXT") OrElse d = "LONG" Then
                    k = "S"c
                ElseIf d <> "" Then
                    k = "N"c
                End If
                rs.Types.Add(F.NormColumn(rs.Rows, i, k))
            Next
            Return rs
        End Function

        Shared Function Map(ex As SqliteException) As OracleException
            Dim m = ex.Message.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim()
            Dim g = Function(p As String) Regex.Match(m, p).Groups(1).Value
            If m.StartsWith("no such table") Then Return New OracleException(942, "table or view does not exist")
            If m.StartsWith("no such column") Then Return New OracleException(904, """" & g("column: (?:.*\.)?(\S+)").ToUpperInvariant() & """: invalid identifier")
            If m.StartsWith("UNIQUE constraint") Then Return New OracleException(1, "unique constraint (" & g("failed: ([^.,]+\.[^.,]+)") & ") violated")
            If m.StartsWith("NOT NULL constraint") Then Return New OracleException(1400, "cannot insert NULL into (" & g("failed: (.*)") & ")")
            If m.StartsWith("FOREIGN KEY") Then Return New OracleException(2291, "integrity constraint violated - parent key not found")
            If m.StartsWith("CHECK constraint") Then Return New OracleException(2290, "check constraint violated")
            If m.Contains("syntax error") OrElse m.StartsWith("near") Then Return New OracleException(933, "SQL command not properly ended (" & m & ")")
            If m.StartsWith("no such function") Then Return New OracleException(904, """" & g("function: (\S+)").ToUpperInvariant() & """: invalid identifier")
            If m.Contains("locked") OrElse m.Contains("busy") Then Return New OracleException(54, "resource busy and acquire with NOWAIT specified or timeout expired")
            Return New OracleException(604, "error occurred at recursive SQL level 1: " & m)
        End Function
    End Class

    ' Binds of a command's text: by name when BindByName, else by position (for PL/SQL: by distinct name).
    Friend Class CmdResolver
        Inherits Resolver
        ReadOnly Ps As OracleParameterCollection, ByName, Pl As Boolean, Names As New List(Of String)

        Sub New(cmd As OracleCommand, toks As List(Of Tk), plsql As Boolean)
            Ps = cmd.Parameters : ByName = cmd.BindByName : Pl = plsql
            For Each t In toks
                If t.K = "B"c AndAlso (Not plsql OrElse Not Names.Contains(t.T)) Then Names.Add(t.T)
            Next
        End Sub

        Function Param(b As Nd) As OracleParameter
            Dim i = If(ByName, Ps.Find(b.S), If(Pl, Names.IndexOf(b.S), b.Ix))
            If i < 0 OrElse i >= Ps.Count Then Throw New OracleException(1008, "not all variables bound")
            Return Ps(i)
        End Function

        Overrides Function BindVal(b As Nd) As Object
            Return Param(b).InValue()
        End Function
    End Class

End Namespace
