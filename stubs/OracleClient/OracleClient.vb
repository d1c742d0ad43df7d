' Stand-in for Oracle's client (System.Data.OracleClient), used by WSPOS for tests and local runs:
' the members WSPOS calls. Each connection opens the NAF catalog of the SQL Server stand-in through
' SqlClient (the connection string names it). SQL goes over with :name binds as @name and Oracle's
' TO_DATE, SYSDATE, NVL and DUAL in T-SQL; a PL/SQL block runs each package function pkg.f(..) as the
' plain procedure f of the NAF catalog (its answer: first column of its first row), and what
' dbms_output.put_line prints, once dbms_output.enable ran, is kept per connection for dbms_output.get_line.
Namespace Global.System.Data.OracleClient

    ''' <summary>
    ''' Only three members are defined here, while the real OracleType enum also has members such as
    ''' Number, DateTime and Char.
    ''' </summary>
    Public Enum OracleType
        Int32 = 11
        NVarChar = 14
        VarChar = 22
    End Enum

    ''' A session: the text it was opened with and its dbms_output buffer. Each command borrows a pooled
    ''' SqlConnection for its own run, so a session the caller never closes holds no socket.
    Public Class OracleConnection
        Implements IDisposable
        Public Property ConnectionString As String
        Public ReadOnly Property State As ConnectionState = ConnectionState.Closed
        Friend ReadOnly Output As New Queue(Of Object)
        Friend Enabled As Boolean ' dbms_output.enable ran

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Using cn = Sql() ' the server must answer
            End Using
            _State = ConnectionState.Open
        End Sub

        Friend Function Sql() As SqlConnection
            Dim cn As New SqlConnection(ConnectionString)
            cn.Open()
            Return cn
        End Function

        Public Sub Close()
            _State = ConnectionState.Closed
            Output.Clear() : Enabled = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property OracleType As OracleType = OracleType.VarChar
        Public Property Value As Object
        Public Property Direction As ParameterDirection = ParameterDirection.Input
        Public Property Size As Integer

        Public Sub New()
        End Sub

        Public Sub New(name As String, type As OracleType)
            ParameterName = name : OracleType = type
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name : Me.Value = value
        End Sub
    End Class

    Public Class OracleParameterCollection
        Implements IEnumerable
        ReadOnly Items As New List(Of OracleParameter)

        Public Function Add(p As OracleParameter) As OracleParameter
            Items.Add(p)
            Return p
        End Function

        Public Function Add(name As String, type As OracleType) As OracleParameter
            Return Add(New OracleParameter(name, type))
        End Function

        Public Function AddWithValue(name As String, value As Object) As OracleParameter
            Return Add(New OracleParameter(name, value))
        End Function

        Default Public ReadOnly Property Item(name As String) As OracleParameter
            Get
                ' A name that matches no parameter gives Nothing in this stub, unlike the real
                ' collection, which throws IndexOutOfRangeException for an unknown name.
                Return Items.Find(Function(p) String.Equals(p.ParameterName.TrimStart(":"c), name.TrimStart(":"c), StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As OracleParameter
            Get
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As OracleConnection
        Public Property CommandType As CommandType = CommandType.Text
        Public ReadOnly Property Parameters As New OracleParameterCollection
        Const IC As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        Public Sub New()
        End Sub

        Public Sub New(text As String, connection As OracleConnection)
            CommandText = text : Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OracleDataReader
            Dim affected = 0
            Dim ds = Run(affected)
            Return New OracleDataReader(ds, affected)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Dim affected = 0
            Run(affected)
            Return affected
        End Function

        Public Function ExecuteScalar() As Object
            Dim ds = Run(0)
            Return If(ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0, ds.Tables(0).Rows(0)(0), Nothing)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' Runs the text and keeps every result set it gives.
        Friend Function Run(ByRef affected As Integer) As DataSet
            ' Run never reads Connection.State, so a command runs on a connection that was never
            ' opened or is already closed. The real OracleCommand throws InvalidOperationException
            ' when its connection is not open.
            Dim ds As New DataSet
            ' CommandType is never read here. With StoredProcedure the text is still sent as a
            ' statement, unlike the real class, which calls the named procedure.
            Dim text = CommandText.Trim().TrimEnd(";"c).Trim()
            ' ROLLBACK is skipped as well, so nothing a command changed is undone. In Oracle,
            ' ROLLBACK discards uncommitted work.
            If Regex.IsMatch(text, "^(COMMIT|ROLLBACK)$", IC) Then Return ds ' each statement of the stand-in commits itself
            If Regex.IsMatch(text, "^(DECLARE|BEGIN)\b", IC) Then Block(text) : Return ds
            Using cn = Connection.Sql(), sc As New SqlCommand("", cn)
                sc.CommandText = ToTSql(text, sc)
                Using rd = sc.ExecuteReader()
                    Do While Not rd.IsClosed
                        Dim t As New DataTable
                        t.Load(rd)
                        If t.Columns.Count > 0 Then ds.Tables.Add(t)
                    Loop
                    affected = rd.RecordsAffected
                End Using
            End Using
            Return ds
        End Function

        ''' Oracle's SQL as T-SQL for the stand-in, the binds added to sc (literals left as they are).
        Private Function ToTSql(text As String, sc As SqlCommand) As String
            ' Every parameter goes over as an input through AddWithValue, and Direction,
            ' OracleType and Size are ignored. Output parameters get no value back, except through
            ' dbms_output.get_line in a block. The real class fills Output and ReturnValue
            ' parameters after the command runs.
            For Each p As OracleParameter In Parameters
                sc.Parameters.AddWithValue("@" & p.ParameterName.TrimStart(":"c), Bind(p.Value))
            Next
            Dim parts = Regex.Split(text, "('(?:[^']|'')*')")
            For i = 0 To parts.Length - 1 Step 2
                Dim s = parts(i)
                Dim m = Regex.Match(s, "\bTO_DATE\s*\(\s*:(\w+)\s*,\s*$", IC)
                If i + 2 < parts.Length AndAlso m.Success Then
                    ' TO_DATE(:x, 'format'): x read with the format here, sent as a date
                    Dim x As Object = Parameters(m.Groups(1).Value)?.Value
                    Dim name = "@to_date" & i
                    sc.Parameters.AddWithValue(name, ToDate(x, parts(i + 1).Trim("'"c)))
                    parts(i) = s.Substring(0, m.Index) & name
                    parts(i + 1) = ""
                    parts(i + 2) = Regex.Replace(parts(i + 2), "^\s*\)", "")
                End If
                s = parts(i)
                s = Regex.Replace(s, "(?<![:\w]):(\w+)", "@$1")
                s = Regex.Replace(s, "\bSYSDATE\b", "GETDATE()", IC)
                s = Regex.Replace(s, "\bNVL\s*\(", "ISNULL(", IC)
                s = Regex.Replace(s, "\bFROM\s+DUAL\b", "", IC)
                parts(i) = s
            Next
            Return String.Concat(parts)
        End Function

        ''' A bound value as this Oracle server reads it: '' is NULL, text numbers take a decimal comma,
        ''' text dates are DD/MM/YYYY [HH24:MI[:SS]].
        Private Shared Function Bind(v As Object) As Object
            If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then Return DBNull.Value
            If Not TypeOf v Is String Then Return v
            Dim s = CStr(v).Trim(), d As DateTime
            If Regex.IsMatch(s, "^-?\d+,\d+$") Then Return s.Replace(",", ".")
            If DateTime.TryParseExact(s, {"d/M/yyyy", "d/M/yyyy H:mm", "d/M/yyyy H:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return v
        End Function

        ''' A date written in an Oracle format (DD, MM, YYYY, HH24, MI, SS).
        Private Shared Function ToDate(v As Object, format As String) As Object
            If v Is Nothing OrElse v Is DBNull.Value OrElse CStr(v) = "" Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return v
            Dim f = Regex.Replace(format, "YYYY|MM|DD|HH24|MI|SS", Function(m)
                                                                    Select Case m.Value.ToUpperInvariant()
                                                                        Case "YYYY" : Return "yyyy"
                                                                        Case "MM" : Return "MM"
                                                                        Case "DD" : Return "dd"
                                                                        Case "HH24" : Return "HH"
                                                                        Case "MI" : Return "mm"
                                                                        Case Else : Return "ss"
                                                                    End Select
                                                                End Function, RegexOptions.IgnoreCase)
            Return DateTime.ParseExact(CStr(v), f, CultureInfo.InvariantCulture)
        End Function

        ''' A PL/SQL block: its variables, package function calls, dbms_output and COMMIT.
        Private Sub Block(text As String)
            Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim body = Regex.Match(text, "\bBEGIN\b(.*)\bEND\b", IC).Groups(1).Value
            For Each st In Regex.Split(body, ";(?=(?:[^']*'[^']*')*[^']*$)")
                st = st.Trim()
                Dim m As Match
                If st = "" OrElse Regex.IsMatch(st, "^(COMMIT|NULL)$", IC) Then Continue For
                If Regex.IsMatch(st, "^dbms_output\.enable\b", IC) Then Connection.Enabled = True : Continue For
                m = Regex.Match(st, "^(\w+)\s*:=\s*(.*)$", IC)
                If m.Success Then vars(m.Groups(1).Value) = Eval(m.Groups(2).Value, vars) : Continue For
                m = Regex.Match(st, "^dbms_output\.put_line\s*\((.*)\)$", IC)
                If m.Success Then
                    Dim line = Eval(m.Groups(1).Value, vars)
                    If Connection.Enabled Then Connection.Output.Enqueue(line)
                    Continue For
                End If
                m = Regex.Match(st, "^dbms_output\.get_line\s*\(\s*:(\w+)\s*,\s*:(\w+)\s*\)$", IC)
                If m.Success Then
                    Dim has = Connection.Output.Count > 0
                    Parameters(m.Groups(1).Value).Value = If(has, Connection.Output.Dequeue(), DBNull.Value)
                    Parameters(m.Groups(2).Value).Value = If(has, 0, 1)
                    Continue For
                End If
                Eval(st, vars)
            Next
        End Sub

        Private Function Eval(e As String, vars As Dictionary(Of String, Object)) As Object
            e = e.Trim()
            Dim m = Regex.Match(e, "^TO_DATE\s*\((.*),\s*'([^']*)'\s*\)$", IC)
            If m.Success Then Return ToDate(Eval(m.Groups(1).Value, vars), m.Groups(2).Value)
            If Regex.IsMatch(e, "^NULL$", IC) Then Return DBNull.Value
            If e.StartsWith("'") Then Return e.Substring(1, e.Length - 2).Replace("''", "'")
            If e.StartsWith(":") Then Return Bind(Parameters(e.Substring(1))?.Value)
            If vars.ContainsKey(e) Then Return vars(e)
            Dim n As Decimal
            If Decimal.TryParse(e, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return n
            m = Regex.Match(e, "^([\w.]+)\s*(?:\((.*)\))?$", IC)
            If Not m.Success Then Throw New NotSupportedException("PL/SQL not handled by the stand-in: " & e)
            ' pkg.f(args): the procedure f of the catalog, its arguments by position
            Dim name = m.Groups(1).Value
            Using cn = Connection.Sql(), sc As New SqlCommand(name.Substring(name.LastIndexOf("."c) + 1), cn)
                sc.CommandType = CommandType.StoredProcedure
                If m.Groups(2).Value.Trim() <> "" Then
                    For Each a In SplitArgs(m.Groups(2).Value)
                        sc.Parameters.Add(New SqlParameter With {.Value = If(Eval(a, vars), DBNull.Value)}).ParameterName = "" ' by position, as PL/SQL passes them
                    Next
                End If
                Dim r = sc.ExecuteScalar()
                Return If(r, DBNull.Value)
            End Using
        End Function

        Private Shared Function SplitArgs(s As String) As List(Of String)
            Dim r As New List(Of String), depth = 0, start = 0, q = False
            For i = 0 To s.Length - 1
                If s(i) = "'"c Then q = Not q
                If q Then Continue For
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                If s(i) = ","c AndAlso depth = 0 Then r.Add(s.Substring(start, i - start)) : start = i + 1
            Next
            r.Add(s.Substring(start))
            Return r
        End Function
    End Class

    Public Class OracleDataAdapter
        Implements IDisposable
        Public Property SelectCommand As OracleCommand

        Public Sub New(command As OracleCommand)
            SelectCommand = command
        End Sub

        Public Function Fill(ds As DataSet) As Integer
            Dim got = SelectCommand.Run(0), n = 0
            For i = 0 To got.Tables.Count - 1
                Dim name = If(i = 0, "Table", "Table" & i)
                If Not ds.Tables.Contains(name) Then ds.Tables.Add(name)
                ds.Tables(name).Merge(got.Tables(i))
                n += got.Tables(i).Rows.Count
            Next
            Return n
        End Function

        Public Function Fill(dt As DataTable) As Integer
            Dim got = SelectCommand.Run(0)
            If got.Tables.Count = 0 Then Return 0
            dt.Merge(got.Tables(0))
            Return got.Tables(0).Rows.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' The rows a command gave, read after the command ran (so several can be open on one connection).
    Public Class OracleDataReader
        Inherits DbDataReader
        ReadOnly R As DataTableReader, Affected As Integer

        Friend Sub New(ds As DataSet, affected As Integer)
            If ds.Tables.Count = 0 Then ds.Tables.Add()
            R = ds.CreateDataReader()
            Me.Affected = affected
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return R.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return R.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return R.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return Affected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return R(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return R(name)
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return R.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return R.NextResult()
        End Function
        Public Overrides Sub Close()
            R.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Return R.GetSchemaTable()
        End Function
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return R.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return R.GetByte(i)
        End Function
        Public Overrides Function GetBytes(i As Integer, o As Long, b() As Byte, bo As Integer, n As Integer) As Long
            Return R.GetBytes(i, o, b, bo, n)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return R.GetChar(i)
        End Function
        Public Overrides Function GetChars(i As Integer, o As Long, b() As Char, bo As Integer, n As Integer) As Long
            Return R.GetChars(i, o, b, bo, n)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return R.GetDataTypeName(i)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As Date
            Return R.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return R.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return R.GetDouble(i)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return R.GetEnumerator()
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return R.GetFieldType(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return R.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return R.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return R.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return R.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return R.GetInt64(i)
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return R.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return R.GetOrdinal(name)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return R.GetString(i)
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return R.GetValue(i)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return R.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return R.IsDBNull(i)
        End Function
    End Class
End Namespace
