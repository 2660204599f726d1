' Stands in for the Oracle SQL engine: parses the Oracle SQL the program sends and writes it as SQLite SQL.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    Friend Class Token
        Public K As Char, T As String, Pos As Integer   ' I ident (upper), Q quoted ident, S string, N number, B bind, O operator, E end; Pos in the text
    End Class

    ' Expression node (K: s n null b id f op u case q list cast star isnull in between like exists pct named over).
    Friend Class Node
        Public K, S As String, A As New List(Of Node), Nm As List(Of String), Neg, Dist As Boolean
        Public Q As SqlQuery, B, Ov As Node, Wg As List(Of OrderItem), Ix As Integer
    End Class

    Friend Class OrderItem
        Public E As Node, Desc As Boolean, Nulls As String
    End Class

    ' A query: a compound (Subs joined by Ops) or one SELECT.
    Friend Class SqlQuery
        Public Subs As List(Of SqlQuery), Ops As List(Of String), Dist As Boolean
        Public Items As New List(Of Node), Als As New List(Of String), Into As List(Of Node), From As New List(Of FromItem)
        Public Where, Having As Node, Group As List(Of Node), Order As List(Of OrderItem)
    End Class

    Friend Class FromItem   ' K: T table, Q subquery, J join
        Public K As Char, Nm As List(Of String), Al As String, Q As SqlQuery, L, R As FromItem, JT As String, On_ As Node
    End Class

    Friend Class SqlStatement
        Public K As String, Q As SqlQuery, T, U As FromItem, Cols, SetL, ICols As List(Of String), Vals, SetV, IVals As List(Of Node), Where, On_, UWhere, IWhere As Node
    End Class

    Friend Module Lexer
        Function Lex(s As String) As List(Of Token)
            Dim r As New List(Of Token), i = 0, n = s.Length
            Dim at = Function(k As Integer) If(k < n, s(k), ChrW(0))
            Dim word = Function(k As Integer)
                           While k < n AndAlso (Char.IsLetterOrDigit(s(k)) OrElse "_$#".IndexOf(s(k)) >= 0) : k += 1 : End While
                           Return k
                       End Function
            While i < n
                Dim c = s(i), st = i, t As New Token With {.Pos = i}
                If Char.IsWhiteSpace(c) Then
                    i += 1 : Continue While
                ElseIf c = "-"c AndAlso at(i + 1) = "-"c Then
                    i = s.IndexOf(vbLf, i) : If i < 0 Then i = n
                    Continue While
                ElseIf c = "/"c AndAlso at(i + 1) = "*"c Then
                    i = s.IndexOf("*/", i + 2) : i = If(i < 0, n, i + 2) : Continue While
                ElseIf Char.IsLetter(c) Then
                    ' Oracle's alternative quoting q'[...]' is not recognised by this lexer. The Q
                    ' becomes an ordinary identifier token and the quote that follows starts a
                    ' normal string literal.
                    i = word(i) : t.K = "I"c : t.T = s.Substring(st, i - st).ToUpperInvariant()
                ElseIf c = """"c OrElse (c = ":"c AndAlso at(i + 1) = """"c) Then
                    If c = ":"c Then i += 1
                    Dim j = s.IndexOf(""""c, i + 1) : If j < 0 Then Throw Ora(1740, "missing double quote in identifier")
                    t.K = If(c = ":"c, "B"c, "Q"c) : t.T = s.Substring(i + 1, j - i - 1) : i = j + 1
                ElseIf c = "'"c Then
                    Dim j = i
                    Do
                        j = s.IndexOf("'"c, j + 1) : If j < 0 Then Throw Ora(1756, "quoted string not properly terminated")
                        If at(j + 1) <> "'"c Then Exit Do
                        j += 1
                    Loop
                    t.K = "S"c : t.T = s.Substring(i + 1, j - i - 1).Replace("''", "'") : i = j + 1
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(at(i + 1))) Then
                    While Char.IsDigit(at(i)) OrElse (at(i) = "."c AndAlso at(i + 1) <> "."c) : i += 1 : End While
                    If (at(i) = "e"c OrElse at(i) = "E"c) AndAlso (Char.IsDigit(at(i + 1)) OrElse "+-".IndexOf(at(i + 1)) >= 0) Then
                        i += 2 : While Char.IsDigit(at(i)) : i += 1 : End While
                    End If
                    t.K = "N"c : t.T = s.Substring(st, i - st)
                ElseIf c = ":"c AndAlso Char.IsLetterOrDigit(at(i + 1)) Then
                    i = word(i + 1) : t.K = "B"c : t.T = s.Substring(st + 1, i - st - 1).ToUpperInvariant()
                Else
                    Dim two = If(i + 1 < n, s.Substring(i, 2), "")
                    t.K = "O"c : t.T = If(Array.IndexOf({"||", "<=", ">=", "<>", "!=", "^=", ":=", "=>", ".."}, two) >= 0, two, c)
                    i += t.T.Length
                End If
                r.Add(t)
            End While
            r.Add(New Token With {.K = "E"c, .T = "", .Pos = n})
            Return r
        End Function

        Function Ora(n As Integer, msg As String) As OracleException
            Return New OracleException(n, msg)
        End Function
    End Module

    ' Recursive-descent parser for the Oracle SQL forms in use.
    Friend Class SqlParser
        Friend Tks As List(Of Token), P, NB As Integer
        Shared ReadOnly Reserved As New HashSet(Of String)(("FROM WHERE GROUP ORDER HAVING UNION MINUS INTERSECT JOIN INNER LEFT RIGHT FULL CROSS ON AND OR NOT AS " &
            "INTO THEN ELSE END WHEN CONNECT START FOR USING SET VALUES RETURN LOOP IS IN LIKE BETWEEN WITHIN OVER SELECT WITH BULK OUTER EXCEPTION BEGIN IF ELSIF").Split(" "c))

        Sub New(t As List(Of Token))
            Tks = t
        End Sub
        Function Pk(Optional o As Integer = 0) As Token
            Return Tks(Math.Min(P + o, Tks.Count - 1))
        End Function
        ' Is the token at P+o the keyword or operator w?
        Function Iz(w As String, Optional o As Integer = 0) As Boolean
            Dim t = Pk(o) : Return (t.K = "I"c OrElse t.K = "O"c) AndAlso t.T = w
        End Function
        Function Eat(w As String) As Boolean
            If Not Iz(w) Then Return False
            P += 1 : Return True
        End Function
        Sub Need(w As String)
            If Not Eat(w) Then Throw If(w = ")", Ora(907, "missing right parenthesis"), Bad(w))
        End Sub
        Function Bad(Optional w As String = Nothing) As OracleException
            If Pk().K = "E"c Then Return Ora(921, "unexpected end of SQL command")
            Return Ora(933, "SQL command not properly ended" & If(w Is Nothing, "", " (expected " & w & " near '" & Pk().T & "')"))
        End Function
        Function Ident() As String
            Dim t = Pk()
            If t.K <> "I"c AndAlso t.K <> "Q"c Then Throw Ora(904, "invalid identifier near '" & t.T & "'")
            P += 1 : Return t.T
        End Function
        Function IsAlias() As Boolean
            Dim t = Pk() : Return t.K = "Q"c OrElse (t.K = "I"c AndAlso Not Reserved.Contains(t.T))
        End Function
        Function Name() As List(Of String)
            Dim l As New List(Of String) From {Ident()}
            While Iz(".") AndAlso Pk(1).K <> "O"c : P += 1 : l.Add(Ident()) : End While
            Return l
        End Function
        Function IsQuery(Optional o As Integer = 0) As Boolean
            Return Iz("SELECT", o) OrElse Iz("WITH", o) OrElse (Iz("(", o) AndAlso IsQuery(o + 1))
        End Function
        Function Lst(f As Func(Of Node)) As List(Of Node)
            Dim l As New List(Of Node)
            Do : l.Add(f()) : Loop While Eat(",")
            Return l
        End Function
        Function Par(Of T)(f As Func(Of T)) As T
            Need("(") : Dim r = f() : Need(")") : Return r
        End Function

        Function Stmt() As SqlStatement
            Dim s As New SqlStatement
            If IsQuery() Then
                s.K = "SELECT" : s.Q = Query()
            ElseIf Eat("INSERT") Then
                Need("INTO") : s.K = "INSERT" : s.T = Tbl()
                If Iz("(") AndAlso Not IsQuery(1) Then s.Cols = Cols()
                If Eat("VALUES") Then s.Vals = Par(Function() Lst(AddressOf Expr)) Else s.Q = Query()
            ElseIf Eat("UPDATE") Then
                s.K = "UPDATE" : s.T = Tbl() : Need("SET") : SetList(s)
                If Eat("WHERE") Then s.Where = Expr()
            ElseIf Eat("DELETE") Then
                Eat("FROM") : s.K = "DELETE" : s.T = Tbl()
                If Eat("WHERE") Then s.Where = Expr()
            ElseIf Eat("MERGE") Then
                Need("INTO") : s.K = "MERGE" : s.T = Tbl() : Need("USING") : s.U = SrcPrim() : Need("ON") : s.On_ = Par(AddressOf Expr)
                While Eat("WHEN")
                    If Eat("MATCHED") Then
                        Need("THEN") : Need("UPDATE") : Need("SET") : SetList(s)
                        If Eat("WHERE") Then s.UWhere = Expr()
                    Else
                        Need("NOT") : Need("MATCHED") : Need("THEN") : Need("INSERT")
                        If Iz("(") Then s.ICols = Cols()
                        Need("VALUES") : s.IVals = Par(Function() Lst(AddressOf Expr))
                        If Eat("WHERE") Then s.IWhere = Expr()
                    End If
                End While
            Else
                Throw Ora(900, "invalid SQL statement")
            End If
            Return s
        End Function

        Sub SetList(s As SqlStatement)
            s.SetL = New List(Of String) : s.SetV = New List(Of Node)
            Do : s.SetL.Add(Name().Last) : Need("=") : s.SetV.Add(Expr()) : Loop While Eat(",")
        End Sub
        Function Cols() As List(Of String)
            Return Par(Function() Lst(Function() New Node With {.S = Name().Last}).Select(Function(x) x.S).ToList())
        End Function
        Function Tbl() As FromItem
            Return New FromItem With {.K = "T"c, .Nm = Name(), .Al = If(IsAlias(), Ident(), Nothing)}
        End Function

        Function Query() As SqlQuery
            Dim q = QTerm()
            If Iz("UNION") OrElse Iz("MINUS") OrElse Iz("INTERSECT") Then
                q = New SqlQuery With {.Subs = New List(Of SqlQuery) From {q}, .Ops = New List(Of String)}
                While Iz("UNION") OrElse Iz("MINUS") OrElse Iz("INTERSECT")
                    Dim op = Pk().T : P += 1
                    q.Ops.Add(If(op = "MINUS", "EXCEPT", If(op = "UNION" AndAlso Eat("ALL"), "UNION ALL", op))) : q.Subs.Add(QTerm())
                End While
            End If
            If Iz("ORDER") Then
                If q.Order IsNot Nothing Then q = New SqlQuery With {.Subs = New List(Of SqlQuery) From {q}, .Ops = New List(Of String)}
                q.Order = OrderBy()
            End If
            Return q
        End Function

        Function QTerm() As SqlQuery
            If Iz("(") Then
                Dim q = Par(AddressOf Query)
                Return If(q.Subs Is Nothing AndAlso q.Order Is Nothing, q, New SqlQuery With {.Subs = New List(Of SqlQuery) From {q}, .Ops = New List(Of String)})
            End If
            Need("SELECT")
            Dim s As New SqlQuery With {.Dist = Eat("DISTINCT") OrElse Eat("UNIQUE")}
            Eat("ALL")
            Do
                If Eat("*") Then s.Items.Add(New Node With {.K = "star", .S = ""}) : s.Als.Add(Nothing) : Continue Do
                Dim st = P, e = Expr(), al As String = Nothing
                If Eat("AS") OrElse IsAlias() Then
                    al = Ident()
                ElseIf e.K = "id" Then
                    al = e.Nm.Last
                ElseIf e.K <> "star" Then
                    al = String.Concat(Tks.Skip(st).Take(P - st).Select(Function(t) If(t.K = "S"c, "'" & t.T & "'", If(t.K = "B"c, ":", "") & t.T))).ToUpperInvariant()
                    If al.Length > 128 Then al = al.Substring(0, 128)
                End If
                s.Items.Add(e) : s.Als.Add(al)
            Loop While Eat(",")
            ' BULK COLLECT INTO is refused with ORA-03001, as are CONNECT BY and START WITH just
            ' below. Oracle supports all of them, so such queries fail here even though Oracle
            ' would run them.
            If Eat("BULK") Then Throw Ora(3001, "unimplemented feature: BULK COLLECT")
            If Eat("INTO") Then s.Into = Lst(AddressOf Expr)
            If Eat("FROM") Then
                Do : s.From.Add(JoinChain()) : Loop While Eat(",")
            End If
            If Eat("WHERE") Then s.Where = Expr()
            If Iz("CONNECT") OrElse Iz("START") Then Throw Ora(3001, "unimplemented feature: CONNECT BY")
            If Eat("GROUP") Then Need("BY") : s.Group = Lst(AddressOf Expr)
            If Eat("HAVING") Then s.Having = Expr()
            Return s
        End Function

        Function JoinChain() As FromItem
            Dim l = SrcPrim()
            Do
                Dim jt As String = Nothing
                If Eat("JOIN") Then
                    jt = "INNER"
                ElseIf (Iz("INNER") OrElse Iz("CROSS")) AndAlso Iz("JOIN", 1) Then
                    jt = Pk().T : P += 2
                ElseIf (Iz("LEFT") OrElse Iz("RIGHT") OrElse Iz("FULL")) AndAlso (Iz("JOIN", 1) OrElse (Iz("OUTER", 1) AndAlso Iz("JOIN", 2))) Then
                    jt = Pk().T & " OUTER" : P += If(Iz("OUTER", 1), 3, 2)
                Else
                    Return l
                End If
                l = New FromItem With {.K = "J"c, .L = l, .JT = jt, .R = SrcPrim()}
                ' Only ON conditions are parsed for joins. JOIN ... USING (cols) and NATURAL JOIN,
                ' which Oracle accepts, fail at this Need("ON") with ORA-00933 or ORA-00921.
                If jt <> "CROSS" Then Need("ON") : l.On_ = Expr()
            Loop
        End Function

        Function SrcPrim() As FromItem
            Dim s As FromItem
            If Iz("(") AndAlso Not IsQuery(1) Then Return Par(AddressOf JoinChain)
            s = If(Iz("("), New FromItem With {.K = "Q"c, .Q = Par(AddressOf Query)}, New FromItem With {.K = "T"c, .Nm = Name()})
            Eat("AS")
            If IsAlias() Then s.Al = Ident()
            Return s
        End Function

        Function OrderBy() As List(Of OrderItem)
            Need("ORDER") : Need("BY")
            Dim l As New List(Of OrderItem)
            Do
                Dim o As New OrderItem With {.E = Expr(), .Desc = Eat("DESC")}
                Eat("ASC")
                If Eat("NULLS") Then o.Nulls = Ident()
                l.Add(o)
            Loop While Eat(",")
            Return l
        End Function

        Shared Function Mk(k As String, s As String, ParamArray a() As Node) As Node
            Dim n As New Node With {.K = k, .S = s} : n.A.AddRange(a) : Return n
        End Function

        Function Expr() As Node
            Dim l = AndE()
            While Eat("OR") : l = Mk("op", "OR", l, AndE()) : End While
            Return l
        End Function
        Function AndE() As Node
            Dim l = NotE()
            While Eat("AND") : l = Mk("op", "AND", l, NotE()) : End While
            Return l
        End Function
        Function NotE() As Node
            If Eat("NOT") Then Return Mk("u", "NOT", NotE())
            If Iz("EXISTS") AndAlso Iz("(", 1) Then P += 1 : Return New Node With {.K = "exists", .Q = Par(AddressOf Query)}
            Dim l = Add()
            Do
                Dim t = Pk()
                If t.K = "O"c AndAlso Array.IndexOf({"=", "<>", "!=", "^=", "<", ">", "<=", ">="}, t.T) >= 0 Then
                    P += 1 : l = Mk("op", If(t.T = "!=" OrElse t.T = "^=", "<>", t.T), l, Add())
                ElseIf Eat("IS") Then
                    l = Mk("isnull", Nothing, l) : l.Neg = Eat("NOT") : Need("NULL")
                Else
                    Dim neg = Iz("NOT") AndAlso (Iz("IN", 1) OrElse Iz("LIKE", 1) OrElse Iz("BETWEEN", 1))
                    If neg Then P += 1
                    Dim n = Mk(Nothing, Nothing, l) : n.Neg = neg
                    If Eat("IN") Then
                        n.K = "in" : Need("(")
                        If IsQuery() Then n.Q = Query() Else n.A.AddRange(Lst(AddressOf Expr))
                        Need(")")
                    ElseIf Eat("LIKE") Then
                        n.K = "like" : n.A.Add(Add())
                        If Eat("ESCAPE") Then n.B = Add()
                    ElseIf Eat("BETWEEN") Then
                        n.K = "between" : n.A.Add(Add()) : Need("AND") : n.A.Add(Add())
                    Else
                        Return l
                    End If
                    l = n
                End If
            Loop
        End Function
        Function Add() As Node
            Dim l = Mul()
            While Iz("+") OrElse Iz("-") OrElse Iz("||") : P += 1 : l = Mk("op", Pk(-1).T, l, Mul()) : End While
            Return l
        End Function
        Function Mul() As Node
            Dim l = Un()
            While Iz("*") OrElse Iz("/") : P += 1 : l = Mk("op", Pk(-1).T, l, Un()) : End While
            Return l
        End Function
        Function Un() As Node
            If Eat("-") Then Return Mk("u", "-", Un())
            If Eat("+") Then Return Un()
            Return Prim()
        End Function

        Function Prim() As Node
            Dim t = Pk()
            Select Case t.K
                Case "S"c : P += 1 : Return New Node With {.K = "s", .S = t.T}
                Case "N"c : P += 1 : Return New Node With {.K = "n", .S = t.T}
                Case "B"c : P += 1 : NB += 1 : Return New Node With {.K = "b", .S = t.T, .Ix = NB - 1}
                Case "O"c
                    If Eat("*") Then Return New Node With {.K = "star", .S = ""}
                    If Not Eat("(") Then Exit Select
                    If IsQuery() Then
                        Dim q As New Node With {.K = "q", .Q = Query()} : Need(")") : Return q
                    End If
                    Dim l = Lst(AddressOf Expr) : Need(")")
                    Return If(l.Count = 1, l(0), Mk("list", Nothing, l.ToArray()))
                Case "I"c, "Q"c
                    If t.K = "I"c Then
                        If Eat("NULL") Then Return New Node With {.K = "null"}
                        If Eat("CASE") Then
                            Dim n = Mk("case", Nothing, If(Iz("WHEN"), Nothing, Expr()))
                            While Eat("WHEN") : n.A.Add(Expr()) : Need("THEN") : n.A.Add(Expr()) : End While
                            If Eat("ELSE") Then n.B = Expr()
                            Need("END") : Return n
                        End If
                        If Iz("CAST") AndAlso Iz("(", 1) Then
                            ' Any length, precision or scale in parentheses after the target type
                            ' is parsed and then dropped. CAST(1.234 AS NUMBER(5,2)) therefore
                            ' keeps 1.234, where Oracle returns 1.23.
                            P += 2 : Dim n = Mk("cast", Nothing, Expr()) : Need("AS") : n.S = Ident() : If Iz("(") Then Par(Function() Lst(AddressOf Expr))
                            Need(")") : Return n
                        End If
                        If Reserved.Contains(t.T) AndAlso t.T <> "SET" Then Exit Select
                    End If
                    Dim nm As New List(Of String) From {Ident()}
                    While Eat(".")
                        If Eat("*") Then Return New Node With {.K = "star", .S = String.Join(".", nm), .Nm = nm}
                        nm.Add(Ident())
                    End While
                    If Iz("(") Then Return Call_(nm)
                    If Iz("%") AndAlso Pk(1).K = "I"c Then P += 2 : Return New Node With {.K = "pct", .Nm = nm, .S = Pk(-1).T}
                    Return New Node With {.K = "id", .Nm = nm}
            End Select
            Throw Ora(936, "missing expression")
        End Function

        Function Call_(nm As List(Of String)) As Node
            Dim f As New Node With {.K = "f", .Nm = nm, .S = String.Join(".", nm)}
            If f.S.StartsWith("SYS.") Then f.S = f.S.Substring(4)
            P += 1 : f.Dist = Eat("DISTINCT")
            If Not Iz(")") Then
                f.A = Lst(Function()
                              If Iz("*") AndAlso Iz(")", 1) Then P += 1 : Return New Node With {.K = "star", .S = ""}
                              If Pk().K <> "I"c OrElse Not Iz("=>", 1) Then Return Expr()
                              Dim n As New Node With {.K = "named", .S = Ident()} : P += 1 : n.A.Add(Expr()) : Return n
                          End Function)
            End If
            Need(")")
            If Iz("WITHIN") Then P += 1 : Need("GROUP") : f.Wg = Par(AddressOf OrderBy)
            If Eat("OVER") Then
                Need("(") : f.Ov = New Node With {.K = "over", .S = ""}
                If Eat("PARTITION") Then Need("BY") : f.Ov.A = Lst(AddressOf Expr)
                If Iz("ORDER") Then f.Ov.Wg = OrderBy()
                While Not Eat(")")
                    If Pk().K = "E"c Then Throw Ora(907, "missing right parenthesis")
                    f.Ov.S &= " " & Pk().T : P += 1
                End While
            End If
            Return f
        End Function
    End Class

    ' Resolves what is not a column: binds, PL/SQL variables, cursor attributes, the package's own functions.
    Friend Class Resolver
        Overridable Function BindVal(b As Node) As Object
            Throw Ora(1008, "not all variables bound")
        End Function
        Overridable Function TryVar(nm As List(Of String), ByRef v As Object) As Boolean
            Return False
        End Function
        Overridable Function Attr(e As Node) As Object
            Throw Ora(904, """" & String.Join(".", e.Nm) & "%" & e.S & """: invalid identifier")
        End Function
        Overridable Function LocalFn(f As Node) As String
            Return Nothing
        End Function
    End Class

    ' Writes a parsed statement as SQLite SQL; values go into parameters @p0, @p1, ...
    Friend Class SqliteWriter
        Public Ss As OracleSession, Schema As String, R As Resolver, Prm As New List(Of Object), Hints As String
        Private ReadOnly Sc As New List(Of Dictionary(Of String, Object)), Vars As Boolean
        Shared ReadOnly Native As New HashSet(Of String)("COUNT SUM AVG MIN MAX ROW_NUMBER RANK DENSE_RANK LAG LEAD FIRST_VALUE LAST_VALUE ABS UPPER LOWER NULLIF LENGTH COALESCE".Split(" "c))
        Shared ReadOnly Custom As New HashSet(Of String)("SUBSTR INSTR REPLACE TRIM LTRIM RTRIM REGEXP_SUBSTR REGEXP_INSTR TO_CHAR TO_DATE TO_TIMESTAMP TO_NUMBER TRUNC ROUND SIMPLE_SQL_NAME".Split(" "c))

        Sub New(s As OracleSession, r As Resolver, Optional schema As String = Nothing)
            Ss = s : Me.Schema = If(schema, s.CurrentSchema) : Me.R = If(r, New Resolver) : Vars = TypeOf Me.R Is PlEnvironment
        End Sub

        Function P(v As Object) As String
            Prm.Add(Norm(v)) : Return "@p" & (Prm.Count - 1)
        End Function

        ' A .NET value as SQLite stores it: Long, Double, text ('' is NULL), dates as 'yyyy-MM-dd HH:mm:ss'.
        Shared Function Norm(v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.String : Return If(CStr(v) = "", DBNull.Value, v)
                Case TypeCode.Decimal
                    Dim d = CDec(v)
                    ' Oracle NUMBER keeps up to 38 significant digits. Here a decimal with a
                    ' fractional part, or an integer whose size is at least 9.2E18, becomes a
                    ' Double of about 15 to 17 digits. For example, 0.1234567890123456789 loses
                    ' its trailing digits when stored or bound.
                    Return If(d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 9.2E+18D, CObj(CLng(d)), CDbl(d))
                Case TypeCode.Single, TypeCode.Double : Return CDbl(v)
                Case TypeCode.Boolean : Return If(CBool(v), 1L, 0L)
                Case TypeCode.DateTime : Return OracleFunctions.DT(CDate(v))
                Case TypeCode.Object : Throw Ora(932, "inconsistent datatypes: unexpected " & v.GetType().Name)
            End Select
            Return Convert.ToInt64(v)
        End Function

        Shared Function Br(n As String) As String
            Return "[" & n & "]"
        End Function
        Function Lst(l As IEnumerable(Of Node)) As String
            Return String.Join(", ", l.Select(Function(x) E(x)))
        End Function
        Function Als(t As FromItem) As String
            Return Br(If(t.Al, t.Nm.Last))
        End Function

        Function Stmt(s As SqlStatement) As String
            Dim t = If(s.T Is Nothing, Nothing, Table(s.T.Nm)), sql As String
            Select Case s.K
                Case "SELECT"
                    sql = Query(s.Q) : Hints = HintsOf(s.Q) : Return sql
                Case "INSERT"
                    Return "INSERT INTO " & t & If(s.Cols Is Nothing, "", " (" & String.Join(", ", s.Cols.Select(AddressOf Br)) & ")") & If(s.Vals IsNot Nothing, " VALUES (" & Lst(s.Vals) & ")", " " & Query(s.Q))
                Case "MERGE"
                    ' WHEN MATCHED: an UPDATE of the target rows the ON condition matches; WHEN NOT MATCHED: an INSERT of the other source rows.
                    Dim src = FromSrc(s.U), parts As New List(Of String)
                    Push({s.T, s.U})
                    Dim o = E(s.On_)
                    If s.SetL IsNot Nothing Then
                        parts.Add("UPDATE " & t & " AS " & Als(s.T) & " SET " & String.Join(", ", s.SetL.Select(Function(c, i) Br(c) & " = (SELECT " & E(s.SetV(i)) & " FROM " & src & " WHERE " & o & " LIMIT 1)")) &
                                  " WHERE EXISTS (SELECT 1 FROM " & src & " WHERE " & o & If(s.UWhere Is Nothing, "", " AND " & E(s.UWhere)) & ")")
                    End If
                    If s.IVals IsNot Nothing Then
                        parts.Add("INSERT INTO " & t & If(s.ICols Is Nothing, "", " (" & String.Join(", ", s.ICols.Select(AddressOf Br)) & ")") & " SELECT " & Lst(s.IVals) & " FROM " & src &
                                  " WHERE NOT EXISTS (SELECT 1 FROM " & t & " AS " & Als(s.T) & " WHERE " & o & ")" & If(s.IWhere Is Nothing, "", " AND " & E(s.IWhere)))
                    End If
                    sql = String.Join("; ", parts)
                Case Else
                    Push({s.T})
                    sql = If(s.K = "DELETE", "DELETE FROM ", "UPDATE ") & t & " AS " & Als(s.T)
                    If s.K = "UPDATE" Then sql &= " SET " & String.Join(", ", s.SetL.Select(Function(c, i) Br(c) & " = " & E(s.SetV(i))))
                    If s.Where IsNot Nothing Then sql &= " WHERE " & E(s.Where)
            End Select
            Sc.RemoveAt(Sc.Count - 1)
            Return sql
        End Function

        ' SCHEMA.NAME or NAME in the current schema, else a dictionary object; DUAL is a one-row subquery.
        Function Table(nm As List(Of String)) As String
            Dim n = nm.Last, own = If(nm.Count > 1, nm(nm.Count - 2), Schema), sys = nm.Count = 1 OrElse own = "SYS" OrElse own = "PUBLIC"
            If n = "DUAL" AndAlso sys Then Return "(SELECT 'X' AS DUMMY)"
            If Not Ss.ObjExists(own & "." & n) AndAlso sys AndAlso Ss.ObjExists(n) Then Return Br(n)
            Return Br(own & "." & n)
        End Function

        ' A new name scope: alias -> its columns (a set) or its table (FromItem, columns looked up when needed).
        Sub Push(srcs As IEnumerable(Of FromItem))
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim add As Action(Of FromItem) = Nothing
            add = Sub(s)
                      If s.K = "J"c Then
                          add(s.L) : add(s.R)
                      ElseIf s.K = "T"c Then
                          d(If(s.Al, s.Nm.Last)) = s
                      ElseIf s.Al IsNot Nothing Then
                          d(s.Al) = If(s.Q.Subs Is Nothing AndAlso Not s.Q.Items.Any(Function(i) i.K = "star"), New HashSet(Of String)(s.Q.Als.Where(Function(a) a IsNot Nothing), StringComparer.OrdinalIgnoreCase), Nothing)
                      End If
                  End Sub
            For Each s In srcs : add(s) : Next
            Sc.Add(d)
        End Sub

        Function IsAlias(a As String) As Boolean
            Return Sc.Any(Function(d) d.ContainsKey(a))
        End Function
        Function IsColumn(c As String) As Boolean
            Return Sc.Any(Function(d) d.Values.Any(Function(v) If(TypeOf v Is FromItem, Ss.Columns(Table(DirectCast(v, FromItem).Nm)).Contains(c), v IsNot Nothing AndAlso DirectCast(v, HashSet(Of String)).Contains(c))))
        End Function

        Function Query(q As SqlQuery) As String
            If q.Subs Is Nothing Then Return Core(q, True)
            Dim sb As New StringBuilder
            For i = 0 To q.Subs.Count - 1
                Dim s = q.Subs(i)
                If i > 0 Then sb.Append(" " & q.Ops(i - 1) & " ")
                Dim w = s.Where
                sb.Append(If(s.Subs IsNot Nothing OrElse s.Order IsNot Nothing OrElse Take(w, Nothing) IsNot Nothing, "SELECT * FROM (" & Query(s) & ")", Core(s, False)))
            Next
            If q.Order IsNot Nothing Then sb.Append(" ORDER BY " & Ords(q.Order))
            Return sb.ToString()
        End Function

        ' Takes "ROWNUM < n" style conjuncts out of a WHERE clause (ByRef); returns the row limit (em Nothing: only tells).
        Shared Function Take(ByRef w As Node, em As SqliteWriter) As String
            If w Is Nothing Then Return Nothing
            If w.K = "op" AndAlso w.S = "AND" Then
                Dim l = w.A(0), r = w.A(1), a = Take(l, em), b = Take(r, em)
                If em Is Nothing Then Return If(a, b)
                w = If(l Is Nothing, r, If(r Is Nothing, l, SqlParser.Mk("op", "AND", l, r)))
                Return If(a IsNot Nothing AndAlso b IsNot Nothing, "min(" & a & ", " & b & ")", If(a, b))
            End If
            If w.K <> "op" Then Return Nothing
            Dim rn = Function(y As Node) y.K = "id" AndAlso y.Nm.Count = 1 AndAlso y.Nm(0) = "ROWNUM"
            Dim op = w.S, v As Node = Nothing
            If rn(w.A(0)) Then
                v = w.A(1)
            ElseIf rn(w.A(1)) Then
                v = w.A(0) : op = If(op = ">", "<", If(op = ">=", "<=", op))
            End If
            If v Is Nothing OrElse Array.IndexOf({"<", "<=", "="}, op) < 0 Then Return Nothing
            If em Is Nothing Then Return ""
            Dim x = em.E(v) : w = Nothing
            Return If(op = "<", "((" & x & ") - 1)", If(op = "<=", "(" & x & ")", "(CASE WHEN (" & x & ") = 1 THEN 1 ELSE 0 END)"))
        End Function

        Function Core(q As SqlQuery, withOrder As Boolean) As String
            Push(q.From)
            Dim sb As New StringBuilder("SELECT " & If(q.Dist, "DISTINCT ", ""))
            sb.Append(String.Join(", ", q.Items.Select(Function(it, i) If(it.K = "star", E(it), E(it) & " AS " & Br(q.Als(i))))))
            If q.From.Count > 0 Then sb.Append(" FROM " & String.Join(", ", q.From.Select(AddressOf FromSrc)))
            Dim w = q.Where, lim = Take(w, Me)
            If w IsNot Nothing Then sb.Append(" WHERE " & E(w))
            If q.Group IsNot Nothing Then sb.Append(" GROUP BY " & Lst(q.Group))
            If q.Having IsNot Nothing Then sb.Append(" HAVING " & E(q.Having))
            If withOrder AndAlso q.Order IsNot Nothing Then sb.Append(" ORDER BY " & Ords(q.Order))
            ' ROWNUM limits become LIMIT, which SQLite applies after the ORDER BY of the same
            ' query block. WHERE ROWNUM <= 5 ORDER BY x thus returns the five smallest x. Oracle
            ' numbers rows before sorting, so it returns five arbitrary rows sorted.
            If lim IsNot Nothing Then sb.Append(" LIMIT " & lim)
            Sc.RemoveAt(Sc.Count - 1)
            Return sb.ToString()
        End Function

        ' Oracle sorts NULLs last ascending and first descending.
        Function Ords(l As List(Of OrderItem)) As String
            Return String.Join(", ", l.Select(Function(o) E(o.E) & If(o.Desc, " DESC", "") & " NULLS " & If(o.Nulls, If(o.Desc, "FIRST", "LAST"))))
        End Function

        Function FromSrc(s As FromItem) As String
            If s.K = "J"c Then Return FromSrc(s.L) & " " & s.JT & " JOIN " & FromSrc(s.R) & If(s.On_ Is Nothing, "", " ON " & E(s.On_))
            If s.K = "Q"c Then Return "(" & Query(s.Q) & ")" & If(s.Al Is Nothing, "", " AS " & Br(s.Al))
            Return Table(s.Nm) & " AS " & Als(s)
        End Function

        ' Expected kinds (N, S, D or ?) of a query's result columns, through * of subqueries.
        Function HintsOf(q As SqlQuery) As String
            While q.Subs IsNot Nothing : q = q.Subs(0) : End While
            Dim sb As New StringBuilder, leaves As New List(Of FromItem)
            Dim walk As Action(Of FromItem) = Sub(x)
                                             If x.K = "J"c Then walk(x.L) : walk(x.R) Else leaves.Add(x)
                                         End Sub
            q.From.ForEach(walk)
            For Each it In q.Items
                If it.K <> "star" Then sb.Append(Ty(it)) : Continue For
                For Each x In leaves.Where(Function(l) it.S = "" OrElse String.Equals(If(l.Al, If(l.Nm Is Nothing, "", l.Nm.Last)), it.Nm.Last, StringComparison.OrdinalIgnoreCase))
                    sb.Append(If(x.K = "Q"c, HintsOf(x.Q), New String("?"c, Ss.Columns(Table(x.Nm)).Count)))
                Next
            Next
            Return sb.ToString()
        End Function

        Function Ty(e As Node) As Char
            Dim v As Object = Nothing
            Select Case e.K
                Case "s" : Return "S"c
                Case "n", "isnull", "in", "between", "like", "exists", "u" : Return "N"c
                Case "b" : Return TyV(R.BindVal(e))
                Case "cast" : Return CastTy(e.S)
                Case "id"
                    If e.Nm.Count = 1 AndAlso (e.Nm(0) = "SYSDATE" OrElse e.Nm(0) = "SYSTIMESTAMP") Then Return "D"c
                    If e.Nm.Count = 1 AndAlso e.Nm(0) = "ROWNUM" Then Return "N"c
                    If Vars AndAlso Not (e.Nm.Count > 1 AndAlso IsAlias(e.Nm(0))) AndAlso R.TryVar(e.Nm, v) Then Return TyV(v)
                Case "f"
                    Select Case e.S
                        Case "TO_DATE", "TO_TIMESTAMP" : Return "D"c
                        Case "TRUNC", "ROUND", "NVL", "COALESCE", "MAX", "MIN", "FIRST_VALUE", "LAST_VALUE", "LAG", "LEAD", "NULLIF" : Return If(e.A.Count > 0, Ty(e.A(0)), "?"c)
                        Case "DECODE" : Return If(e.A.Count > 2, Ty(e.A(2)), "?"c)
                        Case "COUNT", "SUM", "AVG", "ROW_NUMBER", "RANK", "DENSE_RANK", "LENGTH", "INSTR", "REGEXP_INSTR", "TO_NUMBER", "ABS", "DBMS_RANDOM.VALUE" : Return "N"c
                        Case "SUBSTR", "REPLACE", "TRIM", "LTRIM", "RTRIM", "UPPER", "LOWER", "TO_CHAR", "REGEXP_SUBSTR", "LISTAGG", "CHR" : Return "S"c
                    End Select
                Case "op"
                    If e.S = "||" Then Return "S"c
                    If e.S <> "+" AndAlso e.S <> "-" Then Return "N"c
                    Dim a = Ty(e.A(0)), b = Ty(e.A(1))
                    If a = "D"c OrElse b = "D"c Then Return If(a = b, "N"c, "D"c)
                    Return If(a = "N"c AndAlso b = "N"c, "N"c, "?"c)
                Case "case"
                    For i = 2 To e.A.Count - 1 Step 2
                        If Ty(e.A(i)) <> "?"c Then Return Ty(e.A(i))
                    Next
                    Return If(e.B Is Nothing, "?"c, Ty(e.B))
            End Select
            Return "?"c
        End Function

        Shared Function TyV(v As Object) As Char
            Return If(TypeOf v Is String, "S"c, If(TypeOf v Is DateTime, "D"c, If(v Is Nothing OrElse TypeOf v Is DBNull OrElse TypeOf v Is Boolean, "?"c, "N"c)))
        End Function
        Shared Function CastTy(t As String) As Char
            If t.StartsWith("DATE") OrElse t.StartsWith("TIMESTAMP") Then Return "D"c
            Return If(t.Contains("CHAR") OrElse t.Contains("CLOB"), "S"c, "N"c)
        End Function

        Function E(x As Node) As String
            Dim a = x.A
            Select Case x.K
                Case "s" : Return If(x.S = "", "NULL", "'" & x.S.Replace("'", "''") & "'")
                Case "n" : Return x.S
                Case "null" : Return "NULL"
                Case "b" : Return P(R.BindVal(x))
                Case "pct" : Return P(R.Attr(x))
                Case "id" : Return Id(x)
                Case "f" : Return Fn(x)
                Case "star" : Return If(x.S = "", "*", Br(x.Nm.Last) & ".*")
                Case "q" : Return "(" & Query(x.Q) & ")"
                Case "list" : Return "(" & Lst(a) & ")"
                Case "exists" : Return "(EXISTS (" & Query(x.Q) & "))"
                Case "isnull" : Return "(" & E(a(0)) & If(x.Neg, " IS NOT NULL)", " IS NULL)")
                Case "in" : Return "(" & E(a(0)) & If(x.Neg, " NOT", "") & " IN (" & If(x.Q IsNot Nothing, Query(x.Q), Lst(a.Skip(1))) & "))"
                Case "between" : Return "(" & E(a(0)) & If(x.Neg, " NOT", "") & " BETWEEN " & E(a(1)) & " AND " & E(a(2)) & ")"
                Case "like" : Return "(" & E(a(0)) & If(x.Neg, " NOT", "") & " LIKE " & E(a(1)) & If(x.B Is Nothing, "", " ESCAPE " & E(x.B)) & ")"
                Case "u" : Return "(" & If(x.S = "NOT", "NOT ", "-") & E(a(0)) & ")"
                Case "cast"
                    If a(0).K = "null" Then Return "NULL"
                    Return "ora('" & If(CastTy(x.S) = "N"c, "TO_NUMBER", If(CastTy(x.S) = "D"c, "TO_DATE", "TO_CHAR")) & "', " & E(a(0)) & ")"
                Case "case"
                    Dim sb As New StringBuilder("CASE" & If(a(0) Is Nothing, "", " " & E(a(0))))
                    For i = 1 To a.Count - 1 Step 2 : sb.Append(" WHEN " & E(a(i)) & " THEN " & E(a(i + 1))) : Next
                    Return sb.Append(If(x.B Is Nothing, "", " ELSE " & E(x.B)) & " END").ToString()
                Case "op"
                    Select Case x.S
                        Case "||"
                            Dim l As New List(Of Node)
                            Dim flat As Action(Of Node) = Sub(y)
                                                            If y.K = "op" AndAlso y.S = "||" Then flat(y.A(0)) : flat(y.A(1)) Else l.Add(y)
                                                        End Sub
                            flat(x) : Return "ora('CAT', " & Lst(l) & ")"
                        Case "+", "-"
                            If Ty(a(0)) <> "N"c OrElse Ty(a(1)) <> "N"c Then Return "ora('" & If(x.S = "+", "ADD", "SUB") & "', " & E(a(0)) & ", " & E(a(1)) & ")"
                        Case "/" : Return "ora('DIV', " & E(a(0)) & ", " & E(a(1)) & ")"
                    End Select
                    Return "(" & E(a(0)) & " " & x.S & " " & E(a(1)) & ")"
            End Select
            Throw Ora(936, "missing expression")
        End Function

        Function Id(e As Node) As String
            Dim nm = e.Nm, n = nm.Count, v As Object = Nothing
            If n >= 2 AndAlso (nm(n - 1) = "NEXTVAL" OrElse nm(n - 1) = "CURRVAL") Then Return "ora('" & nm(n - 1) & "', '" & If(n > 2, nm(n - 3), Schema) & "', '" & nm(n - 2) & "')"
            If n = 1 Then
                If Vars AndAlso Not IsColumn(nm(0)) AndAlso R.TryVar(nm, v) Then Return P(v)
                Select Case nm(0)
                    Case "SYSDATE" : Return "ora('SYSDATE')"
                    Case "SYSTIMESTAMP" : Return "ora('SYSTIMESTAMP')"
                    Case "ROWNUM" : Return "row_number() OVER ()"
                    Case "USER" : Return "'" & Ss.UserName & "'"
                    Case "TRUE", "FALSE" : Return If(nm(0) = "TRUE", "1", "0")
                End Select
                Return Br(nm(0))
            End If
            If IsAlias(nm(0)) Then Return Br(nm(0)) & "." & Br(nm(1))
            If n = 2 AndAlso nm(0) = "DBMS_RANDOM" AndAlso nm(1) = "VALUE" Then Return "((random() / 18446744073709551616.0) + 0.5)"
            If Vars AndAlso R.TryVar(nm, v) Then Return P(v)
            Return Br(nm(n - 2)) & "." & Br(nm(n - 1))
        End Function

        Function Fn(f As Node) As String
            Dim a = f.A, nm = f.S.Replace("DBMS_ASSERT.", ""), args = If(f.Dist, "DISTINCT ", "") & Lst(a)
            Select Case nm
                Case "NVL" : Return "coalesce(" & args & ")"
                Case "CHR" : Return "char(" & args & ")"
                Case "DBMS_RANDOM.VALUE" : Return "((random() / 18446744073709551616.0) + 0.5)"
                Case "DECODE"
                    ' DECODE matches NULL to NULL, which IS does.
                    Dim sb As New StringBuilder("(CASE"), x0 = E(a(0))
                    For i = 1 To a.Count - 2 Step 2 : sb.Append(" WHEN " & x0 & " IS " & E(a(i)) & " THEN " & E(a(i + 1))) : Next
                    Return sb.Append(If(a.Count Mod 2 = 0, " ELSE " & E(a.Last), "") & " END)").ToString()
                Case "LISTAGG"
                    Dim sep = If(a.Count > 1, E(a(1)), "''"), keys = If(f.Wg, New List(Of OrderItem))
                    ' Only the direction of each WITHIN GROUP key reaches olistagg. A NULLS FIRST
                    ' or NULLS LAST clause is ignored, and null keys always sort last ascending
                    ' and first descending.
                    If f.Ov Is Nothing Then Return "olistagg(" & E(a(0)) & ", " & sep & ", '" & String.Concat(keys.Select(Function(o) If(o.Desc, "D", "A"))) & "'" & String.Concat(keys.Select(Function(o) ", " & E(o.E))) & ")"
                    Return "group_concat(" & E(a(0)) & ", " & sep & ") OVER (" & If(f.Ov.A.Count > 0, "PARTITION BY " & Lst(f.Ov.A) & " ", "") &
                        If(f.Wg Is Nothing, "", "ORDER BY " & Ords(f.Wg) & " ") & "ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING)"
            End Select
            If Native.Contains(nm) Then
                Dim o = f.Ov, parts As New List(Of String)
                If o IsNot Nothing AndAlso o.A.Count > 0 Then parts.Add("PARTITION BY " & Lst(o.A))
                If o IsNot Nothing AndAlso o.Wg IsNot Nothing Then parts.Add("ORDER BY " & Ords(o.Wg))
                Return nm & "(" & args & ")" & If(o Is Nothing, "", " OVER (" & String.Join(" ", parts) & o.S & ")")
            End If
            If Custom.Contains(nm) Then Return "ora('" & nm & "'" & String.Concat(a.Select(Function(x) ", " & E(x))) & ")"
            ' A stored function: the package's own, or one found in the dictionary.
            Dim key = R.LocalFn(f)
            If key Is Nothing Then
                Dim u = Plsql.FindUnit(Ss, f.Nm, Schema)
                If u IsNot Nothing Then key = u.Item1 & "." & u.Item2 & "." & f.Nm.Last
            End If
            ' Oracle built-ins that are in neither list above and are not handled by the cases at
            ' the top of this method end here. Examples are NVL2, GREATEST, LEAST, MOD, LPAD and
            ' ADD_MONTHS. They are looked up as stored functions and raise ORA-00904, whereas
            ' Oracle provides them.
            If key Is Nothing Then Throw Ora(904, """" & nm & """: invalid identifier")
            Return "ora('CALL', '" & key & "'" & String.Concat(a.Select(Function(x) ", " & If(x.K = "named", "'=>" & x.S & "', " & E(x.A(0)), E(x)))) & ")"
        End Function
    End Class

    ' Oracle's scalar functions, date formats and value conversions, called from SQL as ora('NAME', ...).
    Friend Module OracleFunctions
        ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        ReadOnly DateRx As New Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d:\d\d(\.\d+)?)?$")
        ReadOnly Mon() As String = "JANUARY FEBRUARY MARCH APRIL MAY JUNE JULY AUGUST SEPTEMBER OCTOBER NOVEMBER DECEMBER".Split(" "c)
        ReadOnly Els() As String = "YYYY RRRR YY RR MONTH MON MM DAY DY DD HH24 HH12 HH MI SS FF AM PM FM".Split(" "c)

        Function DT(d As DateTime) As String
            Return d.ToString(If(d.Ticks Mod TimeSpan.TicksPerSecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.ffffff"), Inv)
        End Function
        Function IsDate(v As Object) As Boolean
            Return TypeOf v Is String AndAlso DateRx.IsMatch(CStr(v))
        End Function
        Function ParseDT(s As String) As DateTime
            Dim d As DateTime
            If DateTime.TryParseExact(s.Trim(), {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd"}, Inv, DateTimeStyles.None, d) Then Return d
            Return ParseDate(s, "DD-MON-RR")
        End Function
        Function Dt_(v As Object) As DateTime
            Return If(TypeOf v Is DateTime, CDate(v), ParseDT(Str(v)))
        End Function

        ' Text of a value as Oracle shows it (numbers without trailing zeros, ".5").
        Function Str(v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is DateTime Then Return DT(CDate(v))
            If TypeOf v Is Double AndAlso Math.Abs(CDbl(v)) >= 1.0E+15 Then Return CDbl(v).ToString("R", Inv)
            If TypeOf v Is Double OrElse TypeOf v Is Decimal Then
                Dim s = CDec(v).ToString(Inv)
                If s.Contains(".") Then s = s.TrimEnd("0"c).TrimEnd("."c)
                Return If(s.StartsWith("0."), s.Substring(1), If(s.StartsWith("-0."), "-" & s.Substring(2), s))
            End If
            Return Convert.ToString(v, Inv)
        End Function

        ' A number for SQLite (Long or Double); text that is no number gives ORA-01722.
        Function ToNum(v As Object) As Object
            If TypeOf v Is Long OrElse TypeOf v Is Double Then Return v
            If Not TypeOf v Is String Then Return SqliteWriter.Norm(v)
            Dim s = CStr(v).Trim(), l As Long, d As Double
            If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
            If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
            Throw Ora(1722, "invalid number")
        End Function
        Function Dbl(v As Object) As Double
            Return Convert.ToDouble(ToNum(v), Inv)
        End Function
        Function Int_(v As Object) As Integer
            Return CInt(Math.Truncate(Dbl(v)))
        End Function
        Function Num(v As Object) As Decimal
            Return Convert.ToDecimal(ToNum(v), Inv)
        End Function

        ' Gives a result column one .NET type and converts its values; k: N number, S string, D date, ? decide from the values.
        Function NormColumn(rows As List(Of Object()), i As Integer, k As Char) As Type
            If k = "?"c Then
                Dim vs = rows.Select(Function(r) r(i)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
                Dim dat = vs.Any(Function(v) IsDate(v) OrElse TypeOf v Is DateTime), num = vs.Any(Function(v) Not TypeOf v Is String AndAlso Not TypeOf v Is DateTime)
                k = If(vs.Any(Function(v) TypeOf v Is String AndAlso Not IsDate(v)) OrElse (dat AndAlso num), "S"c, If(dat, "D"c, If(num, "N"c, "S"c)))
            End If
            Try
                For Each r In rows
                    If Not TypeOf r(i) Is DBNull Then r(i) = If(k = "N"c, Num(r(i)), If(k = "D"c, CObj(Dt_(r(i))), Str(r(i))))
                Next
            Catch ex As Exception When k <> "S"c
                Return NormColumn(rows, i, "S"c)
            End Try
            Return If(k = "N"c, GetType(Decimal), If(k = "D"c, GetType(DateTime), GetType(String)))
        End Function

        ' The date format element at fmt(i): Nothing, or the element.
        Function El(fmt As String, i As Integer) As String
            Return Els.FirstOrDefault(Function(e) i + e.Length <= fmt.Length AndAlso String.Compare(fmt, i, e, 0, e.Length, StringComparison.OrdinalIgnoreCase) = 0)
        End Function

        Function FmtDate(d As DateTime, fmt As String) As String
            Dim sb As New StringBuilder, i = 0, fm = False
            Dim cas = Function(s As String, raw As String) If(Char.IsLower(raw(0)), s.ToLowerInvariant(), If(raw.Length > 1 AndAlso Char.IsLower(raw(1)), s(0) & s.Substring(1).ToLowerInvariant(), s))
            While i < fmt.Length
                Dim e = El(fmt, i)
                If fmt(i) = """"c Then
                    Dim j = fmt.IndexOf(""""c, i + 1) : If j < 0 Then j = fmt.Length
                    sb.Append(fmt, i + 1, j - i - 1) : i = j + 1 : Continue While
                ElseIf e Is Nothing Then
                    sb.Append(fmt(i)) : i += 1 : Continue While
                End If
                Dim raw = fmt.Substring(i, e.Length), w = If(fm, "0", "00") : i += e.Length
                Select Case e
                    Case "FM" : fm = Not fm
                    Case "YYYY", "RRRR" : sb.Append(d.Year.ToString("0000"))
                    Case "YY", "RR" : sb.Append((d.Year Mod 100).ToString("00"))
                    Case "MM" : sb.Append(d.Month.ToString(w))
                    Case "MON", "MONTH" : sb.Append(cas(If(e = "MON", Mon(d.Month - 1).Substring(0, 3), If(fm, Mon(d.Month - 1), Mon(d.Month - 1).PadRight(9))), raw))
                    ' Day names come from .NET's DayOfWeek and are not padded. Oracle pads DAY to
                    ' nine characters unless FM is in effect, as this method already does for
                    ' MONTH.
                    Case "DAY", "DY" : sb.Append(cas(If(e = "DY", d.DayOfWeek.ToString().Substring(0, 3), d.DayOfWeek.ToString()).ToUpperInvariant(), raw))
                    Case "DD" : sb.Append(d.Day.ToString(w))
                    Case "HH24" : sb.Append(d.Hour.ToString(w))
                    Case "HH", "HH12" : sb.Append(((d.Hour + 11) Mod 12 + 1).ToString(w))
                    Case "MI" : sb.Append(d.Minute.ToString(w))
                    Case "SS" : sb.Append(d.Second.ToString(w))
                    Case "AM", "PM" : sb.Append(cas(If(d.Hour < 12, "AM", "PM"), raw))
                    Case "FF"
                        Dim n = 6
                        If i < fmt.Length AndAlso Char.IsDigit(fmt(i)) Then n = AscW(fmt(i)) - 48 : i += 1
                        sb.Append(d.ToString(New String("f"c, Math.Max(1, Math.Min(7, n)))))
                End Select
            End While
            Return sb.ToString()
        End Function

        Function ParseDate(s As String, fmt As String) As DateTime
            Dim now = DateTime.Now, v(6) As Integer, i = 0, si = 0, frac = 0L, pm = -1   ' v: year, month, day, hour, minute, second
            v(0) = now.Year : v(1) = now.Month : v(2) = 1
            Dim skip = Sub()
                           While si < s.Length AndAlso s(si) = " "c : si += 1 : End While
                       End Sub
            Dim digits = Function(w As Integer) As Integer
                             skip() : Dim st = si
                             While si < s.Length AndAlso si - st < w AndAlso Char.IsDigit(s(si)) : si += 1 : End While
                             If si = st Then Throw Ora(1861, "literal does not match format string")
                             Return Integer.Parse(s.Substring(st, si - st), Inv)
                         End Function
            Dim word = Function() As String
                           skip() : Dim st = si
                           While si < s.Length AndAlso (Char.IsLetter(s(si)) OrElse s(si) = "."c) : si += 1 : End While
                           Return s.Substring(st, si - st).ToUpperInvariant()
                       End Function
            While i < fmt.Length
                Dim e = El(fmt, i)
                If e Is Nothing Then
                    i += 1
                    If si < s.Length AndAlso Not Char.IsLetterOrDigit(s(si)) Then si += 1
                    Continue While
                End If
                i += e.Length
                Select Case e
                    Case "YYYY", "RRRR" : v(0) = digits(4)
                    Case "YY", "RR"
                        Dim st = si : v(0) = digits(4)
                        If si - st <= 2 Then v(0) += If(e = "YY" OrElse v(0) < 50, 2000, 1900)
                    Case "MM" : v(1) = digits(2)
                    Case "MON", "MONTH"
                        Dim w = word() : v(1) = Array.FindIndex(Mon, Function(m) w.Length >= 3 AndAlso m.StartsWith(w)) + 1
                    Case "DAY", "DY" : word()
                    Case "DD" : v(2) = digits(2)
                    Case "HH24", "HH", "HH12" : v(3) = digits(2)
                    Case "MI" : v(4) = digits(2)
                    Case "SS" : v(5) = digits(2)
                    Case "AM", "PM" : pm = If(word().StartsWith("P"), 1, 0)
                    Case "FF"
                        If i < fmt.Length AndAlso Char.IsDigit(fmt(i)) Then i += 1
                        Dim st = si, f = digits(9) : frac = CLng(f * Math.Pow(10, 7 - (si - st)))
                End Select
            End While
            If s.Substring(Math.Min(si, s.Length)).Trim() <> "" Then Throw Ora(1830, "date format picture ends before converting entire input string")
            If pm >= 0 Then v(3) = v(3) Mod 12 + 12 * pm
            If v(1) < 1 OrElse v(1) > 12 Then Throw Ora(1843, "not a valid month")
            If v(2) < 1 OrElse v(2) > DateTime.DaysInMonth(v(0), v(1)) Then Throw Ora(1847, "day of month must be between 1 and last day of month")
            ' Out-of-range minutes and seconds also raise ORA-01850 with the hour message here.
            ' Oracle reports them as ORA-01851 and ORA-01852.
            If v(3) > 23 OrElse v(4) > 59 OrElse v(5) > 59 Then Throw Ora(1850, "hour must be between 0 and 23")
            Return New DateTime(v(0), v(1), v(2), v(3), v(4), v(5)).AddTicks(frac)
        End Function

        ' Oracle regular expression -> .NET: POSIX classes, and a backslash inside brackets is a literal.
        Function Rx(p As String) As Regex
            Dim sb As New StringBuilder, i = 0, inB = False
            Dim cls As New Dictionary(Of String, String) From {{"alnum", "a-zA-Z0-9"}, {"alpha", "a-zA-Z"}, {"digit", "0-9"}, {"lower", "a-z"}, {"upper", "A-Z"}, {"space", "\s"},
                {"blank", " \t"}, {"punct", "!-/:-@\[-`{-~"}, {"graph", "!-~"}, {"print", " -~"}, {"xdigit", "0-9A-Fa-f"}, {"cntrl", "\x00-\x1f"}}
            While i < p.Length
                Dim c = p(i)
                If inB AndAlso c = "["c AndAlso i + 1 < p.Length AndAlso p(i + 1) = ":"c Then
                    Dim j = p.IndexOf(":]", i) : sb.Append(cls(p.Substring(i + 2, j - i - 2))) : i = j + 2 : Continue While
                ElseIf Not inB AndAlso c = "\"c AndAlso i + 1 < p.Length Then
                    sb.Append(p, i, 2) : i += 2 : Continue While
                ElseIf Not inB AndAlso c = "["c Then
                    inB = True : sb.Append(c) : i += 1
                    If i < p.Length AndAlso p(i) = "^"c Then sb.Append("^") : i += 1
                    If i < p.Length AndAlso p(i) = "]"c Then sb.Append("\]") : i += 1
                    Continue While
                ElseIf inB AndAlso c = "]"c Then
                    inB = False
                ElseIf inB AndAlso (c = "\"c OrElse c = "["c) Then
                    sb.Append("\")
                End If
                sb.Append(c) : i += 1
            End While
            Return New Regex(sb.ToString())
        End Function

        Function NthMatch(s As String, rx As Regex, pos As Integer, occ As Integer) As Match
            Dim m = If(pos > s.Length, Match.Empty, rx.Match(s, pos - 1))
            For k = 2 To occ : m = m.NextMatch() : Next
            Return If(m.Success, m, Nothing)
        End Function

        Function Nz(s As String) As Object
            Return If(String.IsNullOrEmpty(s), CObj(DBNull.Value), s)
        End Function

        ' ora('NAME', args...): a is the argument array, a(0) the name.
        Function Invoke(n As String, a() As Object) As Object
            Dim c = a.Length - 1
            Dim has = Function(k As Integer) k <= c AndAlso Not TypeOf a(k) Is DBNull
            Dim opt = Function(k As Integer, d As Integer) If(has(k), Int_(a(k)), d)
            Select Case n
                Case "CAT" : Return Nz(String.Concat(a.Skip(1).Select(AddressOf Str)))
                Case "SYSDATE" : Return DT(DateTime.Now.AddTicks(-(DateTime.Now.Ticks Mod TimeSpan.TicksPerSecond)))
                ' The result is a plain timestamp text in local time with no zone. Oracle's
                ' SYSTIMESTAMP is a TIMESTAMP WITH TIME ZONE.
                Case "SYSTIMESTAMP" : Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.ffffff", Inv)
                Case "NEXTVAL", "CURRVAL"
                    Dim ss = OracleSession.Current, key = a(1) & "." & a(2), r As Object = Nothing
                    If n = "CURRVAL" Then
                        If Not ss.CurrVals.TryGetValue(key, r) Then Throw Ora(8002, "sequence " & CStr(a(2)) & ".CURRVAL is not yet defined in this session")
                        Return r
                    End If
                    Try
                        r = ss.Scalar("UPDATE STANDIN_SEQUENCES SET LAST_NUMBER = LAST_NUMBER + INCREMENT_BY WHERE OWNER = @p0 AND SEQUENCE_NAME = @p1 RETURNING LAST_NUMBER - INCREMENT_BY", a(1), a(2))
                    Catch ex As SqliteException
                    End Try
                    If r Is Nothing Then Throw Ora(2289, "sequence does not exist")
                    ss.CurrVals(key) = r : Return r
                Case "CALL" : Return SqliteWriter.Norm(Plsql.CallFunction(OracleSession.Current, CStr(a(1)), a.Skip(2).ToArray()))
                Case "REPLACE" : Return If(has(1), Nz(If(has(2), Str(a(1)).Replace(Str(a(2)), If(has(3), Str(a(3)), "")), Str(a(1)))), DBNull.Value)
            End Select
            If Not has(1) Then Return DBNull.Value
            Dim s = Str(a(1))
            Select Case n
                Case "SUBSTR"
                    Dim p = Int_(a(2)), st = If(p > 0, p - 1, If(p = 0, 0, s.Length + p)), len = opt(3, Integer.MaxValue)
                    If st < 0 OrElse st >= s.Length OrElse len < 1 Then Return DBNull.Value
                    Return s.Substring(st, Math.Min(len, s.Length - st))
                Case "INSTR"
                    If Not has(2) Then Return DBNull.Value
                    Dim t = Str(a(2)), p = opt(3, 1), at = If(p > 0, p - 2, s.Length + p + 1)
                    For k = 1 To opt(4, 1)
                        If p = 0 OrElse at < -1 Then Return 0L
                        at = If(p > 0, s.IndexOf(t, at + 1, StringComparison.Ordinal), s.LastIndexOf(t, Math.Min(at, s.Length - 1), StringComparison.Ordinal))
                        If at < 0 Then Return 0L
                        If p < 0 Then at -= 1
                    Next
                    Return CLng(If(p > 0, at + 1, at + 2))
                Case "TRIM" : Return Nz(s.Trim(" "c))
                Case "LTRIM", "RTRIM"
                    Dim cs = If(has(2), Str(a(2)), " ").ToCharArray()
                    Return Nz(If(n = "LTRIM", s.TrimStart(cs), s.TrimEnd(cs)))
                Case "REGEXP_SUBSTR"
                    Dim m = NthMatch(s, Rx(Str(a(2))), opt(3, 1), opt(4, 1))
                    ' The fifth argument, Oracle's match parameter ('i', 'c', 'n', 'm', 'x'), is
                    ' never read. A case-insensitive REGEXP_SUBSTR or REGEXP_INSTR call therefore
                    ' still matches case-sensitively.
                    Return If(m Is Nothing, DBNull.Value, Nz(m.Groups(opt(6, 0)).Value))
                Case "REGEXP_INSTR"
                    Dim m = NthMatch(s, Rx(Str(a(2))), opt(3, 1), opt(4, 1))
                    Return If(m Is Nothing, 0L, CLng(m.Index + 1 + If(opt(5, 0) = 1, m.Length, 0)))
                Case "TO_CHAR"
                    If IsDate(a(1)) Then Return FmtDate(ParseDT(s), If(has(2), Str(a(2)), "DD-MON-RR"))
                    Return If(TypeOf a(1) Is String, s, Str(Num(a(1))))
                Case "TO_DATE", "TO_TIMESTAMP"
                    Return If(IsDate(a(1)), s, DT(If(has(2), ParseDate(s, Str(a(2))), ParseDT(s))))
                Case "TO_NUMBER" : Return ToNum(a(1))
                Case "TRUNC", "ROUND"
                    If IsDate(a(1)) Then
                        Dim d = ParseDT(s), f = If(has(2), Str(a(2)).ToUpperInvariant(), "DD")
                        ' Rounding only looks at the hour, then truncates to the requested unit.
                        ' ROUND(d, 'MM') and ROUND(d, 'YYYY') behave almost like TRUNC here,
                        ' whereas Oracle rounds up to the next month from the 16th and to the next
                        ' year from July 1.
                        If n = "ROUND" AndAlso d.Hour >= 12 Then d = d.AddDays(1)
                        Return DT(If(f.StartsWith("M"), New DateTime(d.Year, d.Month, 1), If(f.StartsWith("Y"), New DateTime(d.Year, 1, 1), If(f.StartsWith("HH"), d.Date.AddHours(d.Hour), If(f = "MI", d.Date.AddHours(d.Hour).AddMinutes(d.Minute), d.Date)))))
                    End If
                    Dim x = Num(a(1)), p = CDec(Math.Pow(10, opt(2, 0)))
                    Return SqliteWriter.Norm(If(n = "TRUNC", Decimal.Truncate(x * p), Math.Round(x * p, MidpointRounding.AwayFromZero)) / p)
                Case "DIV"
                    If Not has(2) Then Return DBNull.Value
                    If Dbl(a(2)) = 0 Then Throw Ora(1476, "divisor is equal to zero")
                    Return Dbl(a(1)) / Dbl(a(2))
                Case "SIMPLE_SQL_NAME"
                    If Not Regex.IsMatch(s, "^\s*([A-Za-z][A-Za-z0-9_$#]*|""[^""]+"")\s*$") Then Throw Ora(44003, "invalid SQL name")
                    Return s
                Case "ADD", "SUB"
                    ' date + days, date - days, date - date, or numbers.
                    If Not has(2) Then Return DBNull.Value
                    Dim x = a(1), y = a(2), sg = If(n = "ADD", 1, -1)
                    If IsDate(x) AndAlso IsDate(y) AndAlso sg < 0 Then Return (ParseDT(CStr(x)) - ParseDT(CStr(y))).TotalDays
                    If IsDate(x) OrElse (IsDate(y) AndAlso sg > 0) Then
                        Dim d = ParseDT(CStr(If(IsDate(x), x, y))), r = d.AddDays(sg * Dbl(If(IsDate(x), y, x)))
                        Return DT(If(d.Ticks Mod TimeSpan.TicksPerSecond = 0, New DateTime(((r.Ticks + TimeSpan.TicksPerSecond \ 2) \ TimeSpan.TicksPerSecond) * TimeSpan.TicksPerSecond), r))
                    End If
                    Dim nx = ToNum(x), ny = ToNum(y)
                    If TypeOf nx Is Long AndAlso TypeOf ny Is Long Then Return CLng(nx) + sg * CLng(ny)
                    Return Dbl(nx) + sg * Dbl(ny)
            End Select
            Throw Ora(904, """" & n & """: invalid identifier")
        End Function
    End Module

    <SqliteFunction(Name:="ora", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public NotInheritable Class OraFn
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return OracleFunctions.Invoke(CStr(args(0)), args)
        End Function
    End Class

    ' LISTAGG(x, sep) WITHIN GROUP (ORDER BY keys) as olistagg(x, sep, 'A' or 'D' per key, keys...).
    <SqliteFunction(Name:="olistagg", Arguments:=-1, FuncType:=FunctionType.Aggregate)>
    Public NotInheritable Class OraListAgg
        Inherits SqliteFunction
        Public Overrides Sub [Step](args() As Object, stepNumber As Integer, ByRef contextData As Object)
            If contextData Is Nothing Then contextData = New List(Of Object())
            If Not TypeOf args(0) Is DBNull Then DirectCast(contextData, List(Of Object())).Add(args)
        End Sub
        Public Overrides Function Final(contextData As Object) As Object
            Dim l = TryCast(contextData, List(Of Object()))
            If l Is Nothing OrElse l.Count = 0 Then Return DBNull.Value
            Dim dirs = CStr(l(0)(2))
            Dim cmp = Function(x As Object(), y As Object()) As Integer
                          For k = 0 To dirs.Length - 1
                              Dim a = x(3 + k), b = y(3 + k)
                              Dim r = If(TypeOf a Is DBNull OrElse TypeOf b Is DBNull, If(TypeOf a Is DBNull, 1, 0) - If(TypeOf b Is DBNull, 1, 0),
                                      If(TypeOf a Is String OrElse TypeOf b Is String, String.CompareOrdinal(OracleFunctions.Str(a), OracleFunctions.Str(b)), OracleFunctions.Dbl(a).CompareTo(OracleFunctions.Dbl(b))))
                              If r <> 0 Then Return If(dirs(k) = "D"c, -r, r)
                          Next
                          Return 0
                      End Function
            Dim sorted = l.Select(Function(v, i) Tuple.Create(v, i)).OrderBy(Function(p) p.Item1, Comparer(Of Object()).Create(Function(x, y) cmp(x, y))).ThenBy(Function(p) p.Item2)
            ' No length limit is applied to the joined text. Oracle's LISTAGG raises ORA-01489
            ' when the result exceeds the VARCHAR2 maximum.
            Return String.Join(If(OracleFunctions.Str(l(0)(1)), ""), sorted.Select(Function(p) OracleFunctions.Str(p.Item1(0))))
        End Function
    End Class

End Namespace
