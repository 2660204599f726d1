' Stands in for the Oracle SQL engine: parses the Oracle SQL the program sends and writes it as SQLite SQL.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Oracle.ManagedDataAccess.Client

    Friend Class Tk
        Public K As Char, T As String   ' I ident (upper), Q quoted ident, S string, N number, B bind, O operator, E end
    End Class

    Friend Class Nd
        Public K As String, S As String
        Public A As New List(Of Nd)
        Public Nm As List(Of String)
        Public Neg, Dist As Boolean
        Public Q As Sel
        Public B As Nd
        Public Wg As List(Of Ob)
        Public Ov As Nd
        Public Ix As Integer
    End Class

    Friend Class Ob
        Public E As Nd, Desc As Boolean, Nulls As String
    End Class

    Friend Class Sel
        Public Subs As List(Of Sel), Ops As List(Of String)
        Public Dist As Boolean
        Public Items As New List(Of Nd), Als As New List(Of String)
        Public Into As List(Of Nd)
        Public From As New List(Of Src)
        Public Where, Having, Lim, Off As Nd
        Public Group As List(Of Nd)
        Public Order As List(Of Ob)
        Public Withs As List(Of KeyValuePair(Of String, Sel))
    End Class

    Friend Class Src
        Public K As Char, Nm As List(Of String), Al As String, Q As Sel
        Public L, R As Src, JT As String, On_ As Nd, Cols As List(Of String)
    End Class

    Friend Class St
        Public K As String, Q As Sel, T As Src, U As Src
        Public Cols, SetL, ICols As List(Of String)
        Public Vals, SetV, IVals, RetE, RetInto As List(Of Nd)
        Public Where, On_, UWhere, IWhere As Nd
    End Class

    Friend Module Lexer
        Function Lex(s As String) As List(Of Tk)
            Dim r As New List(Of Tk), i = 0, n = s.Length
            While i < n
                Dim c = s(i), st = i
                If Char.IsWhiteSpace(c) Then
                    i += 1 : Continue While
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                    While i < n AndAlso s(i) <> vbLf : i += 1 : End While
                    Continue While
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                    Dim j = s.IndexOf("*/", i + 2) : i = If(j < 0, n, j + 2) : Continue While
                End If
                Dim t As New Tk
                If Char.IsLetter(c) Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_$#".IndexOf(s(i)) >= 0) : i += 1 : End While
                    t.K = "I"c : t.T = s.Substring(st, i - st).ToUpperInvariant()
                ElseIf c = """"c Then
                    Dim j = s.IndexOf(""""c, i + 1) : If j < 0 Then Throw Ora(1740, "missing double quote in identifier")
                    t.K = "Q"c : t.T = s.Substring(i + 1, j - i - 1) : i = j + 1
                ElseIf c = "'"c Then
                    Dim sb As New StringBuilder : i += 1
                    Do
                        If i >= n Then Throw Ora(1756, "quoted string not properly terminated")
                        If s(i) = "'"c Then
                            If i + 1 < n AndAlso s(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue Do
                            i += 1 : Exit Do
                        End If
                        sb.Append(s(i)) : i += 1
                    Loop
                    t.K = "S"c : t.T = sb.ToString()
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1))) Then
                    While i < n AndAlso (Char.IsDigit(s(i)) OrElse (s(i) = "."c AndAlso Not (i + 1 < n AndAlso s(i + 1) = "."c))) : i += 1 : End While
                    If i < n AndAlso (s(i) = "e"c OrElse s(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(s(i + 1)) OrElse "+-".IndexOf(s(i + 1)) >= 0) Then
                        i += 2 : While i < n AndAlso Char.IsDigit(s(i)) : i += 1 : End While
                    End If
                    t.K = "N"c : t.T = s.Substring(st, i - st)
                ElseIf c = ":"c AndAlso i + 1 < n AndAlso (Char.IsLetterOrDigit(s(i + 1)) OrElse s(i + 1) = """"c) Then
                    i += 1
                    If s(i) = """"c Then
                        Dim j = s.IndexOf(""""c, i + 1) : t.T = s.Substring(i + 1, j - i - 1) : i = j + 1
                    Else
                        While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_$#".IndexOf(s(i)) >= 0) : i += 1 : End While
                        t.T = s.Substring(st + 1, i - st - 1).ToUpperInvariant()
                    End If
                    t.K = "B"c
                Else
                    t.K = "O"c
                    Dim two = If(i + 1 < n, s.Substring(i, 2), "")
                    If Array.IndexOf({"||", "<=", ">=", "<>", "!=", "^=", ":=", "=>", ".."}, two) >= 0 Then t.T = two : i += 2 Else t.T = c : i += 1
                End If
                r.Add(t)
            End While
            r.Add(New Tk With {.K = "E"c, .T = ""})
            Return r
        End Function

        Function Ora(n As Integer, msg As String) As OracleException
            Return New OracleException(n, msg)
        End Function
    End Module

    ' Recursive-descent parser for the Oracle SQL forms in use.
    Friend Class SqlParser
        Friend Tks As List(Of Tk), P As Integer, NB As Integer
        Shared ReadOnly Reserved As New HashSet(Of String)(("FROM WHERE GROUP ORDER HAVING UNION MINUS INTERSECT EXCEPT JOIN INNER LEFT RIGHT FULL CROSS NATURAL ON AND OR NOT AS " &
            "INTO THEN ELSE END WHEN CONNECT START FOR USING SET VALUES RETURNING RETURN LOOP IS IN LIKE BETWEEN WITHIN OVER SELECT WITH BULK OUTER " &
            "OFFSET FETCH EXCEPTION BEGIN DECLARE IF ELSIF MERGE MATCHED LIMIT").Split(" "c))

        Sub New(t As List(Of Tk))
            Tks = t
        End Sub
        Function Pk(Optional o As Integer = 0) As Tk
            Return Tks(Math.Min(P + o, Tks.Count - 1))
        End Function
        Function IsW(w As String, Optional o As Integer = 0) As Boolean
            Dim t = Pk(o) : Return t.K = "I"c AndAlso t.T = w
        End Function
        Function IsO(w As String, Optional o As Integer = 0) As Boolean
            Dim t = Pk(o) : Return t.K = "O"c AndAlso t.T = w
        End Function
        Function EatW(w As String) As Boolean
            If IsW(w) Then P += 1 : Return True
            Return False
        End Function
        Function EatO(w As String) As Boolean
            If IsO(w) Then P += 1 : Return True
            Return False
        End Function
        Sub NeedW(w As String)
            If Not EatW(w) Then Throw Bad(w)
        End Sub
        Sub NeedO(w As String)
            If Not EatO(w) Then Throw If(w = ")", Ora(907, "missing right parenthesis"), Bad(w))
        End Sub
        Function Bad(Optional w As String = Nothing) As OracleException
            Dim t = Pk()
            If t.K = "E"c Then Return Ora(921, "unexpected end of SQL command")
            Return Ora(933, "SQL command not properly ended" & If(w Is Nothing, "", " (expected " & w & " near '" & t.T & "')"))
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
            While IsO(".") AndAlso Pk(1).K <> "O"c : P += 1 : l.Add(Ident()) : End While
            Return l
        End Function
        Function IsQueryStart(Optional o As Integer = 0) As Boolean
            Return IsW("SELECT", o) OrElse IsW("WITH", o) OrElse (IsO("(", o) AndAlso IsQueryStart(o + 1))
        End Function

        Function Stmt() As St
            Dim s As New St
            If IsQueryStart() Then
                s.K = "SELECT" : s.Q = Query()
            ElseIf EatW("INSERT") Then
                NeedW("INTO") : s.K = "INSERT" : s.T = Tbl()
                If IsO("(") AndAlso Not IsQueryStart(1) Then s.Cols = ColList()
                If EatW("VALUES") Then NeedO("(") : s.Vals = ExprList() : NeedO(")") Else s.Q = Query()
                Returning(s)
            ElseIf EatW("UPDATE") Then
                s.K = "UPDATE" : s.T = Tbl() : NeedW("SET") : SetList(s)
                If EatW("WHERE") Then s.Where = Expr()
                Returning(s)
            ElseIf EatW("DELETE") Then
                EatW("FROM") : s.K = "DELETE" : s.T = Tbl()
                If EatW("WHERE") Then s.Where = Expr()
                Returning(s)
            ElseIf EatW("MERGE") Then
                NeedW("INTO") : s.K = "MERGE" : s.T = Tbl() : NeedW("USING") : s.U = SrcPrim()
                NeedW("ON") : NeedO("(") : s.On_ = Expr() : NeedO(")")
                While EatW("WHEN")
                    If EatW("MATCHED") Then
                        NeedW("THEN") : NeedW("UPDATE") : NeedW("SET") : SetList(s)
                        If EatW("WHERE") Then s.UWhere = Expr()
                    Else
                        NeedW("NOT") : NeedW("MATCHED") : NeedW("THEN") : NeedW("INSERT")
                        If IsO("(") Then s.ICols = ColList()
                        NeedW("VALUES") : NeedO("(") : s.IVals = ExprList() : NeedO(")")
                        If EatW("WHERE") Then s.IWhere = Expr()
                    End If
                End While
            Else
                Throw Ora(900, "invalid SQL statement")
            End If
            Return s
        End Function

        Sub Returning(s As St)
            If EatW("RETURNING") OrElse EatW("RETURN") Then
                s.RetE = ExprList() : NeedW("INTO") : s.RetInto = ExprList()
            End If
        End Sub
        Sub SetList(s As St)
            s.SetL = New List(Of String) : s.SetV = New List(Of Nd)
            Do
                Dim n = Name() : NeedO("=") : s.SetL.Add(n.Last) : s.SetV.Add(Expr())
            Loop While EatO(",")
        End Sub
        Function ColList() As List(Of String)
            Dim l As New List(Of String) : NeedO("(")
            Do : l.Add(Name().Last) : Loop While EatO(",")
            NeedO(")") : Return l
        End Function
        Function Tbl() As Src
            Dim s As New Src With {.K = "T"c, .Nm = Name()}
            If IsAlias() Then s.Al = Ident()
            Return s
        End Function

        Function Query() As Sel
            Dim withs As List(Of KeyValuePair(Of String, Sel)) = Nothing
            If EatW("WITH") Then
                withs = New List(Of KeyValuePair(Of String, Sel))
                Do
                    Dim n = Ident() : NeedW("AS") : NeedO("(") : withs.Add(New KeyValuePair(Of String, Sel)(n, Query())) : NeedO(")")
                Loop While EatO(",")
            End If
            Dim q = QTerm()
            If IsW("UNION") OrElse IsW("MINUS") OrElse IsW("INTERSECT") OrElse IsW("EXCEPT") Then
                Dim c As New Sel With {.Subs = New List(Of Sel) From {q}, .Ops = New List(Of String)}
                While IsW("UNION") OrElse IsW("MINUS") OrElse IsW("INTERSECT") OrElse IsW("EXCEPT")
                    Dim op = Pk().T : P += 1
                    If op = "MINUS" Then op = "EXCEPT"
                    If op = "UNION" AndAlso EatW("ALL") Then op = "UNION ALL"
                    c.Ops.Add(op) : c.Subs.Add(QTerm())
                End While
                q = c
            End If
            If IsW("ORDER") Then
                If q.Order IsNot Nothing Then q = New Sel With {.Subs = New List(Of Sel) From {q}, .Ops = New List(Of String)}
                q.Order = OrderBy()
            End If
            If EatW("OFFSET") Then q.Off = Expr() : If Not EatW("ROWS") Then EatW("ROW")
            If EatW("FETCH") Then
                If Not EatW("FIRST") Then NeedW("NEXT")
                q.Lim = Expr() : If Not EatW("ROWS") Then NeedW("ROW")
                NeedW("ONLY")
            End If
            If IsW("FOR") AndAlso IsW("UPDATE", 1) Then
                P += 2 : If EatW("OF") Then Name() : While EatO(",") : Name() : End While
                EatW("NOWAIT")
            End If
            If withs IsNot Nothing Then
                If q.Withs IsNot Nothing Then q = New Sel With {.Subs = New List(Of Sel) From {q}, .Ops = New List(Of String)}
                q.Withs = withs
            End If
            Return q
        End Function

        Function QTerm() As Sel
            If EatO("(") Then
                Dim q = Query() : NeedO(")")
                Return If(q.Subs Is Nothing AndAlso q.Order Is Nothing, q, New Sel With {.Subs = New List(Of Sel) From {q}, .Ops = New List(Of String)})
            End If
            NeedW("SELECT")
            Dim s As New Sel
            s.Dist = EatW("DISTINCT") OrElse EatW("UNIQUE") : EatW("ALL")
            Do
                If IsO("*") Then
                    P += 1 : s.Items.Add(New Nd With {.K = "star", .S = ""}) : s.Als.Add(Nothing)
                Else
                    Dim st = P, e = Expr(), al As String = Nothing
                    If EatW("AS") Then
                        al = Ident()
                    ElseIf IsAlias() Then
                        al = Ident()
                    ElseIf e.K = "id" Then
                        al = e.Nm.Last
                    ElseIf e.K <> "star" Then
                        al = String.Concat(Tks.Skip(st).Take(P - st).Select(Function(t) If(t.K = "S"c, "'" & t.T & "'", If(t.K = "B"c, ":" & t.T, t.T)))).ToUpperInvariant()
                        If al.Length > 128 Then al = al.Substring(0, 128)
                    End If
                    s.Items.Add(e) : s.Als.Add(al)
                End If
            Loop While EatO(",")
            If EatW("BULK") Then Throw Ora(3001, "unimplemented feature: BULK COLLECT")
            If EatW("INTO") Then s.Into = ExprList()
            If EatW("FROM") Then
                Do : s.From.Add(JoinChain()) : Loop While EatO(",")
            End If
            If EatW("WHERE") Then s.Where = Expr()
            If IsW("CONNECT") OrElse IsW("START") Then Throw Ora(3001, "unimplemented feature: CONNECT BY")
            If EatW("GROUP") Then NeedW("BY") : s.Group = ExprList()
            If EatW("HAVING") Then s.Having = Expr()
            Return s
        End Function

        Function JoinChain() As Src
            Dim l = SrcPrim()
            Do
                Dim jt As String = Nothing
                If EatW("JOIN") Then
                    jt = "INNER"
                ElseIf IsW("INNER") AndAlso IsW("JOIN", 1) Then
                    P += 2 : jt = "INNER"
                ElseIf IsW("CROSS") AndAlso IsW("JOIN", 1) Then
                    P += 2 : jt = "CROSS"
                ElseIf (IsW("LEFT") OrElse IsW("RIGHT") OrElse IsW("FULL")) AndAlso (IsW("JOIN", 1) OrElse (IsW("OUTER", 1) AndAlso IsW("JOIN", 2))) Then
                    jt = Pk().T & " OUTER" : P += If(IsW("OUTER", 1), 3, 2)
                Else
                    Return l
                End If
                Dim j As New Src With {.K = "J"c, .L = l, .JT = jt, .R = SrcPrim()}
                If jt <> "CROSS" Then
                    If EatW("ON") Then
                        j.On_ = Expr()
                    ElseIf EatW("USING") Then
                        j.Cols = ColList()
                    Else
                        Throw Bad("ON")
                    End If
                End If
                l = j
            Loop
        End Function

        Function SrcPrim() As Src
            Dim s As Src
            If IsO("(") Then
                If IsQueryStart(1) Then
                    P += 1 : s = New Src With {.K = "Q"c, .Q = Query()} : NeedO(")")
                Else
                    P += 1 : s = JoinChain() : NeedO(")") : Return s
                End If
            Else
                s = New Src With {.K = "T"c, .Nm = Name()}
            End If
            EatW("AS")
            If IsAlias() Then s.Al = Ident()
            Return s
        End Function

        Function OrderBy() As List(Of Ob)
            NeedW("ORDER") : EatW("SIBLINGS") : NeedW("BY")
            Dim l As New List(Of Ob)
            Do
                Dim o As New Ob With {.E = Expr()}
                If EatW("DESC") Then o.Desc = True Else EatW("ASC")
                If EatW("NULLS") Then o.Nulls = Ident()
                l.Add(o)
            Loop While EatO(",")
            Return l
        End Function

        Function ExprList() As List(Of Nd)
            Dim l As New List(Of Nd)
            Do : l.Add(Expr()) : Loop While EatO(",")
            Return l
        End Function

        Shared Function Bin(op As String, l As Nd, r As Nd) As Nd
            Dim n As New Nd With {.K = "op", .S = op} : n.A.Add(l) : n.A.Add(r) : Return n
        End Function

        Function Expr() As Nd
            Dim l = AndE()
            While EatW("OR") : l = Bin("OR", l, AndE()) : End While
            Return l
        End Function
        Function AndE() As Nd
            Dim l = NotE()
            While EatW("AND") : l = Bin("AND", l, NotE()) : End While
            Return l
        End Function
        Function NotE() As Nd
            If EatW("NOT") Then Dim n As New Nd With {.K = "u", .S = "NOT"} : n.A.Add(NotE()) : Return n
            Return Cmp()
        End Function
        Function Cmp() As Nd
            If IsW("EXISTS") AndAlso IsO("(", 1) Then
                P += 2 : Dim n As New Nd With {.K = "exists", .Q = Query()} : NeedO(")") : Return n
            End If
            Dim l = Add()
            Do
                Dim t = Pk()
                If t.K = "O"c AndAlso Array.IndexOf({"=", "<>", "!=", "^=", "<", ">", "<=", ">="}, t.T) >= 0 Then
                    P += 1 : l = Bin(If(t.T = "!=" OrElse t.T = "^=", "<>", t.T), l, Add())
                ElseIf EatW("IS") Then
                    Dim n As New Nd With {.K = "isnull", .Neg = EatW("NOT")} : NeedW("NULL") : n.A.Add(l) : l = n
                Else
                    Dim neg = False
                    If IsW("NOT") AndAlso (IsW("IN", 1) OrElse IsW("LIKE", 1) OrElse IsW("BETWEEN", 1)) Then P += 1 : neg = True
                    Dim n As New Nd With {.Neg = neg} : n.A.Add(l)
                    If EatW("IN") Then
                        n.K = "in" : NeedO("(")
                        If IsQueryStart() Then n.Q = Query() Else n.A.AddRange(ExprList())
                        NeedO(")")
                    ElseIf EatW("LIKE") Then
                        n.K = "like" : n.A.Add(Add())
                        If EatW("ESCAPE") Then n.B = Add()
                    ElseIf EatW("BETWEEN") Then
                        n.K = "between" : n.A.Add(Add()) : NeedW("AND") : n.A.Add(Add())
                    Else
                        Return l
                    End If
                    l = n
                End If
            Loop
        End Function
        Function Add() As Nd
            Dim l = Mul()
            While IsO("+") OrElse IsO("-") OrElse IsO("||")
                Dim op = Pk().T : P += 1 : l = Bin(op, l, Mul())
            End While
            Return l
        End Function
        Function Mul() As Nd
            Dim l = Un()
            While IsO("*") OrElse IsO("/")
                Dim op = Pk().T : P += 1 : l = Bin(op, l, Un())
            End While
            Return l
        End Function
        Function Un() As Nd
            If EatO("-") Then Dim n As New Nd With {.K = "u", .S = "-"} : n.A.Add(Un()) : Return n
            If EatO("+") Then Return Un()
            Return Prim()
        End Function

        Function Prim() As Nd
            Dim t = Pk()
            Select Case t.K
                Case "S"c : P += 1 : Return New Nd With {.K = "s", .S = t.T}
                Case "N"c : P += 1 : Return New Nd With {.K = "n", .S = t.T}
                Case "B"c : P += 1 : NB += 1 : Return New Nd With {.K = "b", .S = t.T, .Ix = NB - 1}
                Case "O"c
                    If EatO("(") Then
                        If IsQueryStart() Then
                            Dim q As New Nd With {.K = "q", .Q = Query()} : NeedO(")") : Return q
                        End If
                        Dim e = Expr()
                        If IsO(",") Then
                            Dim l As New Nd With {.K = "list"} : l.A.Add(e)
                            While EatO(",") : l.A.Add(Expr()) : End While
                            e = l
                        End If
                        NeedO(")") : Return e
                    End If
                    If EatO("*") Then Return New Nd With {.K = "star", .S = ""}
                    Throw Ora(936, "missing expression")
                Case "I"c, "Q"c
                    If t.K = "I"c Then
                        Select Case t.T
                            Case "NULL" : P += 1 : Return New Nd With {.K = "null"}
                            Case "CASE" : P += 1 : Return CaseE()
                            Case "CAST"
                                If IsO("(", 1) Then
                                    P += 2 : Dim n As New Nd With {.K = "cast"} : n.A.Add(Expr()) : NeedW("AS")
                                    Dim sb As New StringBuilder, d = 0
                                    While d > 0 OrElse Not IsO(")")
                                        If Pk().K = "E"c Then Throw Ora(907, "missing right parenthesis")
                                        If IsO("(") Then d += 1
                                        If IsO(")") Then d -= 1
                                        sb.Append(Pk().T) : P += 1
                                    End While
                                    P += 1 : n.S = sb.ToString() : Return n
                                End If
                            Case "DATE", "TIMESTAMP"
                                If Pk(1).K = "S"c Then P += 2 : Return New Nd With {.K = "dt", .S = Pk(-1).T}
                        End Select
                        If Reserved.Contains(t.T) AndAlso t.T <> "SET" Then Throw Ora(936, "missing expression")
                    End If
                    Dim nm As New List(Of String) From {Ident()}
                    While IsO(".")
                        P += 1
                        If EatO("*") Then Return New Nd With {.K = "star", .S = String.Join(".", nm), .Nm = nm}
                        nm.Add(Ident())
                    End While
                    If IsO("(") Then Return Call_(nm)
                    If IsO("%") AndAlso Pk(1).K = "I"c Then
                        P += 2 : Return New Nd With {.K = "pct", .Nm = nm, .S = Pk(-1).T}
                    End If
                    Return New Nd With {.K = "id", .Nm = nm}
            End Select
            Throw Ora(936, "missing expression")
        End Function

        Function Call_(nm As List(Of String)) As Nd
            P += 1
            Dim f As New Nd With {.K = "f", .Nm = nm, .S = String.Join(".", nm)}
            If f.S.StartsWith("SYS.") Then f.S = f.S.Substring(4)
            f.Dist = EatW("DISTINCT") : EatW("ALL")
            If Not IsO(")") Then
                Do
                    If IsO("*") AndAlso IsO(")", 1) Then
                        P += 1 : f.A.Add(New Nd With {.K = "star", .S = ""})
                    ElseIf (Pk().K = "I"c OrElse Pk().K = "Q"c) AndAlso IsO("=>", 1) Then
                        Dim n As New Nd With {.K = "named", .S = Ident()} : P += 1 : n.A.Add(Expr()) : f.A.Add(n)
                    Else
                        f.A.Add(Expr())
                    End If
                Loop While EatO(",")
            End If
            NeedO(")")
            If IsW("WITHIN") AndAlso IsW("GROUP", 1) Then P += 2 : NeedO("(") : f.Wg = OrderBy() : NeedO(")")
            If EatW("OVER") Then
                NeedO("(") : Dim o As New Nd With {.K = "over"}
                If EatW("PARTITION") Then NeedW("BY") : o.A = ExprList()
                If IsW("ORDER") Then o.Wg = OrderBy()
                Dim sb As New StringBuilder
                While Not IsO(")")
                    If Pk().K = "E"c Then Throw Ora(907, "missing right parenthesis")
                    sb.Append(" " & Pk().T) : P += 1
                End While
                P += 1 : o.S = sb.ToString() : f.Ov = o
            End If
            Return f
        End Function

        Function CaseE() As Nd
            Dim n As New Nd With {.K = "case"}
            n.A.Add(If(IsW("WHEN"), Nothing, Expr()))
            While EatW("WHEN") : n.A.Add(Expr()) : NeedW("THEN") : n.A.Add(Expr()) : End While
            If EatW("ELSE") Then n.B = Expr()
            NeedW("END") : Return n
        End Function
    End Class

    ' Resolves what is not a column: binds, PL/SQL variables, cursor attributes, stored functions.
    Friend Class Resolver
        Overridable Function BindVal(b As Nd) As Object
            Throw Ora(1008, "not all variables bound")
        End Function
        Overridable Function TryVar(nm As List(Of String), ByRef v As Object) As Boolean
            Return False
        End Function
        Overridable Function Attr(e As Nd) As Object
            Throw Ora(904, """" & String.Join(".", e.Nm) & "%" & e.S & """: invalid identifier")
        End Function
        Overridable Function TryCall(f As Nd, em As Em, ByRef sql As String) As Boolean
            Return False
        End Function
        Overridable ReadOnly Property HasVars As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ' Writes a parsed statement as SQLite SQL; values go into parameters @p0, @p1, ...
    Friend Class Em
        Public Ss As OracleSession, Schema As String, R As Resolver
        Public Prm As New List(Of Object)
        Public Hints As String
        Private ReadOnly Sc As New List(Of Dictionary(Of String, Object))
        Shared ReadOnly Native As New HashSet(Of String)("COUNT SUM AVG MIN MAX ROW_NUMBER RANK DENSE_RANK LAG LEAD FIRST_VALUE LAST_VALUE NTILE PERCENT_RANK CUME_DIST ABS UPPER LOWER NULLIF LENGTH COALESCE".Split(" "c))
        Shared ReadOnly Custom As New HashSet(Of String)(("SUBSTR INSTR REPLACE TRIM LTRIM RTRIM LPAD RPAD REGEXP_SUBSTR REGEXP_INSTR REGEXP_REPLACE REGEXP_LIKE REGEXP_COUNT TO_CHAR TO_DATE " &
            "TO_TIMESTAMP TO_NUMBER TRUNC ROUND ADD_MONTHS MONTHS_BETWEEN LAST_DAY INITCAP CONCAT CEIL FLOOR POWER SIGN SQRT MOD SIMPLE_SQL_NAME").Split(" "c))

        Sub New(s As OracleSession, r As Resolver)
            Ss = s : Schema = s.CurrentSchema : Me.R = If(r, New Resolver)
        End Sub

        Function P(v As Object) As String
            Prm.Add(Norm(v)) : Return "@p" & (Prm.Count - 1)
        End Function

        Shared Function Norm(v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.String : Return If(CStr(v) = "", DBNull.Value, v)
                Case TypeCode.Decimal
                    Dim d = CDec(v)
                    If d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 9.2E+18D Then Return CLng(d)
                    Return CDbl(d)
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Byte, TypeCode.SByte, TypeCode.UInt16, TypeCode.UInt32 : Return CLng(v)
                Case TypeCode.Single, TypeCode.Double : Return CDbl(v)
                Case TypeCode.Boolean : Return If(CBool(v), 1L, 0L)
                Case TypeCode.DateTime : Return F.DT(CDate(v))
            End Select
            If TypeOf v Is Types.OracleDate Then Return F.DT(DirectCast(v, Types.OracleDate).Value)
            Throw Ora(932, "inconsistent datatypes: unexpected " & v.GetType().Name)
        End Function

        Shared Function Br(n As String) As String
            Return "[" & n & "]"
        End Function

        ' ---- statements ----
        Function Stmt(s As St) As String
            Select Case s.K
                Case "SELECT"
                    Dim sql = Query(s.Q)
                    Hints = HintsOf(s.Q)
                    Return sql
                Case "INSERT"
                    Dim t = Table(s.T.Nm, Nothing)
                    Dim c = If(s.Cols Is Nothing, "", " (" & String.Join(", ", s.Cols.Select(AddressOf Br)) & ")")
                    If s.Vals IsNot Nothing Then Return "INSERT INTO " & t & c & " VALUES (" & Lst(s.Vals) & ")" & Ret(s)
                    Return "INSERT INTO " & t & c & " " & Query(s.Q) & Ret(s)
                Case "UPDATE", "DELETE"
                    Dim al = If(s.T.Al, s.T.Nm.Last), t = Table(s.T.Nm, Nothing) & " AS " & Br(al)
                    Push(New List(Of Src) From {s.T})
                    Dim sql = If(s.K = "DELETE", "DELETE FROM " & t, "UPDATE " & t & " SET " & String.Join(", ", s.SetL.Select(Function(c, i) Br(c) & " = " & E(s.SetV(i)))))
                    If s.Where IsNot Nothing Then sql &= " WHERE " & E(s.Where)
                    sql &= Ret(s) : Sc.RemoveAt(Sc.Count - 1) : Return sql
                Case "MERGE"
                    Dim ta = If(s.T.Al, s.T.Nm.Last), t = Table(s.T.Nm, Nothing)
                    Dim src = FromSrc(s.U)
                    Push(New List(Of Src) From {s.T, s.U})
                    Dim o = E(s.On_), parts As New List(Of String)
                    If s.SetL IsNot Nothing Then
                        parts.Add("UPDATE " & t & " AS " & Br(ta) & " SET " & String.Join(", ", s.SetL.Select(Function(c, i) Br(c) & " = (SELECT " & E(s.SetV(i)) & " FROM " & src & " WHERE " & o & " LIMIT 1)")) &
                                  " WHERE EXISTS (SELECT 1 FROM " & src & " WHERE " & o & If(s.UWhere Is Nothing, "", " AND " & E(s.UWhere)) & ")")
                    End If
                    If s.IVals IsNot Nothing Then
                        parts.Add("INSERT INTO " & t & If(s.ICols Is Nothing, "", " (" & String.Join(", ", s.ICols.Select(AddressOf Br)) & ")") & " SELECT " & Lst(s.IVals) & " FROM " & src &
                                  " WHERE NOT EXISTS (SELECT 1 FROM " & t & " AS " & Br(ta) & " WHERE " & o & ")" & If(s.IWhere Is Nothing, "", " AND " & E(s.IWhere)))
                    End If
                    Sc.RemoveAt(Sc.Count - 1)
                    Return String.Join("; ", parts)
            End Select
            Throw Ora(900, "invalid SQL statement")
        End Function

        ' Expected column kinds (N, S, D or ?) of a query's result, through * of subqueries.
        Function HintsOf(q As Sel) As String
            While q.Subs IsNot Nothing : q = q.Subs(0) : End While
            Dim sb As New StringBuilder, leaves As New List(Of Src)
            Dim walk As Action(Of Src) = Sub(x)
                                             If x.K = "J"c Then walk(x.L) : walk(x.R) Else leaves.Add(x)
                                         End Sub
            q.From.ForEach(walk)
            For Each it In q.Items
                If it.K <> "star" Then sb.Append(Ty(it)) : Continue For
                For Each x In leaves.Where(Function(l) it.S = "" OrElse String.Equals(If(l.Al, If(l.Nm Is Nothing, "", l.Nm.Last)), it.Nm.Last, StringComparison.OrdinalIgnoreCase))
                    sb.Append(If(x.K = "Q"c, HintsOf(x.Q), New String("?"c, Ss.Columns(Table(x.Nm, Nothing)).Count)))
                Next
            Next
            Return sb.ToString()
        End Function

        Function Ret(s As St) As String
            Return If(s.RetE Is Nothing, "", " RETURNING " & Lst(s.RetE))
        End Function

        Function Lst(l As IEnumerable(Of Nd)) As String
            Return String.Join(", ", l.Select(Function(x) E(x)))
        End Function

        Function Table(nm As List(Of String), ByRef dualAlias As Boolean) As String
            Dim n = nm.Last, own = If(nm.Count > 1, nm(nm.Count - 2), Schema)
            If n = "DUAL" AndAlso (nm.Count = 1 OrElse own = "SYS" OrElse own = "PUBLIC") Then dualAlias = True : Return "(SELECT 'X' AS DUMMY)"
            If Ss.ObjExists(own & "." & n) Then Return Br(own & "." & n)
            If (nm.Count = 1 OrElse own = "SYS" OrElse own = "PUBLIC") AndAlso Ss.ObjExists(n) Then Return Br(n)
            Return Br(own & "." & n)
        End Function

        Sub Push(srcs As IEnumerable(Of Src))
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim add As Action(Of Src) = Nothing
            add = Sub(s)
                      If s Is Nothing Then Return
                      If s.K = "J"c Then add(s.L) : add(s.R) : Return
                      If s.K = "Q"c Then
                          If s.Al IsNot Nothing Then d(s.Al) = If(s.Q.Subs Is Nothing AndAlso Not s.Q.Items.Any(Function(i) i.K = "star"), New HashSet(Of String)(s.Q.Als.Where(Function(a) a IsNot Nothing), StringComparer.OrdinalIgnoreCase), Nothing)
                      Else
                          d(If(s.Al, s.Nm.Last)) = s
                      End If
                  End Sub
            For Each s In srcs : add(s) : Next
            Sc.Add(d)
        End Sub

        Function IsAlias(a As String) As Boolean
            Return Sc.Any(Function(d) d.ContainsKey(a))
        End Function

        Function IsColumn(c As String) As Boolean
            For Each d In Sc
                For Each v In d.Values
                    Dim hs = TryCast(v, HashSet(Of String))
                    If hs IsNot Nothing AndAlso hs.Contains(c) Then Return True
                    Dim s = TryCast(v, Src)
                    If s IsNot Nothing AndAlso Ss.Columns(Table(s.Nm, Nothing)).Contains(c) Then Return True
                Next
            Next
            Return False
        End Function

        Function Query(q As Sel) As String
            Dim sb As New StringBuilder
            If q.Withs IsNot Nothing Then sb.Append("WITH " & String.Join(", ", q.Withs.Select(Function(w) Br(w.Key) & " AS (" & Query(w.Value) & ")")) & " ")
            If q.Subs Is Nothing Then
                sb.Append(Core(q, True))
            Else
                For i = 0 To q.Subs.Count - 1
                    If i > 0 Then sb.Append(" " & q.Ops(i - 1) & " ")
                    Dim s = q.Subs(i)
                    If s.Subs IsNot Nothing OrElse s.Order IsNot Nothing OrElse s.Withs IsNot Nothing OrElse s.Lim IsNot Nothing OrElse HasRownumLimit(s) Then
                        sb.Append("SELECT * FROM (" & Query(s) & ")")
                    Else
                        sb.Append(Core(s, False))
                    End If
                Next
                If q.Order IsNot Nothing Then sb.Append(" ORDER BY " & Ords(q.Order))
                sb.Append(LimitSql(q, Nothing))
            End If
            Return sb.ToString()
        End Function

        Shared Function HasRownumLimit(s As Sel) As Boolean
            Dim w = s.Where
            Return w IsNot Nothing AndAlso Take(w, Nothing, True) IsNot Nothing
        End Function

        Function LimitSql(q As Sel, rl As String) As String
            Dim lim = If(q.Lim Is Nothing, Nothing, E(q.Lim))
            If rl IsNot Nothing Then lim = If(lim Is Nothing, rl, "min(" & lim & ", " & rl & ")")
            If lim Is Nothing AndAlso q.Off Is Nothing Then Return ""
            Return " LIMIT " & If(lim, "-1") & If(q.Off Is Nothing, "", " OFFSET " & E(q.Off))
        End Function

        ' Takes "ROWNUM < n" style conjuncts out of a WHERE clause; returns the row limit.
        Shared Function Take(ByRef w As Nd, em As Em, Optional probe As Boolean = False) As String
            If w Is Nothing Then Return Nothing
            If w.K = "op" AndAlso w.S = "AND" Then
                Dim l = w.A(0), r = w.A(1)
                Dim a = Take(l, em, probe), b = Take(r, em, probe)
                If probe Then Return If(a, b)
                If l Is Nothing Then w = r Else If r Is Nothing Then w = l Else w = SqlParser.Bin("AND", l, r)
                If a IsNot Nothing AndAlso b IsNot Nothing Then Return "min(" & a & ", " & b & ")"
                Return If(a, b)
            End If
            If w.K <> "op" Then Return Nothing
            Dim isRn = Function(x As Nd) x.K = "id" AndAlso x.Nm.Count = 1 AndAlso x.Nm(0) = "ROWNUM"
            Dim op = w.S, v As Nd = Nothing
            If isRn(w.A(0)) Then
                v = w.A(1)
            ElseIf isRn(w.A(1)) Then
                v = w.A(0) : op = If(op = ">", "<", If(op = ">=", "<=", If(op = "=", "=", "")))
            End If
            If v Is Nothing OrElse (op <> "<" AndAlso op <> "<=" AndAlso op <> "=") Then Return Nothing
            If probe Then Return ""
            Dim ex = em.E(v)
            Dim res = If(op = "<", "((" & ex & ") - 1)", If(op = "<=", "(" & ex & ")", "(CASE WHEN (" & ex & ") = 1 THEN 1 ELSE 0 END)"))
            w = Nothing : Return res
        End Function

        Function Core(q As Sel, withOrder As Boolean) As String
            Push(q.From)
            Dim sb As New StringBuilder("SELECT ")
            If q.Dist Then sb.Append("DISTINCT ")
            Dim items As New List(Of String)
            For i = 0 To q.Items.Count - 1
                Dim it = q.Items(i)
                If it.K = "star" Then
                    items.Add(If(it.S = "", "*", Br(it.Nm.Last) & ".*"))
                Else
                    items.Add(E(it) & " AS " & Br(q.Als(i)))
                End If
            Next
            sb.Append(String.Join(", ", items))
            If q.From.Count > 0 Then sb.Append(" FROM " & String.Join(", ", q.From.Select(AddressOf FromSrc)))
            Dim w = q.Where, rl = Take(w, Me)
            If w IsNot Nothing Then sb.Append(" WHERE " & E(w))
            If q.Group IsNot Nothing Then sb.Append(" GROUP BY " & Lst(q.Group))
            If q.Having IsNot Nothing Then sb.Append(" HAVING " & E(q.Having))
            If withOrder AndAlso q.Order IsNot Nothing Then sb.Append(" ORDER BY " & Ords(q.Order))
            If withOrder OrElse rl IsNot Nothing Then sb.Append(LimitSql(q, rl))
            Sc.RemoveAt(Sc.Count - 1)
            Return sb.ToString()
        End Function

        Function Ords(l As List(Of Ob)) As String
            Return String.Join(", ", l.Select(Function(o) E(o.E) & If(o.Desc, " DESC", "") & " NULLS " & If(o.Nulls, If(o.Desc, "FIRST", "LAST"))))
        End Function

        Function FromSrc(s As Src) As String
            Select Case s.K
                Case "J"c
                    Dim r = FromSrc(s.L) & " " & s.JT & " JOIN " & FromSrc(s.R)
                    If s.On_ IsNot Nothing Then r &= " ON " & E(s.On_)
                    If s.Cols IsNot Nothing Then r &= " USING (" & String.Join(", ", s.Cols.Select(AddressOf Br)) & ")"
                    Return r
                Case "Q"c
                    Return "(" & Query(s.Q) & ")" & If(s.Al Is Nothing, "", " AS " & Br(s.Al))
                Case Else
                    Return Table(s.Nm, Nothing) & " AS " & Br(If(s.Al, s.Nm.Last))
            End Select
        End Function

        ' ---- expressions ----
        Function Ty(e As Nd) As Char
            Select Case e.K
                Case "s" : Return "S"c
                Case "n" : Return "N"c
                Case "dt" : Return "D"c
                Case "b" : Return TyV(R.BindVal(e))
                Case "id"
                    Dim v As Object = Nothing
                    If e.Nm.Count = 1 AndAlso (e.Nm(0) = "SYSDATE" OrElse e.Nm(0) = "SYSTIMESTAMP" OrElse e.Nm(0) = "CURRENT_DATE") Then Return "D"c
                    If e.Nm.Count = 1 AndAlso e.Nm(0) = "ROWNUM" Then Return "N"c
                    If R.HasVars AndAlso Not (e.Nm.Count > 1 AndAlso IsAlias(e.Nm(0))) AndAlso R.TryVar(e.Nm, v) Then Return TyV(v)
                    Return "?"c
                Case "f"
                    Select Case e.S
                        Case "TO_DATE", "TO_TIMESTAMP", "ADD_MONTHS", "LAST_DAY" : Return "D"c
                        Case "TRUNC", "ROUND", "NVL", "COALESCE", "MAX", "MIN", "FIRST_VALUE", "LAST_VALUE", "LAG", "LEAD", "GREATEST", "LEAST", "NULLIF"
                            Return If(e.A.Count > 0, Ty(e.A(0)), "?"c)
                        Case "NVL2" : Return If(e.A.Count > 1, Ty(e.A(1)), "?"c)
                        Case "DECODE" : Return If(e.A.Count > 2, Ty(e.A(2)), "?"c)
                        Case "COUNT", "SUM", "AVG", "ROW_NUMBER", "RANK", "DENSE_RANK", "LENGTH", "INSTR", "REGEXP_INSTR", "REGEXP_COUNT", "TO_NUMBER", "ABS", "MOD", "CEIL", "FLOOR", "POWER", "SIGN", "SQRT", "MONTHS_BETWEEN", "NTILE", "DBMS_RANDOM.VALUE"
                            Return "N"c
                        Case "SUBSTR", "REPLACE", "TRIM", "LTRIM", "RTRIM", "LPAD", "RPAD", "UPPER", "LOWER", "INITCAP", "TO_CHAR", "REGEXP_SUBSTR", "REGEXP_REPLACE", "LISTAGG", "CHR", "CONCAT"
                            Return "S"c
                    End Select
                    Return "?"c
                Case "op"
                    Select Case e.S
                        Case "||" : Return "S"c
                        Case "*", "/" : Return "N"c
                        Case "+", "-"
                            Dim a = Ty(e.A(0)), b = Ty(e.A(1))
                            If a = "D"c AndAlso b = "D"c Then Return "N"c
                            If a = "D"c OrElse b = "D"c Then Return "D"c
                            Return If(a = "N"c AndAlso b = "N"c, "N"c, "?"c)
                    End Select
                    Return "N"c
                Case "u" : Return If(e.S = "-", "N"c, "N"c)
                Case "case"
                    For i = 2 To e.A.Count - 1 Step 2
                        Dim t = Ty(e.A(i)) : If t <> "?"c Then Return t
                    Next
                    Return If(e.B Is Nothing, "?"c, Ty(e.B))
                Case "cast" : Return CastTy(e.S)
                Case "isnull", "in", "between", "like", "exists" : Return "N"c
            End Select
            Return "?"c
        End Function

        Shared Function TyV(v As Object) As Char
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return "?"c
            If TypeOf v Is String Then Return "S"c
            If TypeOf v Is DateTime OrElse TypeOf v Is Types.OracleDate Then Return "D"c
            If TypeOf v Is Boolean Then Return "?"c
            Return "N"c
        End Function

        Shared Function CastTy(t As String) As Char
            Dim u = t.ToUpperInvariant()
            If u.StartsWith("NUMBER") OrElse u.StartsWith("INT") OrElse u.StartsWith("DEC") OrElse u.StartsWith("FLOAT") OrElse u.StartsWith("NUMERIC") OrElse u.StartsWith("BINARY") Then Return "N"c
            If u.StartsWith("DATE") OrElse u.StartsWith("TIMESTAMP") Then Return "D"c
            Return "S"c
        End Function

        Function E(x As Nd) As String
            Select Case x.K
                Case "s" : Return If(x.S = "", "NULL", "'" & x.S.Replace("'", "''") & "'")
                Case "n" : Return x.S
                Case "null" : Return "NULL"
                Case "dt" : Return "'" & F.DT(F.ParseDT(x.S)) & "'"
                Case "b" : Return P(R.BindVal(x))
                Case "pct" : Return P(R.Attr(x))
                Case "id" : Return Id(x)
                Case "f" : Return Fn(x)
                Case "star" : Return If(x.S = "", "*", Br(x.Nm.Last) & ".*")
                Case "q" : Return "(" & Query(x.Q) & ")"
                Case "list" : Return "(" & Lst(x.A) & ")"
                Case "exists" : Return "(EXISTS (" & Query(x.Q) & "))"
                Case "isnull" : Return "(" & E(x.A(0)) & If(x.Neg, " IS NOT NULL)", " IS NULL)")
                Case "in" : Return "(" & E(x.A(0)) & If(x.Neg, " NOT", "") & " IN (" & If(x.Q IsNot Nothing, Query(x.Q), Lst(x.A.Skip(1))) & "))"
                Case "between" : Return "(" & E(x.A(0)) & If(x.Neg, " NOT", "") & " BETWEEN " & E(x.A(1)) & " AND " & E(x.A(2)) & ")"
                Case "like" : Return "(" & E(x.A(0)) & If(x.Neg, " NOT", "") & " LIKE " & E(x.A(1)) & If(x.B Is Nothing, "", " ESCAPE " & E(x.B)) & ")"
                Case "u" : Return If(x.S = "NOT", "(NOT " & E(x.A(0)) & ")", "(-" & E(x.A(0)) & ")")
                Case "case"
                    Dim sb As New StringBuilder("CASE")
                    If x.A(0) IsNot Nothing Then sb.Append(" " & E(x.A(0)))
                    For i = 1 To x.A.Count - 1 Step 2 : sb.Append(" WHEN " & E(x.A(i)) & " THEN " & E(x.A(i + 1))) : Next
                    If x.B IsNot Nothing Then sb.Append(" ELSE " & E(x.B))
                    Return sb.Append(" END").ToString()
                Case "cast"
                    If x.A(0).K = "null" Then Return "NULL"
                    Select Case CastTy(x.S)
                        Case "N"c : Return "ora('TO_NUMBER', " & E(x.A(0)) & ")"
                        Case "D"c : Return "ora('TO_DATE', " & E(x.A(0)) & ")"
                    End Select
                    Return "ora('TO_CHAR', " & E(x.A(0)) & ")"
                Case "op"
                    Select Case x.S
                        Case "||"
                            Dim l As New List(Of Nd) : Flat(x, l)
                            Return "ora('CAT', " & Lst(l) & ")"
                        Case "+", "-"
                            Dim a = Ty(x.A(0)), b = Ty(x.A(1))
                            If a = "N"c AndAlso b = "N"c Then Return "(" & E(x.A(0)) & " " & x.S & " " & E(x.A(1)) & ")"
                            Return "ora('" & If(x.S = "+", "ADD", "SUB") & "', " & E(x.A(0)) & ", " & E(x.A(1)) & ")"
                        Case "/" : Return "(CAST(" & E(x.A(0)) & " AS REAL) / " & E(x.A(1)) & ")"
                    End Select
                    Return "(" & E(x.A(0)) & " " & x.S & " " & E(x.A(1)) & ")"
                Case "named" : Throw Ora(907, "missing right parenthesis")
            End Select
            Throw Ora(936, "missing expression")
        End Function

        Shared Sub Flat(e As Nd, l As List(Of Nd))
            If e.K = "op" AndAlso e.S = "||" Then Flat(e.A(0), l) : Flat(e.A(1), l) Else l.Add(e)
        End Sub

        Function Id(e As Nd) As String
            Dim nm = e.Nm, n = nm.Count, v As Object = Nothing
            If n >= 2 AndAlso (nm(n - 1) = "NEXTVAL" OrElse nm(n - 1) = "CURRVAL") Then
                Return "ora('" & nm(n - 1) & "', '" & If(n > 2, nm(n - 3), Schema) & "', '" & nm(n - 2) & "')"
            End If
            If n = 1 Then
                Dim c = nm(0)
                If R.HasVars AndAlso Not IsColumn(c) AndAlso R.TryVar(nm, v) Then Return P(v)
                Select Case c
                    Case "SYSDATE", "CURRENT_DATE" : Return "ora('SYSDATE')"
                    Case "SYSTIMESTAMP", "CURRENT_TIMESTAMP", "LOCALTIMESTAMP" : Return "ora('SYSTIMESTAMP')"
                    Case "ROWNUM" : Return "row_number() OVER ()"
                    Case "USER" : Return "'" & Ss.UserName & "'"
                    Case "TRUE" : Return "1"
                    Case "FALSE" : Return "0"
                End Select
                Return Br(c)
            End If
            If IsAlias(nm(0)) Then Return Br(nm(0)) & "." & Br(nm(1))
            If n = 2 AndAlso nm(0) = "DBMS_RANDOM" AndAlso nm(1) = "VALUE" Then Return "((random() / 18446744073709551616.0) + 0.5)"
            If R.HasVars AndAlso R.TryVar(nm, v) Then Return P(v)
            If n = 3 Then Return Br(nm(1)) & "." & Br(nm(2))
            Return Br(nm(0)) & "." & Br(nm(1))
        End Function

        Function Fn(f As Nd) As String
            Dim a = f.A, nm = f.S
            If nm.StartsWith("DBMS_ASSERT.") Then nm = nm.Substring(12)
            Dim args = Function() If(f.Dist, "DISTINCT ", "") & Lst(a)
            Select Case nm
                Case "NVL" : Return "coalesce(" & args() & ")"
                Case "NVL2" : Return "(CASE WHEN " & E(a(0)) & " IS NOT NULL THEN " & E(a(1)) & " ELSE " & If(a.Count > 2, E(a(2)), "NULL") & " END)"
                Case "DECODE"
                    Dim sb As New StringBuilder("(CASE"), x = E(a(0))
                    For i = 1 To a.Count - 2 Step 2 : sb.Append(" WHEN " & x & " IS " & E(a(i)) & " THEN " & E(a(i + 1))) : Next
                    If a.Count Mod 2 = 0 Then sb.Append(" ELSE " & E(a(a.Count - 1)))
                    Return sb.Append(" END)").ToString()
                Case "GREATEST" : Return "max(" & args() & ")"
                Case "LEAST" : Return "min(" & args() & ")"
                Case "CHR" : Return "char(" & args() & ")"
                Case "ASCII" : Return "unicode(" & args() & ")"
                Case "EMPTY_CLOB", "EMPTY_BLOB" : Return "NULL"
                Case "TO_CLOB", "TO_NCHAR", "TO_NCLOB" : Return E(a(0))
                Case "DBMS_LOB.GETLENGTH" : Return "length(" & args() & ")"
                Case "DBMS_LOB.SUBSTR" : Return "ora('SUBSTR', " & E(a(0)) & ", " & If(a.Count > 2, E(a(2)), "1") & ", " & If(a.Count > 1, E(a(1)), "32767") & ")"
                Case "DBMS_RANDOM.VALUE"
                    Dim rnd = "((random() / 18446744073709551616.0) + 0.5)"
                    If a.Count = 2 Then Return "(" & E(a(0)) & " + (" & E(a(1)) & " - " & E(a(0)) & ") * " & rnd & ")"
                    Return rnd
                Case "LISTAGG"
                    Dim sep = If(a.Count > 1, E(a(1)), "''")
                    If f.Ov IsNot Nothing Then
                        Return "group_concat(" & E(a(0)) & ", " & sep & ") OVER (" & If(f.Ov.A.Count > 0, "PARTITION BY " & Lst(f.Ov.A) & " ", "") &
                            If(f.Wg IsNot Nothing, "ORDER BY " & Ords(f.Wg) & " ", "") & "ROWS BETWEEN UNBOUNDED PRECEDING AND UNBOUNDED FOLLOWING)"
                    End If
                    Dim keys = If(f.Wg, New List(Of Ob))
                    Return "olistagg(" & E(a(0)) & ", " & sep & ", '" & String.Concat(keys.Select(Function(o) If(o.Desc, "D", "A"))) & "'" & String.Concat(keys.Select(Function(o) ", " & E(o.E))) & ")"
            End Select
            If Native.Contains(nm) OrElse nm = "COUNT" Then Return nm & "(" & args() & ")" & Over(f)
            If Custom.Contains(nm) Then Return "ora('" & nm & "'" & String.Concat(a.Select(Function(x) ", " & E(x))) & ")"
            Dim sql As String = Nothing
            If R.TryCall(f, Me, sql) Then Return sql
            Dim st = Ss.FindFunction(f.Nm, Schema)
            If st IsNot Nothing Then Return "ora('CALL', '" & st & "'" & String.Concat(a.Select(Function(x) ", " & If(x.K = "named", "'=>" & x.S & "', " & E(x.A(0)), E(x)))) & ")"
            Throw Ora(904, """" & nm & """: invalid identifier")
        End Function

        Function Over(f As Nd) As String
            If f.Ov Is Nothing Then Return ""
            Dim o = f.Ov, parts As New List(Of String)
            If o.A.Count > 0 Then parts.Add("PARTITION BY " & Lst(o.A))
            If o.Wg IsNot Nothing Then parts.Add("ORDER BY " & Ords(o.Wg))
            Return " OVER (" & String.Join(" ", parts) & o.S & ")"
        End Function
    End Class

    ' Oracle's scalar functions, date and number formats, and value conversions, as used through ora('NAME', ...).
    Friend Module F
        ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        ReadOnly DateRx As New Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d:\d\d(\.\d+)?)?$")
        ReadOnly Mon() As String = {"JANUARY", "FEBRUARY", "MARCH", "APRIL", "MAY", "JUNE", "JULY", "AUGUST", "SEPTEMBER", "OCTOBER", "NOVEMBER", "DECEMBER"}
        ReadOnly Els() As String = ("SYYYY YYYY RRRR YYY YY RR MONTH MON MM DDD DD DAY DY D HH24 HH12 HH MI SSSSS SS FF1 FF2 FF3 FF4 FF5 FF6 FF7 FF8 FF9 FF " &
                                    "A.M. P.M. AM PM Q WW IW W J FM FX TZH TZM TZR TZD Y").Split(" "c)

        Function DT(d As DateTime) As String
            Return d.ToString(If(d.Ticks Mod TimeSpan.TicksPerSecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.ffffff"), Inv)
        End Function
        Function IsDate(v As Object) As Boolean
            Return TypeOf v Is String AndAlso DateRx.IsMatch(CStr(v))
        End Function
        Function ParseDT(s As String) As DateTime
            Dim d As DateTime
            If DateTime.TryParseExact(s.Trim(), {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}, Inv, DateTimeStyles.None, d) Then Return d
            Try
                Return ParseDate(s, "DD-MON-RR")
            Catch ex As OracleException
                If DateTime.TryParse(s, Inv, DateTimeStyles.None, d) Then Return d
                Throw
            End Try
        End Function
        Function Dt_(v As Object) As DateTime
            Return If(TypeOf v Is DateTime, CDate(v), ParseDT(Str(v)))
        End Function

        Function Str(v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is DateTime Then Return DT(CDate(v))
            If TypeOf v Is Double OrElse TypeOf v Is Single Then
                Dim d = CDbl(v)
                If Math.Abs(d) < 1.0E+15 AndAlso Math.Abs(d) > 1.0E-10 OrElse d = 0 Then Return Str(CDec(d))
                Return d.ToString("R", Inv)
            End If
            If TypeOf v Is Decimal Then
                Dim s = CDec(v).ToString(Inv)
                If s.Contains(".") Then s = s.TrimEnd("0"c).TrimEnd("."c)
                If s.StartsWith("0.") Then s = s.Substring(1) Else If s.StartsWith("-0.") Then s = "-" & s.Substring(2)
                Return s
            End If
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            If TypeOf v Is Byte() Then Return BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "")
            Return Convert.ToString(v, Inv)
        End Function

        ' A number for SQLite: Long or Double.
        Function ToNum(v As Object) As Object
            If TypeOf v Is Long OrElse TypeOf v Is Double Then Return v
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
            If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return Em.Norm(v)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            Dim s = Str(v).Trim(), l As Long, d As Double
            If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
            If Double.TryParse(s, NumberStyles.Float, Inv, d) Then Return d
            Throw New OracleException(1722, "invalid number")
        End Function
        Function Dbl(v As Object) As Double
            Return Convert.ToDouble(ToNum(v), Inv)
        End Function
        Function Int_(v As Object) As Integer
            Return CInt(Math.Truncate(Dbl(v)))
        End Function
        ' A number for .NET callers: Decimal.
        Function Num(v As Object) As Object
            Dim n = ToNum(v)
            Try
                Return Convert.ToDecimal(n, Inv)
            Catch
                Return n
            End Try
        End Function

        ' Gives a result column one .NET type and converts its values: k is N number, S string, D date, ? decide from values.
        Function NormColumn(rows As List(Of Object()), i As Integer, k As Char) As Type
            If k = "?"c Then
                Dim str = False, dat = False, num = False
                For Each r In rows
                    Dim v = r(i)
                    If TypeOf v Is String Then
                        If IsDate(v) Then dat = True Else str = True
                    ElseIf TypeOf v Is DateTime Then
                        dat = True
                    ElseIf Not TypeOf v Is DBNull Then
                        num = True
                    End If
                Next
                k = If(str OrElse (dat AndAlso num), "S"c, If(dat, "D"c, If(num, "N"c, "S"c)))
            End If
            Try
                For Each r In rows
                    Dim v = r(i)
                    If TypeOf v Is DBNull Then Continue For
                    r(i) = If(k = "N"c, Convert.ToDecimal(ToNum(v), Inv), If(k = "D"c, CObj(Dt_(v)), Str(v)))
                Next
            Catch ex As Exception When k <> "S"c
                Return NormColumn(rows, i, "S"c)
            End Try
            Return If(k = "N"c, GetType(Decimal), If(k = "D"c, GetType(DateTime), GetType(String)))
        End Function

        ' ---- formats ----
        Function El(fmt As String, i As Integer) As String
            For Each e In Els
                If String.Compare(fmt, i, e, 0, e.Length, StringComparison.OrdinalIgnoreCase) = 0 AndAlso i + e.Length <= fmt.Length Then Return e
            Next
            Return Nothing
        End Function
        Function Cas(s As String, raw As String) As String
            If raw.Length > 1 AndAlso Char.IsUpper(raw(0)) AndAlso Char.IsLower(raw(1)) Then Return s.Substring(0, 1).ToUpperInvariant() & s.Substring(1).ToLowerInvariant()
            Return If(Char.IsLower(raw(0)), s.ToLowerInvariant(), s.ToUpperInvariant())
        End Function

        Function FmtDate(d As DateTime, fmt As String) As String
            Dim sb As New StringBuilder, i = 0, fm = False
            Dim n = Function(x As Integer, w As Integer) If(fm, x.ToString(Inv), x.ToString(New String("0"c, w), Inv))
            While i < fmt.Length
                If fmt(i) = """"c Then
                    Dim j = fmt.IndexOf(""""c, i + 1) : If j < 0 Then j = fmt.Length
                    sb.Append(fmt, i + 1, j - i - 1) : i = j + 1 : Continue While
                End If
                Dim e = El(fmt, i)
                If e Is Nothing Then sb.Append(fmt(i)) : i += 1 : Continue While
                Dim raw = fmt.Substring(i, e.Length) : i += e.Length
                Select Case e
                    Case "FM" : fm = Not fm
                    Case "FX", "TZH", "TZM", "TZR", "TZD"
                    Case "SYYYY", "YYYY", "RRRR" : sb.Append(d.Year.ToString("0000"))
                    Case "YYY" : sb.Append((d.Year Mod 1000).ToString("000"))
                    Case "YY", "RR" : sb.Append((d.Year Mod 100).ToString("00"))
                    Case "Y" : sb.Append(d.Year Mod 10)
                    Case "MM" : sb.Append(n(d.Month, 2))
                    Case "MON" : sb.Append(Cas(Mon(d.Month - 1).Substring(0, 3), raw))
                    Case "MONTH" : sb.Append(Cas(If(fm, Mon(d.Month - 1), Mon(d.Month - 1).PadRight(9)), raw))
                    Case "DDD" : sb.Append(n(d.DayOfYear, 3))
                    Case "DD" : sb.Append(n(d.Day, 2))
                    Case "D" : sb.Append(CInt(d.DayOfWeek) + 1)
                    Case "DAY" : sb.Append(Cas(If(fm, d.DayOfWeek.ToString(), d.DayOfWeek.ToString().PadRight(9)), raw))
                    Case "DY" : sb.Append(Cas(d.DayOfWeek.ToString().Substring(0, 3), raw))
                    Case "HH24" : sb.Append(n(d.Hour, 2))
                    Case "HH", "HH12" : sb.Append(n(If(d.Hour Mod 12 = 0, 12, d.Hour Mod 12), 2))
                    Case "MI" : sb.Append(n(d.Minute, 2))
                    Case "SS" : sb.Append(n(d.Second, 2))
                    Case "SSSSS" : sb.Append(CInt(d.TimeOfDay.TotalSeconds).ToString("00000"))
                    Case "FF" : sb.Append(d.ToString("ffffff"))
                    Case "AM", "PM" : sb.Append(Cas(If(d.Hour < 12, "AM", "PM"), raw))
                    Case "A.M.", "P.M." : sb.Append(Cas(If(d.Hour < 12, "A.M.", "P.M."), raw))
                    Case "Q" : sb.Append((d.Month - 1) \ 3 + 1)
                    Case "WW" : sb.Append(n((d.DayOfYear - 1) \ 7 + 1, 2))
                    Case "IW" : sb.Append(n(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday), 2))
                    Case "W" : sb.Append((d.Day - 1) \ 7 + 1)
                    Case "J" : sb.Append(CLng((d.Date - New DateTime(1, 1, 1)).TotalDays) + 1721426)
                    Case Else : sb.Append(d.ToString(New String("f"c, CInt(e.Substring(2)))))
                End Select
            End While
            Return sb.ToString()
        End Function

        Function ParseDate(s As String, fmt As String) As DateTime
            Dim now = DateTime.Now, y = now.Year, mo = now.Month, dd = 1, hh = 0, mi = 0, ss = 0, frac = 0L, pm = -1, i = 0, si = 0
            Dim bad = Function() New OracleException(1861, "literal does not match format string")
            Dim digits = Function(w As Integer) As Integer
                             While si < s.Length AndAlso s(si) = " "c : si += 1 : End While
                             Dim st = si
                             While si < s.Length AndAlso si - st < w AndAlso Char.IsDigit(s(si)) : si += 1 : End While
                             If si = st Then Throw bad()
                             Return Integer.Parse(s.Substring(st, si - st), Inv)
                         End Function
            Dim word = Function() As String
                           While si < s.Length AndAlso s(si) = " "c : si += 1 : End While
                           Dim st = si
                           While si < s.Length AndAlso (Char.IsLetter(s(si)) OrElse s(si) = "."c) : si += 1 : End While
                           Return s.Substring(st, si - st).ToUpperInvariant()
                       End Function
            While i < fmt.Length
                If fmt(i) = """"c Then
                    Dim j = fmt.IndexOf(""""c, i + 1) : If j < 0 Then j = fmt.Length
                    si += j - i - 1 : i = j + 1 : Continue While
                End If
                Dim e = El(fmt, i)
                If e Is Nothing Then
                    i += 1
                    If si < s.Length AndAlso Not Char.IsLetterOrDigit(s(si)) Then si += 1
                    Continue While
                End If
                i += e.Length
                Select Case e
                    Case "SYYYY", "YYYY", "RRRR" : y = digits(4)
                    Case "YY", "RR"
                        Dim st = si : y = digits(4)
                        If si - st <= 2 Then y += If(e = "YY" OrElse y < 50, 2000, 1900)
                    Case "MM" : mo = digits(2)
                    Case "MON", "MONTH"
                        Dim w = word() : mo = Array.FindIndex(Mon, Function(m) w.Length >= 3 AndAlso m.StartsWith(w)) + 1
                        If mo = 0 Then Throw New OracleException(1843, "not a valid month")
                    Case "DD" : dd = digits(2)
                    Case "DDD" : mo = 1 : dd = digits(3)
                    Case "DAY", "DY" : word()
                    Case "HH24" : hh = digits(2)
                    Case "HH", "HH12" : hh = digits(2)
                    Case "MI" : mi = digits(2)
                    Case "SS" : ss = digits(2)
                    Case "SSSSS" : Dim t = digits(5) : hh = t \ 3600 : mi = (t \ 60) Mod 60 : ss = t Mod 60
                    Case "AM", "PM", "A.M.", "P.M." : pm = If(word().StartsWith("P"), 1, 0)
                    Case "FM", "FX", "TZH", "TZM", "TZR", "TZD"
                    Case Else
                        If e.StartsWith("FF") Then
                            Dim st = si : Dim v = digits(9) : frac = CLng(v * Math.Pow(10, 7 - (si - st)))
                        Else
                            Throw New OracleException(1821, "date format not recognized")
                        End If
                End Select
            End While
            If s.Substring(Math.Min(si, s.Length)).Trim() <> "" Then Throw New OracleException(1830, "date format picture ends before converting entire input string")
            If pm = 1 AndAlso hh < 12 Then hh += 12
            If pm = 0 AndAlso hh = 12 Then hh = 0
            If mo < 1 OrElse mo > 12 Then Throw New OracleException(1843, "not a valid month")
            If hh > 23 Then Throw New OracleException(1850, "hour must be between 0 and 23")
            If mi > 59 Then Throw New OracleException(1851, "minutes must be between 0 and 59")
            If ss > 59 Then Throw New OracleException(1852, "seconds must be between 0 and 59")
            If dd < 1 OrElse dd > DateTime.DaysInMonth(y, mo) AndAlso fmt.ToUpperInvariant().IndexOf("DDD") < 0 Then Throw New OracleException(1847, "day of month must be between 1 and last day of month")
            Return New DateTime(y, mo, 1, hh, mi, ss).AddDays(dd - 1).AddTicks(frac)
        End Function

        Function FmtNum(v As Object, fmt As String) As String
            Dim f = fmt.ToUpperInvariant(), fm = f.Contains("FM")
            f = f.Replace("FM", "")
            Dim d = Convert.ToDecimal(ToNum(v), Inv)
            If f.Contains("X") Then Return CLng(d).ToString(New String("X"c, f.Length), Inv)
            Dim net = f.Replace("$", "").Replace("9", "#").Replace("D", ".").Replace("G", ",").Replace("MI", "").Replace("S", "").Replace("PR", "")
            Dim r = Math.Abs(d).ToString(net, Inv)
            If r = "" OrElse r.StartsWith(".") AndAlso Not net.Contains("0.") AndAlso Math.Abs(d) >= 1 Then r = "0" & r
            If r.Replace(",", "").Replace(".", "").Length > net.Replace(",", "").Replace(".", "").Length Then r = New String("#"c, f.Length)
            r = If(d < 0, "-", If(fm, "", " ")) & If(f.Contains("$"), "$", "") & r
            Return If(fm, r, r.PadLeft(f.Length + 1))
        End Function

        ' Oracle regular expression -> .NET: POSIX classes, and backslash literal inside brackets.
        Function Rx(p As String, flags As Object) As Regex
            Dim sb As New StringBuilder, i = 0
            While i < p.Length
                If p(i) = "\"c AndAlso i + 1 < p.Length Then
                    sb.Append(p, i, 2) : i += 2 : Continue While
                End If
                If p(i) <> "["c Then sb.Append(p(i)) : i += 1 : Continue While
                sb.Append("["c) : i += 1
                If i < p.Length AndAlso p(i) = "^"c Then sb.Append("^"c) : i += 1
                If i < p.Length AndAlso p(i) = "]"c Then sb.Append("\]") : i += 1
                While i < p.Length AndAlso p(i) <> "]"c
                    If p(i) = "["c AndAlso i + 1 < p.Length AndAlso p(i + 1) = ":"c Then
                        Dim j = p.IndexOf(":]", i + 2)
                        Dim cls = p.Substring(i + 2, j - i - 2)
                        Select Case cls
                            Case "alnum" : sb.Append("a-zA-Z0-9")
                            Case "alpha" : sb.Append("a-zA-Z")
                            Case "digit" : sb.Append("0-9")
                            Case "lower" : sb.Append("a-z")
                            Case "upper" : sb.Append("A-Z")
                            Case "space" : sb.Append("\s")
                            Case "blank" : sb.Append(" \t")
                            Case "punct" : sb.Append("!-/:-@\[-`{-~")
                            Case "graph" : sb.Append("!-~")
                            Case "print" : sb.Append(" -~")
                            Case "xdigit" : sb.Append("0-9A-Fa-f")
                            Case "cntrl" : sb.Append("\x00-\x1f\x7f")
                        End Select
                        i = j + 2
                    Else
                        If p(i) = "\"c OrElse p(i) = "["c Then sb.Append("\"c)
                        sb.Append(p(i)) : i += 1
                    End If
                End While
                sb.Append("]"c) : i += 1
            End While
            Dim o = RegexOptions.None, fl = If(Str(flags), "")
            For Each c In fl
                If c = "i"c Then o = o Or RegexOptions.IgnoreCase
                If c = "c"c Then o = o And Not RegexOptions.IgnoreCase
                If c = "n"c Then o = o Or RegexOptions.Singleline
                If c = "m"c Then o = o Or RegexOptions.Multiline
                If c = "x"c Then o = o Or RegexOptions.IgnorePatternWhitespace
            Next
            Return New Regex(sb.ToString(), o)
        End Function

        Function NthMatch(s As String, rx As Regex, pos As Integer, occ As Integer) As Match
            If pos < 1 Then Throw New OracleException(1428, "argument is out of range")
            If pos > s.Length Then Return Nothing
            Dim m = rx.Match(s, pos - 1)
            For k = 2 To occ
                If Not m.Success Then Exit For
                m = m.NextMatch()
            Next
            Return If(m.Success, m, Nothing)
        End Function

        Function Substr(s As String, p As Integer, len As Integer?) As String
            If s Is Nothing Then Return Nothing
            Dim st = If(p > 0, p - 1, If(p = 0, 0, s.Length + p))
            If st < 0 OrElse st >= s.Length OrElse (len.HasValue AndAlso len.Value < 1) Then Return Nothing
            Return s.Substring(st, If(len.HasValue, Math.Min(len.Value, s.Length - st), s.Length - st))
        End Function

        Function Instr(s As String, t As String, p As Integer, occ As Integer) As Integer
            If p = 0 Then Return 0
            Dim at = If(p > 0, p - 2, s.Length + p + 1)
            For k = 1 To occ
                at = If(p > 0, s.IndexOf(t, at + 1, StringComparison.Ordinal), If(at < 0, -1, s.LastIndexOf(t, Math.Min(at + t.Length - 1, s.Length - 1), StringComparison.Ordinal)))
                If at < 0 Then Return 0
                If p < 0 Then at -= 1
            Next
            Return If(p > 0, at + 1, at + 2)
        End Function

        Function Pad(s As String, n As Integer, padS As String, left As Boolean) As String
            If s Is Nothing OrElse n < 1 OrElse padS Is Nothing Then Return Nothing
            If s.Length >= n Then Return s.Substring(0, n)
            Dim fill As New StringBuilder
            While fill.Length < n - s.Length : fill.Append(padS) : End While
            Dim f = fill.ToString().Substring(0, n - s.Length)
            Return If(left, f & s, s & f)
        End Function

        Function Nz(s As String) As Object
            Return If(String.IsNullOrEmpty(s), CObj(DBNull.Value), s)
        End Function

        ' Dispatch of ora('NAME', args...).
        Function Invoke(n As String, a() As Object) As Object
            Dim c = a.Length - 1
            Dim arg = Function(k As Integer) If(k <= c, a(k), Nothing)
            Dim has = Function(k As Integer) k <= c AndAlso Not TypeOf a(k) Is DBNull AndAlso a(k) IsNot Nothing
            Select Case n
                Case "CAT", "CONCAT" : Return Nz(String.Concat(a.Skip(1).Select(AddressOf Str)))
                Case "SYSDATE" : Dim d = DateTime.Now : Return DT(d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond)))
                Case "SYSTIMESTAMP" : Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.ffffff", Inv)
                Case "NEXTVAL", "CURRVAL"
                    Dim ss = OracleSession.Current, key = a(1) & "." & a(2)
                    If n = "CURRVAL" Then
                        If Not ss.CurrVals.ContainsKey(key) Then Throw New OracleException(8002, "sequence " & a(2) & ".CURRVAL is not yet defined in this session")
                        Return ss.CurrVals(key)
                    End If
                    Dim r As Object = Nothing
                    Try
                        r = ss.Scalar("UPDATE STANDIN_SEQUENCES SET LAST_NUMBER = LAST_NUMBER + INCREMENT_BY WHERE OWNER = @p0 AND SEQUENCE_NAME = @p1 RETURNING LAST_NUMBER - INCREMENT_BY", a(1), a(2))
                    Catch ex As SqliteException
                    End Try
                    If r Is Nothing Then Throw New OracleException(2289, "sequence does not exist")
                    ss.CurrVals(key) = r : Return r
                Case "CALL" : Return Em.Norm(Plsql.CallFunction(OracleSession.Current, CStr(a(1)), a.Skip(2).ToArray()))
            End Select
            If n <> "REPLACE" AndAlso n <> "TO_CHAR" AndAlso Not has(1) AndAlso n <> "TRIM" Then Return DBNull.Value
            Select Case n
                Case "SUBSTR" : Return Nz(Substr(Str(a(1)), Int_(a(2)), If(has(3), Int_(a(3)), New Integer?())))
                Case "INSTR" : Return If(has(2), CObj(Instr(Str(a(1)), Str(a(2)), If(has(3), Int_(a(3)), 1), If(has(4), Int_(a(4)), 1))), DBNull.Value)
                Case "REPLACE" : Return If(has(1), Nz(If(has(2), Str(a(1)).Replace(Str(a(2)), If(Str(arg(3)), "")), Str(a(1)))), DBNull.Value)
                Case "TRIM" : Return If(has(1), Nz(Str(a(1)).Trim(" "c)), DBNull.Value)
                Case "LTRIM" : Return Nz(Str(a(1)).TrimStart(If(has(2), Str(a(2)), " ").ToCharArray()))
                Case "RTRIM" : Return Nz(Str(a(1)).TrimEnd(If(has(2), Str(a(2)), " ").ToCharArray()))
                Case "LPAD", "RPAD" : Return Nz(Pad(Str(a(1)), Int_(a(2)), If(c >= 3, Str(a(3)), " "), n = "LPAD"))
                Case "INITCAP" : Return Regex.Replace(Str(a(1)).ToLowerInvariant(), "(?<![A-Za-z0-9])[a-z]", Function(m) m.Value.ToUpperInvariant())
                Case "REGEXP_SUBSTR"
                    Dim m = NthMatch(Str(a(1)), Rx(Str(a(2)), arg(5)), If(has(3), Int_(a(3)), 1), If(has(4), Int_(a(4)), 1))
                    Return If(m Is Nothing, DBNull.Value, Nz(m.Groups(If(has(6), Int_(a(6)), 0)).Value))
                Case "REGEXP_INSTR"
                    Dim m = NthMatch(Str(a(1)), Rx(Str(a(2)), arg(6)), If(has(3), Int_(a(3)), 1), If(has(4), Int_(a(4)), 1))
                    If m Is Nothing Then Return 0L
                    Dim g = m.Groups(If(has(7), Int_(a(7)), 0))
                    Return CLng(g.Index + 1 + If(has(5) AndAlso Int_(a(5)) = 1, g.Length, 0))
                Case "REGEXP_REPLACE"
                    Dim re = Rx(Str(a(2)), arg(6)), s = Str(a(1)), pos = If(has(4), Int_(a(4)), 1), occ = If(has(5), Int_(a(5)), 0), k = 0
                    Dim rep = Regex.Replace(If(Str(arg(3)), "").Replace("$", "$$"), "\\(\d)", "$$$1")
                    Return Nz(s.Substring(0, pos - 1) & re.Replace(s.Substring(pos - 1), Function(m)
                                                                                          k += 1
                                                                                          Return If(occ = 0 OrElse k = occ, m.Result(rep), m.Value)
                                                                                      End Function))
                Case "REGEXP_LIKE" : Return If(Rx(Str(a(2)), arg(3)).IsMatch(Str(a(1))), 1L, 0L)
                Case "REGEXP_COUNT" : Return CLng(Rx(Str(a(2)), arg(4)).Matches(Str(a(1)), If(has(3), Int_(a(3)), 1) - 1).Count)
                Case "TO_CHAR"
                    If Not has(1) Then Return DBNull.Value
                    Dim v = a(1)
                    If TypeOf v Is String AndAlso Not IsDate(v) AndAlso Not has(2) Then Return v
                    If IsDate(v) Then Return FmtDate(ParseDT(CStr(v)), If(has(2), Str(a(2)), "DD-MON-RR"))
                    Return If(has(2), FmtNum(v, Str(a(2))), Str(Num(v)))
                Case "TO_DATE", "TO_TIMESTAMP"
                    If IsDate(a(1)) Then Return a(1)
                    Return DT(If(has(2), ParseDate(Str(a(1)), Str(a(2))), ParseDT(Str(a(1)))))
                Case "TO_NUMBER"
                    Return ToNum(If(has(2), Regex.Replace(Str(a(1)), "[,$\s]", ""), a(1)))
                Case "TRUNC", "ROUND"
                    If IsDate(a(1)) Then
                        Dim d = ParseDT(Str(a(1))), f = If(has(2), Str(a(2)).ToUpperInvariant(), "DD")
                        If n = "ROUND" AndAlso f = "DD" AndAlso d.Hour >= 12 Then d = d.AddDays(1)
                        Select Case f
                            Case "MM", "MON", "MONTH", "RM" : Return DT(New DateTime(d.Year, d.Month, 1))
                            Case "YYYY", "YEAR", "Y", "YY", "YYY", "SYYYY", "RRRR" : Return DT(New DateTime(d.Year, 1, 1))
                            Case "HH", "HH24", "HH12" : Return DT(d.Date.AddHours(d.Hour))
                            Case "MI" : Return DT(d.Date.AddHours(d.Hour).AddMinutes(d.Minute))
                            Case "IW" : Return DT(d.Date.AddDays(-((CInt(d.DayOfWeek) + 6) Mod 7)))
                        End Select
                        Return DT(d.Date)
                    End If
                    Dim x = Convert.ToDecimal(ToNum(a(1)), Inv), sc = If(has(2), Int_(a(2)), 0), p = CDec(Math.Pow(10, sc))
                    Return Em.Norm(If(n = "TRUNC", Decimal.Truncate(x * p) / p, Math.Round(x * p, MidpointRounding.AwayFromZero) / p))
                Case "ADD_MONTHS"
                    Dim d = ParseDT(Str(a(1))), r = d.AddMonths(Int_(a(2)))
                    If d.Day = DateTime.DaysInMonth(d.Year, d.Month) Then r = New DateTime(r.Year, r.Month, DateTime.DaysInMonth(r.Year, r.Month)) + d.TimeOfDay
                    Return DT(r)
                Case "LAST_DAY" : Dim d = ParseDT(Str(a(1))) : Return DT(New DateTime(d.Year, d.Month, DateTime.DaysInMonth(d.Year, d.Month)) + d.TimeOfDay)
                Case "MONTHS_BETWEEN"
                    Dim x = ParseDT(Str(a(1))), y = ParseDT(Str(a(2)))
                    Return (x.Year - y.Year) * 12 + x.Month - y.Month + ((x.Day - y.Day) + (x.TimeOfDay - y.TimeOfDay).TotalDays) / 31.0
                Case "CEIL" : Return Em.Norm(Math.Ceiling(Dbl(a(1))))
                Case "FLOOR" : Return Em.Norm(Math.Floor(Dbl(a(1))))
                Case "POWER" : Return Math.Pow(Dbl(a(1)), Dbl(a(2)))
                Case "SQRT" : Return Math.Sqrt(Dbl(a(1)))
                Case "SIGN" : Return CLng(Math.Sign(Dbl(a(1))))
                Case "MOD"
                    If Not has(2) Then Return DBNull.Value
                    Dim x = Convert.ToDecimal(ToNum(a(1)), Inv), y = Convert.ToDecimal(ToNum(a(2)), Inv)
                    Return Em.Norm(If(y = 0, x, x - y * Decimal.Truncate(x / y)))
                Case "SIMPLE_SQL_NAME"
                    If Not Regex.IsMatch(Str(a(1)), "^\s*([A-Za-z][A-Za-z0-9_$#]*|""[^""]+"")\s*$") Then Throw New OracleException(44003, "invalid SQL name")
                    Return a(1)
                Case "ADD", "SUB"
                    If Not has(2) Then Return DBNull.Value
                    Dim x = a(1), y = a(2), dx = IsDate(x), dy = IsDate(y), sg = If(n = "ADD", 1, -1)
                    If dx AndAlso dy AndAlso n = "SUB" Then Return (ParseDT(CStr(x)) - ParseDT(CStr(y))).TotalDays
                    If dx OrElse (dy AndAlso n = "ADD") Then
                        Dim d = ParseDT(CStr(If(dx, x, y))), r = d.AddDays(sg * Dbl(If(dx, y, x)))
                        If d.Ticks Mod TimeSpan.TicksPerSecond = 0 Then r = New DateTime(((r.Ticks + TimeSpan.TicksPerSecond \ 2) \ TimeSpan.TicksPerSecond) * TimeSpan.TicksPerSecond)
                        Return DT(r)
                    End If
                    Dim nx = ToNum(x), ny = ToNum(y)
                    If TypeOf nx Is Long AndAlso TypeOf ny Is Long Then Return CLng(nx) + sg * CLng(ny)
                    Return Dbl(nx) + sg * Dbl(ny)
            End Select
            Throw New OracleException(904, """" & n & """: invalid identifier")
        End Function
    End Module

    <SqliteFunction(Name:="ora", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public NotInheritable Class OraFn
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return F.Invoke(CStr(args(0)), args)
        End Function
    End Class

    ' LISTAGG(x, sep) WITHIN GROUP (ORDER BY keys) as olistagg(x, sep, 'A'/'D' per key, keys...).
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
                              Dim a = x(3 + k), b = y(3 + k), r As Integer
                              If TypeOf a Is DBNull OrElse TypeOf b Is DBNull Then
                                  r = If(TypeOf a Is DBNull, If(TypeOf b Is DBNull, 0, 1), -1)
                              ElseIf TypeOf a Is String OrElse TypeOf b Is String Then
                                  r = String.CompareOrdinal(F.Str(a), F.Str(b))
                              Else
                                  r = F.Dbl(a).CompareTo(F.Dbl(b))
                              End If
                              If r <> 0 Then Return If(dirs(k) = "D"c, -r, r)
                          Next
                          Return 0
                      End Function
            Dim sorted = l.Select(Function(v, i) New With {v, i}).OrderBy(Function(p) p.v, Comparer(Of Object()).Create(Function(x, y) cmp(x, y))).ThenBy(Function(p) p.i)
            Return String.Join(If(F.Str(l(0)(1)), ""), sorted.Select(Function(p) F.Str(p.v(0))))
        End Function
    End Class

End Namespace
