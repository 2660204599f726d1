' Stands in for the PL/SQL engine: anonymous blocks and stored procedure/function bodies made of plain statements.
Imports System.Collections.Concurrent

Namespace Oracle.ManagedDataAccess.Client

    Friend Class PS
        Public K As String, E, E2, Tg As Nd, St As St, Q As Sel, Blk As Blk, Name As String, Rev As Boolean
        Public Body, Else_ As List(Of PS), Conds As List(Of Nd), Bodies As List(Of List(Of PS))
        Public Into, Usings As List(Of Nd), Modes As List(Of String)
    End Class

    Friend Class Blk
        Public Decls As New List(Of Decl), Body As New List(Of PS), Subs As New List(Of Unit)
        Public Handlers As New List(Of KeyValuePair(Of List(Of String), List(Of PS)))
    End Class

    Friend Class Decl
        Public Name, Type As String, Init As Nd, Kind As Char, Q As Sel   ' Kind: V variable, C cursor, T type, X exception; params: I, O, B (in out)
    End Class

    Friend Class Unit
        Public Name As String, IsFunc As Boolean, Params As New List(Of Decl), Blk As Blk
    End Class

    Friend Class PVar
        Public V As Object = DBNull.Value, T As String = ""
    End Class

    Friend Class Cur
        Public R As Rs, Pos As Integer, Open As Boolean, Fnd As Object = DBNull.Value
    End Class

    ' An actual argument: how to read it and where an OUT value goes.
    Friend Class Arg
        Public Name As String, GetV As Func(Of Object), SetV As Action(Of Object)
    End Class

    Friend Class PlParser
        Inherits SqlParser
        Sub New(t As List(Of Tk))
            MyBase.New(t)
        End Sub

        Function Block() As Blk
            Dim b As New Blk
            If EatW("DECLARE") Then Decls(b)
            NeedW("BEGIN") : Body(b)
            Return b
        End Function

        Sub Body(b As Blk)
            b.Body = Stmts("EXCEPTION", "END")
            If EatW("EXCEPTION") Then
                While EatW("WHEN")
                    Dim names As New List(Of String) From {Name().Last}
                    While EatW("OR") : names.Add(Name().Last) : End While
                    NeedW("THEN")
                    b.Handlers.Add(New KeyValuePair(Of List(Of String), List(Of PS))(names, Stmts("WHEN", "END")))
                End While
            End If
            NeedW("END")
            If Pk().K = "I"c OrElse Pk().K = "Q"c Then P += 1
            EatO(";")
        End Sub

        Function TypeText() As String
            Dim sb As New Text.StringBuilder, d = 0
            Do
                Dim t = Pk()
                If t.K = "E"c Then Exit Do
                If d = 0 AndAlso ((t.K = "O"c AndAlso (t.T = ";" OrElse t.T = ":=" OrElse t.T = "," OrElse t.T = ")")) OrElse (t.K = "I"c AndAlso (t.T = "DEFAULT" OrElse t.T = "NOT" OrElse t.T = "IS" OrElse t.T = "AS"))) Then Exit Do
                If t.K = "O"c AndAlso t.T = "(" Then d += 1
                If t.K = "O"c AndAlso t.T = ")" Then d -= 1
                sb.Append(If(sb.Length > 0 AndAlso t.K = "I"c AndAlso Char.IsLetter(sb(sb.Length - 1)), " ", "") & t.T) : P += 1
            Loop
            Return sb.ToString()
        End Function

        Sub Decls(b As Blk)
            While Not IsW("BEGIN") AndAlso Not IsW("END") AndAlso Pk().K <> "E"c
                If IsW("PROCEDURE") OrElse IsW("FUNCTION") Then
                    Dim u = UnitDef() : If u IsNot Nothing Then b.Subs.Add(u)
                    Continue While
                End If
                Dim d As New Decl With {.Kind = "V"c}
                If EatW("PRAGMA") OrElse EatW("TYPE") OrElse EatW("SUBTYPE") Then
                    d.Kind = "T"c
                    If Pk(-1).T <> "PRAGMA" Then d.Name = Ident() : d.Type = String.Join(" ", Tks.Skip(P).TakeWhile(Function(t) t.T <> ";").Select(Function(t) t.T))
                    While Not EatO(";") : P += 1 : End While
                    If d.Name IsNot Nothing Then b.Decls.Add(d)
                    Continue While
                End If
                If EatW("CURSOR") Then
                    d.Kind = "C"c : d.Name = Ident() : NeedW("IS") : d.Q = Query() : NeedO(";") : b.Decls.Add(d) : Continue While
                End If
                d.Name = Ident()
                If EatW("EXCEPTION") Then
                    d.Kind = "X"c
                Else
                    EatW("CONSTANT") : d.Type = TypeText()
                    If EatW("NOT") Then NeedW("NULL")
                    If EatO(":=") OrElse EatW("DEFAULT") Then d.Init = Expr()
                End If
                NeedO(";") : b.Decls.Add(d)
            End While
        End Sub

        ' PROCEDURE / FUNCTION name [(params)] [RETURN type] IS|AS decls BEGIN ... END; (Nothing for a forward declaration)
        Function UnitDef() As Unit
            Dim u As New Unit With {.IsFunc = IsW("FUNCTION")}
            P += 1 : u.Name = Name().Last
            If EatO("(") Then
                Do
                    Dim d As New Decl With {.Name = Ident(), .Kind = "I"c}
                    If EatW("IN") Then d.Kind = "I"c
                    If EatW("OUT") Then d.Kind = If(Pk(-2).T = "IN", "B"c, "O"c)
                    EatW("NOCOPY") : d.Type = TypeText()
                    If EatO(":=") OrElse EatW("DEFAULT") Then d.Init = Expr()
                    u.Params.Add(d)
                Loop While EatO(",")
                NeedO(")")
            End If
            If EatW("RETURN") Then TypeText()
            While Not (IsW("IS") OrElse IsW("AS") OrElse IsO(";") OrElse Pk().K = "E"c) : P += 1 : End While
            If EatO(";") Then Return Nothing
            P += 1
            u.Blk = New Blk : Decls(u.Blk)
            NeedW("BEGIN") : Body(u.Blk)
            Return u
        End Function

        ' A stored unit's source: [CREATE [OR REPLACE]] PROCEDURE|FUNCTION ... or PACKAGE BODY name IS ... END;
        Function Source(ByRef pkg As Blk) As Unit
            If EatW("CREATE") Then
                If EatW("OR") Then NeedW("REPLACE")
            End If
            EatW("EDITIONABLE") : EatW("NONEDITIONABLE")
            If EatW("PACKAGE") Then
                NeedW("BODY") : Name()
                While Not (IsW("IS") OrElse IsW("AS")) : P += 1 : End While
                P += 1 : pkg = New Blk : Decls(pkg)
                If EatW("BEGIN") Then Body(pkg) Else NeedW("END")
                Return Nothing
            End If
            Return UnitDef()
        End Function

        Function Stmts(ParamArray stops() As String) As List(Of PS)
            Dim l As New List(Of PS)
            While Not stops.Any(Function(w) IsW(w)) AndAlso Pk().K <> "E"c
                While IsO("<") AndAlso IsO("<", 1)
                    P += 2 : Ident() : NeedO(">") : NeedO(">")
                End While
                l.Add(Stmt())
            End While
            Return l
        End Function

        Function Stmt() As PS
            Dim s As New PS, t = Pk()
            If t.K = "I"c Then
                Select Case t.T
                    Case "NULL"
                        If IsO(";", 1) Then P += 2 : s.K = "null" : Return s
                    Case "BEGIN", "DECLARE"
                        s.K = "block" : s.Blk = Block() : Return s
                    Case "IF"
                        P += 1 : s.K = "if" : s.Conds = New List(Of Nd) : s.Bodies = New List(Of List(Of PS))
                        Do
                            s.Conds.Add(Expr()) : NeedW("THEN") : s.Bodies.Add(Stmts("ELSIF", "ELSE", "END"))
                        Loop While EatW("ELSIF")
                        If EatW("ELSE") Then s.Else_ = Stmts("END")
                        NeedW("END") : NeedW("IF") : NeedO(";") : Return s
                    Case "FOR"
                        P += 1 : s.Name = Ident() : NeedW("IN")
                        s.Rev = EatW("REVERSE")
                        If IsO("(") AndAlso IsQueryStart(1) Then
                            P += 1 : s.K = "forq" : s.Q = Query() : NeedO(")")
                        ElseIf (Pk().K = "I"c) AndAlso IsW("LOOP", 1) Then
                            s.K = "forq" : s.E = New Nd With {.K = "id", .Nm = New List(Of String) From {Ident()}}
                        Else
                            s.K = "fori" : s.E = Add() : NeedO("..") : s.E2 = Add()
                        End If
                        LoopBody(s) : Return s
                    Case "WHILE"
                        P += 1 : s.K = "while" : s.E = Expr() : LoopBody(s) : Return s
                    Case "LOOP"
                        s.K = "loop" : LoopBody(s) : Return s
                    Case "EXIT", "CONTINUE"
                        P += 1 : s.K = t.T.ToLowerInvariant()
                        If Pk().K = "I"c AndAlso Not IsW("WHEN") Then P += 1
                        If EatW("WHEN") Then s.E = Expr()
                        NeedO(";") : Return s
                    Case "RETURN"
                        P += 1 : s.K = "return"
                        If Not IsO(";") Then s.E = Expr()
                        NeedO(";") : Return s
                    Case "OPEN"
                        P += 1 : s.K = "open" : s.Tg = Prim()
                        If EatW("FOR") Then
                            If IsQueryStart() Then s.Q = Query() Else s.E = Expr() : Usings(s)
                        End If
                        NeedO(";") : Return s
                    Case "FETCH"
                        P += 1 : s.K = "fetch" : s.Tg = Prim() : NeedW("INTO") : s.Into = ExprList() : NeedO(";") : Return s
                    Case "CLOSE"
                        P += 1 : s.K = "close" : s.Tg = Prim() : NeedO(";") : Return s
                    Case "EXECUTE"
                        If IsW("IMMEDIATE", 1) Then
                            P += 2 : s.K = "exec" : s.E = Expr()
                            If EatW("INTO") Then s.Into = ExprList()
                            Usings(s) : NeedO(";") : Return s
                        End If
                    Case "RAISE"
                        P += 1 : s.K = "raise"
                        If Not IsO(";") Then s.Name = Name().Last
                        NeedO(";") : Return s
                    Case "COMMIT", "ROLLBACK", "SAVEPOINT"
                        P += 1 : s.K = t.T.ToLowerInvariant()
                        While Not EatO(";") : P += 1 : End While
                        Return s
                    Case "SELECT", "INSERT", "UPDATE", "DELETE", "MERGE", "WITH"
                        s.K = "sql" : s.St = MyBase.Stmt() : NeedO(";") : Return s
                End Select
            End If
            If t.K = "O"c AndAlso t.T = "(" AndAlso IsQueryStart() Then s.K = "sql" : s.St = MyBase.Stmt() : NeedO(";") : Return s
            Dim x = Prim()
            If EatO(":=") Then
                s.K = "assign" : s.Tg = x : s.E = Expr()
            ElseIf x.K = "f" OrElse x.K = "id" Then
                s.K = "call" : s.E = x
            Else
                Throw Ora(6550, "PLS-00103: Encountered the symbol """ & t.T & """")
            End If
            NeedO(";") : Return s
        End Function

        Sub Usings(s As PS)
            If Not EatW("USING") Then Return
            s.Usings = New List(Of Nd) : s.Modes = New List(Of String)
            Do
                Dim m = "IN"
                If EatW("IN") Then m = "IN"
                If EatW("OUT") Then m = If(Pk(-2).T = "IN", "INOUT", "OUT")
                s.Modes.Add(m) : s.Usings.Add(Expr())
            Loop While EatO(",")
        End Sub

        Sub LoopBody(s As PS)
            NeedW("LOOP") : s.Body = Stmts("END") : NeedW("END") : NeedW("LOOP")
            If Pk().K = "I"c Then P += 1
            NeedO(";")
        End Sub
    End Class

    ' Binds of a dynamic statement: values from USING, by position (for PL/SQL: by distinct name).
    Friend Class DynResolver
        Inherits Resolver
        Public Vals As List(Of Object), Names As List(Of String)
        Overrides Function BindVal(b As Nd) As Object
            Dim i = If(Names Is Nothing, b.Ix, Names.IndexOf(b.S))
            If i < 0 OrElse i >= Vals.Count Then Throw Ora(1008, "not all variables bound")
            Return Vals(i)
        End Function
    End Class

    ' The running state of one PL/SQL block or unit: variables, binds, SQL% attributes.
    Friend Class Env
        Inherits Resolver
        Public Ss As OracleSession, Outer As Resolver
        Public Scopes As New List(Of Dictionary(Of String, PVar))
        Public BindCache As New Dictionary(Of String, Object)
        Public Units As List(Of Unit), Owner, Pkg As String
        Public RowCount As Integer = -1, Ret As Object = DBNull.Value
        Public Err As OracleException
        Shared ReadOnly Excs As New Dictionary(Of String, Integer) From {{"NO_DATA_FOUND", 1403}, {"TOO_MANY_ROWS", 1422}, {"DUP_VAL_ON_INDEX", 1},
            {"ZERO_DIVIDE", 1476}, {"VALUE_ERROR", 6502}, {"INVALID_NUMBER", 1722}, {"INVALID_CURSOR", 1001}, {"CURSOR_ALREADY_OPEN", 6511}}

        Sub New(s As OracleSession, outer As Resolver)
            Ss = s : Me.Outer = outer : Owner = s.CurrentSchema
        End Sub

        Overrides ReadOnly Property HasVars As Boolean
            Get
                Return True
            End Get
        End Property

        Function Find(n As String) As PVar
            For i = Scopes.Count - 1 To 0 Step -1
                Dim v As PVar = Nothing
                If Scopes(i).TryGetValue(n, v) Then Return v
            Next
            Return Nothing
        End Function

        Overrides Function TryVar(nm As List(Of String), ByRef v As Object) As Boolean
            If nm.Count = 1 AndAlso Err IsNot Nothing AndAlso (nm(0) = "SQLCODE" OrElse nm(0) = "SQLERRM") Then
                v = If(nm(0) = "SQLCODE", CObj(-Err.Number), Err.Message) : Return True
            End If
            Dim pv = Find(nm(0))
            If pv Is Nothing OrElse nm.Count > 2 Then Return False
            If nm.Count = 1 Then v = pv.V : Return True
            Dim rec = TryCast(pv.V, Dictionary(Of String, Object))
            If rec Is Nothing OrElse Not rec.ContainsKey(nm(1)) Then Return False
            v = rec(nm(1)) : Return True
        End Function

        Overrides Function BindVal(b As Nd) As Object
            Dim v As Object = Nothing
            If BindCache.TryGetValue(b.S, v) Then Return v
            If Outer Is Nothing Then Throw Ora(1008, "not all variables bound")
            Return Outer.BindVal(b)
        End Function

        Overrides Function Attr(e As Nd) As Object
            Dim c As Cur = Nothing
            If e.Nm.Count = 1 AndAlso e.Nm(0) = "SQL" Then
                Select Case e.S
                    Case "ROWCOUNT" : Return If(RowCount < 0, CObj(DBNull.Value), RowCount)
                    Case "FOUND" : Return If(RowCount < 0, CObj(DBNull.Value), RowCount > 0)
                    Case "NOTFOUND" : Return If(RowCount < 0, CObj(DBNull.Value), RowCount = 0)
                    Case "ISOPEN" : Return False
                End Select
            End If
            Dim pv = Find(e.Nm(0))
            If pv IsNot Nothing Then c = TryCast(pv.V, Cur)
            If c Is Nothing AndAlso pv IsNot Nothing AndAlso TypeOf pv.V Is Types.OracleRefCursor Then c = CurOf(pv.V)
            If c Is Nothing Then
                If e.S = "ISOPEN" AndAlso pv IsNot Nothing Then Return False
                Return MyBase.Attr(e)
            End If
            Select Case e.S
                Case "ISOPEN" : Return c.Open
                Case "ROWCOUNT" : Return c.Pos
                Case "FOUND" : Return c.Fnd
                Case "NOTFOUND" : Return If(TypeOf c.Fnd Is DBNull, c.Fnd, Not CBool(c.Fnd))
            End Select
            Return MyBase.Attr(e)
        End Function

        Shared ReadOnly Curs As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Types.OracleRefCursor, Cur)
        Shared Function CurOf(r As Object) As Cur
            Dim rc = DirectCast(r, Types.OracleRefCursor)
            Return Curs.GetValue(rc, Function(x) New Cur With {.R = x.R, .Open = True})
        End Function

        Overrides Function TryCall(f As Nd, em As Em, ByRef sql As String) As Boolean
            If Units Is Nothing OrElse f.Nm.Count <> 1 OrElse Not Units.Any(Function(u) u.IsFunc AndAlso u.Name = f.Nm(0)) Then Return False
            sql = "ora('CALL', '" & Owner & "." & Pkg & "." & f.Nm(0) & "'" & String.Concat(f.A.Select(Function(x) ", " & If(x.K = "named", "'=>" & x.S & "', " & em.E(x.A(0)), em.E(x)))) & ")"
            Return True
        End Function

        ' ---- values ----
        Shared Function Coerce(v As Object, t As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If TypeOf v Is String AndAlso CStr(v) = "" Then Return DBNull.Value
            Dim u = If(t, "").ToUpperInvariant()
            If u = "" OrElse u.Contains("%") Then Return v
            If u.StartsWith("VARCHAR") OrElse u.StartsWith("NVARCHAR") OrElse u.StartsWith("CHAR") OrElse u.StartsWith("NCHAR") OrElse u.StartsWith("CLOB") OrElse u.StartsWith("LONG") OrElse u.StartsWith("STRING") Then
                Return If(TypeOf v Is Boolean, v, F.Str(v))
            End If
            If u.StartsWith("DATE") OrElse u.StartsWith("TIMESTAMP") Then Return F.Dt_(v)
            If u.StartsWith("BOOLEAN") Then Return If(TypeOf v Is Boolean, v, F.Dbl(v) <> 0)
            If u.StartsWith("NUMBER") OrElse u.Contains("INT") OrElse u.StartsWith("FLOAT") OrElse u.StartsWith("DEC") OrElse u.StartsWith("NUMERIC") OrElse u.StartsWith("NATURAL") OrElse u.StartsWith("POSITIVE") OrElse u.StartsWith("BINARY") OrElse u.StartsWith("SIMPLE") Then
                If TypeOf v Is Boolean Then Return v
                Try
                    Return F.Num(v)
                Catch ex As OracleException
                    Throw Ora(6502, "PL/SQL: numeric or value error: character to number conversion error")
                End Try
            End If
            Return v
        End Function

        Function Eval(e As Nd) As Object
            Select Case e.K
                Case "s" : Return If(e.S = "", CObj(DBNull.Value), e.S)
                Case "null" : Return DBNull.Value
                Case "n" : Return F.Num(e.S)
                Case "b" : Return BindVal(e)
                Case "id"
                    Dim v As Object = Nothing
                    If TryVar(e.Nm, v) Then Return v
            End Select
            Dim em As New Em(Ss, Me) With {.Schema = Owner}
            Dim sql = "SELECT " & em.E(e)
            Dim r = Ss.Query(sql, em.Prm, em.Ty(e).ToString())
            Return r.Rows(0)(0)
        End Function

        Function Cond(e As Nd) As Boolean
            If e.K = "id" Then
                Dim v As Object = Nothing
                If TryVar(e.Nm, v) AndAlso TypeOf v Is Boolean Then Return CBool(v)
            End If
            Dim em As New Em(Ss, Me) With {.Schema = Owner}
            Dim sql = "SELECT CASE WHEN " & em.E(e) & " THEN 1 ELSE 0 END"
            Return CLng(Ss.Query(sql, em.Prm, "N").Rows(0)(0)) = 1
        End Function

        Sub Assign(t As Nd, v As Object)
            If t.K = "b" Then BindCache(t.S) = If(v, DBNull.Value) : Return
            If t.K = "id" Then
                Dim pv = Find(t.Nm(0))
                If pv IsNot Nothing Then
                    If t.Nm.Count = 1 Then pv.V = Coerce(v, pv.T) : Return
                    Dim rec = TryCast(pv.V, Dictionary(Of String, Object))
                    If rec Is Nothing Then rec = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) : pv.V = rec
                    If t.Nm.Count = 2 Then rec(t.Nm(1)) = If(v, DBNull.Value) : Return
                End If
            End If
            Throw Ora(6550, "PLS-00201: identifier '" & If(t.Nm Is Nothing, t.S, String.Join(".", t.Nm)) & "' must be declared")
        End Sub

        Sub Declare_(d As Decl)
            Dim pv As New PVar With {.T = If(d.Type, "")}
            Dim sc = Scopes.Last()
            Select Case d.Kind
                Case "C"c : pv.V = d
                Case "X"c : pv.V = d
                Case "T"c : sc("%TYPE:" & d.Name) = pv : pv.T = d.Type : Return
                Case Else
                    Dim tt As PVar = Nothing
                    If sc.TryGetValue("%TYPE:" & pv.T, tt) OrElse (Find("%TYPE:" & pv.T) IsNot Nothing) Then pv.T = If(tt, Find("%TYPE:" & pv.T)).T
                    If d.Init IsNot Nothing Then pv.V = Coerce(Eval(d.Init), pv.T)
            End Select
            sc(d.Name) = pv
        End Sub

        ' ---- statements ----
        Function RunBlk(b As Blk) As Integer
            Scopes.Add(New Dictionary(Of String, PVar))
            Try
                For Each d In b.Decls : Declare_(d) : Next
                Try
                    Return Run(b.Body)
                Catch ex As Exception When b.Handlers.Count > 0
                    Dim oe = AsOra(ex)
                    For Each h In b.Handlers
                        If h.Key.Any(Function(n) Matches(n, oe)) Then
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

        Shared Function AsOra(ex As Exception) As OracleException
            If TypeOf ex Is OracleException Then Return DirectCast(ex, OracleException)
            If TypeOf ex Is DivideByZeroException Then Return Ora(1476, "divisor is equal to zero")
            Return Ora(6502, "PL/SQL: numeric or value error: " & ex.Message)
        End Function

        Function Matches(n As String, ex As OracleException) As Boolean
            If n = "OTHERS" Then Return True
            Dim num As Integer
            If Excs.TryGetValue(n, num) Then Return ex.Number = num OrElse (num = 1403 AndAlso ex.Number = 100)
            Return ex.Data.Contains("exc") AndAlso CStr(ex.Data("exc")) = n
        End Function

        Function Run(l As List(Of PS)) As Integer
            For Each s In l
                Dim r = One(s)
                If r <> 0 Then Return r
            Next
            Return 0
        End Function

        Function Loop_(body As List(Of PS)) As Integer
            Dim r = Run(body)
            Return If(r = 3, 0, r)
        End Function

        Function One(s As PS) As Integer
            Select Case s.K
                Case "null"
                Case "assign" : Assign(s.Tg, Eval(s.E))
                Case "sql" : Sql(s.St)
                Case "block" : Return RunBlk(s.Blk)
                Case "if"
                    For i = 0 To s.Conds.Count - 1
                        If Cond(s.Conds(i)) Then Return Run(s.Bodies(i))
                    Next
                    If s.Else_ IsNot Nothing Then Return Run(s.Else_)
                Case "fori"
                    Dim lo = F.Int_(Eval(s.E)), hi = F.Int_(Eval(s.E2))
                    Scopes.Add(New Dictionary(Of String, PVar))
                    Try
                        For i = If(s.Rev, hi, lo) To If(s.Rev, lo, hi) Step If(s.Rev, -1, 1)
                            Scopes.Last()(s.Name) = New PVar With {.V = CDec(i), .T = "NUMBER"}
                            Dim r = Loop_(s.Body)
                            If r = 1 Then Exit For
                            If r = 2 Then Return 2
                        Next
                    Finally
                        Scopes.RemoveAt(Scopes.Count - 1)
                    End Try
                Case "forq"
                    Dim q = s.Q
                    If q Is Nothing Then
                        Dim d = TryCast(Find(s.E.Nm(0))?.V, Decl)
                        If d Is Nothing OrElse d.Q Is Nothing Then Throw Ora(6550, "PLS-00456: item '" & s.E.Nm(0) & "' is not a cursor")
                        q = d.Q
                    End If
                    Dim rs = Ss.RunSt(New St With {.K = "SELECT", .Q = q}, Me, Owner)
                    Scopes.Add(New Dictionary(Of String, PVar))
                    Try
                        For Each row In rs.Rows
                            Scopes.Last()(s.Name) = New PVar With {.V = Rec(rs, row)}
                            Dim r = Loop_(s.Body)
                            If r = 1 Then Exit For
                            If r = 2 Then Return 2
                        Next
                    Finally
                        Scopes.RemoveAt(Scopes.Count - 1)
                    End Try
                Case "loop", "while"
                    Dim guard = 0
                    While s.K = "loop" OrElse Cond(s.E)
                        Dim r = Loop_(s.Body)
                        If r = 1 Then Exit While
                        If r = 2 Then Return 2
                        guard += 1
                        If guard > 10000000 Then Throw Ora(6502, "PL/SQL: loop limit exceeded")
                    End While
                Case "exit" : If s.E Is Nothing OrElse Cond(s.E) Then Return 1
                Case "continue" : If s.E Is Nothing OrElse Cond(s.E) Then Return 3
                Case "return"
                    If s.E IsNot Nothing Then Ret = Eval(s.E)
                    Return 2
                Case "open"
                    Dim rs As Rs
                    If s.Q IsNot Nothing Then
                        rs = Ss.RunSt(New St With {.K = "SELECT", .Q = s.Q}, Me, Owner)
                    ElseIf s.E IsNot Nothing Then
                        Dim text = F.Str(Eval(s.E)), toks = Lexer.Lex(text)
                        rs = Ss.RunSql(text, toks, New DynResolver With {.Vals = If(s.Usings, New List(Of Nd)).Select(AddressOf Eval).ToList()})
                    Else
                        Dim d = TryCast(Find(s.Tg.Nm(0))?.V, Decl)
                        If d Is Nothing Then Throw Ora(6550, "PLS-00456: item is not a cursor")
                        rs = Ss.RunSt(New St With {.K = "SELECT", .Q = d.Q}, Me, Owner)
                        Find(s.Tg.Nm(0)).V = New Cur With {.R = rs, .Open = True}
                        Return 0
                    End If
                    Dim rc As New Types.OracleRefCursor(rs)
                    Assign(s.Tg, rc)
                Case "fetch"
                    Dim v As Object = Nothing, c As Cur
                    If s.Tg.K = "b" Then v = BindVal(s.Tg) Else TryVar(s.Tg.Nm, v)
                    c = If(TypeOf v Is Types.OracleRefCursor, CurOf(v), TryCast(v, Cur))
                    If c Is Nothing OrElse Not c.Open Then Throw Ora(1001, "invalid cursor")
                    c.Fnd = c.Pos < c.R.Rows.Count
                    If CBool(c.Fnd) Then Into(s.Into, c.R, c.R.Rows(c.Pos)) : c.Pos += 1
                Case "close"
                    Dim v As Object = Nothing
                    If s.Tg.K = "b" Then v = BindVal(s.Tg) Else TryVar(s.Tg.Nm, v)
                    Dim c = If(TypeOf v Is Types.OracleRefCursor, CurOf(v), TryCast(v, Cur))
                    If c IsNot Nothing Then c.Open = False
                Case "exec" : ExecImmediate(s)
                Case "raise"
                    If s.Name Is Nothing Then
                        If Err Is Nothing Then Throw Ora(6550, "PLS-00367: a RAISE statement with no exception name must be inside an exception handler")
                        Throw Err
                    End If
                    Dim num As Integer
                    If Excs.TryGetValue(s.Name, num) Then Throw Ora(num, If(num = 1403, "no data found", s.Name))
                    Dim ex = Ora(6510, "PL/SQL: unhandled user-defined exception") : ex.Data("exc") = s.Name : Throw ex
                Case "commit" : Ss.EndTxn(True)
                Case "rollback" : Ss.EndTxn(False)
                Case "savepoint"
                Case "call" : CallStmt(s.E)
            End Select
            Return 0
        End Function

        Shared Function Rec(rs As Rs, row As Object()) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To rs.Names.Count - 1 : d(rs.Names(i)) = row(i) : Next
            Return d
        End Function

        Sub Into(targets As List(Of Nd), rs As Rs, row As Object())
            If targets.Count = 1 AndAlso rs.Names.Count > 1 Then Assign(targets(0), Rec(rs, row)) : Return
            If targets.Count <> rs.Names.Count Then Throw Ora(947, If(targets.Count > rs.Names.Count, "not enough values", "too many values"))
            For i = 0 To targets.Count - 1 : Assign(targets(i), row(i)) : Next
        End Sub

        Sub Sql(st As St)
            Dim rs = Ss.RunSt(st, Me, Owner)
            If st.K = "SELECT" Then
                If st.Q.Into Is Nothing Then Throw Ora(6550, "PLS-00428: an INTO clause is expected in this SELECT statement")
                If rs.Rows.Count = 0 Then Throw Ora(1403, "no data found")
                If rs.Rows.Count > 1 Then Throw Ora(1422, "exact fetch returns more than requested number of rows")
                Into(st.Q.Into, rs, rs.Rows(0)) : RowCount = 1
            ElseIf st.RetE IsNot Nothing Then
                RowCount = rs.Rows.Count
                If rs.Rows.Count > 0 Then Into(st.RetInto, rs, rs.Rows(0))
            Else
                RowCount = rs.Affected
            End If
        End Sub

        Sub ExecImmediate(s As PS)
            Dim text = If(F.Str(Eval(s.E)), "").Trim()
            Dim toks = Lexer.Lex(text)
            Dim us = If(s.Usings, New List(Of Nd)), modes = If(s.Modes, New List(Of String))
            Dim vals = us.Select(Function(u, i) If(modes(i) = "OUT", DBNull.Value, Eval(u))).ToList()
            If toks(0).K = "I"c AndAlso (toks(0).T = "BEGIN" OrElse toks(0).T = "DECLARE") Then
                Dim names = toks.Where(Function(t) t.K = "B"c).Select(Function(t) t.T).Distinct().ToList()
                If names.Count <> us.Count Then Throw If(names.Count > us.Count, Ora(1008, "not all variables bound"), Ora(1006, "bind variable does not exist"))
                Dim inner As New Env(Ss, New DynResolver With {.Vals = vals, .Names = names}) With {.Owner = Ss.CurrentSchema}
                Dim p As New PlParser(toks), b = p.Block()
                If p.Pk().K <> "E"c Then Throw p.Bad()
                inner.RunBlk(b)
                For i = 0 To Math.Min(us.Count, names.Count) - 1
                    If modes(i) <> "IN" AndAlso inner.BindCache.ContainsKey(names(i)) Then Assign(us(i), inner.BindCache(names(i)))
                Next
                RowCount = -1
                Return
            End If
            Dim rs = Ss.RunSql(text, toks, New DynResolver With {.Vals = vals})
            If s.Into IsNot Nothing Then
                If rs.Rows.Count = 0 Then Throw Ora(1403, "no data found")
                If rs.Rows.Count > 1 Then Throw Ora(1422, "exact fetch returns more than requested number of rows")
                Into(s.Into, rs, rs.Rows(0))
            End If
            RowCount = rs.Affected
        End Sub

        Sub CallStmt(e As Nd)
            Dim nm = e.Nm, name = String.Join(".", nm)
            If name.StartsWith("SYS.") Then name = name.Substring(4)
            Select Case name
                Case "RAISE_APPLICATION_ERROR"
                    Throw New OracleException(Math.Abs(F.Int_(Eval(e.A(0)))), F.Str(Eval(e.A(1))))
                Case "DBMS_OUTPUT.PUT_LINE", "DBMS_OUTPUT.PUT", "DBMS_OUTPUT.NEW_LINE", "DBMS_OUTPUT.ENABLE", "DBMS_OUTPUT.DISABLE"
                    For Each a In e.A : Eval(If(a.K = "named", a.A(0), a)) : Next
                    Return
                Case "DBMS_LOCK.SLEEP", "DBMS_SESSION.SLEEP"
                    Threading.Thread.Sleep(CInt(F.Dbl(Eval(e.A(0))) * 1000)) : Return
            End Select
            If name.StartsWith("DBMS_STATS.") OrElse name.StartsWith("DBMS_APPLICATION_INFO.") Then Return
            Dim args = e.A.Select(Function(a)
                                      Dim x = If(a.K = "named", a.A(0), a)
                                      Return New Arg With {.Name = If(a.K = "named", a.S, Nothing), .GetV = Function() Eval(x), .SetV = Sub(v) Assign(x, v)}
                                  End Function).ToList()
            If Units IsNot Nothing AndAlso nm.Count = 1 AndAlso Units.Any(Function(u) u.Name = nm(0)) Then
                Plsql.Invoke(Ss, Owner, Pkg, Units, nm(0), args, True)
                Return
            End If
            Dim key = Plsql.FindUnit(Ss, nm, Owner)
            If key Is Nothing Then Throw Ora(6550, "PLS-00201: identifier '" & name & "' must be declared")
            Plsql.Invoke(Ss, key.Item1, key.Item2, Plsql.Load(Ss, key.Item1, key.Item2, nm.Last), nm.Last, args, True)
        End Sub
    End Class

    Friend Module Plsql
        ReadOnly Cache As New ConcurrentDictionary(Of String, Object)

        ' Top-level anonymous block sent by a command.
        Function RunBlock(ss As OracleSession, text As String, toks As List(Of Tk), r As CmdResolver, ps As OracleParameterCollection) As Rs
            Dim p As New PlParser(toks), b = p.Block()
            If p.Pk().K <> "E"c Then Throw p.Bad()
            For Each t In toks.Where(Function(x) x.K = "B"c) : r.Param(New Nd With {.S = t.T}) : Next
            Dim en As New Env(ss, r)
            en.RunBlk(b)
            For Each kv In en.BindCache
                Dim prm = r.Param(New Nd With {.K = "b", .S = kv.Key})
                If prm.Direction <> ParameterDirection.Input Then prm.SetOut(kv.Value)
            Next
            Return Result(ps)
        End Function

        Function Result(ps As OracleParameterCollection) As Rs
            For Each p As OracleParameter In ps
                If p.Direction <> ParameterDirection.Input AndAlso TypeOf p.Value Is Types.OracleRefCursor Then
                    Dim r = DirectCast(p.Value, Types.OracleRefCursor).R
                    Return New Rs With {.Names = r.Names, .Types = r.Types, .Rows = r.Rows}
                End If
            Next
            Return New Rs
        End Function

        ' CommandType.StoredProcedure: parameters bind by position, or by name with BindByName.
        Function CallProc(ss As OracleSession, cmd As OracleCommand) As Rs
            Dim nm = cmd.CommandText.Trim().Split("."c).Select(Function(x) If(x.StartsWith(""""), x.Trim(""""c), x.Trim().ToUpperInvariant())).ToList()
            Dim key = FindUnit(ss, nm, ss.CurrentSchema)
            If key Is Nothing Then Throw Ora(6550, "line 1, column 7: PLS-00201: identifier '" & cmd.CommandText & "' must be declared")
            Dim args As New List(Of Arg), retP As OracleParameter = Nothing
            For Each p As OracleParameter In cmd.Parameters
                If p.Direction = ParameterDirection.ReturnValue Then retP = p : Continue For
                Dim pp = p
                args.Add(New Arg With {.Name = If(cmd.BindByName, p.ParameterName.TrimStart(":"c).ToUpperInvariant(), Nothing), .GetV = Function() pp.InValue(), .SetV = Sub(v) pp.SetOut(v)})
            Next
            Dim ret = Invoke(ss, key.Item1, key.Item2, Load(ss, key.Item1, key.Item2, nm.Last), nm.Last, args, retP Is Nothing)
            If retP IsNot Nothing Then retP.SetOut(ret)
            Return Result(cmd.Parameters)
        End Function

        ' A stored function called from SQL through ora('CALL', 'OWNER.PKG.NAME', args...).
        Function CallFunction(ss As OracleSession, key As String, a() As Object) As Object
            Dim k = key.Split("."c), args As New List(Of Arg), i = 0
            While i < a.Length
                Dim nmd = If(TypeOf a(i) Is String AndAlso CStr(a(i)).StartsWith("=>"), CStr(a(i)).Substring(2), Nothing)
                If nmd IsNot Nothing Then i += 1
                Dim v = a(i)
                args.Add(New Arg With {.Name = nmd, .GetV = Function() v, .SetV = Sub(x)
                                                                                  End Sub})
                i += 1
            End While
            Return Invoke(ss, k(0), k(1), Load(ss, k(0), k(1), k(2)), k(2), args, False)
        End Function

        ' Finds a stored procedure or function: returns (owner, package or "") or Nothing.
        Function FindUnit(ss As OracleSession, nm As List(Of String), schema As String) As Tuple(Of String, String)
            Dim ty = Function(o As String, n As String) As String
                         Try
                             Return CStr(ss.Scalar("SELECT group_concat(OBJECT_TYPE) FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1", o, n))
                         Catch ex As Mono.Data.Sqlite.SqliteException
                             Return Nothing
                         End Try
                     End Function
            Dim isUnit = Function(t As String) t IsNot Nothing AndAlso (t.Contains("PROCEDURE") OrElse t.Contains("FUNCTION"))
            Dim isPkg = Function(t As String) t IsNot Nothing AndAlso t.Contains("PACKAGE")
            Select Case nm.Count
                Case 1 : If isUnit(ty(schema, nm(0))) Then Return Tuple.Create(schema, "")
                Case 2
                    If isPkg(ty(schema, nm(0))) Then Return Tuple.Create(schema, nm(0))
                    If isUnit(ty(nm(0), nm(1))) Then Return Tuple.Create(nm(0), "")
                Case 3 : If isPkg(ty(nm(0), nm(1))) Then Return Tuple.Create(nm(0), nm(1))
            End Select
            Return Nothing
        End Function

        ' Reads a unit's source from ALL_SOURCE (checking its status) and returns the units it defines.
        Function Load(ss As OracleSession, owner As String, pkg As String, name As String) As List(Of Unit)
            Dim obj = If(pkg = "", name, pkg)
            Dim stat = Function(t As String)
                           Dim r = CStr(ss.Scalar("SELECT STATUS FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1 AND OBJECT_TYPE = @p2", owner, obj, t))
                           Return If(r = "INVALID", Catalog.Compile(ss, owner, obj, t), r)
                       End Function
            Dim type As String
            If pkg = "" Then
                type = CStr(ss.Scalar("SELECT OBJECT_TYPE FROM ALL_OBJECTS WHERE OWNER = @p0 AND OBJECT_NAME = @p1 AND OBJECT_TYPE IN ('PROCEDURE','FUNCTION')", owner, obj))
                If stat(type) = "INVALID" Then Throw Ora(4063, type.ToLowerInvariant() & " """ & owner & "." & obj & """ has errors")
            Else
                If stat("PACKAGE") = "INVALID" Then Throw Ora(4063, "package """ & owner & "." & obj & """ has errors")
                Dim bs = stat("PACKAGE BODY")
                If bs Is Nothing Then Throw Ora(4067, "not executed, package body """ & owner & "." & obj & """ does not exist")
                If bs = "INVALID" Then Throw Ora(4063, "package body """ & owner & "." & obj & """ has errors")
                type = "PACKAGE BODY"
            End If
            Dim lines As New List(Of String)
            Using c = ss.Db.CreateCommand()
                c.CommandText = "SELECT TEXT FROM ALL_SOURCE WHERE OWNER = @p0 AND NAME = @p1 AND TYPE = @p2 ORDER BY LINE"
                c.Parameters.AddWithValue("@p0", owner) : c.Parameters.AddWithValue("@p1", obj) : c.Parameters.AddWithValue("@p2", type)
                Using r = c.ExecuteReader()
                    While r.Read() : lines.Add(If(TypeOf r.GetValue(0) Is DBNull, "", CStr(r.GetValue(0)))) : End While
                End Using
            End Using
            Dim text = String.Concat(lines.Select(Function(l) If(l.EndsWith(vbLf), l, l & vbLf)))
            Dim parsed = Cache.GetOrAdd(type & ":" & text, Function(k)
                                                                Dim p As New PlParser(Lexer.Lex(text)), pb As Blk = Nothing
                                                                Dim u = p.Source(pb)
                                                                If pb IsNot Nothing Then Return pb
                                                                Return New Blk With {.Subs = New List(Of Unit) From {u}}
                                                            End Function)
            Dim blk = DirectCast(parsed, Blk)
            If pkg <> "" Then
                Dim key = owner & "." & pkg & ":" & text.GetHashCode()
                If Not ss.PkgState.ContainsKey(key) Then
                    Dim en As New Env(ss, Nothing) With {.Owner = owner, .Pkg = pkg, .Units = blk.Subs}
                    Dim sc As New Dictionary(Of String, PVar)
                    ss.PkgState(key) = sc
                    en.Scopes.Add(sc)
                    For Each d In blk.Decls : en.Declare_(d) : Next
                    en.Run(blk.Body)
                End If
                ss.PkgKey(owner & "." & pkg) = key
            End If
            Return blk.Subs
        End Function

        ' Runs a unit with actual arguments; OUT values go back through each Arg.
        Function Invoke(ss As OracleSession, owner As String, pkg As String, units As List(Of Unit), name As String, args As List(Of Arg), proc As Boolean) As Object
            Dim cands = units.Where(Function(u) u.Name = name AndAlso u.IsFunc <> proc AndAlso u.Params.Count >= args.Count AndAlso
                                        args.All(Function(a) a.Name Is Nothing OrElse u.Params.Any(Function(p) p.Name = a.Name)) AndAlso
                                        u.Params.Where(Function(p, i) p.Init Is Nothing AndAlso i >= args.Count AndAlso Not args.Any(Function(a) a.Name = p.Name)).Count() = 0).ToList()
            If cands.Count = 0 Then cands = units.Where(Function(u) u.Name = name AndAlso u.Params.Count >= args.Count).ToList()
            If cands.Count = 0 Then Throw Ora(6550, "PLS-00306: wrong number or types of arguments in call to '" & name & "'")
            Dim unit = cands.OrderBy(Function(u) u.Params.Count - args.Count).First()
            Dim en As New Env(ss, Nothing) With {.Owner = owner, .Pkg = pkg, .Units = If(pkg = "", Nothing, units)}
            Dim st As Dictionary(Of String, PVar) = Nothing
            If pkg <> "" AndAlso ss.PkgState.TryGetValue(ss.PkgKey(owner & "." & pkg), st) Then en.Scopes.Add(st)
            Dim frame As New Dictionary(Of String, PVar)
            en.Scopes.Add(frame)
            Dim bound As New List(Of KeyValuePair(Of Decl, Arg))
            For i = 0 To unit.Params.Count - 1
                Dim p = unit.Params(i), a = args.FirstOrDefault(Function(x) x.Name = p.Name)
                If a Is Nothing AndAlso i < args.Count AndAlso args(i).Name Is Nothing Then a = args(i)
                Dim pv As New PVar With {.T = p.Type}
                If a IsNot Nothing AndAlso p.Kind <> "O"c Then
                    pv.V = Env.Coerce(a.GetV(), p.Type)
                ElseIf a Is Nothing AndAlso p.Init IsNot Nothing Then
                    pv.V = Env.Coerce(en.Eval(p.Init), p.Type)
                End If
                frame(p.Name) = pv
                If a IsNot Nothing AndAlso p.Kind <> "I"c Then bound.Add(New KeyValuePair(Of Decl, Arg)(p, a))
            Next
            Dim prevSchema = ss.CurrentSchema
            ss.CurrentSchema = owner
            Try
                en.RunBlk(unit.Blk)
            Finally
                ss.CurrentSchema = prevSchema
            End Try
            For Each kv In bound : kv.Value.SetV(frame(kv.Key.Name).V) : Next
            Return en.Ret
        End Function
    End Module

End Namespace
