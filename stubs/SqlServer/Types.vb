' SQL Server stand-in of WSPOS for tests and local runs: the types SQL Server gives the expression
' columns of a SELECT (SUM, arithmetic, ISNULL/COALESCE, CASE, CAST), worked out from the statement,
' the tables' declared types and the parameters' types. SQLite only knows integers and floating
' point; with these types exact numbers go back as DECIMAL holding their exact value, and bits as bits.

Class Types
    Shared ReadOnly Tokens As New Regex("\s+|'(?:[^']|'')*'|""[^""]*""|\[[^\]]*\]|\d+\.\d*(?:[eE][-+]?\d+)?|\.\d+|@?\w+|\|\||<>|!=|<=|>=|.", RegexOptions.Singleline)
    Shared ReadOnly NullType As New Col With {.K = Kind.Text}
    Shared ReadOnly Ends As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"FROM", "WHERE", "GROUP", "HAVING", "ORDER", "LIMIT", "UNION", "EXCEPT", "INTERSECT", "WINDOW", ";", ")"}
    Shared ReadOnly NotAlias As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"ON", "JOIN", "LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL", "NATURAL", "USING", "WHERE", "GROUP", "HAVING", "ORDER", "LIMIT", "UNION", "EXCEPT", "INTERSECT"}

    ''' A table in scope: its alias and columns (name and type); Cols is Nothing when unknown.
    Class Source
        Public [Alias] As String, Cols As List(Of KeyValuePair(Of String, Col))
    End Class

    ReadOnly Table As Func(Of String, List(Of KeyValuePair(Of String, Col))), Params As Dictionary(Of String, Col)
    Dim T As List(Of String), P As Integer, Limit As Integer

    Sub New(table As Func(Of String, List(Of KeyValuePair(Of String, Col))), params As Dictionary(Of String, Col))
        Me.Table = table : Me.Params = If(params, New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase))
    End Sub

    ''' The type of each result column of a SELECT (Nothing where not worked out); Nothing when the
    ''' columns can't be lined up with the statement.
    Function Columns(sql As String) As List(Of Col)
        T = Tokens.Matches(sql).Cast(Of Match).Select(Function(m) m.Value).Where(Function(x) x.Trim() <> "").ToList()
        P = 0 : Limit = T.Count
        Try
            Return SelectList(New List(Of Source))?.Select(Function(c) c.Value).ToList()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function Tok(Optional ahead As Integer = 0) As String
        Return If(P + ahead < Limit, T(P + ahead), "")
    End Function

    Private Function [Is](word As String, Optional ahead As Integer = 0) As Boolean
        Return Tok(ahead).Equals(word, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function Name(s As String) As String
        Return If(s.StartsWith("""") OrElse s.StartsWith("["), s.Substring(1, s.Length - 2), s)
    End Function

    Private Shared Function IsName(s As String) As Boolean
        Return s <> "" AndAlso (Char.IsLetter(s(0)) OrElse s(0) = "_"c OrElse s(0) = """"c OrElse s(0) = "["c)
    End Function

    ''' The index of the parenthesis closing the one at i.
    Private Function Closing(i As Integer) As Integer
        Dim depth = 0
        For j = i To Limit - 1
            If T(j) = "(" Then depth += 1
            If T(j) = ")" Then depth -= 1 : If depth = 0 Then Return j
        Next
        Throw New FormatException()
    End Function

    ''' Parses "(SELECT ...)" at P and moves past it.
    Private Function Subquery(outer As List(Of Source)) As List(Of KeyValuePair(Of String, Col))
        Dim close = Closing(P), saved = Limit
        P += 1 : Limit = close
        Dim r = SelectList(outer)
        Limit = saved : P = close + 1
        Return r
    End Function

    Private Function SelectList(outer As List(Of Source)) As List(Of KeyValuePair(Of String, Col))
        If Not [Is]("SELECT") Then Return Nothing
        P += 1
        If [Is]("DISTINCT") OrElse [Is]("ALL") Then P += 1
        Dim items As New List(Of Integer) From {P}, depth = 0
        While P < Limit AndAlso Not (depth = 0 AndAlso Ends.Contains(T(P)))
            If T(P) = "(" Then depth += 1
            If T(P) = ")" Then depth -= 1
            If T(P) = "," AndAlso depth = 0 Then items.Add(P + 1)
            P += 1
        End While
        items.Add(P + 1)
        Dim scope As New List(Of Source)
        If [Is]("FROM") Then P += 1 : scope.AddRange(Sources(outer))
        scope.AddRange(outer)
        Dim r As New List(Of KeyValuePair(Of String, Col)), saved = Limit
        For i = 0 To items.Count - 2
            P = items(i) : Limit = items(i + 1) - 1
            If Tok() = "*" OrElse Tok(1) = "." AndAlso Tok(2) = "*" Then
                Dim q = If(Tok() = "*", Nothing, Name(Tok()))
                For Each s In scope.Take(scope.Count - outer.Count).Where(Function(x) q Is Nothing OrElse x.Alias.Equals(q, StringComparison.OrdinalIgnoreCase))
                    If s.Cols Is Nothing Then Return Nothing
                    r.AddRange(s.Cols)
                Next
                Continue For
            End If
            Dim first = P, c = Expr(scope), n = If(P = first + 1 OrElse P = first + 3 AndAlso T(first + 1) = ".", Name(T(P - 1)), "")
            If [Is]("AS") AndAlso P + 2 = Limit Then
                n = Name(Tok(1))
            ElseIf P + 1 = Limit AndAlso IsName(Tok()) Then
                n = Name(Tok())
            ElseIf P <> Limit Then
                c = Nothing
            End If
            r.Add(New KeyValuePair(Of String, Col)(n, c))
        Next
        Limit = saved
        Return r
    End Function

    ''' The tables of a FROM clause, up to its end.
    Private Function Sources(outer As List(Of Source)) As List(Of Source)
        Dim r As New List(Of Source), expect = True
        While P < Limit AndAlso Not Ends.Contains(T(P))
            If T(P) = "," OrElse [Is]("JOIN") Then
                expect = True : P += 1
            ElseIf expect Then
                Dim s As New Source
                If T(P) = "(" AndAlso [Is]("SELECT", 1) Then
                    s.Cols = Subquery(outer)
                ElseIf T(P) = "(" Then
                    P = Closing(P) + 1
                Else
                    s.Alias = Name(T(P)) : P += 1
                    If Tok() = "." Then s.Alias = Name(Tok(1)) : P += 2
                    s.Cols = Table(s.Alias)
                End If
                If [Is]("AS") Then P += 1
                If IsName(Tok()) AndAlso Not NotAlias.Contains(Tok()) Then s.Alias = Name(Tok()) : P += 1
                r.Add(s) : expect = False
            Else
                P = If(T(P) = "(", Closing(P), P) + 1
            End If
        End While
        Return r
    End Function

    ''' Arithmetic, by precedence: + - || (level 0) below * / % (level 1).
    Private Function Expr(scope As List(Of Source), Optional level As Integer = 0) As Col
        Dim ops = If(level = 0, {"+", "-", "||"}, {"*", "/", "%"})
        Dim l = If(level = 0, Expr(scope, 1), Unary(scope))
        While ops.Contains(Tok())
            Dim op = Tok()
            P += 1
            l = Arith(op, l, If(level = 0, Expr(scope, 1), Unary(scope)))
        End While
        Return l
    End Function

    Private Function Unary(scope As List(Of Source)) As Col
        If Tok() = "-" OrElse Tok() = "+" Then P += 1 : Return Unary(scope)
        Return Primary(scope)
    End Function

    Private Function Primary(scope As List(Of Source)) As Col
        Dim x = Tok()
        If x = "" Then Throw New FormatException()
        If x = "(" Then
            If [Is]("SELECT", 1) Then
                Dim cols = Subquery(scope)
                Return If(cols IsNot Nothing AndAlso cols.Count > 0, cols(0).Value, Nothing)
            End If
            Dim open = P
            P += 1
            Dim c = Expr(scope)
            If Tok() <> ")" Then P = Closing(open) : c = Nothing
            P += 1
            Return c
        End If
        P += 1
        If Char.IsDigit(x(0)) OrElse x(0) = "."c Then
            If x.Contains("e"c) OrElse x.Contains("E"c) Then Return New Col With {.K = Kind.Flt}
            Dim dot = x.IndexOf("."c)
            ' An integer literal of ten or more digits is typed as bigint here and a shorter one
            ' as int; SQL Server types an integer literal beyond the int range as DECIMAL(p,0),
            ' and a ten-digit literal such as 1000000000 that fits int as int.
            If dot < 0 Then Return New Col With {.K = If(x.Length > 9, Kind.Big, Kind.Int)}
            Dim scale = x.Length - dot - 1, whole = x.Substring(0, dot).TrimStart("0"c).Length
            Return New Col With {.K = Kind.Dec, .Prec = Math.Max(1, whole + scale), .Scale = scale}
        End If
        If x.StartsWith("'") Then Return New Col With {.K = Kind.Text}
        If x.StartsWith("@") Then
            Dim c As Col = Nothing
            Return If(Params.TryGetValue(x, c), c, Nothing)
        End If
        If x.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return NullType
        If x.Equals("CASE", StringComparison.OrdinalIgnoreCase) Then Return [Case](scope)
        If x.Equals("CAST", StringComparison.OrdinalIgnoreCase) AndAlso Tok() = "(" Then
            Dim close = Closing(P)
            Dim asAt = T.FindLastIndex(close, close - P, Function(s) s.Equals("AS", StringComparison.OrdinalIgnoreCase))
            P = close + 1
            Return If(asAt < 0, Nothing, Col.FromDecl(String.Join("", T.Skip(asAt + 1).Take(close - asAt - 1))))
        End If
        If Not IsName(x) Then Throw New FormatException()
        If Tok() = "(" Then Return [Call](x.ToUpperInvariant(), scope)
        Dim q As String = Nothing, n = Name(x)
        If Tok() = "." Then q = n : n = Name(Tok(1)) : P += 2
        For Each s In scope
            If s.Cols Is Nothing OrElse q IsNot Nothing AndAlso Not q.Equals(s.Alias, StringComparison.OrdinalIgnoreCase) Then Continue For
            For Each c In s.Cols
                If c.Key.Equals(n, StringComparison.OrdinalIgnoreCase) Then Return c.Value
            Next
        Next
        Return Nothing
    End Function

    ''' CASE ... WHEN condition THEN value ... [ELSE value] END: the type the values share.
    Private Function [Case](scope As List(Of Source)) As Col
        Dim values As New List(Of Col)
        Do
            If [Is]("THEN") OrElse [Is]("ELSE") Then
                P += 1 : values.Add(Expr(scope))
            ElseIf [Is]("END") Then
                P += 1 : Return Common(values)
            ElseIf Tok() = "(" Then
                P = Closing(P) + 1
            ElseIf [Is]("CASE") Then
                P += 1 : [Case](scope)
            ElseIf Tok() = "" Then
                Throw New FormatException()
            Else
                P += 1
            End If
        Loop
    End Function

    Private Function [Call](fn As String, scope As List(Of Source)) As Col
        Dim close = Closing(P), args As New List(Of Col), saved = Limit
        P += 1 : Limit = close
        If [Is]("DISTINCT") Then P += 1
        While P < close AndAlso Tok() <> "*"
            Dim c = Expr(scope)
            While P < close AndAlso Tok() <> ","
                c = Nothing : P = If(Tok() = "(", Closing(P), P) + 1
            End While
            args.Add(c)
            If Tok() = "," Then P += 1
        End While
        Limit = saved : P = close + 1
        Dim a = If(args.Count > 0, args(0), Nothing)
        Select Case fn
            Case "SUM"
                ' SUM and AVG of a whole-number argument come back Nothing (not worked out) here,
                ' where SQL Server types the SUM as int or bigint and the AVG as the argument's
                ' own whole type.
                If a Is Nothing OrElse a.K <> Kind.Dec Then Return If(a IsNot Nothing AndAlso a.K = Kind.Flt, a, Nothing)
                Return New Col With {.K = Kind.Dec, .Prec = 38, .Scale = a.Scale}
            Case "AVG"
                If a Is Nothing OrElse a.K <> Kind.Dec Then Return Nothing
                Return New Col With {.K = Kind.Dec, .Prec = 38, .Scale = Math.Max(6, a.Scale)}
            Case "MIN", "MAX", "ROUND", "ABS", "NULLIF" : Return a
            ' ISNULL and COALESCE both take the type of their first argument that is not a bare
            ' NULL here; SQL Server types ISNULL by its first argument but COALESCE by the
            ' argument of highest type precedence.
            Case "IFNULL", "ISNULL", "COALESCE" : Return args.FirstOrDefault(Function(x) x IsNot NullType)
            Case "IIF" : Return Common(args.Skip(1).ToList())
            Case Else : Return Nothing
        End Select
    End Function

    Private Shared Function IsWhole(c As Col) As Boolean
        Return c.K = Kind.Int OrElse c.K = Kind.Big OrElse c.K = Kind.Small OrElse c.K = Kind.Tiny OrElse c.K = Kind.Bit
    End Function

    ''' An exact number's precision and scale (whole numbers as DECIMAL(10,0) or (19,0)).
    Private Shared Function Exact(c As Col) As Col
        If c.K = Kind.Dec Then Return c
        ' smallint, tinyint and bit are widened like int to DECIMAL(10,0) here; SQL Server widens
        ' them to DECIMAL(5,0), DECIMAL(3,0) and DECIMAL(1,0), so precisions worked out from them
        ' are larger than SQL Server's.
        Return New Col With {.K = Kind.Dec, .Prec = If(c.K = Kind.Big, 19, 10), .Scale = 0}
    End Function

    ''' DECIMAL(p, s) kept within 38 digits as SQL Server does.
    Private Shared Function Dec(p As Integer, s As Integer) As Col
        If p > 38 Then
            Dim whole = p - s
            s = If(whole < 32, Math.Min(s, 38 - whole), Math.Min(s, 6))
            p = 38
        End If
        Return New Col With {.K = Kind.Dec, .Prec = p, .Scale = s}
    End Function

    Private Shared Function Arith(op As String, l As Col, r As Col) As Col
        If op = "||" Then Return New Col With {.K = Kind.Text}
        If l Is Nothing OrElse r Is Nothing Then Return Nothing
        If l Is NullType Then Return r
        If r Is NullType Then Return l
        Dim numeric = Function(c As Col) IsWhole(c) OrElse c.K = Kind.Dec OrElse c.K = Kind.Flt
        If Not numeric(l) OrElse Not numeric(r) Then Return Nothing
        If l.K = Kind.Flt OrElse r.K = Kind.Flt Then Return New Col With {.K = Kind.Flt}
        If IsWhole(l) AndAlso IsWhole(r) Then Return New Col With {.K = If(l.K = Kind.Big OrElse r.K = Kind.Big, Kind.Big, Kind.Int)}
        Dim a = Exact(l), b = Exact(r), p1 = a.Prec, s1 = a.Scale, p2 = b.Prec, s2 = b.Scale
        Select Case op
            Case "*" : Return Dec(p1 + p2 + 1, s1 + s2)
            Case "/" : Dim s = Math.Max(6, s1 + p2 + 1) : Return Dec(p1 - s1 + s2 + s, s)
            Case "%" : Return Dec(Math.Min(p1 - s1, p2 - s2) + Math.Max(s1, s2), Math.Max(s1, s2))
            Case Else : Dim s = Math.Max(s1, s2) : Return Dec(Math.Max(p1 - s1, p2 - s2) + s + 1, s)
        End Select
    End Function

    ''' The type several values share (CASE, IIF): the exact number wide enough for all, or their one type.
    Private Shared Function Common(values As List(Of Col)) As Col
        Dim known = values.Where(Function(c) c IsNot NullType).ToList()
        If known.Count = 0 OrElse known.Any(Function(c) c Is Nothing) Then Return Nothing
        If known.Any(Function(c) c.K = Kind.Dec) AndAlso known.All(Function(c) c.K = Kind.Dec OrElse IsWhole(c)) Then
            Dim s = known.Max(Function(c) Exact(c).Scale)
            Return Dec(known.Max(Function(c) Exact(c).Prec - Exact(c).Scale) + s, s)
        End If
        Return If(known.All(Function(c) c.K = known(0).K), known(0), Nothing)
    End Function
End Class
