' Stands in for the PL/SQL engine: anonymous blocks and stored procedure/function bodies made of plain statements.
Imports System.Collections.Concurrent

Namespace Oracle.ManagedDataAccess.Client

    ' A PL/SQL statement (K: null assign sql block if fori forq loop while exit return open exec raise commit rollback call).
    Friend Class PlStatement
        Public K, Name As String, E, E2, Tg As Node, St As SqlStatement, Q As SqlQuery, Blk As PlBlock, Rev As Boolean
        Public Body, Else_ As List(Of PlStatement), Conds As List(Of Node), Bodies As List(Of List(Of PlStatement)), Into, Usings As List(Of Node), Modes As List(Of String)
    End Class

    Friend Class PlBlock
        Public Decls As New List(Of Decl), Body As New List(Of PlStatement), Subs As New List(Of Unit), Handlers As New List(Of KeyValuePair(Of List(Of String), List(Of PlStatement)))
    End Class

    ' Kind: V variable, T type, X exception; for parameters I in, O out, B in out.
    Friend Class Decl
        Public Name, Type As String, Init As Node, Kind As Char
    End Class

    Friend Class Unit
        Public Name As String, IsFunc As Boolean, Params As New List(Of Decl), Blk As PlBlock
    End Class

    Friend Class PlVariable
        Public V As Object = DBNull.Value, T As String = ""
    End Class

    ' An actual argument: how to read it and where an OUT value goes.
    Friend Class PlArgument
        Public Name As String, GetV As Func(Of Object), SetV As Action(Of Object)
    End Class

    Friend Class PlParser
        Inherits SqlParser
        Sub New(t As List(Of Token))
            MyBase.New(t)
        End Sub

        Function Block() As PlBlock
            Dim b As New PlBlock
            If Eat("DECLARE") Then Decls(b)
            Need("BEGIN") : Body(b) : Return b
        End Function

        ' Statements, EXCEPTION handlers, END [name];
        Sub Body(b As PlBlock)
            b.Body = Stmts("EXCEPTION", "END")
            If Eat("EXCEPTION") Then
                While Eat("WHEN")
                    Dim names As New List(Of String) From {Name().Last}
                    While Eat("OR") : names.Add(Name().Last) : End While
                    Need("THEN") : b.Handlers.Add(New KeyValuePair(Of List(Of String), List(Of PlStatement))(names, Stmts("WHEN", "END")))
                End While
            End If
            Need("END")
            If Pk().K = "I"c OrElse Pk().K = "Q"c Then P += 1
            Eat(";")
        End Sub

        ' A type up to ; := , ) DEFAULT NOT IS AS (at depth 0).
        Function TypeText() As String
            Dim l As New List(Of String), d = 0
            While Pk().K <> "E"c AndAlso Not (d = 0 AndAlso Array.IndexOf({";", ":=", ",", ")", "DEFAULT", "NOT", "IS", "AS"}, Pk().T) >= 0 AndAlso Pk().K <> "Q"c)
                d += If(Iz("("), 1, If(Iz(")"), -1, 0)) : l.Add(Pk().T) : P += 1
            End While
            Return String.Join(" ", l)
        End Function

        Sub Decls(b As PlBlock)
            While Not Iz("BEGIN") AndAlso Not Iz("END") AndAlso Pk().K <> "E"c
                If Iz("PROCEDURE") OrElse Iz("FUNCTION") Then
                    Dim u = UnitDef() : If u IsNot Nothing Then b.Subs.Add(u)
                    Continue While
                End If
                Dim d As New Decl With {.Kind = "V"c}
                If Eat("PRAGMA") OrElse Eat("TYPE") OrElse Eat("SUBTYPE") OrElse Eat("CURSOR") Then
                    ' CURSOR declarations raise ORA-03001 in this stub, unlike Oracle PL/SQL,
                    ' which accepts explicit cursor declarations and lets the block OPEN, FETCH
                    ' and CLOSE them.
                    If Pk(-1).T = "CURSOR" Then Throw Ora(3001, "unimplemented feature: explicit cursor")
                    If Pk(-1).T <> "PRAGMA" Then d.Kind = "T"c : d.Name = Ident() : b.Decls.Add(d)
                    While Not Eat(";") : P += 1 : End While
                    Continue While
                End If
                d.Name = Ident()
                If Eat("EXCEPTION") Then
                    d.Kind = "X"c
                Else
                    Eat("CONSTANT") : d.Type = TypeText()
                    ' NOT NULL and CONSTANT are parsed but never enforced here. Oracle rejects
                    ' assigning to a constant, and raises an error when a NOT NULL variable is set
                    ' to null.
                    If Eat("NOT") Then Need("NULL")
                    If Eat(":=") OrElse Eat("DEFAULT") Then d.Init = Expr()
                End If
                Need(";") : b.Decls.Add(d)
            End While
        End Sub

        ' PROCEDURE / FUNCTION name [(params)] [RETURN type] IS|AS decls BEGIN ... END; (Nothing for a forward declaration).
        Function UnitDef() As Unit
            Dim u As New Unit With {.IsFunc = Iz("FUNCTION")}
            P += 1 : u.Name = Name().Last
            If Eat("(") Then
                Do
                    Dim d As New Decl With {.Name = Ident(), .Kind = "I"c}
                    Eat("IN")
                    If Eat("OUT") Then d.Kind = If(Pk(-2).T = "IN", "B"c, "O"c)
                    Eat("NOCOPY") : d.Type = TypeText()
                    If Eat(":=") OrElse Eat("DEFAULT") Then d.Init = Expr()
                    u.Params.Add(d)
                Loop While Eat(",")
                Need(")")
            End If
            While Not (Iz("IS") OrElse Iz("AS") OrElse Iz(";") OrElse Pk().K = "E"c) : P += 1 : End While
            If Eat(";") Then Return Nothing
            P += 1 : u.Blk = New PlBlock : Decls(u.Blk) : Need("BEGIN") : Body(u.Blk)
            Return u
        End Function

        ' A stored unit's source: [CREATE [OR REPLACE]] PROCEDURE|FUNCTION ..., or PACKAGE BODY name IS|AS ... END; (its members in Subs).
        Function Source() As PlBlock
            If Eat("CREATE") AndAlso Eat("OR") Then Need("REPLACE")
            Eat("EDITIONABLE") : Eat("NONEDITIONABLE")
            If Not Eat("PACKAGE") Then Return New PlBlock With {.Subs = New List(Of Unit) From {UnitDef()}}
            Need("BODY") : Name()
            While Not (Iz("IS") OrElse Iz("AS")) : P += 1 : End While
            Dim b As New PlBlock : P += 1 : Decls(b)
            If Eat("BEGIN") Then Body(b) Else Need("END")
            Return b
        End Function

        Function Stmts(ParamArray stops() As String) As List(Of PlStatement)
            Dim l As New List(Of PlStatement)
            While Not stops.Any(Function(w) Iz(w)) AndAlso Pk().K <> "E"c
                ' Labels are read and thrown away here. An EXIT that names a label therefore
                ' leaves only the innermost loop, whereas Oracle leaves the labelled enclosing
                ' loop.
                While Iz("<") AndAlso Iz("<", 1) : P += 2 : Ident() : Need(">") : Need(">") : End While
                l.Add(Stmt())
            End While
            Return l
        End Function

        Function Stmt() As PlStatement
            Dim s As New PlStatement, t = Pk()
            s.K = If(t.K = "I"c, t.T.ToLowerInvariant(), "")
            Select Case s.K
                Case "null"
                    If Not Iz(";", 1) Then Exit Select
                    P += 1
                Case "begin", "declare"
                    s.K = "block" : s.Blk = Block() : Return s
                Case "if"
                    P += 1 : s.Conds = New List(Of Node) : s.Bodies = New List(Of List(Of PlStatement))
                    Do : s.Conds.Add(Expr()) : Need("THEN") : s.Bodies.Add(Stmts("ELSIF", "ELSE", "END")) : Loop While Eat("ELSIF")
                    If Eat("ELSE") Then s.Else_ = Stmts("END")
                    Need("END") : Need("IF")
                Case "for"
                    P += 1 : s.Name = Ident() : Need("IN") : s.Rev = Eat("REVERSE")
                    If Iz("(") AndAlso IsQuery(1) Then
                        s.K = "forq" : s.Q = Par(AddressOf Query)
                    Else
                        s.K = "fori" : s.E = Add() : Need("..") : s.E2 = Add()
                    End If
                    LoopBody(s) : Return s
                Case "while", "loop"
                    P += 1
                    If s.K = "while" Then s.E = Expr() Else P -= 1
                    LoopBody(s) : Return s
                Case "exit", "return"
                    P += 1
                    If s.K = "exit" AndAlso Pk().K = "I"c AndAlso Not Iz("WHEN") Then P += 1
                    If Eat("WHEN") OrElse (s.K = "return" AndAlso Not Iz(";")) Then s.E = Expr()
                Case "open"
                    P += 1 : s.Tg = Prim() : Need("FOR")
                    If IsQuery() Then s.Q = Query() Else s.E = Expr() : Usings(s)
                Case "execute"
                    If Not Iz("IMMEDIATE", 1) Then Exit Select
                    P += 2 : s.K = "exec" : s.E = Expr()
                    If Eat("INTO") Then s.Into = Lst(AddressOf Expr)
                    Usings(s)
                Case "raise"
                    P += 1
                    If Not Iz(";") Then s.Name = Name().Last
                Case "commit", "rollback"
                    P += 1 : Eat("WORK")
                Case "select", "insert", "update", "delete", "merge", "with"
                    s.K = "sql" : s.St = MyBase.Stmt()
                Case Else
                    s.K = ""
            End Select
            If s.K = "" OrElse s.K = "execute" OrElse (s.K = "null" AndAlso Not Iz(";")) Then
                Dim x = Prim()
                If Eat(":=") Then
                    s.K = "assign" : s.Tg = x : s.E = Expr()
                ElseIf x.K = "f" OrElse x.K = "id" Then
                    s.K = "call" : s.E = x
                Else
                    Throw Ora(6550, "PLS-00103: Encountered the symbol """ & t.T & """")
                End If
            End If
            Need(";") : Return s
        End Function

        Sub Usings(s As PlStatement)
            If Not Eat("USING") Then Return
            s.Usings = New List(Of Node) : s.Modes = New List(Of String)
            Do
                Dim m = If(Eat("IN"), "IN", "IN")
                If Eat("OUT") Then m = If(Pk(-2).T = "IN", "INOUT", "OUT")
                s.Modes.Add(m) : s.Usings.Add(Expr())
            Loop While Eat(",")
        End Sub

        Sub LoopBody(s As PlStatement)
            Need("LOOP") : s.Body = Stmts("END") : Need("END") : Need("LOOP")
            If Pk().K = "I"c Then P += 1
            Need(";")
        End Sub
    End Class

    ' Binds of a dynamic statement: values from USING, by position (for PL/SQL: by distinct name).
    Friend Class DynResolver
        Inherits Resolver
        Public Vals As List(Of Object), Names As List(Of String)
        Overrides Function BindVal(b As Node) As Object
            Dim i = If(Names Is Nothing, b.Ix, Names.IndexOf(b.S))
            If i < 0 OrElse i >= Vals.Count Then Throw Ora(1008, "not all variables bound")
            Return Vals(i)
        End Function
    End Class

    ' The running state of one PL/SQL block or unit: variables, binds assigned so far, SQL%ROWCOUNT.
    Friend Class PlEnvironment
        Inherits Resolver
        Public Ss As OracleSession, Outer As Resolver, Scopes As New List(Of Dictionary(Of String, PlVariable)), BindCache As New Dictionary(Of String, Object)
        Public PkgBlk As PlBlock, Owner, Pkg As String, RowCount As Integer = -1, Ret As Object = DBNull.Value, Err As OracleException
        Shared ReadOnly Excs As New Dictionary(Of String, Integer) From {{"NO_DATA_FOUND", 1403}, {"TOO_MANY_ROWS", 1422}, {"DUP_VAL_ON_INDEX", 1},
            {"ZERO_DIVIDE", 1476}, {"VALUE_ERROR", 6502}, {"INVALID_NUMBER", 1722}, {"INVALID_CURSOR", 1001}}

        Sub New(s As OracleSession, outer As Resolver, owner As String)
            Ss = s : Me.Outer = outer : Me.Owner = owner
        End Sub

        Function Find(n As String) As PlVariable
            For i = Scopes.Count - 1 To 0 Step -1
                If Scopes(i).ContainsKey(n) Then Return Scopes(i)(n)
            Next
            Return Nothing
        End Function

        Overrides Function TryVar(nm As List(Of String), ByRef v As Object) As Boolean
            ' SQLCODE and SQLERRM resolve here only while a handler is running. Oracle gives 0 and
            ' a normal-completion message for them outside a handler.
            If nm.Count = 1 AndAlso Err IsNot Nothing AndAlso (nm(0) = "SQLCODE" OrElse nm(0) = "SQLERRM") Then v = If(nm(0) = "SQLCODE", CObj(-Err.Number), Err.Message) : Return True
            Dim pv = Find(nm(0))
            If pv Is Nothing OrElse nm.Count > 2 Then Return False
            If nm.Count = 1 Then v = pv.V : Return True
            Dim rec = TryCast(pv.V, Dictionary(Of String, Object))
            If rec Is Nothing OrElse Not rec.ContainsKey(nm(1)) Then Return False
            v = rec(nm(1)) : Return True
        End Function

        Overrides Function BindVal(b As Node) As Object
            If BindCache.ContainsKey(b.S) Then Return BindCache(b.S)
            If Outer Is Nothing Then Throw Ora(1008, "not all variables bound")
            Return Outer.BindVal(b)
        End Function

        Overrides Function Attr(e As Node) As Object
            If e.Nm.Count <> 1 OrElse e.Nm(0) <> "SQL" Then Return MyBase.Attr(e)
            If RowCount < 0 Then Return DBNull.Value
            ' Any attribute other than ROWCOUNT and FOUND is answered as NOTFOUND, so SQL%ISOPEN
            ' is true after a statement that touched no rows. In Oracle, SQL%ISOPEN of the
            ' implicit cursor is always FALSE.
            Return If(e.S = "ROWCOUNT", CObj(RowCount), If(e.S = "FOUND", RowCount > 0, RowCount = 0))
        End Function

        Overrides Function LocalFn(f As Node) As String
            If PkgBlk Is Nothing OrElse f.Nm.Count <> 1 OrElse Not PkgBlk.Subs.Any(Function(u) u.IsFunc AndAlso u.Name = f.Nm(0)) Then Return Nothing
            Return Owner & "." & Pkg & "." & f.Nm(0)
        End Function

        ' A value converted to a declared PL/SQL type (numbers Decimal, dates DateTime, texts String).
        Shared Function Coerce(v As Object, t As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then Return DBNull.Value
            Dim u = If(t, "").ToUpperInvariant()
            If u = "" OrElse u.Contains("%") OrElse TypeOf v Is Boolean Then Return v
            ' Declared lengths such as VARCHAR2(10) are not checked in this stub, so a longer text
            ' is stored whole. Oracle raises ORA-06502 when a value is too large for the variable.
            If u.Contains("CHAR") OrElse u.StartsWith("CLOB") OrElse u.StartsWith("LONG") Then Return OracleFunctions.Str(v)
            If u.StartsWith("DATE") OrElse u.StartsWith("TIMESTAMP") Then Return OracleFunctions.Dt_(v)
            If u.StartsWith("BOOLEAN") Then Return OracleFunctions.Dbl(v) <> 0
            If Not (u.StartsWith("NUMBER") OrElse u.Contains("INT") OrElse u.StartsWith("FLOAT") OrElse u.StartsWith("DEC")) Then Return v
            Try
                Return OracleFunctions.Num(v)
            Catch ex As OracleException
                Throw Ora(6502, "PL/SQL: numeric or value error: character to number conversion error")
            End Try
        End Function

        ' Expressions are evaluated by SQLite as SELECT <expr>, with variables as binds.
        Function Eval(e As Node) As Object
            Dim v As Object = Nothing
            If e.K = "s" OrElse e.K = "null" Then Return If(String.IsNullOrEmpty(e.S), CObj(DBNull.Value), e.S)
            If e.K = "b" Then Return BindVal(e)
            If e.K = "n" Then Return OracleFunctions.Num(e.S)
            If e.K = "id" AndAlso TryVar(e.Nm, v) Then Return v
            Dim em As New SqliteWriter(Ss, Me, Owner), sql = "SELECT " & em.E(e)
            Return Ss.Query(sql, em.Prm, em.Ty(e)).Rows(0)(0)
        End Function

        Function Cond(e As Node) As Boolean
            Dim v As Object = Nothing
            If e.K = "id" AndAlso TryVar(e.Nm, v) AndAlso TypeOf v Is Boolean Then Return CBool(v)
            Dim em As New SqliteWriter(Ss, Me, Owner), sql = "SELECT CASE WHEN " & em.E(e) & " THEN 1 ELSE 0 END"
            Return CInt(Ss.Query(sql, em.Prm, "N").Rows(0)(0)) = 1
        End Function

        Sub Assign(t As Node, v As Object)
            If t.K = "b" Then BindCache(t.S) = If(v, DBNull.Value) : Return
            Dim pv = If(t.K = "id", Find(t.Nm(0)), Nothing)
            If pv IsNot Nothing AndAlso t.Nm.Count = 1 Then pv.V = Coerce(v, pv.T) : Return
            If pv IsNot Nothing AndAlso t.Nm.Count = 2 AndAlso TypeOf pv.V Is Dictionary(Of String, Object) Then DirectCast(pv.V, Dictionary(Of String, Object))(t.Nm(1)) = If(v, DBNull.Value) : Return
            Throw Ora(6550, "PLS-00201: identifier '" & If(t.Nm Is Nothing, t.S, String.Join(".", t.Nm)) & "' must be declared")
        End Sub

        Sub Declare_(d As Decl)
            Dim pv As New PlVariable With {.T = If(d.Type, "")}, sc = Scopes.Last()
            If d.Kind = "T"c Then Return
            If d.Init IsNot Nothing Then pv.V = Coerce(Eval(d.Init), pv.T)
            If d.Kind = "X"c Then pv.V = d
            sc(d.Name) = pv
        End Sub

        ' Runs a block in a new scope; an error goes to the first handler that names it (or OTHERS).
        Function RunBlk(b As PlBlock) As Integer
            Scopes.Add(New Dictionary(Of String, PlVariable))
            Try
                For Each d In b.Decls : Declare_(d) : Next
                Try
                    Return Run(b.Body)
                Catch ex As Exception When b.Handlers.Count > 0
                    Dim oe = If(TryCast(ex, OracleException), Ora(6502, "PL/SQL: numeric or value error: " & ex.Message))
                    Dim num As Integer
                    For Each h In b.Handlers
                        If h.Key.Any(Function(n) n = "OTHERS" OrElse (Excs.TryGetValue(n, num) AndAlso oe.Number = num) OrElse CStr(oe.Data("exc")) = n) Then
                            Dim prev = Err : Err = oe
                            Try
                                Return Run(h.Value)
                            Finally
                                Err = prev
                            End Try
                        End If
                    Next
                    Throw oe
                End Try
            Finally
                Scopes.RemoveAt(Scopes.Count - 1)
            End Try
        End Function

        ' Runs statements; returns 0, 1 after EXIT, 2 after RETURN.
        Function Run(l As List(Of PlStatement)) As Integer
            For Each s In l
                Dim r = One(s)
                If r <> 0 Then Return r
            Next
            Return 0
        End Function

        ' Runs a loop body with the loop variable in its own scope; False to leave the loop.
        Function Iter(s As PlStatement, name As String, v As Object, ByRef r As Integer) As Boolean
            If name IsNot Nothing Then Scopes.Last()(name) = New PlVariable With {.V = v}
            r = Run(s.Body)
            Return r = 0
        End Function

        Function One(s As PlStatement) As Integer
            Select Case s.K
                Case "assign" : Assign(s.Tg, Eval(s.E))
                Case "sql" : Sql(s.St)
                Case "block" : Return RunBlk(s.Blk)
                Case "call" : CallStmt(s.E)
                Case "exec" : ExecImmediate(s)
                Case "exit" : If s.E Is Nothing OrElse Cond(s.E) Then Return 1
                Case "commit", "rollback" : Ss.EndTxn(s.K = "commit")
                Case "return"
                    If s.E IsNot Nothing Then Ret = Eval(s.E)
                    Return 2
                Case "if"
                    For i = 0 To s.Conds.Count - 1
                        If Cond(s.Conds(i)) Then Return Run(s.Bodies(i))
                    Next
                    If s.Else_ IsNot Nothing Then Return Run(s.Else_)
                Case "fori", "forq", "loop", "while"
                    Dim r = 0
                    Scopes.Add(New Dictionary(Of String, PlVariable))
                    Try
                        If s.K = "fori" Then
                            Dim lo = OracleFunctions.Int_(Eval(s.E)), hi = OracleFunctions.Int_(Eval(s.E2))
                            For i = If(s.Rev, hi, lo) To If(s.Rev, lo, hi) Step If(s.Rev, -1, 1)
                                If Not Iter(s, s.Name, CDec(i), r) Then Exit For
                            Next
                        ElseIf s.K = "forq" Then
                            Dim rs = Ss.RunSt(New SqlStatement With {.K = "SELECT", .Q = s.Q}, Me, Owner)
                            For Each row In rs.Rows
                                If Not Iter(s, s.Name, Rec(rs, row), r) Then Exit For
                            Next
                        Else
                            While (s.K = "loop" OrElse Cond(s.E)) AndAlso Iter(s, Nothing, Nothing, r) : End While
                        End If
                    Finally
                        Scopes.RemoveAt(Scopes.Count - 1)
                    End Try
                    Return If(r = 2, 2, 0)
                Case "open"
                    Dim rs = If(s.Q IsNot Nothing, Ss.RunSt(New SqlStatement With {.K = "SELECT", .Q = s.Q}, Me, Owner),
                                Ss.RunSql(OracleFunctions.Str(Eval(s.E)), New DynResolver With {.Vals = If(s.Usings, New List(Of Node)).Select(AddressOf Eval).ToList()}))
                    Assign(s.Tg, New Types.OracleRefCursor(rs))
                Case "raise"
                    If s.Name Is Nothing Then Throw If(Err, Ora(6550, "PLS-00367: a RAISE statement with no exception name must be inside an exception handler"))
                    Dim num As Integer
                    If Excs.TryGetValue(s.Name, num) Then Throw Ora(num, s.Name)
                    Dim ex = Ora(6510, "PL/SQL: unhandled user-defined exception") : ex.Data("exc") = s.Name : Throw ex
            End Select
            Return 0
        End Function

        Shared Function Rec(rs As ResultRows, row As Object()) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To rs.Names.Count - 1 : d(rs.Names(i)) = row(i) : Next
            Return d
        End Function

        ' SELECT ... INTO / EXECUTE IMMEDIATE ... INTO: exactly one row.
        Sub Into(targets As List(Of Node), rs As ResultRows)
            If rs.Rows.Count <> 1 Then Throw If(rs.Rows.Count = 0, Ora(1403, "no data found"), Ora(1422, "exact fetch returns more than requested number of rows"))
            If targets.Count <> rs.Names.Count Then Throw Ora(947, If(targets.Count > rs.Names.Count, "not enough values", "too many values"))
            For i = 0 To targets.Count - 1 : Assign(targets(i), rs.Rows(0)(i)) : Next
            RowCount = 1
        End Sub

        Sub Sql(st As SqlStatement)
            Dim rs = Ss.RunSt(st, Me, Owner)
            If st.K <> "SELECT" Then RowCount = rs.Affected : Return
            If st.Q.Into Is Nothing Then Throw Ora(6550, "PLS-00428: an INTO clause is expected in this SELECT statement")
            Into(st.Q.Into, rs)
        End Sub

        ' EXECUTE IMMEDIATE: DDL (Catalog), ALTER SESSION, SQL with positional binds, or a PL/SQL block whose OUT binds come back.
        Sub ExecImmediate(s As PlStatement)
            Dim text = If(OracleFunctions.Str(Eval(s.E)), "").Trim(), toks = Lexer.Lex(text)
            Dim us = If(s.Usings, New List(Of Node)), modes = If(s.Modes, New List(Of String))
            Dim vals = us.Select(Function(u, i) If(modes(i) = "OUT", DBNull.Value, Eval(u))).ToList()
            If toks(0).T <> "BEGIN" AndAlso toks(0).T <> "DECLARE" Then
                Dim rs = Ss.RunSql(text, New DynResolver With {.Vals = vals}, toks)
                If s.Into IsNot Nothing Then Into(s.Into, rs) Else RowCount = rs.Affected
                Return
            End If
            Dim names = toks.Where(Function(t) t.K = "B"c).Select(Function(t) t.T).Distinct().ToList()
            If names.Count <> us.Count Then Throw If(names.Count > us.Count, Ora(1008, "not all variables bound"), Ora(1006, "bind variable does not exist"))
            Dim inner As New PlEnvironment(Ss, New DynResolver With {.Vals = vals, .Names = names}, Ss.CurrentSchema), p As New PlParser(toks), b = p.Block()
            If p.Pk().K <> "E"c Then Throw p.Bad()
            inner.RunBlk(b)
            For i = 0 To us.Count - 1
                If modes(i) <> "IN" AndAlso inner.BindCache.ContainsKey(names(i)) Then Assign(us(i), inner.BindCache(names(i)))
            Next
        End Sub

        Sub CallStmt(e As Node)
            Dim nm = e.Nm, name = String.Join(".", nm).Replace("SYS.", "")
            Select Case name
                ' Any error number is accepted here, with its sign dropped. Oracle's
                ' RAISE_APPLICATION_ERROR allows only -20000 to -20999 and reports another error
                ' for numbers outside that range.
                Case "RAISE_APPLICATION_ERROR" : Throw New OracleException(Math.Abs(OracleFunctions.Int_(Eval(e.A(0)))), OracleFunctions.Str(Eval(e.A(1))))
                Case "DBMS_LOCK.SLEEP", "DBMS_SESSION.SLEEP" : Threading.Thread.Sleep(CInt(OracleFunctions.Dbl(Eval(e.A(0))) * 1000)) : Return
            End Select
            ' DBMS_OUTPUT calls are silently ignored in this stub. Oracle's DBMS_OUTPUT keeps a
            ' session buffer, so text written with PUT_LINE can be read back with GET_LINE.
            If name.StartsWith("DBMS_OUTPUT.") Then Return
            Dim args = e.A.Select(Function(a)
                                      Dim x = If(a.K = "named", a.A(0), a)
                                      Return New PlArgument With {.Name = If(a.K = "named", a.S, Nothing), .GetV = Function() Eval(x), .SetV = Sub(v) Assign(x, v)}
                                  End Function).ToList()
            If PkgBlk IsNot Nothing AndAlso nm.Count = 1 AndAlso PkgBlk.Subs.Any(Function(u) u.Name = nm(0)) Then Plsql.Invoke(Ss, Owner, Pkg, PkgBlk, nm(0), args, True) : Return
            Dim key = Plsql.FindUnit(Ss, nm, Owner)
            If key Is Nothing Then Throw Ora(6550, "PLS-00201: identifier '" & name & "' must be declared")
            Plsql.Invoke(Ss, key.Item1, key.Item2, Plsql.Load(Ss, key.Item1, key.Item2, nm.Last), nm.Last, args, True)
        End Sub
    End Class

    Friend Module Plsql
        ReadOnly Cache As New ConcurrentDictionary(Of String, PlBlock)

        ' An anonymous block sent by a command; binds assigned in it go to the output parameters.
        Function RunBlock(ss As OracleSession, toks As List(Of Token), r As CmdResolver, ps As OracleParameterCollection) As ResultRows
            Dim p As New PlParser(toks), b = p.Block()
            If p.Pk().K <> "E"c Then Throw p.Bad()
            For Each t In toks.Where(Function(x) x.K = "B"c) : r.Param(t.T) : Next
            Dim en As New PlEnvironment(ss, r, ss.CurrentSchema)
            en.RunBlk(b)
            For Each kv In en.BindCache
                Dim prm = r.Param(kv.Key)
                If prm.Direction <> ParameterDirection.Input Then prm.SetOut(kv.Value)
            Next
            Return Result(ps)
        End Function

        ' ODP.NET's ExecuteReader on a block or procedure reads its first ref cursor output.
        Function Result(ps As OracleParameterCollection) As ResultRows
            For Each p As OracleParameter In ps
                Dim rc = TryCast(p.Value, Types.OracleRefCursor)
                If p.Direction <> ParameterDirection.Input AndAlso rc IsNot Nothing Then Return New ResultRows With {.Names = rc.R.Names, .Types = rc.R.Types, .Rows = rc.R.Rows}
            Next
            Return New ResultRows
        End Function

        ' CommandType.StoredProcedure: parameters bind by position, or by name with BindByName; a ReturnValue parameter gets a function's result.
        Function CallProc(ss As OracleSession, cmd As OracleCommand) As ResultRows
            Dim nm = cmd.CommandText.Trim().Split("."c).Select(Function(x) If(x.StartsWith(""""), x.Trim(""""c), x.Trim().ToUpperInvariant())).ToList()
            Dim key = FindUnit(ss, nm, ss.CurrentSchema), args As New List(Of PlArgument), retP As OracleParameter = Nothing
            If key Is Nothing Then Throw Ora(6550, "line 1, column 7: PLS-00201: identifier '" & cmd.CommandText & "' must be declared")
            For Each p As OracleParameter In cmd.Parameters
                If p.Direction = ParameterDirection.ReturnValue Then retP = p : Continue For
                Dim pp = p
                args.Add(New PlArgument With {.Name = If(cmd.BindByName, p.ParameterName.TrimStart(":"c).ToUpperInvariant(), Nothing), .GetV = Function() pp.InValue(), .SetV = Sub(v) pp.SetOut(v)})
            Next
            Dim ret = Invoke(ss, key.Item1, key.Item2, Load(ss, key.Item1, key.Item2, nm.Last), nm.Last, args, retP Is Nothing)
            If retP IsNot Nothing Then retP.SetOut(ret)
            Return Result(cmd.Parameters)
        End Function

        ' A stored function called from SQL through ora('CALL', 'OWNER.PKG.NAME', args...); '=>NAME' marks a named argument.
        Function CallFunction(ss As OracleSession, key As String, a() As Object) As Object
            Dim k = key.Split("."c), args As New List(Of PlArgument), i = 0
            While i < a.Length
                Dim nmd = If(TypeOf a(i) Is String AndAlso CStr(a(i)).StartsWith("=>"), CStr(a(i)).Substring(2), Nothing)
                If nmd IsNot Nothing Then i += 1
                Dim v = a(i) : i += 1
                args.Add(New PlArgument With {.Name = nmd, .GetV = Function() v})
            End While
            Return Invoke(ss, k(0), k(1), Load(ss, k(0), k(1), k(2)), k(2), args, False)
        End Function

        ' Finds a stored procedure or function in ALL_OBJECTS: (owner, package or "") or Nothing.
        Function FindUnit(ss As OracleSession, nm As List(Of String), schema As String) As Tuple(Of String, String)
            Dim ty = Function(o As String, n As String) CStr(ss.Scalar("SELECT group_concat(OBJECT_TYPE) FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1", o, n))
            Dim isUnit = Function(t As String) t IsNot Nothing AndAlso (t.Contains("PROCEDURE") OrElse t.Contains("FUNCTION"))
            Dim isPkg = Function(t As String) t IsNot Nothing AndAlso t.Contains("PACKAGE")
            If nm.Count = 1 AndAlso isUnit(ty(schema, nm(0))) Then Return Tuple.Create(schema, "")
            If nm.Count = 2 AndAlso isPkg(ty(schema, nm(0))) Then Return Tuple.Create(schema, nm(0))
            If nm.Count = 2 AndAlso isUnit(ty(nm(0), nm(1))) Then Return Tuple.Create(nm(0), "")
            If nm.Count = 3 AndAlso isPkg(ty(nm(0), nm(1))) Then Return Tuple.Create(nm(0), nm(1))
            Return Nothing
        End Function

        ' Reads a unit's source from ALL_SOURCE (an INVALID unit is recompiled first, as Oracle does) and returns what it defines.
        Function Load(ss As OracleSession, owner As String, pkg As String, name As String) As PlBlock
            Dim obj = If(pkg = "", name, pkg), what = If(pkg = "", "", "package body ")
            Dim stat = Function(t As String)
                           Dim r = CStr(ss.Scalar("SELECT STATUS FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1 AND OBJECT_TYPE = @p2", owner, obj, t))
                           Return If(r = "INVALID", Catalog.Compile(ss, owner, obj, t), r)
                       End Function
            Dim type = If(pkg = "", CStr(ss.Scalar("SELECT OBJECT_TYPE FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1 AND OBJECT_TYPE IN ('PROCEDURE','FUNCTION')", owner, obj)), "PACKAGE BODY")
            If pkg <> "" AndAlso stat("PACKAGE") = "INVALID" Then Throw Ora(4063, "package """ & owner & "." & obj & """ has errors")
            Dim st = stat(type)
            If st Is Nothing Then Throw Ora(4067, "not executed, package body """ & owner & "." & obj & """ does not exist")
            If st = "INVALID" Then Throw Ora(4063, If(pkg = "", type.ToLowerInvariant() & " ", what) & """" & owner & "." & obj & """ has errors")
            Dim lines As New List(Of String)
            Using c = ss.Db.CreateCommand()
                c.CommandText = "SELECT TEXT FROM ALL_SOURCE WHERE OWNER = @p0 AND NAME = @p1 AND TYPE = @p2 ORDER BY LINE"
                c.Parameters.AddWithValue("@p0", owner) : c.Parameters.AddWithValue("@p1", obj) : c.Parameters.AddWithValue("@p2", type)
                Using r = c.ExecuteReader()
                    While r.Read() : lines.Add(If(OracleFunctions.Str(r.GetValue(0)), "")) : End While
                End Using
            End Using
            Dim text = String.Concat(lines.Select(Function(l) If(l.EndsWith(vbLf), l, l & vbLf)))
            Return Cache.GetOrAdd(type & ":" & text, Function(k) New PlParser(Lexer.Lex(text)).Source())
        End Function

        ' Runs a unit with actual arguments (by position or name); OUT values go back through each PlArgument.
        Function Invoke(ss As OracleSession, owner As String, pkg As String, blk As PlBlock, name As String, args As List(Of PlArgument), proc As Boolean) As Object
            Dim fits = Function(u As Unit) u.Name = name AndAlso u.IsFunc <> proc AndAlso u.Params.Count >= args.Count AndAlso args.All(Function(a) a.Name Is Nothing OrElse u.Params.Any(Function(p) p.Name = a.Name)) AndAlso
                                               u.Params.Where(Function(p, i) p.Init Is Nothing AndAlso i >= args.Count AndAlso Not args.Any(Function(a) a.Name = p.Name)).Count() = 0
            Dim unit = blk.Subs.Where(fits).OrderBy(Function(u) u.Params.Count).FirstOrDefault()
            If unit Is Nothing Then Throw Ora(6550, "PLS-00306: wrong number or types of arguments in call to '" & name & "'")
            Dim en As New PlEnvironment(ss, Nothing, owner) With {.Pkg = pkg, .PkgBlk = If(pkg = "", Nothing, blk)}
            en.Scopes.Add(New Dictionary(Of String, PlVariable))
            Dim prevSchema = ss.CurrentSchema, bound As New List(Of KeyValuePair(Of Decl, PlArgument))
            ss.CurrentSchema = owner
            Try
                If pkg <> "" Then
                    ' Package-level declarations are declared again from their initial values on
                    ' every call. Oracle keeps package variable state for the whole session
                    ' between calls.
                    For Each d In blk.Decls : en.Declare_(d) : Next
                End If
                Dim frame As New Dictionary(Of String, PlVariable)
                en.Scopes.Add(frame)
                For i = 0 To unit.Params.Count - 1
                    Dim p = unit.Params(i), a = args.FirstOrDefault(Function(x) x.Name = p.Name)
                    If a Is Nothing AndAlso i < args.Count AndAlso args(i).Name Is Nothing Then a = args(i)
                    Dim pv As New PlVariable With {.T = p.Type}
                    If a IsNot Nothing AndAlso p.Kind <> "O"c Then pv.V = PlEnvironment.Coerce(a.GetV(), p.Type)
                    If a Is Nothing AndAlso p.Init IsNot Nothing Then pv.V = PlEnvironment.Coerce(en.Eval(p.Init), p.Type)
                    frame(p.Name) = pv
                    If a IsNot Nothing AndAlso p.Kind <> "I"c Then bound.Add(New KeyValuePair(Of Decl, PlArgument)(p, a))
                Next
                en.RunBlk(unit.Blk)
                For Each kv In bound : kv.Value.SetV(frame(kv.Key.Name).V) : Next
            Finally
                ss.CurrentSchema = prevSchema
            End Try
            Return en.Ret
        End Function
    End Module

End Namespace
