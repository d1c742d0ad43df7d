' SQL Server stand-in of WSPOS for tests and local runs: T-SQL batches with variables (DECLARE, SET,
' SELECT @v = ... FROM, EXEC sp_executesql @v [, its parameters, which keep their names]), worked out
' here on the catalog; the statements they finally run are handed back to be run as any other.

Module Variables
    Const IC As RegexOptions = RegexOptions.IgnoreCase

    ''' The text of what a batch with variables runs; a batch without DECLARE comes back as it is.
    Function Expand(db As SqliteConnection, text As String, values As Dictionary(Of String, Object)) As String
        Dim lits As New List(Of String)
        Dim masked = Sql.Mask(text, lits)
        If Not Regex.IsMatch(masked, "\bDECLARE\s+@", IC) Then Return text
        Dim vars As New Dictionary(Of String, Object)(values, StringComparer.OrdinalIgnoreCase)
        Dim textual As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim result As New StringBuilder
        For Each st In Split(masked)
            Dim m As Match
            If Regex.IsMatch(st, "^\s*(BEGIN|END|PRINT)\b|^\s*;?\s*$", IC) Then Continue For
            m = Regex.Match(st, "^\s*DECLARE\s+(.*?)\s*;?\s*$", IC Or RegexOptions.Singleline)
            If m.Success Then
                For Each item In Sql.SplitTop(m.Groups(1).Value)
                    Dim d = Regex.Match(item.Trim(), "^(@\w+)\s+(?:AS\s+)?(\w+)(?:\s*\([^)]*\))?(?:\s*=\s*(.*))?$", IC Or RegexOptions.Singleline)
                    If Regex.IsMatch(d.Groups(2).Value, "CHAR|TEXT", IC) Then textual.Add(d.Groups(1).Value)
                    Dim v = If(d.Groups(3).Success, Eval(db, d.Groups(3).Value, lits, vars, textual.Contains(d.Groups(1).Value)), Nothing), f As DateTime
                    ' A date given as text ('20261215' and the like) is kept as a date.
                    If Regex.IsMatch(d.Groups(2).Value, "DATE", IC) AndAlso TypeOf v Is String AndAlso
                        DateTime.TryParseExact(CStr(v), {"yyyyMMdd", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, f) Then v = f
                    vars(d.Groups(1).Value) = v
                Next
                Continue For
            End If
            m = Regex.Match(st, "^\s*SET\s+(@\w+)\s*(\+?)=\s*(.*?)\s*;?\s*$", IC Or RegexOptions.Singleline)
            If m.Success Then
                Dim v = m.Groups(1).Value, e = If(m.Groups(2).Value = "+", v & " + (" & m.Groups(3).Value & ")", m.Groups(3).Value)
                vars(v) = Eval(db, e, lits, vars, textual.Contains(v))
                Continue For
            End If
            ' SELECT @v = ISNULL(@v + sep, '') + item FROM ...: the items joined by sep.
            m = Regex.Match(st, "^\s*SELECT\s+(@\w+)\s*=\s*ISNULL\s*\(\s*\1\s*\+\s*(\x01\d+\x01)\s*,\s*\x01\d+\x01\s*\)\s*\+\s*(.*?)\s+(FROM\b.*?)\s*;?\s*$", IC Or RegexOptions.Singleline)
            If m.Success Then
                Dim sep = CStr(Eval(db, m.Groups(2).Value, lits, vars, True))
                For Each item In Rows(db, "SELECT " & m.Groups(3).Value & " " & m.Groups(4).Value, lits, vars)
                    vars(m.Groups(1).Value) = If(vars(m.Groups(1).Value) Is Nothing, "", vars(m.Groups(1).Value) & sep) & CStr(item)
                Next
                Continue For
            End If
            m = Regex.Match(st, "^\s*EXEC(?:UTE)?\s+(?:sp_executesql\s+)?\(?\s*(@\w+)\s*\)?(?:\s*,.*)?;?\s*$", IC)
            If m.Success Then
                ' A NULL batch runs nothing, as in SQL Server.
                If vars(m.Groups(1).Value) IsNot Nothing Then result.Append(Expand(db, CStr(vars(m.Groups(1).Value)), values)).Append(";")
            Else
                result.Append(Sql.Unmask(st, lits)).Append(";")
            End If
        Next
        Return result.ToString()
    End Function

    ''' The statements of a batch: each starts with one of the words below, outside parentheses.
    Private Function Split(masked As String) As List(Of String)
        Dim r As New List(Of String), sb As New StringBuilder, depth = 0
        For Each m As Match In Regex.Matches(masked, "\w+|[^\w]")
            If m.Value = "(" Then depth += 1
            If m.Value = ")" Then depth -= 1
            If depth = 0 AndAlso Regex.IsMatch(m.Value, "^(DECLARE|SET|SELECT|EXEC|EXECUTE|BEGIN|END|PRINT)$", IC) AndAlso
                    Not Regex.IsMatch(sb.ToString(), "(@\w*|\bUNION\s+(ALL\s+)?|\bINSERT\b[^;]*)$", IC) Then
                r.Add(sb.ToString()) : sb.Clear()
            End If
            sb.Append(m.Value)
        Next
        r.Add(sb.ToString())
        Return r
    End Function

    ''' The value of an expression, worked out by SQLite with the variables bound; "+" joins text.
    Private Function Eval(db As SqliteConnection, expr As String, lits As List(Of String), vars As Dictionary(Of String, Object), textual As Boolean) As Object
        Dim Valores = Rows(db, "SELECT " & If(textual, Regex.Replace(expr, "\+", "||"), expr), lits, vars)
        Return If(Valores.Count = 0, Nothing, Valores(0))
    End Function

    ''' The first column of each row of a query with the variables bound.
    Private Function Rows(db As SqliteConnection, masked As String, lits As List(Of String), vars As Dictionary(Of String, Object)) As List(Of Object)
        Dim r As New List(Of Object)
        Using cmd = db.CreateCommand()
            Dim st = Sql.Statements(masked, lits)(0)
            cmd.CommandText = st.Text
            For Each p In st.Params
                Dim v As Object = Nothing
                cmd.Parameters.AddWithValue(p, If(vars.TryGetValue(p, v) AndAlso v IsNot Nothing, Session.ToDb(v), DBNull.Value))
            Next
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    r.Add(If(rd.IsDBNull(0), Nothing, rd.GetValue(0)))
                End While
            End Using
        End Using
        Return r
    End Function

End Module
