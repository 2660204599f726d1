' Stands in for what Oracle's PL/SQL compiler leaves in the dictionary: ALL_SOURCE, STATUS, ALL_ERRORS, ALL_DEPENDENCIES, ALL_ARGUMENTS.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    Partial Friend Module Catalog
        Private ReadOnly Kw As New HashSet(Of String)(("SELECT INSERT UPDATE DELETE MERGE FROM WHERE GROUP ORDER BY HAVING JOIN INNER LEFT RIGHT FULL OUTER CROSS NATURAL ON USING SET VALUES INTO " &
            "UNION MINUS INTERSECT CONNECT START WITH WHEN THEN ELSE ELSIF END IF LOOP FOR WHILE BEGIN DECLARE EXCEPTION RETURN RETURNING NULL RAISE EXIT CONTINUE " &
            "GOTO COMMIT ROLLBACK SAVEPOINT OPEN CLOSE FETCH EXECUTE CASE FORALL PIPE LOCK PRAGMA AND OR NOT IN IS AS LIMIT OFFSET PARTITION PIVOT UNPIVOT MODEL LOG RAISE_APPLICATION_ERROR").Split(" "c))
        Private ReadOnly Fns As New HashSet(Of String)(("ABS ADD_MONTHS ALL ANY ASCII AVG BITAND CAST CEIL CHR COALESCE CONCAT COUNT CURSOR DECODE DENSE_RANK EXISTS EXP EXTRACT " &
            "FIRST_VALUE FLOOR GREATEST GROUPING INITCAP INSTR KEEP LAG LAST_DAY LAST_VALUE LEAD LEAST LENGTH LISTAGG LN LPAD LTRIM MAX MEDIAN MIN MOD MONTHS_BETWEEN " &
            "NEXT_DAY NULLIF NVL NVL2 OVER POWER RANK REGEXP_COUNT REGEXP_INSTR REGEXP_LIKE REGEXP_REPLACE REGEXP_SUBSTR REPLACE ROUND ROW_NUMBER RPAD RTRIM SIGN " &
            "SOME SQLERRM SQRT STDDEV SUBSTR SUM SYS_CONTEXT SYS_GUID TABLE TO_CHAR TO_CLOB TO_DATE TO_NUMBER TO_TIMESTAMP TRANSLATE TRIM TRUNC UPPER USERENV").Split(" "c))
        Private ReadOnly Builtin As Dictionary(Of String, String) = ("VARCHAR2=VARCHAR2|VARCHAR=VARCHAR2|STRING=VARCHAR2|LONG=LONG|NVARCHAR2=NVARCHAR2|CHAR=CHAR|CHARACTER=CHAR|NCHAR=NCHAR|" &
            "NUMBER=NUMBER|NUMERIC=NUMBER|DECIMAL=NUMBER|DEC=NUMBER|INTEGER=NUMBER|INT=NUMBER|SMALLINT=NUMBER|REAL=NUMBER|DOUBLE=NUMBER|FLOAT=FLOAT|" &
            "PLS_INTEGER=PL/SQL PLS INTEGER|SIMPLE_INTEGER=PL/SQL PLS INTEGER|BINARY_INTEGER=BINARY_INTEGER|NATURAL=BINARY_INTEGER|NATURALN=BINARY_INTEGER|POSITIVE=BINARY_INTEGER|" &
            "POSITIVEN=BINARY_INTEGER|SIGNTYPE=BINARY_INTEGER|BOOLEAN=PL/SQL BOOLEAN|DATE=DATE|TIMESTAMP=TIMESTAMP|CLOB=CLOB|NCLOB=NCLOB|BLOB=BLOB|RAW=RAW|ROWID=ROWID|" &
            "BINARY_DOUBLE=BINARY_DOUBLE|BINARY_FLOAT=BINARY_FLOAT|SYS_REFCURSOR=REF CURSOR").Split("|"c).ToDictionary(Function(x) x.Split("="c)(0), Function(x) x.Split("="c)(1))

        Private Class PArg
            Public Name, Mode As String, Typ As List(Of KTok), Def As Boolean, Tok As KTok
        End Class
        Private Class PSub
            Public Name As String, Func As Boolean, Tok As KTok, Args As New List(Of PArg), Ret As List(Of KTok)
        End Class
        Private Class PRef
            Public Kind As Char, Parts As List(Of String), Tok, Stmt As KTok
        End Class
        ' What a walk through a unit's tokens finds.
        Private Class PUnit
            Public Errs As New List(Of Object()), Decls As New HashSet(Of String), Top As New HashSet(Of String), Defined As New HashSet(Of String)
            Public Types As New Dictionary(Of String, String), Subs As New List(Of PSub), Refs As New List(Of PRef)
        End Class
        ' One compilation: the objects of the database, parsed specs, and the units being compiled.
        Private Class Ctx
            Public S As OracleSession, Seen As HashSet(Of String), Objs As New Dictionary(Of String, String()), Specs As New Dictionary(Of String, PUnit)
        End Class

        ' CREATE [OR REPLACE] PACKAGE [BODY] | PROCEDURE | FUNCTION: stores the source as Oracle does (from the unit keyword on) and compiles it.
        Private Sub CreateUnit(s As OracleSession, sql As String, t As List(Of KTok), i As Integer, rep As Boolean)
            Dim db = s.Db, k = W(t, i), j = i + 1
            If k = "PACKAGE" AndAlso W(t, j) = "BODY" Then k = "PACKAGE BODY" : j += 1
            Dim nm = RdName(s, t, j), o = Obj(db, nm(0), nm(1), If(k = "PACKAGE BODY", "'PACKAGE BODY'", NS))
            If o IsNot Nothing AndAlso (Not rep OrElse CStr(o(1)) <> k) Then Throw E955()
            Dim src = sql.Substring(t(i).P), old = Source(db, nm(0), nm(1), k), p = 0, ln = 0
            Ex(db, "DELETE FROM ALL_SOURCE WHERE OWNER = ? AND NAME = ? AND TYPE = ?", nm(0), nm(1), k)
            Dim e As Integer
            Do
                e = src.IndexOf(vbLf, p)
                ln += 1
                Ex(db, "INSERT INTO ALL_SOURCE VALUES (?,?,?,?,?)", nm(0), nm(1), k, ln, If(e < 0, src.Substring(p), src.Substring(p, e - p + 1)))
                p = e + 1
            Loop Until e < 0 OrElse p >= src.Length
            Upsert(db, nm(0), nm(1), k)
            If old <> src Then Invalidate(db, nm(0), nm(1), k)
            If Compile(s, nm(0), nm(1), k) <> "VALID" Then Warn = True
        End Sub

        Private Function Source(db As SqliteConnection, o As String, n As String, k As String) As String
            Return String.Concat(Rows(db, "SELECT TEXT FROM ALL_SOURCE WHERE OWNER = ? AND NAME = ? AND TYPE = ? ORDER BY LINE", o, n, k).Select(Function(r) CStr(r(0))))
        End Function

        ' Compiles a stored unit (or view) from the dictionary; sets STATUS, LAST_DDL_TIME, ALL_ERRORS, ALL_DEPENDENCIES, ALL_ARGUMENTS; returns the STATUS.
        Friend Function Compile(s As OracleSession, o As String, n As String, k As String, Optional seen As HashSet(Of String) = Nothing) As String
            If k = "VIEW" Then Return If(CompileView(s, o, n) Is Nothing, "VALID", "INVALID")
            Dim db = s.Db, c As New Ctx With {.S = s, .Seen = If(seen, New HashSet(Of String))}
            c.Seen.Add(o & "." & n & "." & k)
            For Each r In Rows(db, "SELECT OWNER, OBJECT_NAME, OBJECT_TYPE, STATUS FROM ALL_OBJECTS WHERE OBJECT_TYPE IN (" & NS & ")")
                c.Objs(r(0) & "." & r(1)) = {CStr(r(0)), CStr(r(1)), CStr(r(2)), CStr(r(3))}
            Next
            Dim src = Source(db, o, n, k), t = Lex(src), u = Walk(t), deps As New List(Of String()), args As New List(Of Object())
            ' A package specification never goes through the full PL/SQL parser in this stub, only
            ' through the block walk. Syntax errors inside a spec's declarations can therefore go
            ' unreported, unlike Oracle, which parses the whole specification.
            If u.Errs.Count = 0 AndAlso k <> "PACKAGE" Then
                ' What the PL/SQL engine cannot parse does not compile: PLS-00103 at the symbol where it stops.
                Dim pp As PlParser = Nothing
                Try
                    pp = New PlParser(Lexer.Lex(src)) : pp.Source()
                Catch ex As OracleException When ex.Number <> 3001
                    Dim at = If(pp Is Nothing, Integer.MaxValue, pp.Pk().Pos), j = t.FindIndex(Function(x) x.P >= at)
                    Bad(u, t, If(j < 0, t.Count, j))
                End Try
            End If
            If u.Errs.Count = 0 Then Check(c, o, n, k, t, u, deps, args)
            Dim id = Sc(db, "SELECT OBJECT_ID FROM ALL_OBJECTS WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = ?", o, n, k)
            For Each tb In {"ALL_ERRORS", "ALL_DEPENDENCIES"} : Ex(db, "DELETE FROM " & tb & " WHERE OWNER = ? AND NAME = ? AND TYPE = ?", o, n, k) : Next
            If k <> "PACKAGE BODY" Then Ex(db, "DELETE FROM ALL_ARGUMENTS WHERE OBJECT_ID = ?", id)
            Dim sq = 0
            For Each e In u.Errs.GroupBy(Function(x) x(0) & "|" & x(1)).Select(Function(g) g.First()).OrderBy(Function(x) CInt(x(0)))
                Dim p = CInt(e(0)), line = 0, col = 0
                If p >= 0 Then line = src.Take(p).Count(Function(ch) ch = vbLf(0)) + 1 : col = p - If(p = 0, -1, src.LastIndexOf(vbLf(0), p - 1))
                Dim m = Regex.Match(CStr(e(1)), "(PLS|ORA)-(\d+)")
                sq += 1
                ' Every row is written with ATTRIBUTE 'ERROR'. Oracle's ALL_ERRORS also holds
                ' 'WARNING' rows when compiler warnings are enabled, but this stub never writes
                ' one.
                Ex(db, "INSERT INTO ALL_ERRORS VALUES (?,?,?,?,?,?,?,'ERROR',?)", o, n, k, sq, line, col, e(1), If(m.Success, CInt(m.Groups(2).Value), 0))
            Next
            For Each d In deps
                ' Every dependency gets a null link name and type 'HARD', whereas Oracle's
                ' ALL_DEPENDENCIES also holds 'REF' dependencies, which this stub never produces.
                Ex(db, "INSERT INTO ALL_DEPENDENCIES VALUES (?,?,?,?,?,?,NULL,'HARD')", o, n, k, d(0), d(1), d(2))
            Next
            Dim st = If(u.Errs.Count = 0, "VALID", "INVALID")
            If st = "VALID" Then
                For Each a In args : Ex(db, "INSERT INTO ALL_ARGUMENTS VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", a) : Next
            End If
            Ex(db, "UPDATE ALL_OBJECTS SET STATUS = ?, LAST_DDL_TIME = ? WHERE OBJECT_ID = ?", st, Now(), id)
            Return st
        End Function

        Private Function Dotted(t As List(Of KTok), ByRef e As Integer) As List(Of String)
            Dim p As New List(Of String) From {t(e).T}
            e += 1
            While W(t, e) = "." AndAlso e + 1 < t.Count AndAlso IsId(t(e + 1))
                p.Add(t(e + 1).T) : e += 2
            End While
            Return p
        End Function

        Private Function Bad(u As PUnit, t As List(Of KTok), i As Integer) As PUnit
            Dim sym = If(i < t.Count, t(i).T, "end-of-file"), p = If(i < t.Count, t(i).P, If(t.Count > 0, t(t.Count - 1).E, 0))
            ' The expected-symbol list is the same fixed text wherever parsing stops in this stub.
            ' Oracle's PLS-00103 lists the symbols that could actually follow at that point.
            u.Errs.Add({p, "PLS-00103: Encountered the symbol """ & sym & """ when expecting one of the following:" & vbLf & vbLf & "   ( begin case declare end exception exit for goto if loop mod null pragma raise return select update while with <an identifier>"})
            Return u
        End Function

        Private Sub AddDecl(u As PUnit, st As List(Of String), name As String)
            u.Decls.Add(name)
            If st.Count = 1 AndAlso st(0) = "UNIT" Then u.Top.Add(name)
        End Sub

        ' Walks a unit: block structure (BEGIN / END balance, a closed unit), declarations, subprogram headers and the references to check.
        Private Function Walk(t As List(Of KTok)) As PUnit
            Dim u As New PUnit, st As New List(Of String), pre As New List(Of String)
            Dim atStart = True, stmt As KTok = Nothing, lead = "", depth = 0, i = 0
            While i < t.Count
                Dim x = t(i), w0 = W(t, i), prev = W(t, i - 1), top = If(st.Count > 0, st(st.Count - 1), "")
                Dim decl = st.Count = 0 OrElse top = "UNIT" OrElse top = "SUB" OrElse top = "DECL", nx = False
                If atStart Then stmt = x : lead = w0
                If atStart AndAlso decl AndAlso depth = 0 Then
                    Select Case w0
                        Case "PACKAGE"
                            Dim j = i + 1
                            While j < t.Count AndAlso W(t, j) <> "AS" AndAlso W(t, j) <> "IS" : j += 1 : End While
                            st.Add("UNIT") : i = j + 1
                            Continue While
                        Case "PROCEDURE", "FUNCTION"
                            i = Header(t, i, u, st)
                            Continue While
                        Case "CURSOR", "TYPE", "SUBTYPE"
                            AddDecl(u, st, t(i + 1).T)
                            Dim k3 = W(t, i + 3), kind = If(k3 = "REF", "REF CURSOR", If(k3 = "RECORD", "PL/SQL RECORD", If(k3 = "VARRAY" OrElse k3 = "VARYING", "VARRAY", "TABLE")))
                            For j = i + 3 To t.Count - 1
                                If W(t, j) = ";" Then Exit For
                                If W(t, j) = "INDEX" AndAlso kind = "TABLE" Then kind = "PL/SQL TABLE"
                            Next
                            If w0 = "TYPE" Then u.Types(t(i + 1).T) = kind Else If w0 = "SUBTYPE" Then u.Types(t(i + 1).T) = "=" & k3
                        Case "PRAGMA", "BEGIN", "END"
                        Case Else
                            If IsId(x) Then AddDecl(u, st, x.T)
                    End Select
                ElseIf atStart AndAlso Not decl AndAlso depth = 0 AndAlso (x.K = "Q"c OrElse (x.K = "I"c AndAlso Not Kw.Contains(w0))) Then
                    Dim e = i, p = Dotted(t, e)
                    If W(t, e) = "(" OrElse W(t, e) = ";" Then u.Refs.Add(New PRef With {.Kind = "C"c, .Parts = p, .Tok = x, .Stmt = x})
                ElseIf Not atStart AndAlso Not decl AndAlso x.K = "I"c AndAlso Not Kw.Contains(w0) AndAlso Not Among(prev, ".|:|%|INTO") Then
                    ' A function called in an expression must resolve as well.
                    Dim e = i, p = Dotted(t, e)
                    If W(t, e) = "(" AndAlso (p.Count > 1 OrElse Not (Fns.Contains(w0) OrElse Builtin.ContainsKey(w0))) Then u.Refs.Add(New PRef With {.Kind = "C"c, .Parts = p, .Tok = x, .Stmt = stmt})
                End If
                Select Case w0
                    Case "(" : depth += 1 : pre.Add(prev)
                    Case ")" : depth -= 1 : If pre.Count > 0 Then pre.RemoveAt(pre.Count - 1)
                    Case ";" : nx = depth = 0
                    Case ">>" : nx = True
                    Case "BEGIN"
                        If top = "SUB" OrElse top = "DECL" OrElse top = "UNIT" Then st(st.Count - 1) = top & "B" Else st.Add("BLK")
                        nx = True
                    Case "DECLARE" : st.Add("DECL") : nx = True
                    Case "IF", "LOOP", "CASE"
                        st.Add(If(w0 = "CASE" AndAlso Not atStart, "CASEX", w0)) : nx = w0 = "LOOP"
                    Case "THEN", "ELSE" : nx = top <> "CASEX"
                    Case "FOR" : If W(t, i + 2) = "IN" Then u.Decls.Add(t(i + 1).T)
                    Case "AS" : If W(t, i + 1) = "(" AndAlso i > 0 Then u.Decls.Add(t(i - 1).T) ' WITH name AS (...)
                    Case "FROM", "JOIN"
                        If depth = 0 OrElse pre.Count = 0 OrElse (pre(pre.Count - 1) <> "EXTRACT" AndAlso pre(pre.Count - 1) <> "TRIM") Then Tables(t, i + 1, u, stmt, w0 = "FROM")
                    Case "INTO" : If prev = "INSERT" OrElse prev = "MERGE" Then Tables(t, i + 1, u, stmt, False)
                    Case "UPDATE", "DELETE" : If atStart AndAlso W(t, i + 1) <> "FROM" Then Tables(t, i + 1, u, stmt, False)
                    Case "USING" : If lead = "MERGE" Then Tables(t, i + 1, u, stmt, False)
                    Case "%"
                        If (W(t, i + 1) = "TYPE" OrElse W(t, i + 1) = "ROWTYPE") AndAlso i > 0 Then
                            Dim j = i - 1
                            While W(t, j - 1) = "." AndAlso j > 1 : j -= 2 : End While
                            Dim e = j
                            u.Refs.Add(New PRef With {.Kind = If(W(t, i + 1) = "TYPE", "A"c, "R"c), .Parts = Dotted(t, e), .Tok = t(j), .Stmt = stmt})
                        End If
                    Case "END"
                        Dim n2 = W(t, i + 1)
                        If n2 = "IF" OrElse n2 = "LOOP" OrElse n2 = "CASE" Then
                            If top <> n2 Then Return Bad(u, t, i + 1)
                            st.RemoveAt(st.Count - 1) : i += 1
                        ElseIf st.Count = 0 OrElse top = "IF" OrElse top = "LOOP" OrElse top = "CASE" Then
                            Return Bad(u, t, i)
                        Else
                            st.RemoveAt(st.Count - 1)
                            ' Any identifier after the closing END is taken here without comparing
                            ' it to anything. Oracle rejects an END label that does not match the
                            ' unit or subprogram name, with PLS-00113.
                            If top <> "CASEX" AndAlso i + 1 < t.Count AndAlso IsId(t(i + 1)) AndAlso W(t, i + 2) = ";" Then i += 1
                            If st.Count = 0 Then
                                If W(t, i + 1) <> ";" Then Return Bad(u, t, i + 1)
                                Return If(i + 2 < t.Count, Bad(u, t, i + 2), u)
                            End If
                        End If
                End Select
                atStart = nx
                i += 1
            End While
            Return If(u.Errs.Count > 0, u, Bad(u, t, t.Count))
        End Function

        ' PROCEDURE|FUNCTION name [(params)] [RETURN type] ... IS|AS|; -> the index after it; a body opens a SUB block.
        Private Function Header(t As List(Of KTok), i As Integer, u As PUnit, st As List(Of String)) As Integer
            Dim j = i + 1, sb As New PSub With {.Func = W(t, i) = "FUNCTION", .Tok = t(i + 1)}
            sb.Name = Dotted(t, j).Last()
            AddDecl(u, st, sb.Name)
            If W(t, j) = "(" Then
                For Each r In Items(t, j)
                    Dim a = r(0), p As New PArg With {.Name = t(a).T, .Tok = t(a), .Mode = ""}
                    u.Decls.Add(p.Name)
                    a += 1
                    While a < r(1) AndAlso (W(t, a) = "IN" OrElse W(t, a) = "OUT" OrElse W(t, a) = "NOCOPY")
                        If W(t, a) <> "NOCOPY" Then p.Mode &= If(p.Mode = "", "", "/") & W(t, a)
                        a += 1
                    End While
                    If p.Mode = "" Then p.Mode = "IN"
                    Dim d = a
                    While d < r(1) AndAlso W(t, d) <> ":=" AndAlso W(t, d) <> "DEFAULT" : d += 1 : End While
                    p.Typ = t.GetRange(a, d - a) : p.Def = d < r(1)
                    sb.Args.Add(p)
                Next
            End If
            If sb.Func AndAlso W(t, j) = "RETURN" Then
                Dim a = j + 1
                j = a
                While j < t.Count AndAlso Not Among(W(t, j), "IS|AS|;|PIPELINED|DETERMINISTIC|RESULT_CACHE|PARALLEL_ENABLE|AUTHID") : j += 1 : End While
                sb.Ret = t.GetRange(a, j - a)
            End If
            While j < t.Count AndAlso W(t, j) <> "IS" AndAlso W(t, j) <> "AS" AndAlso W(t, j) <> ";" : j += 1 : End While
            If j >= t.Count OrElse (W(t, j) = ";" AndAlso st.Count = 0) Then Bad(u, t, j) : Return t.Count + 1
            If st.Count = 0 OrElse (st.Count = 1 AndAlso st(0) = "UNIT") Then u.Subs.Add(sb)
            If W(t, j) <> ";" Then st.Add("SUB") : u.Defined.Add(sb.Name)
            Return j + 1
        End Function

        ' Table names after FROM / JOIN / INTO / UPDATE / USING (a FROM list goes on after commas).
        Private Sub Tables(t As List(Of KTok), j As Integer, u As PUnit, stmt As KTok, list As Boolean)
            Do While j < t.Count AndAlso IsId(t(j)) AndAlso W(t, j + 1) <> "(" AndAlso Not Kw.Contains(W(t, j))
                Dim x = t(j), p = Dotted(t, j)
                If W(t, j) = "@" Then
                    j += 2
                Else
                    u.Refs.Add(New PRef With {.Kind = "T"c, .Parts = p, .Tok = x, .Stmt = stmt})
                End If
                If j < t.Count AndAlso IsId(t(j)) AndAlso Not Kw.Contains(W(t, j)) Then j += 1
                If Not list OrElse W(t, j) <> "," Then Exit Do
                j += 1
            Loop
        End Sub

        ' {OWNER, NAME, TYPE, STATUS, index of the first part after the object} for a (possibly schema-qualified) name, or Nothing.
        Private Function Resolve(c As Ctx, o As String, p As List(Of String)) As String()
            Dim v As String() = Nothing
            If p.Count > 1 AndAlso c.Objs.TryGetValue(p(0) & "." & p(1), v) Then Return {v(0), v(1), v(2), v(3), "2"}
            If c.Objs.TryGetValue(o & "." & p(0), v) Then Return {v(0), v(1), v(2), v(3), "1"}
            Return Nothing
        End Function

        Private Function Valid(c As Ctx, o As String, n As String, k As String) As Boolean
            Dim st = CStr(Sc(c.S.Db, "SELECT STATUS FROM ALL_OBJECTS WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = ?", o, n, k))
            If st = "INVALID" AndAlso c.Seen.Add(o & "." & n & "." & k) Then st = Compile(c.S, o, n, k, c.Seen)
            Return st = "VALID"
        End Function

        Private Function SpecOf(c As Ctx, o As String, n As String) As PUnit
            Dim u As PUnit = Nothing
            If Not c.Specs.TryGetValue(o & "." & n, u) Then u = Walk(Lex(Source(c.S.Db, o, n, "PACKAGE"))) : c.Specs(o & "." & n) = u
            Return u
        End Function

        ' Objects of the database that the tokens name (known local names aside).
        Private Function DepsOf(db As SqliteConnection, o As String, n As String, k As String, t As List(Of KTok), known As HashSet(Of String), Optional c As Ctx = Nothing) As List(Of String())
            If c Is Nothing Then
                c = New Ctx
                For Each r In Rows(db, "SELECT OWNER, OBJECT_NAME, OBJECT_TYPE, STATUS FROM ALL_OBJECTS WHERE OBJECT_TYPE IN (" & NS & ")")
                    c.Objs(r(0) & "." & r(1)) = {CStr(r(0)), CStr(r(1)), CStr(r(2)), CStr(r(3))}
                Next
            End If
            Dim l As New List(Of String())
            For i = 0 To t.Count - 1
                If IsId(t(i)) AndAlso W(t, i - 1) <> "." AndAlso W(t, i - 1) <> ":" AndAlso Not Kw.Contains(W(t, i)) Then
                    Dim e = i, p = Dotted(t, e), g = If(p.Count = 1 AndAlso known.Contains(p(0)), Nothing, Resolve(c, o, p))
                    If g IsNot Nothing AndAlso Not (g(0) = o AndAlso g(1) = n) AndAlso Not l.Any(Function(z) z(0) = g(0) AndAlso z(1) = g(1)) Then l.Add({g(0), g(1), g(2)})
                End If
            Next
            Return l
        End Function

        ' Semantic checks of a unit that parsed: body vs spec, names it uses, argument types; fills deps and ALL_ARGUMENTS rows.
        Private Sub Check(c As Ctx, o As String, n As String, k As String, t As List(Of KTok), u As PUnit, deps As List(Of String()), args As List(Of Object()))
            Dim db = c.S.Db, known As New HashSet(Of String)(u.Decls), types As New Dictionary(Of String, String)(u.Types), nameTok = t.FirstOrDefault(Function(x) x.T = n)
            If k = "PACKAGE BODY" Then
                If Obj(db, o, n, "'PACKAGE'") Is Nothing Then
                    u.Errs.Add({nameTok.P, "PLS-00201: identifier '" & n & "' must be declared"})
                    u.Errs.Add({-1, "PLS-00304: cannot compile body of '" & n & "' without its specification"})
                    Return
                End If
                deps.Add({o, n, "PACKAGE"})
                If Not Valid(c, o, n, "PACKAGE") Then u.Errs.Add({-1, "PLS-00905: object " & o & "." & n & " is invalid"}) : Return
                Dim su = SpecOf(c, o, n)
                known.UnionWith(su.Decls)
                For Each kv In su.Types : types(kv.Key) = kv.Value : Next
                For Each sb In su.Subs.Where(Function(x) Not u.Defined.Contains(x.Name))
                    u.Errs.Add({nameTok.P, "PLS-00323: subprogram or cursor '" & sb.Name & "' is declared in a package specification and must be defined in the package body"})
                Next
            End If
            For Each r In u.Refs
                Dim p = r.Parts, p0 = p(0), bad As String = Nothing, ign = If(r.Kind = "A"c OrElse r.Kind = "R"c, "PL/SQL: Item ignored", "PL/SQL: Statement ignored")
                If known.Contains(p0) AndAlso (p.Count = 1 OrElse r.Kind <> "T"c) Then Continue For
                ' Names starting with DBMS_ or UTL_, and the SYS and PUBLIC prefixes, are accepted
                ' unchecked in this stub. A call to a package or member that does not exist still
                ' leaves the unit VALID, while Oracle reports it as undeclared.
                If r.Kind = "C"c AndAlso (p0.StartsWith("DBMS_") OrElse p0.StartsWith("UTL_") OrElse p0 = "SYS" OrElse p0 = "PUBLIC") Then Continue For
                Dim g = Resolve(c, o, p), more = If(g Is Nothing, 0, CInt(g(4)))
                Select Case r.Kind
                    Case "T"c
                        If g Is Nothing OrElse (g(2) <> "TABLE" AndAlso g(2) <> "VIEW") Then
                            If p0 <> "SYS" AndAlso p0 <> "PUBLIC" AndAlso Not (p.Count = 1 AndAlso (p0 = "DUAL" OrElse Sc(db, "SELECT 1 FROM sqlite_master WHERE name = ? COLLATE NOCASE", p0) IsNot Nothing)) Then
                                u.Errs.Add({r.Tok.P, "PL/SQL: ORA-00942: table or view does not exist"}) : u.Errs.Add({r.Stmt.P, "PL/SQL: SQL Statement ignored"})
                            End If
                            Continue For
                        End If
                    Case "C"c
                        If g Is Nothing AndAlso Among(r.Stmt.T, "SELECT|INSERT|UPDATE|DELETE|MERGE|WITH") Then
                            bad = "PL/SQL: ORA-00904: """ & String.Join(".", p) & """: invalid identifier" : ign = "PL/SQL: SQL Statement ignored"
                        ElseIf g Is Nothing Then
                            bad = "PLS-00201: identifier '" & String.Join(".", p.Take(2)) & "' must be declared"
                        ElseIf g(2) = "PACKAGE" AndAlso more < p.Count AndAlso Not SpecOf(c, g(0), g(1)).Top.Contains(p(more)) Then
                            bad = "PLS-00302: component '" & p(more) & "' must be declared"
                        End If
                    Case "A"c
                        ' When %TYPE goes through a package, the component after the package name
                        ' is not looked up, so any name passes here. Oracle requires the package
                        ' specification to declare it and raises PLS-00302 otherwise.
                        If g Is Nothing OrElse (g(2) <> "PACKAGE" AndAlso (more >= p.Count OrElse Sc(db, "SELECT 1 FROM ALL_TAB_COLS WHERE OWNER = ? AND TABLE_NAME = ? AND COLUMN_NAME = ?", g(0), g(1), p(more)) Is Nothing)) Then bad = "PLS-00201: identifier '" & String.Join(".", p) & "' must be declared"
                    Case "R"c
                        ' Only tables and views are accepted for a qualified %ROWTYPE here, so a
                        ' cursor declared in another package's specification is reported as
                        ' undeclared. Oracle accepts such a package cursor.
                        If g Is Nothing OrElse (g(2) <> "TABLE" AndAlso g(2) <> "VIEW") Then bad = "PLS-00201: identifier '" & String.Join(".", p) & "' must be declared"
                End Select
                If bad Is Nothing AndAlso g(3) = "INVALID" AndAlso Not Valid(c, g(0), g(1), g(2)) Then bad = "PLS-00905: object " & g(0) & "." & g(1) & " is invalid"
                If bad IsNot Nothing Then u.Errs.Add({r.Tok.P, bad}) : u.Errs.Add({r.Stmt.P, ign})
            Next
            deps.AddRange(DepsOf(db, o, n, k, t, New HashSet(Of String)(u.Decls), c))
            If k = "PACKAGE BODY" Then Return
            Dim id = Sc(db, "SELECT OBJECT_ID FROM ALL_OBJECTS WHERE OWNER = ? AND OBJECT_NAME = ? AND OBJECT_TYPE = ?", o, n, k), spi = 0
            For Each sb In u.Subs
                spi += 1
                Dim same = u.Subs.Where(Function(x) x.Name = sb.Name).ToList(), ov = If(same.Count > 1, CStr(same.IndexOf(sb) + 1), Nothing), pk = If(k = "PACKAGE", n, Nothing)
                Dim rows As New List(Of PArg)
                If sb.Func Then rows.Add(New PArg With {.Typ = sb.Ret, .Mode = "OUT", .Tok = sb.Tok})
                rows.AddRange(sb.Args)
                If rows.Count = 0 Then args.Add({o, sb.Name, pk, id, ov, spi, Nothing, 1, 0, 0, Nothing, "N", "IN", Nothing, Nothing, Nothing, Nothing})
                For j = 0 To rows.Count - 1
                    Dim a = rows(j), ty = ArgType(c, o, If(k = "PACKAGE", n, Nothing), types, known, a.Typ)
                    If ty Is Nothing Then
                        u.Errs.Add({a.Tok.P, "PLS-00201: identifier '" & String.Join("", a.Typ.Select(Function(x) x.T)) & "' must be declared"})
                    Else
                        args.Add({o, sb.Name, pk, id, ov, spi, a.Name, If(sb.Func, j, j + 1), j + 1, 0, ty(0), If(a.Def, "Y", "N"), a.Mode, ty(1), ty(2), ty(3), ty(4)})
                    End If
                Next
            Next
        End Sub

        ' {DATA_TYPE, TYPE_OWNER, TYPE_NAME, TYPE_SUBNAME, PLS_TYPE} of an argument type as ALL_ARGUMENTS shows it, or Nothing when it cannot be resolved.
        Private Function ArgType(c As Ctx, o As String, pkg As String, types As Dictionary(Of String, String), known As HashSet(Of String), tk As List(Of KTok)) As String()
            If tk Is Nothing OrElse tk.Count = 0 Then Return Nothing
            Dim e = 0, p = Dotted(tk, e), pct = If(W(tk, e) = "%", W(tk, e + 1), ""), p0 = p(0), v As String = Nothing
            If pct = "ROWTYPE" Then
                Dim g = Resolve(c, o, p)
                Return If(known.Contains(p0) OrElse (g IsNot Nothing AndAlso (g(2) = "TABLE" OrElse g(2) = "VIEW")), {"PL/SQL RECORD", Nothing, Nothing, Nothing, Nothing}, Nothing)
            ElseIf pct = "TYPE" Then
                Dim g = Resolve(c, o, p)
                If g Is Nothing OrElse CInt(g(4)) >= p.Count Then Return Nothing
                Dim dt = CStr(Sc(c.S.Db, "SELECT DATA_TYPE FROM ALL_TAB_COLS WHERE OWNER = ? AND TABLE_NAME = ? AND COLUMN_NAME = ?", g(0), g(1), p(CInt(g(4)))))
                If dt Is Nothing Then Return Nothing
                dt = Regex.Replace(dt, "\(\d+\)", "")
                Return {dt, Nothing, Nothing, Nothing, dt}
            End If
            If p.Count = 1 Then
                If Builtin.TryGetValue(p0, v) Then Return {If(p0 = "TIMESTAMP" AndAlso tk.Any(Function(x) x.T = "ZONE"), "TIMESTAMP WITH" & If(tk.Any(Function(x) x.T = "LOCAL"), " LOCAL", "") & " TIME ZONE", v), Nothing, Nothing, Nothing, If(p0 = "SYS_REFCURSOR", Nothing, p0)}
                If types.TryGetValue(p0, v) Then
                    If v.StartsWith("=") Then Return ArgType(c, o, pkg, types, known, Lex(v.Substring(1)))
                    Return {v, If(pkg Is Nothing, Nothing, o), pkg, If(pkg Is Nothing, Nothing, p0), Nothing}
                End If
            ElseIf p.Count = 2 Then
                Dim g = Resolve(c, o, p.Take(1).ToList())
                If g IsNot Nothing AndAlso g(2) = "PACKAGE" AndAlso SpecOf(c, g(0), g(1)).Types.TryGetValue(p(1), v) AndAlso Not v.StartsWith("=") Then Return {v, g(0), g(1), p(1), Nothing}
                If p0 = "SYS" AndAlso Builtin.TryGetValue(p(1), v) Then Return {v, Nothing, Nothing, Nothing, Nothing}
            End If
            Return Nothing
        End Function

    End Module

End Namespace
