' Stands in for the Oracle data dictionary (ALL_* views) and the DDL that keeps it true, over SQLite.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    Friend Module Catalog
        Private Class KTok
            Public T As String, K As Char, P As Integer, E As Integer ' text (identifiers upper-cased), kind I/Q/S/N/P, start, end
        End Class
        ' Object types sharing one namespace in a schema.
        Private Const NS As String = "'TABLE','VIEW','SEQUENCE','PACKAGE','PROCEDURE','FUNCTION','SYNONYM','TYPE'"
        <ThreadStatic> Private Warn As Boolean
        Private ReadOnly DdlHead As New Regex("^(\s|--[^\n]*\n|/\*.*?\*/)*(CREATE|DROP|ALTER|GRANT|REVOKE|COMMENT)\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Const DictSql As String = "
CREATE TABLE IF NOT EXISTS STANDIN_SEQUENCES(OWNER TEXT, SEQUENCE_NAME TEXT, LAST_NUMBER INTEGER, INCREMENT_BY INTEGER);
CREATE TABLE IF NOT EXISTS ALL_OBJECTS(OWNER TEXT, OBJECT_NAME TEXT, OBJECT_ID INTEGER PRIMARY KEY AUTOINCREMENT, OBJECT_TYPE TEXT, CREATED DATE, LAST_DDL_TIME DATE, STATUS TEXT, TEMPORARY TEXT);
INSERT INTO sqlite_sequence(name, seq) SELECT 'ALL_OBJECTS', 73000 WHERE NOT EXISTS (SELECT 1 FROM sqlite_sequence WHERE name = 'ALL_OBJECTS');
CREATE TABLE IF NOT EXISTS ALL_SOURCE(OWNER TEXT, NAME TEXT, TYPE TEXT, LINE INTEGER, TEXT TEXT);
CREATE TABLE IF NOT EXISTS ALL_VIEWS(OWNER TEXT, VIEW_NAME TEXT, TEXT_LENGTH INTEGER, TEXT TEXT);
CREATE TABLE IF NOT EXISTS ALL_TABLES(OWNER TEXT, TABLE_NAME TEXT, TABLESPACE_NAME TEXT, STATUS TEXT, TEMPORARY TEXT, DURATION TEXT);
CREATE TABLE IF NOT EXISTS ALL_TAB_COLS(OWNER TEXT, TABLE_NAME TEXT, COLUMN_NAME TEXT, DATA_TYPE TEXT, DATA_LENGTH INTEGER, DATA_PRECISION INTEGER, DATA_SCALE INTEGER, NULLABLE TEXT, COLUMN_ID INTEGER, DATA_DEFAULT TEXT);
CREATE VIEW IF NOT EXISTS ALL_TAB_COLUMNS AS SELECT * FROM ALL_TAB_COLS;
CREATE TABLE IF NOT EXISTS ALL_CONSTRAINTS(OWNER TEXT, CONSTRAINT_NAME TEXT, CONSTRAINT_TYPE TEXT, TABLE_NAME TEXT, SEARCH_CONDITION TEXT, R_OWNER TEXT, R_CONSTRAINT_NAME TEXT, DELETE_RULE TEXT, STATUS TEXT, INDEX_NAME TEXT, GENERATED TEXT);
CREATE TABLE IF NOT EXISTS ALL_CONS_COLUMNS(OWNER TEXT, CONSTRAINT_NAME TEXT, TABLE_NAME TEXT, COLUMN_NAME TEXT, POSITION INTEGER);
CREATE TABLE IF NOT EXISTS ALL_TAB_PRIVS(GRANTOR TEXT, GRANTEE TEXT, TABLE_SCHEMA TEXT, TABLE_NAME TEXT, PRIVILEGE TEXT, GRANTABLE TEXT, HIERARCHY TEXT, TYPE TEXT);
CREATE TABLE IF NOT EXISTS ALL_ERRORS(OWNER TEXT, NAME TEXT, TYPE TEXT, SEQUENCE INTEGER, LINE INTEGER, POSITION INTEGER, TEXT TEXT, ATTRIBUTE TEXT, MESSAGE_NUMBER INTEGER);
CREATE TABLE IF NOT EXISTS ALL_DEPENDENCIES(OWNER TEXT, NAME TEXT, TYPE TEXT, REFERENCED_OWNER TEXT, REFERENCED_NAME TEXT, REFERENCED_TYPE TEXT, REFERENCED_LINK_NAME TEXT, DEPENDENCY_TYPE TEXT);
CREATE TABLE IF NOT EXISTS ALL_ARGUMENTS(OWNER TEXT, OBJECT_NAME TEXT, PACKAGE_NAME TEXT, OBJECT_ID INTEGER, OVERLOAD TEXT, SUBPROGRAM_ID INTEGER, ARGUMENT_NAME TEXT, POSITION INTEGER, SEQUENCE INTEGER, DATA_LEVEL INTEGER, DATA_TYPE TEXT, DEFAULTED TEXT, IN_OUT TEXT, TYPE_OWNER TEXT, TYPE_NAME TEXT, TYPE_SUBNAME TEXT, PLS_TYPE TEXT);"

        Sub EnsureDictionary(db As SqliteConnection)
            If Sc(db, "SELECT 1 FROM sqlite_master WHERE name = 'ALL_ARGUMENTS'") Is Nothing Then Ex(db, DictSql)
        End Sub

        ' Runs a DDL statement and keeps the dictionary true; False for anything that is not DDL handled here.
        Function TryExecuteDdl(s As OracleSession, sql As String) As Boolean
            If Not DdlHead.IsMatch(sql) Then Return False
            Dim t = Lex(sql), db = s.Db, k1 = W(t, 1)
            ' ALTER on any other object type, such as SEQUENCE, INDEX or USER, returns False and
            ' is not handled by this module, whereas Oracle's ALTER also covers those objects.
            If W(t, 0) = "ALTER" AndAlso Not Among(k1, "TABLE|PACKAGE|PROCEDURE|FUNCTION|VIEW") Then Return False
            Dim unit = W(t, 0) = "CREATE" AndAlso t.Take(6).Any(Function(x) x.T = "PACKAGE" OrElse x.T = "PROCEDURE" OrElse x.T = "FUNCTION")
            If Not unit AndAlso t(t.Count - 1).T = ";" Then Throw New OracleException(911, "invalid character")
            EnsureDictionary(db)
            Warn = False
            Dim done As Boolean
            ' Oracle commits the open transaction before and after each DDL statement. Here the
            ' statement only runs inside a savepoint, so DML still pending in the session stays
            ' uncommitted, and a failing DDL is rolled back alone.
            Ex(db, "SAVEPOINT standin_ddl")
            Try
                Select Case W(t, 0)
                    Case "CREATE" : done = DoCreate(s, sql, t)
                    Case "DROP" : done = DoDrop(s, t)
                    Case "ALTER" : done = If(k1 = "TABLE", AlterTable(s, sql, t), AlterCompile(s, t))
                    Case "GRANT", "REVOKE" : done = DoGrant(s, t)
                    ' COMMENT ON only checks that the table or view exists. The comment text is
                    ' not kept anywhere, while Oracle stores it and shows it in ALL_TAB_COMMENTS
                    ' and ALL_COL_COMMENTS.
                    Case "COMMENT"
                        Dim i = 3, p As New List(Of String) From {t(i).T}
                        While W(t, i + 1) = "." : p.Add(t(i + 2).T) : i += 2 : End While
                        If W(t, 2) = "COLUMN" Then p.RemoveAt(p.Count - 1)
                        Dim nm = If(p.Count > 1, {p(0), p(1)}, {s.CurrentSchema, p(0)})
                        If Obj(db, nm(0), nm(1), "'TABLE','VIEW'") Is Nothing Then Throw E942()
                        done = True
                End Select
                Ex(db, "RELEASE standin_ddl")
            Catch x As Exception
                Ex(db, "ROLLBACK TO standin_ddl") : Ex(db, "RELEASE standin_ddl")
                If TypeOf x Is OracleException Then Throw
                Throw SqlErr(x)
            End Try
            If Warn Then Throw New OracleException(24344, "success with compilation error")
            Return done
        End Function

        Private Function Cm(db As SqliteConnection, sql As String, a() As Object) As SqliteCommand
            Dim c = db.CreateCommand()
            c.CommandText = sql
            For Each v In a : c.Parameters.Add(New SqliteParameter() With {.Value = If(v, DBNull.Value)}) : Next
            Return c
        End Function
        Private Sub Ex(db As SqliteConnection, sql As String, ParamArray a() As Object)
            Using c = Cm(db, sql, a) : c.ExecuteNonQuery() : End Using
        End Sub
        Private Function Sc(db As SqliteConnection, sql As String, ParamArray a() As Object) As Object
            Using c = Cm(db, sql, a)
                Dim r = c.ExecuteScalar()
                Return If(IsDBNull(r), Nothing, r)
            End Using
        End Function
        Private Function Rows(db As SqliteConnection, sql As String, ParamArray a() As Object) As List(Of Object())
            Dim l As New List(Of Object())
            Using c = Cm(db, sql, a), r = c.ExecuteReader()
                While r.Read()
                    Dim v(r.FieldCount - 1) As Object
                    r.GetValues(v)
                    l.Add(v.Select(Function(x) If(IsDBNull(x), Nothing, x)).ToArray())
                End While
            End Using
            Return l
        End Function
        Private Function Now() As String
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
        Private Function Qn(nm As String()) As String
            Return """" & nm(0) & "." & nm(1) & """"
        End Function
        Private Function IsId(x As KTok) As Boolean
            Return x.K = "I"c OrElse x.K = "Q"c
        End Function
        Private Function Among(x As String, l As String) As Boolean
            Return Array.IndexOf(l.Split("|"c), x) >= 0
        End Function
        Private Function Names(l As IEnumerable(Of String)) As String
            Return " (" & String.Join(", ", l.Select(Function(x) """" & x & """")) & ")"
        End Function
        Private Function E942() As OracleException
            Return New OracleException(942, "table or view does not exist")
        End Function
        Private Function E955() As OracleException
            Return New OracleException(955, "name is already used by an existing object")
        End Function
        Private Function SqlErr(ex As Exception) As OracleException
            Dim m = ex.Message, g = Regex.Match(m, "no such column: (\S+)")
            If m.Contains("no such table") Then Return E942()
            If g.Success Then Return New OracleException(904, """" & g.Groups(1).Value.ToUpperInvariant() & """: invalid identifier")
            If m.Contains("duplicate column") Then Return New OracleException(957, "duplicate column name")
            If m.Contains("UNIQUE constraint") Then Return New OracleException(1452, "cannot CREATE UNIQUE INDEX; duplicate keys found")
            ' Any SQLite failure not matched above comes back as ORA-00604 carrying SQLite's own
            ' message, where Oracle would raise the specific error for the statement.
            Return New OracleException(604, "error occurred at recursive SQL level 1: " & m.Replace(vbCrLf, " ").Replace(vbLf, " "))
        End Function

        ' Tokens of Oracle text: comments skipped, identifiers upper-cased, quoted identifiers kept as written.
        Private Function Lex(s As String) As List(Of KTok)
            Dim r As New List(Of KTok), i = 0, n = s.Length
            While i < n
                Dim c = s(i), st = i, k = "P"c
                If Char.IsWhiteSpace(c) Then
                    i += 1 : Continue While
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                    While i < n AndAlso s(i) <> vbLf : i += 1 : End While
                    Continue While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                    Dim e = s.IndexOf("*/", i + 2)
                    i = If(e < 0, n, e + 2) : Continue While
                ElseIf Char.IsLetter(c) Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_$#".IndexOf(s(i)) >= 0) : i += 1 : End While
                    k = "I"c
                ElseIf c = """"c OrElse c = "'"c Then
                    i += 1
                    While i < n
                        If s(i) = c Then
                            If c = "'"c AndAlso i + 1 < n AndAlso s(i + 1) = "'"c Then i += 1 Else Exit While
                        End If
                        i += 1
                    End While
                    i = Math.Min(i + 1, n) : k = If(c = "'"c, "S"c, "Q"c)
                ElseIf Char.IsDigit(c) Then
                    While i < n AndAlso (Char.IsDigit(s(i)) OrElse (s(i) = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1)))) : i += 1 : End While
                    k = "N"c
                Else
                    i += If(i + 1 < n AndAlso Array.IndexOf({":=", "=>", "..", "||", "<=", ">=", "<>", "!=", "<<", ">>"}, s.Substring(i, 2)) >= 0, 2, 1)
                End If
                Dim txt = s.Substring(st, i - st)
                If k = "I"c Then txt = txt.ToUpperInvariant() Else If k = "Q"c Then txt = txt.Trim(""""c)
                r.Add(New KTok With {.T = txt, .K = k, .P = st, .E = i})
            End While
            Return r
        End Function
        ' Keyword-ish text of token i ("" past the end; quoted identifiers never match a keyword).
        Private Function W(t As List(Of KTok), i As Integer) As String
            Return If(i < t.Count AndAlso i >= 0, If(t(i).K = "Q"c, ChrW(1) & t(i).T, t(i).T), "")
        End Function
        Private Function RdName(s As OracleSession, t As List(Of KTok), ByRef i As Integer) As String()
            Dim a = t(i).T
            i += 1
            If W(t, i) = "." Then i += 2 : Return {a, t(i - 1).T}
            Return {s.CurrentSchema, a}
        End Function
        ' Index of the ")" closing the "(" at i.
        Private Function Close(t As List(Of KTok), i As Integer) As Integer
            Dim d = 0
            For j = i To t.Count - 1
                If t(j).T = "(" AndAlso t(j).K = "P"c Then d += 1
                If t(j).T = ")" AndAlso t(j).K = "P"c Then d -= 1 : If d = 0 Then Return j
            Next
            Throw New OracleException(907, "missing right parenthesis")
        End Function
        ' Token ranges between the commas of the parenthesis at i; i moves past its ")".
        Private Function Items(t As List(Of KTok), ByRef i As Integer) As List(Of Integer())
            Dim e = Close(t, i), r As New List(Of Integer()), a = i + 1, d = 0
            For j = i + 1 To e
                If t(j).K = "P"c AndAlso t(j).T = "(" Then d += 1
                If t(j).K = "P"c AndAlso t(j).T = ")" Then d -= 1
                If j = e OrElse (d = 0 AndAlso t(j).K = "P"c AndAlso t(j).T = ",") Then r.Add({a, j}) : a = j + 1
            Next
            i = e + 1
            Return r
        End Function
        Private Function NameList(t As List(Of KTok), ByRef i As Integer) As List(Of String)
            Return Items(t, i).Select(Function(r) t(r(0)).T).ToList()
        End Function
        ' {OBJECT_ID, OBJECT_TYPE, STATUS} of an object, or Nothing.
        Private Function Obj(db As SqliteConnection, owner As String, name As String, Optional types As String = NS) As Object()
            Return Rows(db, "SELECT OBJECT_ID, OBJECT_TYPE, STATUS FROM ALL_OBJECTS WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE IN (" & types & ")", owner, name).FirstOrDefault()
        End Function
        ' Adds the object or, when it exists, stamps its LAST_DDL_TIME; returns OBJECT_ID.
        Private Function Upsert(db As SqliteConnection, owner As String, name As String, type As String, Optional status As String = "VALID", Optional temp As String = "N") As Long
            Dim o = Obj(db, owner, name, "'" & type & "'")
            If o IsNot Nothing Then
                Ex(db, "UPDATE ALL_OBJECTS SET LAST_DDL_TIME = ?, STATUS = ? WHERE OBJECT_ID = ?", Now(), status, o(0))
                Return CLng(o(0))
            End If
            Ex(db, "INSERT INTO ALL_OBJECTS(OWNER, OBJECT_NAME, OBJECT_TYPE, CREATED, LAST_DDL_TIME, STATUS, TEMPORARY) VALUES (?,?,?,?,?,?,?)", owner, name, type, Now(), Now(), status, temp)
            Return CLng(Sc(db, "SELECT last_insert_rowid()"))
        End Function
        ' Marks what depends on the object INVALID, transitively.
        Private Sub Invalidate(db As SqliteConnection, o As String, n As String, k As String)
            For Each r In Rows(db, "SELECT DISTINCT d.OWNER, d.NAME, d.TYPE FROM ALL_DEPENDENCIES d JOIN ALL_OBJECTS x ON x.OWNER = d.OWNER AND x.OBJECT_NAME = d.NAME AND x.OBJECT_TYPE = d.TYPE AND x.STATUS = 'VALID' WHERE d.REFERENCED_OWNER = ? AND d.REFERENCED_NAME = ? AND d.REFERENCED_TYPE = ?", o, n, k)
                Ex(db, "UPDATE ALL_OBJECTS SET STATUS = 'INVALID' WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = ?", r(0), r(1), r(2))
                Invalidate(db, r(0), r(1), r(2))
            Next
        End Sub

        Private Function DoCreate(s As OracleSession, sql As String, t As List(Of KTok)) As Boolean
            Dim i = 1, rep = False, force = False, temp = False, uniq = False
            If W(t, 1) = "OR" AndAlso W(t, 2) = "REPLACE" Then rep = True : i = 3
            Do
                Select Case W(t, i)
                    Case "EDITIONABLE", "NONEDITIONABLE", "BITMAP", "GLOBAL"
                    Case "TEMPORARY" : temp = True
                    Case "FORCE" : force = True
                    Case "NO" : i += 1
                    Case "UNIQUE" : uniq = True
                    Case Else : Exit Do
                End Select
                i += 1
            Loop
            Select Case W(t, i)
                Case "TABLE"
                    If rep Then Throw New OracleException(922, "missing or invalid option")
                    CreateTable(s, sql, t, i + 1, temp)
                Case "VIEW" : CreateView(s, sql, t, i + 1, rep, force)
                Case "SEQUENCE" : CreateSequence(s, t, i + 1)
                Case "INDEX" : CreateIndex(s, sql, t, i + 1, uniq)
                Case "PACKAGE", "PROCEDURE", "FUNCTION" : CreateUnit(s, sql, t, i, rep)
                Case Else : Return False
            End Select
            Return True
        End Function

        Private Class Col
            Public Name, Typ, Def, Aff As String, Len, Prec, Scale As Object, NotNull As Boolean
        End Class
        Private Class Con
            Public Name, Typ, Cond, ROwner, RTable, DelRule As String, Cols As New List(Of String), RCols As New List(Of String)
        End Class

        ' Oracle column type at t(i) -> dictionary type, length, precision, scale and SQLite affinity.
        Private Sub ParseType(c As Col, t As List(Of KTok), ByRef i As Integer)
            Dim n = W(t, i), a As New List(Of Object), tz = "", ch = False
            i += 1
            If (n = "DOUBLE" AndAlso W(t, i) = "PRECISION") OrElse (n = "LONG" AndAlso W(t, i) = "RAW") Then n &= " " & W(t, i) : i += 1
            If W(t, i) = "(" Then
                Dim e = Close(t, i)
                For j = i + 1 To e - 1
                    If t(j).K = "N"c Then a.Add(CInt(t(j).T)) Else If t(j).T = "*" Then a.Add(Nothing)
                    If t(j).T = "CHAR" Then ch = True
                Next
                i = e + 1
            End If
            If n = "TIMESTAMP" AndAlso W(t, i) = "WITH" Then
                tz = If(W(t, i + 1) = "LOCAL", " WITH LOCAL TIME ZONE", " WITH TIME ZONE")
                i += If(W(t, i + 1) = "LOCAL", 4, 3)
            End If
            Dim p0 = If(a.Count > 0, a(0), Nothing), p1 = If(a.Count > 1, a(1), Nothing)
            c.Typ = n : c.Aff = "TEXT"
            Select Case n
                Case "VARCHAR2", "VARCHAR", "NVARCHAR2", "CHAR", "NCHAR"
                    If n = "VARCHAR" Then c.Typ = "VARCHAR2"
                    Dim l = If(p0, 1)
                    c.Len = If(n.StartsWith("N"), 2 * l, If(ch, 4 * l, l))
                Case "NUMBER", "DECIMAL", "NUMERIC", "INTEGER", "INT", "SMALLINT"
                    c.Typ = "NUMBER" : c.Len = 22 : c.Prec = p0 : c.Scale = If(n.StartsWith("INT") OrElse n = "SMALLINT", 0, If(p1, If(p0 IsNot Nothing, CObj(0), Nothing)))
                    If a.Count > 1 AndAlso p0 Is Nothing Then c.Scale = p1
                    c.Aff = If(c.Scale IsNot Nothing AndAlso CInt(c.Scale) = 0, "INTEGER", "NUMERIC")
                Case "FLOAT", "REAL", "DOUBLE PRECISION"
                    c.Typ = "FLOAT" : c.Len = 22 : c.Prec = If(n = "REAL", 63, If(p0, 126)) : c.Aff = "NUMERIC"
                Case "BINARY_DOUBLE", "BINARY_FLOAT" : c.Len = If(n = "BINARY_DOUBLE", 8, 4) : c.Aff = "NUMERIC"
                Case "DATE" : c.Len = 7 : c.Aff = "DATE"
                Case "TIMESTAMP"
                    c.Scale = If(p0, 6) : c.Typ = "TIMESTAMP(" & c.Scale.ToString() & ")" & tz : c.Len = If(tz = " WITH TIME ZONE", 13, 11) : c.Aff = "TIMESTAMP"
                Case "CLOB", "NCLOB", "BLOB", "BFILE" : c.Len = 4000 : c.Aff = If(n.EndsWith("LOB") AndAlso n <> "BLOB", "TEXT", "BLOB")
                Case "RAW" : c.Len = p0 : c.Aff = "BLOB"
                Case "LONG RAW" : c.Len = 0 : c.Aff = "BLOB"
                Case "LONG" : c.Len = 0
                Case "ROWID" : c.Len = 10
                Case Else : c.Len = p0
            End Select
        End Sub

        ' A constraint, column-level (col given) or out of line; Nothing for NULL and for skipped words.
        Private Function ParseCon(s As OracleSession, sql As String, t As List(Of KTok), ByRef a As Integer, col As String) As Con
            Dim k As New Con
            If W(t, a) = "CONSTRAINT" Then k.Name = t(a + 1).T : a += 2
            Select Case W(t, a)
                Case "PRIMARY" : k.Typ = "P" : a += 2
                Case "UNIQUE" : k.Typ = "U" : a += 1
                Case "FOREIGN" : k.Typ = "R" : a += 2
                Case "REFERENCES" : k.Typ = "R"
                Case "NOT" : k.Typ = "C" : a += 2 : k.Cond = """" & col & """ IS NOT NULL" : k.Cols.Add(col) : Return k
                Case "CHECK"
                    Dim e = Close(t, a + 1)
                    k.Typ = "C" : k.Cond = sql.Substring(t(a + 2).P, t(e - 1).E - t(a + 2).P) : a = e + 1
                    If col IsNot Nothing Then k.Cols.Add(col)
                    Return k
                Case Else : a += 1 : Return Nothing
            End Select
            If W(t, a) = "(" Then k.Cols.AddRange(NameList(t, a)) Else If col IsNot Nothing Then k.Cols.Add(col)
            If k.Typ = "R" AndAlso W(t, a) = "REFERENCES" Then
                a += 1
                Dim r = RdName(s, t, a)
                k.ROwner = r(0) : k.RTable = r(1)
                If W(t, a) = "(" Then k.RCols.AddRange(NameList(t, a))
                If W(t, a) = "ON" AndAlso W(t, a + 1) = "DELETE" Then
                    k.DelRule = If(W(t, a + 2) = "CASCADE", "CASCADE", "SET NULL") : a += If(k.DelRule = "CASCADE", 3, 4)
                End If
            End If
            Return k
        End Function

        ' Column definition in tokens a..b-1; its constraints go to cons.
        Private Function ParseCol(s As OracleSession, sql As String, t As List(Of KTok), a As Integer, b As Integer, cons As List(Of Con)) As Col
            Dim c As New Col With {.Name = t(a).T}
            a += 1
            ParseType(c, t, a)
            While a < b
                If W(t, a) = "DEFAULT" Then
                    Dim e = a + 2, d = If(W(t, a + 1) = "(", 1, 0)
                    While e < b AndAlso (d > 0 OrElse Not Among(W(t, e), "CONSTRAINT|NOT|NULL|PRIMARY|UNIQUE|REFERENCES|CHECK|ENABLE"))
                        If W(t, e) = "(" Then d += 1 Else If W(t, e) = ")" Then d -= 1
                        e += 1
                    End While
                    c.Def = sql.Substring(t(a + 1).P, t(e - 1).E - t(a + 1).P) : a = e
                Else
                    Dim k = ParseCon(s, sql, t, a, c.Name)
                    If k IsNot Nothing Then cons.Add(k) : c.NotNull = c.NotNull OrElse (k.Typ = "C" AndAlso k.Cond.EndsWith(" IS NOT NULL")) OrElse k.Typ = "P"
                End If
            End While
            Return c
        End Function

        ' SQLite column definition.
        Private Function ColSql(s As OracleSession, c As Col) As String
            Dim d = ""
            If c.Def IsNot Nothing Then
                d = c.Def.Trim()
                If Not Regex.IsMatch(d, "^('([^']|'')*'|-?[0-9.]+|NULL)$", RegexOptions.IgnoreCase) Then
                    ' The expression as the engine translates it: between SELECT and the last top-level FROM, if any.
                    Dim x = s.TranslateSql("SELECT " & d & " FROM DUAL"), l = Lex(x), dp = 0, e = x.Length
                    For j = 1 To l.Count - 1
                        If l(j).T = "(" Then dp += 1 Else If l(j).T = ")" Then dp -= 1
                        If dp = 0 AndAlso W(l, j) = "FROM" Then e = l(j).P
                    Next
                    d = Regex.Replace(x.Substring(l(0).E, e - l(0).E), "\s+AS\s+(\[[^\]]*\]|""[^""]*""|\w+)\s*$", "", RegexOptions.IgnoreCase).Trim()
                End If
                d = " DEFAULT (" & d & ")"
            End If
            Return """" & c.Name & """ " & c.Aff & d & If(c.NotNull, " NOT NULL", "")
        End Function

        Private Sub AddColDict(db As SqliteConnection, nm As String(), c As Col, id As Integer)
            Ex(db, "INSERT INTO ALL_TAB_COLS(OWNER, TABLE_NAME, COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE, NULLABLE, COLUMN_ID, DATA_DEFAULT) VALUES (?,?,?,?,?,?,?,?,?,?)",
               nm(0), nm(1), c.Name, c.Typ, c.Len, c.Prec, c.Scale, If(c.NotNull, "N", "Y"), id, c.Def)
        End Sub

        ' Dictionary rows of a constraint; live adds the unique index SQLite needs on an existing table.
        Private Sub AddCon(s As OracleSession, nm As String(), k As Con, live As Boolean)
            Dim db = s.Db, gen = If(k.Name Is Nothing, "GENERATED NAME", "USER NAME"), idx As String = Nothing, rc As String = Nothing
            If k.Name Is Nothing Then k.Name = "SYS_C" & CLng(Sc(db, "SELECT IFNULL(MAX(CAST(SUBSTR(CONSTRAINT_NAME, 6) AS INTEGER)), 8000) + 1 FROM ALL_CONSTRAINTS WHERE CONSTRAINT_NAME GLOB 'SYS_C[0-9]*'")).ToString("0000000")
            If Sc(db, "SELECT 1 FROM ALL_CONSTRAINTS WHERE OWNER = ? AND CONSTRAINT_NAME = ?", nm(0), k.Name) IsNot Nothing Then Throw New OracleException(2264, "name already used by an existing constraint")
            If k.Typ = "P" AndAlso Sc(db, "SELECT 1 FROM ALL_CONSTRAINTS WHERE OWNER = ? AND TABLE_NAME = ? AND CONSTRAINT_TYPE = 'P'", nm(0), nm(1)) IsNot Nothing Then Throw New OracleException(2260, "table can have only one primary key")
            If k.Typ = "R" Then
                If Obj(db, k.ROwner, k.RTable, "'TABLE'") Is Nothing Then Throw E942()
                For Each r In Rows(db, "SELECT CONSTRAINT_NAME, CONSTRAINT_TYPE FROM ALL_CONSTRAINTS WHERE OWNER = ? AND TABLE_NAME = ? AND CONSTRAINT_TYPE IN ('P','U')", k.ROwner, k.RTable)
                    Dim cc = Rows(db, "SELECT COLUMN_NAME FROM ALL_CONS_COLUMNS WHERE OWNER = ? AND CONSTRAINT_NAME = ? ORDER BY POSITION", k.ROwner, r(0)).Select(Function(x) CStr(x(0))).ToList()
                    If (k.RCols.Count = 0 AndAlso r(1) = "P") OrElse cc.SequenceEqual(k.RCols) Then rc = r(0)
                Next
                If rc Is Nothing Then Throw New OracleException(2270, "no matching unique or primary key for this column-list")
            End If
            If k.Typ = "P" OrElse k.Typ = "U" Then
                idx = k.Name
                ' Oracle also creates an index object named after a primary or unique constraint.
                ' Here that index is made only for ALTER TABLE and never gets an ALL_OBJECTS row.
                ' For CREATE TABLE, only the SQLite table constraint enforces uniqueness.
                If live Then Ex(db, "CREATE UNIQUE INDEX " & Qn({nm(0), idx}) & " ON " & Qn(nm) & Names(k.Cols))
            End If
            If k.Typ = "P" Then Ex(db, "UPDATE ALL_TAB_COLS SET NULLABLE = 'N' WHERE OWNER = ? AND TABLE_NAME = ? AND COLUMN_NAME IN (" & String.Join(",", k.Cols.Select(Function(x) "'" & x.Replace("'", "''") & "'")) & ")", nm(0), nm(1))
            Ex(db, "INSERT INTO ALL_CONSTRAINTS VALUES (?,?,?,?,?,?,?,?,'ENABLED',?,?)", nm(0), k.Name, k.Typ, nm(1), k.Cond, If(rc Is Nothing, Nothing, k.ROwner), rc, If(k.Typ = "R", If(k.DelRule, "NO ACTION"), Nothing), idx, gen)
            For j = 0 To k.Cols.Count - 1
                Ex(db, "INSERT INTO ALL_CONS_COLUMNS VALUES (?,?,?,?,?)", nm(0), k.Name, nm(1), k.Cols(j), If(k.Typ = "C", Nothing, CObj(j + 1)))
            Next
        End Sub

        Private Sub CreateTable(s As OracleSession, sql As String, t As List(Of KTok), i As Integer, temp As Boolean)
            Dim db = s.Db, nm = RdName(s, t, i), cols As New List(Of Col), cons As New List(Of Con), dur As String = Nothing
            If Obj(db, nm(0), nm(1)) IsNot Nothing Then Throw E955()
            ' CREATE TABLE ... AS SELECT without a column list is rejected here with ORA-00906,
            ' whereas Oracle builds the table from the query.
            If W(t, i) <> "(" Then Throw New OracleException(906, "missing left parenthesis")
            For Each r In Items(t, i)
                If Among(W(t, r(0)), "CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK") Then
                    Dim a = r(0), k = ParseCon(s, sql, t, a, Nothing)
                    If k IsNot Nothing Then cons.Add(k)
                Else
                    cols.Add(ParseCol(s, sql, t, r(0), r(1), cons))
                End If
            Next
            If W(t, i) = "ON" AndAlso W(t, i + 1) = "COMMIT" Then dur = If(W(t, i + 2) = "PRESERVE", "SYS$SESSION", "SYS$TRANSACTION")
            If temp AndAlso dur Is Nothing Then dur = "SYS$TRANSACTION"
            For Each k In cons.Where(Function(x) x.Typ = "P")
                For Each c In cols.Where(Function(x) k.Cols.Contains(x.Name)) : c.NotNull = True : Next
            Next
            Dim parts = cols.Select(Function(c) ColSql(s, c)).ToList()
            ' CHECK constraints (type C) are recorded in the dictionary but not written into the
            ' SQLite table. Only NOT NULL, which ColSql emits, is enforced, while Oracle enforces
            ' every enabled check condition.
            For Each k In cons.Where(Function(x) x.Typ <> "C")
                parts.Add(If(k.Typ = "P", "PRIMARY KEY", If(k.Typ = "U", "UNIQUE", "FOREIGN KEY")) & Names(k.Cols) &
                          If(k.Typ <> "R", "", " REFERENCES " & Qn({k.ROwner, k.RTable}) & If(k.RCols.Count = 0, "", Names(k.RCols)) & If(k.DelRule Is Nothing, "", " ON DELETE " & k.DelRule)))
            Next
            Ex(db, "CREATE TABLE " & Qn(nm) & " (" & String.Join(", ", parts) & ")")
            Upsert(db, nm(0), nm(1), "TABLE", , If(temp, "Y", "N"))
            ' TABLESPACE_NAME is always USERS for permanent tables here, rather than the owner's
            ' default tablespace as in Oracle.
            Ex(db, "INSERT INTO ALL_TABLES VALUES (?,?,?,'VALID',?,?)", nm(0), nm(1), If(temp, Nothing, "USERS"), If(temp, "Y", "N"), dur)
            For j = 0 To cols.Count - 1 : AddColDict(db, nm, cols(j), j + 1) : Next
            For Each k In cons.OrderBy(Function(x) If(x.Typ = "R", 1, 0)) : AddCon(s, nm, k, False) : Next
        End Sub

        ' Dictionary column for a SQLite column of the given declared type (views, CREATE TABLE AS).
        Private Function DeclCol(name As String, decl As String) As Col
            Dim c As New Col With {.Name = name.ToUpperInvariant()}, u = decl.ToUpperInvariant()
            Dim l = Lex(If(u.StartsWith("INT"), "NUMBER(*,0)", If(u = "NUMERIC" OrElse u = "REAL", "NUMBER", If(u = "DATE" OrElse u.StartsWith("TIMESTAMP"), u, "VARCHAR2(4000)"))))
            ParseType(c, l, 0)
            Return c
        End Function

        Private Sub CreateView(s As OracleSession, sql As String, t As List(Of KTok), i As Integer, rep As Boolean, force As Boolean)
            Dim db = s.Db, nm = RdName(s, t, i), cl = ""
            If W(t, i) = "(" Then cl = Names(NameList(t, i))
            If W(t, i) <> "AS" Then Throw New OracleException(905, "missing keyword")
            Dim txt = sql.Substring(t(i + 1).P).Trim(), o = Obj(db, nm(0), nm(1))
            If o IsNot Nothing AndAlso (Not rep OrElse CStr(o(1)) <> "VIEW") Then Throw E955()
            Dim old = Sc(db, "SELECT TEXT FROM ALL_VIEWS WHERE OWNER = ? AND VIEW_NAME = ?", nm(0), nm(1))
            Ex(db, "DELETE FROM ALL_VIEWS WHERE OWNER = ? AND VIEW_NAME = ?", nm(0), nm(1))
            Ex(db, "INSERT INTO ALL_VIEWS VALUES (?,?,?,?)", nm(0), nm(1), txt.Length, txt)
            Upsert(db, nm(0), nm(1), "VIEW")
            Dim er = CompileView(s, nm(0), nm(1), cl)
            If er IsNot Nothing AndAlso Not force Then Throw er
            Warn = Warn OrElse er IsNot Nothing
            If Not txt.Equals(old) Then Invalidate(db, nm(0), nm(1), "VIEW")
        End Sub

        ' Rebuilds the SQLite view from ALL_VIEWS.TEXT; sets STATUS, ALL_ERRORS, ALL_DEPENDENCIES, view columns.
        Private Function CompileView(s As OracleSession, o As String, n As String, Optional cl As String = "") As OracleException
            Dim db = s.Db, q = Qn({o, n}), cur = s.CurrentSchema, txt = CStr(Sc(db, "SELECT TEXT FROM ALL_VIEWS WHERE OWNER = ? AND VIEW_NAME = ?", o, n))
            Dim er As OracleException = Nothing
            Ex(db, "DROP VIEW IF EXISTS " & q)
            For Each tb In {"ALL_ERRORS", "ALL_DEPENDENCIES"} : Ex(db, "DELETE FROM " & tb & " WHERE OWNER = ? AND NAME = ? AND TYPE = 'VIEW'", o, n) : Next
            Ex(db, "DELETE FROM ALL_TAB_COLS WHERE OWNER = ? AND TABLE_NAME = ?", o, n)
            Try
                s.CurrentSchema = o
                Ex(db, "CREATE VIEW " & q & cl & " AS " & s.TranslateSql(txt))
                Rows(db, "SELECT * FROM " & q & " LIMIT 0")
                Dim j = 0
                For Each r In Rows(db, "PRAGMA table_info(" & q & ")")
                    j += 1 : AddColDict(db, {o, n}, DeclCol(CStr(r(1)), CStr(If(r(2), ""))), j)
                Next
            Catch x As Exception
                er = If(TryCast(x, OracleException), SqlErr(x))
                Ex(db, "DROP VIEW IF EXISTS " & q)
                Ex(db, "INSERT INTO ALL_ERRORS VALUES (?,?,'VIEW',1,0,0,?,'ERROR',?)", o, n, er.Message, er.Number)
            Finally
                s.CurrentSchema = cur
            End Try
            For Each d In DepsOf(db, o, n, "VIEW", Lex(txt), New HashSet(Of String))
                Ex(db, "INSERT INTO ALL_DEPENDENCIES VALUES (?,?,'VIEW',?,?,?,NULL,'HARD')", o, n, d(0), d(1), d(2))
            Next
            Ex(db, "UPDATE ALL_OBJECTS SET STATUS = ?, LAST_DDL_TIME = ? WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = 'VIEW'", If(er Is Nothing, "VALID", "INVALID"), Now(), o, n)
            Return er
        End Function

        Private Sub CreateSequence(s As OracleSession, t As List(Of KTok), i As Integer)
            Dim db = s.Db, nm = RdName(s, t, i), st As Long? = Nothing, inc As Long = 1
            If Obj(db, nm(0), nm(1)) IsNot Nothing Then Throw E955()
            ' Only START WITH and INCREMENT BY are read. MINVALUE, MAXVALUE, CYCLE, CACHE and
            ' ORDER are skipped without effect, unlike Oracle, which applies them.
            While i < t.Count
                Dim w0 = W(t, i)
                If w0 = "START" OrElse w0 = "INCREMENT" Then
                    i += 2
                    Dim neg = W(t, i) = "-"
                    If neg Then i += 1
                    Dim v = CLng(t(i).T) * If(neg, -1, 1)
                    If w0 = "START" Then st = v Else inc = v
                End If
                i += 1
            End While
            Ex(db, "INSERT INTO STANDIN_SEQUENCES VALUES (?,?,?,?)", nm(0), nm(1), If(st, If(inc < 0, -1, 1)), inc)
            Upsert(db, nm(0), nm(1), "SEQUENCE")
        End Sub

        Private Sub CreateIndex(s As OracleSession, sql As String, t As List(Of KTok), i As Integer, uniq As Boolean)
            Dim db = s.Db, nm = RdName(s, t, i)
            If W(t, i) <> "ON" Then Throw New OracleException(969, "missing ON keyword")
            i += 1
            Dim tb = RdName(s, t, i), e = Close(t, i)
            If Obj(db, tb(0), tb(1), "'TABLE'") Is Nothing Then Throw E942()
            If Obj(db, nm(0), nm(1), "'INDEX'") IsNot Nothing Then Throw E955()
            Ex(db, "CREATE " & If(uniq, "UNIQUE ", "") & "INDEX " & Qn(nm) & " ON " & Qn(tb) & " (" & sql.Substring(t(i + 1).P, t(e - 1).E - t(i + 1).P) & ")")
            Upsert(db, nm(0), nm(1), "INDEX")
        End Sub

        Private Function AlterTable(s As OracleSession, sql As String, t As List(Of KTok)) As Boolean
            Dim db = s.Db, i = 2, nm = RdName(s, t, i)
            If Obj(db, nm(0), nm(1), "'TABLE'") Is Nothing Then Throw E942()
            ' Only ADD is supported. MODIFY, DROP, RENAME and the other ALTER TABLE clauses that
            ' Oracle accepts fail here with ORA-01735.
            If W(t, i) <> "ADD" Then Throw New OracleException(1735, "invalid ALTER TABLE option")
            i += 1
            Dim cons As New List(Of Con)
            If Among(W(t, i), "CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK") Then
                cons.Add(ParseCon(s, sql, t, i, Nothing))
            Else
                For Each r In If(W(t, i) = "(", Items(t, i), New List(Of Integer()) From {New Integer() {i, t.Count}})
                    Dim c = ParseCol(s, sql, t, r(0), r(1), cons)
                    Ex(db, "ALTER TABLE " & Qn(nm) & " ADD COLUMN " & ColSql(s, c))
                    AddColDict(db, nm, c, CInt(Sc(db, "SELECT IFNULL(MAX(COLUMN_ID), 0) + 1 FROM ALL_TAB_COLS WHERE OWNER = ? AND TABLE_NAME = ?", nm(0), nm(1))))
                Next
            End If
            For Each k In cons.Where(Function(x) x IsNot Nothing) : AddCon(s, nm, k, True) : Next
            Upsert(db, nm(0), nm(1), "TABLE")
            Return True
        End Function

        ' ALTER PACKAGE|PROCEDURE|FUNCTION|VIEW x COMPILE [BODY|SPECIFICATION|PACKAGE]
        Private Function AlterCompile(s As OracleSession, t As List(Of KTok)) As Boolean
            Dim i = 2, nm = RdName(s, t, i), k = W(t, 1)
            If W(t, i) <> "COMPILE" Then Return False
            Dim ks = If(k <> "PACKAGE", {k}, If(W(t, i + 1) = "BODY", {"PACKAGE BODY"}, If(W(t, i + 1) = "SPECIFICATION", {"PACKAGE"}, {"PACKAGE", "PACKAGE BODY"})))
            If Obj(s.Db, nm(0), nm(1), "'" & ks(0) & "'") Is Nothing Then Throw New OracleException(4043, "object " & nm(1) & " does not exist")
            For Each x In ks
                If Obj(s.Db, nm(0), nm(1), "'" & x & "'") IsNot Nothing AndAlso Compile(s, nm(0), nm(1), x) <> "VALID" Then Warn = True
            Next
            Return True
        End Function

        Private Sub DropDict(db As SqliteConnection, o As String, n As String, k As String)
            Dim id = Sc(db, "SELECT OBJECT_ID FROM ALL_OBJECTS WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = ?", o, n, k)
            Ex(db, "DELETE FROM ALL_ARGUMENTS WHERE OBJECT_ID = ?", id)
            Ex(db, "DELETE FROM ALL_OBJECTS WHERE OBJECT_ID = ?", id)
            For Each tb In {"ALL_SOURCE", "ALL_ERRORS", "ALL_DEPENDENCIES"}
                Ex(db, "DELETE FROM " & tb & " WHERE OWNER = ? AND NAME = ? AND TYPE = ?", o, n, k)
            Next
            If k <> "PACKAGE BODY" AndAlso k <> "INDEX" Then Ex(db, "DELETE FROM ALL_TAB_PRIVS WHERE TABLE_SCHEMA = ? AND TABLE_NAME = ?", o, n)
            If k = "TABLE" OrElse k = "VIEW" Then
                For Each tb In {"ALL_TABLES", "ALL_TAB_COLS", "ALL_CONSTRAINTS", "ALL_CONS_COLUMNS"}
                    Ex(db, "DELETE FROM " & tb & " WHERE OWNER = ? AND TABLE_NAME = ?", o, n)
                Next
                Ex(db, "DELETE FROM ALL_VIEWS WHERE OWNER = ? AND VIEW_NAME = ?", o, n)
            End If
            If k = "SEQUENCE" Then Ex(db, "DELETE FROM STANDIN_SEQUENCES WHERE OWNER = ? AND SEQUENCE_NAME = ?", o, n)
        End Sub

        Private Function DoDrop(s As OracleSession, t As List(Of KTok)) As Boolean
            Dim db = s.Db, k = W(t, 1), i = 2
            If k = "PACKAGE" AndAlso W(t, 2) = "BODY" Then k = "PACKAGE BODY" : i = 3
            If Not Among(k, "TABLE|VIEW|SEQUENCE|INDEX|PACKAGE|PACKAGE BODY|PROCEDURE|FUNCTION") Then Return False
            Dim nm = RdName(s, t, i)
            If Obj(db, nm(0), nm(1), "'" & k & "'") Is Nothing Then
                Select Case k
                    Case "TABLE", "VIEW" : Throw E942()
                    Case "SEQUENCE" : Throw New OracleException(2289, "sequence does not exist")
                    Case "INDEX" : Throw New OracleException(1418, "specified index does not exist")
                    Case Else : Throw New OracleException(4043, "object " & nm(1) & " does not exist")
                End Select
            End If
            Select Case k
                ' No check is made for foreign keys in other tables that reference this one, and
                ' CASCADE CONSTRAINTS and PURGE are not read. Oracle refuses such a drop with
                ' ORA-02449 unless CASCADE CONSTRAINTS is given.
                Case "TABLE"
                    For Each r In Rows(db, "SELECT name FROM sqlite_master WHERE type = 'index' AND tbl_name = ?", nm(0) & "." & nm(1))
                        Dim x = CStr(r(0))
                        DropDict(db, x.Split("."c)(0), x.Substring(x.IndexOf("."c) + 1), "INDEX")
                    Next
                    Ex(db, "DROP TABLE " & Qn(nm))
                Case "VIEW" : Ex(db, "DROP VIEW IF EXISTS " & Qn(nm))
                Case "INDEX" : Ex(db, "DROP INDEX IF EXISTS " & Qn(nm))
                Case "PACKAGE" : DropDict(db, nm(0), nm(1), "PACKAGE BODY")
            End Select
            DropDict(db, nm(0), nm(1), k)
            Invalidate(db, nm(0), nm(1), k)
            Return True
        End Function

        ' GRANT|REVOKE privs ON obj TO|FROM grantees [WITH GRANT OPTION]; system privileges and roles leave these views alone.
        Private Function DoGrant(s As OracleSession, t As List(Of KTok)) As Boolean
            Dim db = s.Db, i = 1, privs As New List(Of String), cur = ""
            While i < t.Count AndAlso Not Among(W(t, i), "ON|TO|FROM")
                If W(t, i) = "," Then
                    privs.Add(cur.Trim()) : cur = ""
                ElseIf W(t, i) = "(" Then
                    i = Close(t, i)
                Else
                    cur &= " " & t(i).T
                End If
                i += 1
            End While
            privs.Add(cur.Trim())
            If W(t, i) <> "ON" Then Return True
            i += 1
            Dim nm = RdName(s, t, i), o = Obj(db, nm(0), nm(1))
            If o Is Nothing Then Throw E942()
            Dim ty = CStr(o(1)), gs As New List(Of String), opt = "NO"
            For j = i + 1 To t.Count - 1
                If W(t, j) = "WITH" Then opt = "YES" : Exit For
                If W(t, j) <> "," Then gs.Add(t(j).T)
            Next
            ' For tables, Oracle's ALL PRIVILEGES also covers privileges such as DEBUG, FLASHBACK,
            ' READ and QUERY REWRITE, which this list leaves out.
            If privs(0).StartsWith("ALL") Then privs = (If(ty = "TABLE", "ALTER DELETE INDEX INSERT REFERENCES SELECT UPDATE", If(ty = "VIEW", "DELETE INSERT REFERENCES SELECT UPDATE", If(ty = "SEQUENCE", "ALTER SELECT", "DEBUG EXECUTE")))).Split(" "c).ToList()
            For Each g In gs
                For Each p In privs
                    ' Revoking a privilege that was never granted deletes nothing and raises no
                    ' error here, whereas Oracle raises ORA-01927.
                    Ex(db, "DELETE FROM ALL_TAB_PRIVS WHERE GRANTEE = ? AND TABLE_SCHEMA = ? AND TABLE_NAME = ? AND PRIVILEGE = ?", g, nm(0), nm(1), p)
                    ' GRANTOR is recorded as the object owner, not the user who issued the GRANT
                    ' as in Oracle.
                    If W(t, 0) = "GRANT" Then Ex(db, "INSERT INTO ALL_TAB_PRIVS VALUES (?,?,?,?,?,?,'NO',?)", nm(0), g, nm(0), nm(1), p, opt, ty)
                Next
            Next
            Ex(db, "UPDATE ALL_OBJECTS SET LAST_DDL_TIME = ? WHERE OBJECT_ID = ?", Now(), o(0))
            Return True
        End Function

    End Module

End Namespace
