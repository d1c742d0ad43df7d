' SQL Server stand-in of WSPOS for tests and local runs: answers SqlClient over TDS on 127.0.0.1 and
' keeps each catalog in a SQLite file. Usage: dotnet SqlServer.dll [--root DIR] [--data DIR] [--port N]
' (root: the folder holding db/, found above this program when not given; data: ROOT/data; port 1433).

Module Program
    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = 1433
        For i = 0 To args.Length - 1
            Dim v = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i)
                Case "--root" : Catalog.Root = v : i += 1
                Case "--data" : Catalog.DataDir = v : i += 1
                Case "--port" : port = CInt(v) : i += 1
                Case Else : If IsNumeric(args(i)) Then port = CInt(args(i))
            End Select
        Next
        If Catalog.Root Is Nothing Then
            Dim d = AppContext.BaseDirectory.TrimEnd("/"c, "\"c)
            Do While d IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(d, "db"))
                d = Path.GetDirectoryName(d)
            Loop
            Catalog.Root = If(d, Directory.GetCurrentDirectory())
        End If
        Catalog.Root = Path.GetFullPath(Catalog.Root)
        Catalog.DataDir = Path.GetFullPath(If(Catalog.DataDir, Path.Combine(Catalog.Root, "data")))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & port & ", scripts in " & Catalog.Root & ", data in " & Catalog.DataDir)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Serve()) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

