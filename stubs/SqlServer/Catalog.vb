' SQL Server stand-in of WSPOS for tests and local runs: the catalogs (one SQLite file each, built
' from the table and procedure scripts) and the rewriting of T-SQL into SQLite.

''' One statement ready for SQLite, with the @names it uses.
Class Stmt
    Public Text As String, Params As List(Of String), Verb As String
End Class

Class ProcParam
    Public Name As String, Type As String, [Default] As Object = DBNull.Value, HasDefault As Boolean
End Class

Class Proc
    Public Name As String, Params As New List(Of ProcParam), Body As List(Of Stmt)
End Class

Class Catalog
    Shared ReadOnly All As New Dictionary(Of String, Catalog)(StringComparer.OrdinalIgnoreCase)
    Public Shared Root As String, DataDir As String

    Public Name As String, File As String, Dir As String, Loaded As DateTime = DateTime.UtcNow
    Public Procs As New Dictionary(Of String, Proc)(StringComparer.OrdinalIgnoreCase)

    ''' The catalog of that name, created from its scripts on first use and again when a script changes.
    Shared Function [Get](name As String) As Catalog
        SyncLock All
            Dim c As Catalog = Nothing
            If Not All.TryGetValue(name, c) OrElse (Directory.Exists(c.Dir) AndAlso
                    Directory.EnumerateFiles(c.Dir, "*.sql", SearchOption.AllDirectories).Any(Function(f) IO.File.GetLastWriteTimeUtc(f) > c.Loaded)) Then
                c = New Catalog(name)
                All(name) = c
            End If
            Return c
        End SyncLock
    End Function

    Sub New(name As String)
        If Not Regex.IsMatch(name, "^\w+$") Then Throw New ArgumentException("Cannot open database """ & name & """.")
        Me.Name = name.ToUpperInvariant()
        File = Path.Combine(DataDir, Me.Name & ".db")
        Dir = If(Me.Name = "NORVALOR_BACKOFICE",
                         Path.Combine(Root, "db", "NORVALOR_BACKOFICE"), Path.Combine(Root, "stubs", "SqlServer", Me.Name))
        Dim isNew = Not IO.File.Exists(File)
        Directory.CreateDirectory(DataDir)
        Using cn = Open()
            If isNew Then Run(cn, "PRAGMA journal_mode=WAL")
            For Each f In Scripts(Dir, "tables")
                For Each s In Sql.Batches(IO.File.ReadAllText(f))
                    For Each piece In s.Masked.Split(";"c)
                        Try
                            If Regex.IsMatch(piece, "^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase) Then
                                EnsureTable(cn, piece, s.Lits)
                            ElseIf isNew Then
                                For Each st In Sql.Statements(piece, s.Lits)
                                    Run(cn, st.Text)
                                Next
                            End If
                        Catch ex As Exception
                            Console.Error.WriteLine(Me.Name & ": " & Path.GetFileName(f) & ": " & ex.Message)
                        End Try
                    Next
                Next
            Next
        End Using
        For Each f In Scripts(Dir, "procedures")
            For Each s In Sql.Batches(IO.File.ReadAllText(f))
                Try
                    Dim p = Sql.ParseProc(s.Masked, s.Lits)
                    If p IsNot Nothing Then Procs(p.Name) = p
                Catch ex As Exception
                    Console.Error.WriteLine(Me.Name & ": " & Path.GetFileName(f) & ": " & ex.Message)
                End Try
            Next
        Next
    End Sub

    Private Shared Function Scripts(dir As String, part As String) As String()
        Dim d = Path.Combine(dir, part)
        If Not Directory.Exists(d) Then Return {}
        Dim files = Directory.GetFiles(d, "*.sql")
        Array.Sort(files, StringComparer.Ordinal)
        Return files
    End Function

    ReadOnly Shapes As New Dictionary(Of String, List(Of KeyValuePair(Of String, Col)))(StringComparer.OrdinalIgnoreCase)

    ''' A table's columns and their declared types; Nothing for a table the catalog lacks.
    Function Columns(db As SqliteConnection, tran As SqliteTransaction, table As String) As List(Of KeyValuePair(Of String, Col))
        SyncLock Shapes
            Dim r As List(Of KeyValuePair(Of String, Col)) = Nothing
            If Shapes.TryGetValue(table, r) Then Return r
            r = New List(Of KeyValuePair(Of String, Col))
            Using cmd = db.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM pragma_table_info(@t)"
                cmd.Transaction = tran
                cmd.Parameters.AddWithValue("@t", table)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        r.Add(New KeyValuePair(Of String, Col)(rd.GetString(0), Col.FromDecl(rd.GetString(1))))
                    End While
                End Using
            End Using
            If r.Count = 0 Then Return Nothing
            Shapes(table) = r
            Return r
        End SyncLock
    End Function

    Function Open() As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & File & ";Default Timeout=60")
        cn.Open()
        Run(cn, "PRAGMA busy_timeout=60000")
        Return cn
    End Function

    Shared Sub Run(cn As SqliteConnection, text As String)
        Using cmd = cn.CreateCommand()
            cmd.CommandText = text
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' Creates a scripted table when missing, and adds the columns the script has and the file lacks.
    Private Sub EnsureTable(cn As SqliteConnection, masked As String, lits As List(Of String))
        Dim m = Regex.Match(masked, "^\s*CREATE\s+TABLE\s+([\w.\x02]+)\s*\((.*)\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim table = Sql.Unmask(m.Groups(1).Value, lits).Replace("""", "")
        table = table.Substring(table.LastIndexOf("."c) + 1)
        Dim defs As New List(Of String), adds As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), idents As New List(Of String)
        For Each item In Sql.SplitTop(m.Groups(2).Value)
            Dim it = Regex.Replace(item, "\b(NON)?CLUSTERED\b|\bWITH\s*\([^)]*\)|\bON\s+\x02\d+\x02", "", RegexOptions.IgnoreCase).Trim()
            If it = "" Then Continue For
            If Regex.IsMatch(it, "^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK|INDEX)\b", RegexOptions.IgnoreCase) Then
                defs.Add(Sql.Unmask(it, lits)) : Continue For
            End If
            Dim c = Regex.Match(it, "^(\S+)\s+(\w+(?:\s*\([^)]*\))?)(.*)$", RegexOptions.Singleline)
            Dim col = """" & Sql.Unmask(c.Groups(1).Value, lits).Trim(""""c) & """"
            Dim type = Regex.Replace(c.Groups(2).Value, "\s*\(\s*MAX\s*\)", "", RegexOptions.IgnoreCase)
            type = Regex.Replace(type, "^(DECIMAL|NUMERIC)\s*\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)$", Function(x) x.Groups(1).Value & "_" & x.Groups(2).Value & "_" & If(x.Groups(3).Success, x.Groups(3).Value, "0"), RegexOptions.IgnoreCase)
            ' Exact numbers are kept as REAL, so that dividing two of them gives a fraction as in SQL Server.
            type = Regex.Replace(type, "^(DECIMAL|NUMERIC|MONEY|SMALLMONEY)(_\d+_\d+)?$", "$0_REAL", RegexOptions.IgnoreCase)
            If Regex.IsMatch(type, "CHAR|TEXT", RegexOptions.IgnoreCase) Then type &= " COLLATE NOCASE"
            Dim rest = Regex.Replace(c.Groups(3).Value, "\bCOLLATE\s+\w+|\bROWGUIDCOL\b", "", RegexOptions.IgnoreCase)
            rest = Sql.Rewrite(rest)
            rest = Regex.Replace(rest, "\bDEFAULT\s+(?!\()([^\s,]+\(.*?\))", "DEFAULT ($1)", RegexOptions.IgnoreCase)
            Dim ident = Regex.IsMatch(rest, "\bIDENTITY\b", RegexOptions.IgnoreCase)
            ' The seed and increment are dropped. A key IDENTITY takes SQLite's AUTOINCREMENT
            ' numbering and any other one takes the trigger below, so both start at 1 and step by
            ' 1, where SQL Server would honour IDENTITY(100, 10).
            rest = Regex.Replace(rest, "\bIDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?", "", RegexOptions.IgnoreCase)
            If ident AndAlso Regex.IsMatch(rest, "PRIMARY\s+KEY", RegexOptions.IgnoreCase) Then
                defs.Add(col & " INTEGER PRIMARY KEY AUTOINCREMENT")
            Else
                If ident Then rest = Regex.Replace(rest, "\bNOT\s+NULL\b", "", RegexOptions.IgnoreCase) : idents.Add(col)
                defs.Add(col & " " & type & Sql.Unmask(rest, lits))
            End If
            Dim constDefault = Regex.Match(rest, "\bDEFAULT\s*\(*\s*(\x01\d+\x01|-?[\d.]+)\s*\)*", RegexOptions.IgnoreCase)
            adds(col.Trim(""""c)) = col & " " & type & If(constDefault.Success, " DEFAULT " & Sql.Unmask(constDefault.Groups(1).Value, lits), "")
        Next
        Run(cn, "CREATE TABLE IF NOT EXISTS """ & table & """ (" & String.Join(", ", defs) & ")")
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "SELECT name FROM pragma_table_info(@t)"
            cmd.Parameters.AddWithValue("@t", table)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    adds.Remove(r.GetString(0))
                End While
            End Using
        End Using
        For Each a In adds.Values
            Run(cn, "ALTER TABLE """ & table & """ ADD COLUMN " & a)
        Next
        For Each col In idents ' an IDENTITY that is not the key: the next number after the highest
            Run(cn, "CREATE TRIGGER IF NOT EXISTS """ & table & "_" & col.Trim(""""c) & "_identity"" AFTER INSERT ON """ & table & """ WHEN NEW." & col &
                " IS NULL BEGIN UPDATE """ & table & """ SET " & col & " = (SELECT IFNULL(MAX(" & col & "), 0) + 1 FROM """ & table & """) WHERE rowid = NEW.rowid; END")
        Next
    End Sub
End Class

''' A script part between GO lines, with its literals masked.
Class Batch
    Public Masked As String, Lits As List(Of String)
End Class

''' T-SQL into SQLite: literals are masked first (\x01n\x01 strings, \x02n\x02 quoted names) so that
''' the rewrites below only see code.
Module Sql
    Const IC As RegexOptions = RegexOptions.IgnoreCase
    Const NowExpr = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"

    Function Mask(text As String, lits As List(Of String)) As String
        Dim sb As New StringBuilder, i = 0
        While i < text.Length
            Dim c = text(i), nx = If(i + 1 < text.Length, text(i + 1), ChrW(0))
            If c = "'"c Then
                Dim j = i + 1
                While j < text.Length
                    If text(j) = "'"c Then
                        If j + 1 < text.Length AndAlso text(j + 1) = "'"c Then j += 2 : Continue While
                        Exit While
                    End If
                    j += 1
                End While
                lits.Add(text.Substring(i, Math.Min(j, text.Length - 1) - i + 1))
                sb.Append(ChrW(1)).Append(lits.Count - 1).Append(ChrW(1))
                i = j + 1
            ElseIf c = "["c OrElse c = """"c Then
                Dim j = text.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If j < 0 Then j = text.Length
                Dim name = text.Substring(i + 1, j - i - 1)
                i = j + 1
                If name.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso i < text.Length AndAlso text(i) = "."c Then i += 1 : Continue While
                lits.Add("""" & name & """")
                sb.Append(ChrW(2)).Append(lits.Count - 1).Append(ChrW(2))
            ElseIf c = "-"c AndAlso nx = "-"c Then
                Dim j = text.IndexOf(ChrW(10), i)
                i = If(j < 0, text.Length, j)
            ElseIf c = "/"c AndAlso nx = "*"c Then
                Dim j = text.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(j < 0, text.Length, j + 2) : sb.Append(" "c)
            Else
                sb.Append(c) : i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    Function Unmask(s As String, lits As List(Of String)) As String
        Return Regex.Replace(s, "[\x01\x02](\d+)[\x01\x02]", Function(m) lits(CInt(m.Groups(1).Value)))
    End Function

    ''' The parts of a script between lines holding only GO.
    Function Batches(text As String) As List(Of Batch)
        Dim lits As New List(Of String), r As New List(Of Batch)
        For Each part In Regex.Split(Mask(text, lits), "^\s*GO\s*$", RegexOptions.Multiline Or IC)
            If part.Trim() <> "" Then r.Add(New Batch With {.Masked = part, .Lits = lits})
        Next
        Return r
    End Function

    ''' A text batch as SQLite statements.
    Function Parse(text As String) As List(Of Stmt)
        Dim lits As New List(Of String)
        Return Statements(Mask(text, lits), lits)
    End Function

    Function Statements(masked As String, lits As List(Of String)) As List(Of Stmt)
        Dim r As New List(Of Stmt)
        masked = Regex.Replace(masked, "^\s*BEGIN\b(?!\s+TRAN)(.*)\bEND\s*;?\s*$", "$1", RegexOptions.Singleline Or IC)
        For Each part In SplitSelects(masked).Split(";"c)
            Dim t = Rewrite(Pivot(Fechas(part, lits), lits)).Trim()
            If t = "" OrElse Regex.IsMatch(t, "^SET\s+\w+\s+(ON|OFF)$", IC) Then Continue For
            Dim names As New List(Of String)
            For Each m As Match In Regex.Matches(t, "(?<![@\w])@\w+")
                If Not names.Contains(m.Value) Then names.Add(m.Value)
            Next
            r.Add(New Stmt With {.Text = Unmask(t, lits), .Params = names, .Verb = Regex.Match(t, "^\w+").Value.ToUpperInvariant()})
        Next
        Return r
    End Function

    ''' Ends a statement that begins with SELECT where another SELECT begins outside parentheses
    ''' (T-SQL needs no ";" between them), unless a UNION, EXCEPT or INTERSECT joins the two.
    Function SplitSelects(s As String) As String
        Dim r As New Text.StringBuilder, depth = 0, first = ""
        For Each m As Match In Regex.Matches(s, "\w+|[^\w]")
            If m.Value = "(" Then depth += 1
            If m.Value = ")" Then depth -= 1
            If m.Value = ";" Then first = ""
            If depth = 0 AndAlso Regex.IsMatch(m.Value, "^\w+$") Then
                If first = "SELECT" AndAlso m.Value.Equals("SELECT", StringComparison.OrdinalIgnoreCase) AndAlso
                    Not Regex.IsMatch(r.ToString(), "\b(UNION|ALL|EXCEPT|INTERSECT)\s*$", IC) Then r.Append(";")
                If first = "" Then first = m.Value.ToUpperInvariant()
            End If
            r.Append(m.Value)
        Next
        Return r.ToString()
    End Function

    ''' BETWEEN 'yyyyMMdd' AND 'yyyyMMdd': SQL Server reads both as dates; here they are written as SQLite's.
    Function Fechas(s As String, lits As List(Of String)) As String
        ' Only a yyyyMMdd pair right after BETWEEN, with a year from 1900 to 2099, is converted;
        ' SQL Server reads such a literal as a date in any comparison with a date column.
        For Each m As Match In Regex.Matches(s, "\bBETWEEN\s*\x01(\d+)\x01\s*AND\s*\x01(\d+)\x01", IC)
            For Each g In {m.Groups(1).Value, m.Groups(2).Value}
                lits(CInt(g)) = Regex.Replace(lits(CInt(g)), "^'((?:19|20)\d\d)(0[1-9]|1[012])(0[1-9]|[12]\d|3[01])'$", "'$1-$2-$3 00:00:00.000'")
            Next
        Next
        Return s
    End Function

    ''' SELECT cols FROM (query) T PIVOT(agg(value) FOR key IN ([a], [b])) P: the listed columns become
    ''' agg(CASE WHEN key = 'a' THEN value END), grouped by the other columns.
    Function Pivot(s As String, lits As List(Of String)) As String
        Dim m = Regex.Match(s, "^\s*SELECT\s+(.*?)\s+FROM\s*(\(.*\))\s*(?:AS\s+)?\w+\s+PIVOT\s*\(\s*(\w+)\s*\(\s*([\w.]+)\s*\)\s+FOR\s+([\w.]+)\s+IN\s*\(([^)]*)\)\s*\)\s*(?:AS\s+)?\w+\s*$", IC Or RegexOptions.Singleline)
        If Not m.Success Then Return s
        Dim keys = SplitTop(m.Groups(6).Value).Select(Function(k) Unmask(k.Trim(), lits)).ToList(), cols As New List(Of String), groups As New List(Of String)
        For Each c In SplitTop(m.Groups(1).Value).Select(Function(x) x.Trim())
            If keys.Contains(Unmask(c, lits)) Then
                lits.Add("'" & Unmask(c, lits).Trim(""""c).Replace("'", "''") & "'")
                cols.Add(m.Groups(3).Value & "(CASE WHEN CAST(" & m.Groups(5).Value & " AS TEXT) = " & ChrW(1) & (lits.Count - 1) & ChrW(1) & " THEN " & m.Groups(4).Value & " END) AS " & c)
            Else
                cols.Add(c) : groups.Add(c)
            End If
        Next
        Return "SELECT " & String.Join(", ", cols) & " FROM " & m.Groups(2).Value & " AS T" & If(groups.Count > 0, " GROUP BY " & String.Join(", ", groups), "")
    End Function

    ''' CREATE PROCEDURE name @p type [= default] [OUTPUT], ... AS body; Nothing for other batches.
    Function ParseProc(masked As String, lits As List(Of String)) As Proc
        Dim m = Regex.Match(masked, "^\s*(?:CREATE|ALTER)(?:\s+OR\s+ALTER)?\s+PROC(?:EDURE)?\s+([\w.\x02]+)(.*?)\bAS\b(.*)$", RegexOptions.Singleline Or IC)
        If Not m.Success Then Return Nothing
        Dim p As New Proc With {.Name = ProcName(Unmask(m.Groups(1).Value, lits))}
        Dim head = m.Groups(2).Value.Trim()
        If head.StartsWith("(") AndAlso head.EndsWith(")") Then head = head.Substring(1, head.Length - 2)
        For Each item In SplitTop(head)
            Dim a = Regex.Match(item.Trim(), "^(@\w+)\s+(\w+(?:\s*\([^)]*\))?)(?:\s*=\s*(.*?))?(?:\s+(?:OUT|OUTPUT|READONLY))*$", RegexOptions.Singleline Or IC)
            If Not a.Success Then Continue For
            Dim pp As New ProcParam With {.Name = a.Groups(1).Value, .Type = a.Groups(2).Value}
            pp.HasDefault = a.Groups(3).Success
            If a.Groups(3).Success Then
                Dim d = Unmask(a.Groups(3).Value.Trim(), lits)
                If d.StartsWith("'") Then
                    pp.Default = d.Substring(1, d.Length - 2).Replace("''", "'")
                ElseIf Not d.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then
                    Dim n As Double
                    pp.Default = If(Double.TryParse(d, NumberStyles.Float, CultureInfo.InvariantCulture, n), If(n = Math.Floor(n), CObj(CLng(n)), n), d)
                End If
            End If
            p.Params.Add(pp)
        Next
        p.Body = Statements(m.Groups(3).Value, lits)
        Return p
    End Function

    ''' "[dbo].[X]" or "dbo.X" -> "X"
    Function ProcName(s As String) As String
        s = s.Replace("[", "").Replace("]", "").Replace("""", "").Trim()
        Return s.Substring(s.LastIndexOf("."c) + 1)
    End Function

    ''' Splits on commas outside parentheses.
    Function SplitTop(s As String) As List(Of String)
        Dim r As New List(Of String), depth = 0, start = 0
        For i = 0 To s.Length - 1
            If s(i) = "("c Then depth += 1
            If s(i) = ")"c Then depth -= 1
            If s(i) = ","c AndAlso depth = 0 Then r.Add(s.Substring(start, i - start)) : start = i + 1
        Next
        r.Add(s.Substring(start))
        Return r
    End Function

    Function Rewrite(s As String) As String
        s = Regex.Replace(s, "\bSET\s+NOCOUNT\s+(ON|OFF)\b", "", IC)
        s = Regex.Replace(s, "\bWITH\s*\(\s*(NOLOCK|ROWLOCK|UPDLOCK|HOLDLOCK|READPAST)(\s*,\s*\w+)*\s*\)|\(\s*NOLOCK\s*\)", "", IC)
        s = Regex.Replace(s, "\bdbo\.", "", IC)
        ' ISNULL takes the type of its first argument: a missing latest or earliest date with 0 is 1900-01-01.
        s = Regex.Replace(s, "\bISNULL\s*\(\s*((?:MAX|MIN)\s*\(\s*[\w.]*(?:Date|Fecha)\w*\s*\))\s*,\s*0\s*\)", "IFNULL($1, '1900-01-01 00:00:00.000')", IC)
        ' IFNULL keeps the second argument's own value and type, whereas SQL Server's ISNULL
        ' converts it to the first argument's type, so ISNULL on a varchar(2) column with 'abcd'
        ' gives 'ab' there and 'abcd' here.
        s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", IC)
        ' SQLite's length counts trailing spaces, which SQL Server's LEN leaves out: LEN('ab  ')
        ' is 2 there and 4 here.
        s = Regex.Replace(s, "\bLEN\s*\(", "LENGTH(", IC)
        ' Only the first argument is kept: a quote-character argument is ignored, and a ']' inside
        ' the name is not doubled as SQL Server does.
        s = Calls(s, "QUOTENAME", Function(a) "('[' || " & a(0) & " || ']')")
        s = Regex.Replace(s, "\bSUBSTRING\s*\(", "substr(", IC)
        s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", NowExpr, IC)
        ' Random hex in GUID layout, without the version and variant digits that SQL Server's
        ' NEWID sets.
        s = Regex.Replace(s, "\bNEWID\s*\(\s*\)", "upper(hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6)))", IC)
        ' Both become SQLite's last inserted rowid; for a table whose IDENTITY column is not its
        ' key, that is the rowid, not the number the identity trigger writes into the column.
        s = Regex.Replace(s, "\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", IC)
        s = Regex.Replace(s, "^(\s*)DELETE\s+(?!FROM\b)", "$1DELETE FROM ", IC)
        s = Regex.Replace(s, "\bN(?=\x01)", "")
        ' Only a + next to a string literal becomes ||; a + between two text columns or variables
        ' stays SQLite addition, which turns the texts into numbers instead of joining them as SQL
        ' Server does.
        s = Regex.Replace(s, "\+(?=\s*\x01)|(?<=\x01\d+\x01\s*)\+", "||")
        s = Top(s)
        ' Nested inner joins (A JOIN B JOIN C ON c1 ON c2): B joins on nothing, c2 joins C's condition.
        s = Regex.Replace(s, "\bJOIN\s+[\w.\x02""]+(?:\s+(?!ON\b|INNER\b|LEFT\b|JOIN\b)\w+)?\s+(?=(?:INNER\s+)?JOIN\b)", "$0ON 1=1 ", IC)
        s = Regex.Replace(s, "(\bON\b(?:(?!\b(?:JOIN|WHERE|GROUP|ORDER|ON)\b)[^)])*?)\bON\b", "$1AND", IC Or RegexOptions.Singleline)
        s = Calls(s, "CONVERT", Function(a)
                                    Dim t = Regex.Match(a(0), "^(\w+)\s*(?:\(\s*(\w+)[^)]*\))?$")
                                    Return CastTo(a(1), t.Groups(1).Value, t.Groups(2).Value, If(a.Count > 2, a(2), ""), a(0))
                                End Function)
        s = Calls(s, "CAST", Function(a)
                                 Dim t = Regex.Match(a(0), "^(.*)\s+AS\s+((\w+)\s*(?:\(\s*(\w+)[^)]*\))?)$", RegexOptions.Singleline Or IC)
                                 Return If(t.Success, CastTo(t.Groups(1).Value, t.Groups(3).Value, t.Groups(4).Value, "", t.Groups(2).Value), Nothing)
                             End Function)
        s = Calls(s, "DATEDIFF", Function(a)
                                     Dim y = "(CAST(strftime('%Y'," & a(2) & ") AS INTEGER)-CAST(strftime('%Y'," & a(1) & ") AS INTEGER))"
                                     Dim mo = "(CAST(strftime('%m'," & a(2) & ") AS INTEGER)-CAST(strftime('%m'," & a(1) & ") AS INTEGER))"
                                     Dim jd = "(julianday(" & a(2) & ")-julianday(" & a(1) & "))"
                                     Select Case a(0).ToLowerInvariant()
                                         Case "year", "yy", "yyyy" : Return y
                                         Case "month", "mm", "m" : Return "(" & y & "*12+" & mo & ")"
                                         ' Hours, minutes and seconds are whole elapsed units cut
                                         ' toward zero, while SQL Server counts unit boundaries
                                         ' crossed: from 10:59 to 11:01 DATEDIFF(hour, ...) is 1
                                         ' there and 0 here; years, months and days count
                                         ' boundaries as SQL Server does.
                                         Case "hour", "hh" : Return "CAST(" & jd & "*24 AS INTEGER)"
                                         Case "minute", "mi", "n" : Return "CAST(" & jd & "*1440 AS INTEGER)"
                                         Case "second", "ss", "s" : Return "CAST(" & jd & "*86400 AS INTEGER)"
                                         Case Else : Return "CAST(julianday(date(" & a(2) & "))-julianday(date(" & a(1) & ")) AS INTEGER)"
                                     End Select
                                 End Function)
        s = Calls(s, "DATEADD", Function(a)
                                    Dim u = a(0).ToLowerInvariant()
                                    ' Units not starting with y, mi or n, m, h or s, such as week
                                    ' or quarter, add days, and ms or millisecond adds months,
                                    ' unlike SQL Server.
                                    u = If(u.StartsWith("y"), "years", If(u.StartsWith("mi") OrElse u = "n", "minutes", If(u.StartsWith("m"), "months",
                                        If(u.StartsWith("h"), "hours", If(u.StartsWith("s"), "seconds", "days")))))
                                    ' SQLite carries an overflowing day into the next month
                                    ' instead of clamping to the month's end as SQL Server does:
                                    ' January 31 plus one month gives March 3 here in a non-leap
                                    ' year and February 28 there.
                                    Return "strftime('%Y-%m-%d %H:%M:%f'," & a(2) & ",(" & a(1) & ")||' " & u & "')"
                                End Function)
        For Each part In {"YEAR:%Y", "MONTH:%m", "DAY:%d"}
            Dim f = part.Split(":"c)
            s = Calls(s, f(0), Function(a) "CAST(strftime('" & f(1) & "'," & a(0) & ") AS INTEGER)")
        Next
        ' A third start-position argument is ignored, so the search always begins at the first
        ' character.
        s = Calls(s, "CHARINDEX", Function(a) "instr(" & a(1) & "," & a(0) & ")")
        s = Calls(s, "LEFT", Function(a) "substr(" & a(0) & ",1," & a(1) & ")")
        s = Calls(s, "RIGHT", Function(a) "substr(" & a(0) & ",-(" & a(1) & "))")
        Return s
    End Function

    Private Function CastTo(x As String, type As String, size As String, style As String, decl As String) As String
        Dim t = type.ToUpperInvariant()
        Select Case t
            Case "DATE" : Return "strftime('%Y-%m-%d 00:00:00.000'," & x & ")"
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return "strftime('%Y-%m-%d %H:%M:%f'," & x & ")"
            Case "TIME" : Return "strftime('%H:%M:%f'," & x & ")"
            ' An exact number keeps its declared type in the name (e.g. DECIMAL_18_2_REAL), for the result's type.
            Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY" : Return "CAST(" & x & " AS " & Regex.Replace(decl, "\W+", "_").Trim("_"c) & "_REAL)"
            Case "FLOAT", "REAL" : Return "CAST(" & x & " AS REAL)"
            Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT" : Return "CAST(" & x & " AS INTEGER)"
        End Select
        If Not t.Contains("CHAR") AndAlso t <> "TEXT" AndAlso t <> "NTEXT" Then Return Nothing
        Dim formats As New Dictionary(Of String, String) From {{"101", "%m/%d/%Y"}, {"103", "%d/%m/%Y"}, {"105", "%d-%m-%Y"},
            {"108", "%H:%M:%S"}, {"112", "%Y%m%d"}, {"23", "%Y-%m-%d"}, {"120", "%Y-%m-%d %H:%M:%S"}, {"121", "%Y-%m-%d %H:%M:%f"}}
        ' Only these CONVERT styles are mapped; any other style gives the plain text form of the
        ' value rather than SQL Server's formatting.
        Dim r = If(formats.ContainsKey(style.Trim()), "strftime('" & formats(style.Trim()) & "'," & x & ")", "CAST(" & x & " AS TEXT)")
        Return If(IsNumeric(size), "substr(" & r & ",1," & size & ")", r)
    End Function

    ''' SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n (at the end of that SELECT).
    Private Function Top(s As String) As String
        Dim re As New Regex("\bSELECT(\s+DISTINCT)?\s+TOP\s*(?:\(\s*([^)]+?)\s*\)|(\d+))", IC)
        Do
            Dim m = re.Match(s)
            If Not m.Success Then Return s
            Dim n = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value), depth = 0, e = s.Length
            For j = m.Index + m.Length To s.Length - 1
                If s(j) = "("c Then depth += 1
                If s(j) = ")"c Then
                    If depth = 0 Then e = j : Exit For
                    depth -= 1
                End If
            Next
            s = s.Substring(0, e).TrimEnd() & " LIMIT " & n & s.Substring(e)
            s = s.Substring(0, m.Index) & "SELECT" & m.Groups(1).Value & " " & s.Substring(m.Index + m.Length)
        Loop
    End Function

    ''' Rewrites each call NAME(args) with f(args); f returns Nothing to keep a call as it is.
    Private Function Calls(s As String, name As String, f As Func(Of List(Of String), String)) As String
        Dim re As New Regex("\b" & name & "\s*\(", IC), pos = 0
        Do
            Dim m = re.Match(s, pos)
            If Not m.Success Then Return s
            pos = m.Index + 1
            Dim args As New List(Of String), depth = 0, start = m.Index + m.Length, j = start
            While j < s.Length
                If s(j) = "("c Then depth += 1
                If s(j) = ")"c Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                If s(j) = ","c AndAlso depth = 0 Then args.Add(s.Substring(start, j - start).Trim()) : start = j + 1
                j += 1
            End While
            If j >= s.Length Then Return s
            args.Add(s.Substring(start, j - start).Trim())
            Dim rep As String = Nothing
            Try
                rep = f(args)
            Catch ex As ArgumentOutOfRangeException ' too few arguments: leave the call
            End Try
            If rep IsNot Nothing Then s = s.Substring(0, m.Index) & rep & s.Substring(j + 1)
        Loop
    End Function
End Module