''' An RPC parameter as sent.
Class Arg
    Public Name As String, Value As Object, Output As Boolean, Raw As Byte()
End Class

''' One client connection.
Class Session
    ReadOnly Client As TcpClient, S As NetworkStream
    Dim PacketSize = 4096, Cat As Catalog, Db As SqliteConnection, Tran As SqliteTransaction, TranId As Long
    Shared NextTran As Long

    Sub New(c As TcpClient)
        Client = c : S = c.GetStream()
    End Sub

    Sub Serve()
        Try
            Do
                Dim type = 0, status = 0
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' Only the open transaction is rolled back on this reset, whereas SQL Server's
                ' connection reset also clears session state such as temporary tables and SET
                ' options.
                If (status And &H8) <> 0 Then Rollback() ' reset of a pooled connection
                Dim o As New TdsOut, r As New TdsIn(msg)
                If Cat IsNot Nothing Then Cat = Catalog.Get(Cat.Name) ' picks up scripts changed since
                Try
                    Select Case type
                        Case 18 : PreLogin(o)
                        Case 16 : Login(r, o)
                        Case 1
                            r.SkipHeaders()
                            Dim text = r.Str((r.B.Length - r.P) \ 2), p As Proc = Nothing
                            ' A batch that only names a procedure runs it, as SQL Server does.
                            Dim m = Regex.Match(text, "^\s*(?:EXEC(?:UTE)?\s+)?([\w.\[\]]+)\s*;?\s*$", RegexOptions.IgnoreCase)
                            If m.Success AndAlso Cat.Procs.TryGetValue(Sql.ProcName(m.Groups(1).Value), p) Then
                                o.Done(&HFD, If(Execute(p.Body, p.Params.ToDictionary(Function(d) d.Name, Function(d) d.Default, StringComparer.OrdinalIgnoreCase), o, True), 0, 2), 0, 0)
                            Else
                                o.Done(&HFD, If(Execute(Sql.Parse(Variables.Expand(Db, text, New Dictionary(Of String, Object))), New Dictionary(Of String, Object), o, False), 0, 2), 0, 0)
                            End If
                        Case 3 : Rpc(r, o)
                        Case 14 : TranRequest(r, o)
                        ' An attention signal only gets its acknowledgement here, because each
                        ' batch has already run to completion before the next message is read, so
                        ' unlike SQL Server nothing is cancelled.
                        Case 6 : o.Done(&HFD, &H20, 0, 0)
                        Case Else : Exit Do
                    End Select
                Catch ex As Exception When type <> 18 AndAlso type <> 16
                    ' Any failure in a batch or RPC goes out as error number 50000 with the SQLite
                    ' message, where SQL Server would send its own error number, state and text.
                    Fail(o, 50000, ex.Message) : o.Done(&HFD, 2, 0, 0)
                End Try
                TdsOut.Send(S, 4, o.M.ToArray(), PacketSize)
            Loop
        Catch ex As Exception ' the client went away or sent what TDS does not allow: drop the connection
        Finally
            Rollback()
            Db?.Dispose()
            Client.Dispose()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte, first = True
        Do
            If Not Fill(h) Then Return Nothing
            Dim body((CInt(h(2)) << 8 Or h(3)) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function Fill(b As Byte()) As Boolean
        Dim got = 0
        While got < b.Length
            Dim k = S.Read(b, got, b.Length - got)
            If k <= 0 Then Return False
            got += k
        End While
        Return True
    End Function

    Private Sub PreLogin(o As TdsOut)
        ' VERSION 15.0.2000, ENCRYPTION not supported, INSTOPT, MARS off
        Dim opts = {0, 1, 2, 4}, data = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim pos = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            o.U8(opts(i)) : o.U8(pos >> 8) : o.U8(pos) : o.U8(0) : o.U8(data(i).Length)
            pos += data(i).Length
        Next
        o.U8(&HFF)
        For Each d In data
            o.Bytes(d)
        Next
    End Sub

    Private Sub Login(r As TdsIn, o As TdsOut)
        Dim size = BitConverter.ToInt32(r.B, 8)
        If size >= 512 AndAlso size <= 32767 Then PacketSize = size
        ' The user name and password in the login record are never read, so any login is accepted,
        ' while SQL Server checks them and refuses a bad one with error 18456.
        Dim name = Encoding.Unicode.GetString(r.B, BitConverter.ToUInt16(r.B, 68), BitConverter.ToUInt16(r.B, 70) * 2)
        If name = "" Then name = "master"
        Try
            Cat = Catalog.Get(name)
            Db = Cat.Open()
        Catch ex As Exception
            Fail(o, 4060, "Cannot open database """ & name & """ requested by the login. The login failed. " & ex.Message)
            o.Done(&HFD, 2, 0, 0) : Return
        End Try
        o.EnvChange(1, Encoding.Unicode.GetBytes(name), Encoding.Unicode.GetBytes("master"))
        o.EnvChange(7, TdsOut.Collation, {})
        o.EnvChange(4, Encoding.Unicode.GetBytes(PacketSize.ToString()), Encoding.Unicode.GetBytes("4096"))
        Dim ack As New TdsOut
        ' TDS 7.4 is acknowledged whatever version the client's login asked for, whereas SQL
        ' Server answers with the version it negotiated.
        ack.U8(1) : ack.Bytes({&H74, 0, 0, 4}) : ack.BVar("Microsoft SQL Server") : ack.Bytes({15, 0, 7, &HD0})
        o.Token(&HAD, ack)
        o.Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub Rpc(r As TdsIn, o As TdsOut)
        r.SkipHeaders()
        Dim n = r.U16(), name As String
        If n = &HFFFF Then
            Dim id = r.U16()
            ' Of the well-known procedure ids only sp_executesql is run; others such as sp_prepare
            ' or sp_execute end in error 2812 here, though SQL Server runs them.
            name = If(id = 10, "sp_executesql", "procedure #" & id)
        Else
            name = r.Str(n)
        End If
        r.U16() ' option flags
        Dim args As New List(Of Arg)
        While r.P < r.B.Length AndAlso r.B(r.P) <> &HFF AndAlso r.B(r.P) <> &H80
            Dim a As New Arg With {.Name = r.Str(r.U8()).Trim()}
            a.Output = (r.U8() And 1) <> 0
            Dim start = r.P
            a.Value = r.Value()
            a.Raw = r.B.Skip(start).Take(r.P - start).ToArray()
            args.Add(a)
        End While
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), stmts As List(Of Stmt)
        Dim types As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            For Each a In args.Skip(2)
                values(a.Name) = a.Value
            Next
            stmts = Sql.Parse(Variables.Expand(Db, CStr(args(0).Value), values))
            If args.Count > 1 Then
                For Each m As Match In Regex.Matches(CStr(args(1).Value), "(@\w+)\s+(\w+(?:\s*\([^)]*\))?)")
                    types(m.Groups(1).Value) = Col.FromDecl(m.Groups(2).Value)
                Next
            End If
        Else
            Dim p As Proc = Nothing
            If Not Cat.Procs.TryGetValue(Sql.ProcName(name), p) Then
                Fail(o, 2812, "Could not find stored procedure '" & name & "'.")
                o.Done(&HFE, 2, 0, 0) : Return
            End If
            For i = 0 To args.Count - 1
                If args(i).Name = "" AndAlso i < p.Params.Count Then args(i).Name = p.Params(i).Name
                Dim given = args(i).Name
                If Not p.Params.Any(Function(d) d.Name.Equals(given, StringComparison.OrdinalIgnoreCase)) Then ' as SQL Server, which runs nothing
                    Fail(o, If(given = "", 8144, 8145), If(given = "", "Procedure or function " & p.Name & " has too many arguments specified.", given & " is not a parameter for procedure " & p.Name & "."))
                    o.Done(&HFE, 2, 0, 0) : Return
                End If
                values(given) = args(i).Value
            Next
            For Each d In p.Params
                Dim v As Object = Nothing
                If Not d.HasDefault AndAlso Not values.ContainsKey(d.Name) Then
                    Fail(o, 201, "Procedure or function '" & p.Name & "' expects parameter '" & d.Name & "', which was not supplied.")
                    o.Done(&HFE, 2, 0, 0) : Return
                End If
                values(d.Name) = If(values.TryGetValue(d.Name, v), Coerce(v, d.Type), d.Default)
                types(d.Name) = Col.FromDecl(d.Type)
            Next
            stmts = p.Body
        End If
        Dim ok = Execute(stmts, values, o, True, types)
        ' The return status is always 0, unlike SQL Server, which sends the value of the
        ' procedure's RETURN.
        o.U8(&H79) : o.I32(0)
        For i = 0 To args.Count - 1
            If Not args(i).Output Then Continue For
            ' Each output parameter is sent back with the bytes the client passed in, not with a
            ' value set by the procedure as SQL Server would return.
            o.U8(&HAC) : o.U16(i) : o.BVar(args(i).Name) : o.U8(1) : o.I32(0) : o.U16(0) : o.Bytes(args(i).Raw)
        Next
        o.Done(&HFE, If(ok, 0, 2), 0, 0)
    End Sub

    ''' Runs statements, each SELECT giving a result set; on an error sends it and stops (False).
    Private Function Execute(stmts As List(Of Stmt), values As Dictionary(Of String, Object), o As TdsOut, inProc As Boolean, Optional types As Dictionary(Of String, Col) = Nothing) As Boolean
        Dim tok = If(inProc, &HFF, &HFD)
        For Each st In stmts
            Try
                Using cmd = Db.CreateCommand()
                    cmd.CommandText = st.Text
                    cmd.Transaction = Tran
                    For Each p In st.Params
                        Dim v As Object = Nothing
                        cmd.Parameters.AddWithValue(p, If(values.TryGetValue(p, v), ToDb(v), DBNull.Value))
                    Next
                    Using rd = cmd.ExecuteReader()
                        If rd.FieldCount > 0 Then
                            Dim rows = WriteRows(rd, o, New Types(Function(t) Cat.Columns(Db, Tran, t), types).Columns(st.Text))
                            o.Done(tok, &H11, &HC1, rows)
                        Else
                            rd.Close()
                            Dim dml = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, st.Verb)
                            o.Done(tok, If(dml >= 0, &H11, 1), If(dml >= 0, &HC3 + dml, 0), Math.Max(0, rd.RecordsAffected))
                        End If
                    End Using
                End Using
            Catch ex As Exception
                Fail(o, 50000, ex.Message)
                Return False
            End Try
        Next
        Return True
    End Function

    Private Function WriteRows(rd As SqliteDataReader, o As TdsOut, types As List(Of Col)) As Integer
        Dim n = rd.FieldCount, cols(n - 1) As Col, decl(n - 1) As String, rows As New List(Of Object())
        For i = 0 To n - 1
            Try
                decl(i) = rd.GetDataTypeName(i)
            Catch ex As Exception
            End Try
        Next
        While rd.Read()
            Dim v(n - 1) As Object
            rd.GetValues(v)
            rows.Add(v)
        End While
        For i = 0 To n - 1
            ' decltype of a table column, else (expressions: SQLite's own names) the kind of the values
            Dim c = If(Array.IndexOf({"INTEGER", "REAL", "TEXT", "BLOB"}, decl(i)) >= 0, Nothing, Col.FromDecl(decl(i)))
            ' an expression that SQL Server types as an exact number or a bit
            Dim t = If(types IsNot Nothing AndAlso types.Count = n, types(i), Nothing)
            If c Is Nothing AndAlso t IsNot Nothing AndAlso (t.K = Kind.Dec OrElse t.K = Kind.Bit) Then c = New Col With {.K = t.K, .Prec = t.Prec, .Scale = t.Scale}
            If c Is Nothing Then c = Col.FromValues(rows, i, If(decl(i) = "INTEGER", Kind.Int, If(decl(i) = "REAL", Kind.Flt, Kind.Text)))
            Dim conv(rows.Count - 1) As Object
            Try
                For j = 0 To rows.Count - 1
                    conv(j) = c.Conv(rows(j)(i))
                Next
            Catch ex As Exception
                c = New Col With {.K = Kind.Text}
                For j = 0 To rows.Count - 1
                    conv(j) = c.Conv(rows(j)(i))
                Next
            End Try
            For j = 0 To rows.Count - 1
                rows(j)(i) = conv(j)
                If TypeOf conv(j) Is String AndAlso CStr(conv(j)).Length > 4000 Then c.IsMax = True
                If TypeOf conv(j) Is Byte() AndAlso CType(conv(j), Byte()).Length > 8000 Then c.IsMax = True
            Next
            Dim name = rd.GetName(i)
            ' A column name with other characters, such as a dot, a dash or brackets, is sent
            ' empty, while SQL Server sends any name or alias as given.
            c.Name = If(Regex.IsMatch(name, "^[\p{L}\p{N}_][\p{L}\p{N}_ ]*$"), name, "")
            cols(i) = c
        Next
        o.U8(&H81) : o.U16(n)
        For Each c In cols
            c.Meta(o)
        Next
        For Each row In rows
            o.U8(&HD1)
            For i = 0 To n - 1
                cols(i).Value(o, row(i))
            Next
        Next
        Return rows.Count
    End Function

    Private Sub TranRequest(r As TdsIn, o As TdsOut)
        r.SkipHeaders()
        Select Case r.U16()
            Case 5 ' begin
                If Tran Is Nothing Then Tran = Db.BeginTransaction()
                TranId = Interlocked.Increment(NextTran)
                o.EnvChange(8, BitConverter.GetBytes(TranId), {})
            Case 7 ' commit
                Try
                    Tran?.Commit()
                Finally
                    Tran?.Dispose() : Tran = Nothing
                End Try
                o.EnvChange(9, {}, BitConverter.GetBytes(TranId))
            Case 8 ' rollback
                Rollback()
                o.EnvChange(10, {}, BitConverter.GetBytes(TranId))
        End Select
        o.Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub Rollback()
        If Tran Is Nothing Then Return
        Try
            Tran.Rollback()
        Catch ex As Exception
        End Try
        Tran.Dispose() : Tran = Nothing
    End Sub

    Private Sub Fail(o As TdsOut, number As Integer, msg As String)
        Console.Error.WriteLine(If(Cat?.Name, "") & ": " & msg)
        o.Error(number, msg)
    End Sub

    ''' A parameter value as SQLite keeps it (dates as ISO text, bits as 0/1).
    Shared Function ToDb(v As Object) As Object
        If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then
            Dim d = CDec(v)
            Return If(d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 1000000000000000000D, CObj(CLng(d)), CDbl(d))
        End If
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is TimeSpan Then Return New DateTime(CType(v, TimeSpan).Ticks).ToString("HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
        Return v
    End Function

    ''' The value converted to a procedure parameter's declared type, as SQL Server does.
    Shared Function Coerce(v As Object, type As String) As Object
        Dim c = Col.FromDecl(type)
        If c Is Nothing OrElse v Is DBNull.Value Then Return v
        Try
            Dim x = c.Conv(ToDb(v))
            Return If(c.K = Kind.Date, CDate(x).Date, x)
        Catch ex As Exception
            Return v
        End Try
    End Function
End Class
