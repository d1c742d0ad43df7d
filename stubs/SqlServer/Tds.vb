' SQL Server stand-in of WSPOS for tests and local runs: the TDS wire format it speaks
' (reading request messages and parameter values, writing tokens and typed columns).

''' Reads one request message (all its packets joined).
Class TdsIn
    Public B As Byte(), P As Integer

    Sub New(b As Byte())
        Me.B = b
    End Sub

    Function U8() As Integer
        P += 1 : Return B(P - 1)
    End Function
    Function U16() As Integer
        P += 2 : Return BitConverter.ToUInt16(B, P - 2)
    End Function
    Function S16() As Long
        P += 2 : Return BitConverter.ToInt16(B, P - 2)
    End Function
    Function I32() As Integer
        P += 4 : Return BitConverter.ToInt32(B, P - 4)
    End Function
    Function I64() As Long
        P += 8 : Return BitConverter.ToInt64(B, P - 8)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(B, P, r, 0, n) : P += n
        Return r
    End Function
    Function Str(chars As Integer) As String
        P += chars * 2 : Return Encoding.Unicode.GetString(B, P - chars * 2, chars * 2)
    End Function
    Function UInt(n As Integer) As Long ' little-endian unsigned integer of n bytes
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or B(P + i)
        Next
        P += n : Return v
    End Function
    Sub SkipHeaders()
        Dim total = I32() : P += total - 4
    End Sub

    ''' Reads a TYPE_INFO and the value after it (an RPC parameter); DBNull for null.
    Function Value() As Object
        Dim t = U8()
        Select Case t
            Case &H30 : Return CLng(U8())
            Case &H32 : Return U8() <> 0
            Case &H34 : Return S16()
            Case &H38 : Return CLng(I32())
            Case &H7F : Return I64()
            Case &H3B : P += 4 : Return CDbl(BitConverter.ToSingle(B, P - 4))
            Case &H3E : P += 8 : Return BitConverter.ToDouble(B, P - 8)
            Case &H3C, &H7A : Return Fixed(&H6E, If(t = &H3C, 8, 4))
            Case &H3D, &H3A : Return Fixed(&H6F, If(t = &H3D, 8, 4))
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F
                U8() : Dim n = U8()
                Return If(n = 0, DBNull.Value, Fixed(t, n))
            Case &H37, &H3F, &H6A, &H6C
                U8() : U8() : Dim scale = U8(), n = U8()
                If n = 0 Then Return DBNull.Value
                Dim neg = U8() = 0, m(15) As Byte
                Array.Copy(B, P, m, 0, n - 1) : P += n - 1
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), neg, CByte(scale))
            Case &H28
                If U8() = 0 Then Return DBNull.Value
                Return New DateTime(1, 1, 1).AddDays(UInt(3))
            Case &H29, &H2A, &H2B
                Dim scale = U8(), n = U8()
                If n = 0 Then Return DBNull.Value
                Dim tn = If(t = &H29, n, If(t = &H2A, n - 3, n - 5))
                Dim time = TimeSpan.FromTicks(UInt(tn) * CLng(10 ^ (7 - scale)))
                If t = &H29 Then Return time
                Dim d = New DateTime(1, 1, 1).AddDays(UInt(3)).Add(time)
                If t = &H2B Then d = d.AddMinutes(S16())
                Return d
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF
                Dim max = U16(), cp = 0
                If t <> &HA5 AndAlso t <> &HAD Then cp = CodePage(Bytes(5))
                Dim data As Byte()
                If max = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                Return Decode(data, t, cp)
            Case &H22, &H23, &H63
                I32() : Dim cp = If(t = &H22, 0, CodePage(Bytes(5)))
                Dim n = I32()
                Return Decode(If(n = -1, Nothing, Bytes(n)), t, cp)
        End Select
        ' Types outside this list, such as sql_variant, xml or table-valued parameters, fail the
        ' whole request here, though SQL Server accepts them.
        Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported")
    End Function

    Private Function Fixed(t As Integer, n As Integer) As Object
        Select Case t
            Case &H24 : Return New Guid(Bytes(16))
            Case &H26 : Return If(n = 1, CLng(U8()), If(n = 2, S16(), If(n = 4, CLng(I32()), I64())))
            Case &H68 : Return U8() <> 0
            Case &H6D
                If n = 4 Then P += 4 : Return CDbl(BitConverter.ToSingle(B, P - 4))
                P += 8 : Return BitConverter.ToDouble(B, P - 8)
            Case &H6E
                If n = 4 Then Return CDec(I32()) / 10000D
                Dim hi As Long = I32(), lo As Long = CUInt(I32() And &HFFFFFFFFL)
                Return CDec((hi << 32) Or lo) / 10000D
            Case Else ' &H6F datetime
                If n = 4 Then
                    Dim days = UInt(2), mins = UInt(2)
                    Return New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)
                End If
                Dim dd = I32(), ticks = UInt(4)
                Return New DateTime(1900, 1, 1).AddDays(dd).AddMilliseconds(Math.Round(ticks * 10 / 3.0))
        End Select
    End Function

    Private Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(B, P, n) : P += n
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function CodePage(coll As Byte()) As Integer
        Return If(coll(4) = 0 AndAlso (coll(0) Or (coll(1) << 8)) <> &H409, 0, 1252)
    End Function

    Private Shared Function Decode(data As Byte(), t As Integer, cp As Integer) As Object
        If data Is Nothing Then Return DBNull.Value
        If t = &HA5 OrElse t = &HAD OrElse t = &H22 Then Return data
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(data)
        ' Non-Unicode character values are always decoded as Windows-1252, since CodePage's 0 also
        ' ends here as 1252, while SQL Server uses the code page of the collation that was sent.
        Return Encoding.GetEncoding(If(cp = 0, 1252, cp)).GetString(data)
    End Function
End Class

''' Builds a token stream to send back.
Class TdsOut
    Public M As New MemoryStream

    Sub U8(v As Integer)
        M.WriteByte(CByte(v And &HFF))
    End Sub
    Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Sub I32(v As Integer)
        M.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub
    Sub I64(v As Long)
        M.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Sub Bytes(b As Byte())
        M.Write(b, 0, b.Length)
    End Sub
    Sub Str(s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub BVar(s As String)
        U8(s.Length) : Str(s)
    End Sub

    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS

    ''' A token with a 2-byte length: build its body in a new TdsOut.
    Sub Token(type As Integer, body As TdsOut)
        U8(type) : U16(CInt(body.M.Length)) : Bytes(body.M.ToArray())
    End Sub

    Sub EnvChange(type As Integer, newV As Byte(), oldV As Byte())
        Dim b As New TdsOut
        b.U8(type) : b.U8(If(type = 1 OrElse type = 4, newV.Length \ 2, newV.Length)) : b.Bytes(newV)
        b.U8(If(type = 1 OrElse type = 4, oldV.Length \ 2, oldV.Length)) : b.Bytes(oldV)
        Token(&HE3, b)
    End Sub

    Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Sub [Error](number As Integer, msg As String)
        Dim b As New TdsOut
        b.I32(number) : b.U8(1) : b.U8(16)
        b.U16(msg.Length) : b.Str(msg)
        b.BVar("WSPOS") : b.BVar("") : b.I32(1)
        Token(&HAA, b)
    End Sub

    ''' Sends the stream as packets of the given type and size.
    Shared Sub Send(s As Stream, type As Integer, data As Byte(), size As Integer)
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(size - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pk(n + 7) As Byte
            pk(0) = CByte(type) : pk(1) = CByte(If(last, 1, 0))
            pk(2) = CByte((n + 8) >> 8) : pk(3) = CByte((n + 8) And &HFF)
            pk(6) = CByte(id And &HFF)
            Array.Copy(data, pos, pk, 8, n)
            s.Write(pk, 0, pk.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

Enum Kind
    Int
    Big
    Small
    Tiny
    Bit
    Dec
    Flt
    DateTime
    [Date]
    Time
    Guid
    Text
    Bin
End Enum

''' A result column: its TDS type, chosen from the declared SQL type or from the values.
Class Col
    Public Name As String, K As Kind, Prec As Integer = 18, Scale As Integer, IsMax As Boolean

    ''' The kind of a declared type such as "DECIMAL(18,2)"; Nothing when unknown.
    Shared Function FromDecl(decl As String) As Col
        If String.IsNullOrEmpty(decl) Then Return Nothing
        Dim d = decl.ToUpperInvariant(), c As New Col
        Dim m = Regex.Match(d, "[(_]\s*(\d+)\s*(?:[,_]\s*(\d+))?")
        If d.StartsWith("BIGINT") Then
            c.K = Kind.Big
        ElseIf d.StartsWith("SMALLINT") Then
            c.K = Kind.Small
        ElseIf d.StartsWith("TINYINT") Then
            c.K = Kind.Tiny
        ElseIf d.Contains("INT") Then
            c.K = Kind.Int
        ElseIf d.StartsWith("BIT") OrElse d.StartsWith("BOOL") Then
            c.K = Kind.Bit
        ElseIf d.StartsWith("DECIMAL") OrElse d.StartsWith("NUMERIC") Then
            c.K = Kind.Dec
            If m.Success Then
                c.Prec = Math.Min(38, CInt(m.Groups(1).Value))
                c.Scale = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)
            End If
        ElseIf d.Contains("MONEY") Then
            ' MONEY and SMALLMONEY go out as decimal(19,4), not as the money types SQL Server
            ' sends for them.
            c.K = Kind.Dec : c.Prec = 19 : c.Scale = 4
        ElseIf d.StartsWith("FLOAT") OrElse d.StartsWith("REAL") OrElse d.StartsWith("DOUBLE") Then
            ' REAL also goes out as an 8-byte float, whereas SQL Server sends real as a 4-byte
            ' float.
            c.K = Kind.Flt
        ElseIf d.StartsWith("DATETIME") OrElse d.StartsWith("SMALLDATETIME") Then
            ' SMALLDATETIME is sent as the 8-byte datetime, whereas SQL Server uses the 4-byte
            ' smalldatetime form.
            c.K = Kind.DateTime
        ElseIf d.StartsWith("DATE") Then
            c.K = Kind.Date
        ElseIf d.StartsWith("TIME") Then
            c.K = Kind.Time
        ElseIf d.StartsWith("UNIQUEIDENTIFIER") Then
            c.K = Kind.Guid
        ElseIf d.Contains("CHAR") OrElse d.Contains("TEXT") OrElse d.Contains("CLOB") Then
            c.K = Kind.Text
        ElseIf d.Contains("BINARY") OrElse d.Contains("IMAGE") OrElse d.Contains("BLOB") Then
            c.K = Kind.Bin
        Else
            Return Nothing
        End If
        Return c
    End Function

    Shared ReadOnly IsoDate As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}(:\d{2}(\.\d+)?)?)?$")

    ''' The kind of an expression column, from the values SQLite gave.
    Shared Function FromValues(rows As List(Of Object()), i As Integer, Optional none As Kind = Kind.Text) As Col
        Dim c As New Col With {.K = none}
        Dim ints = 0, big = 0, dbl = 0, dates = 0, strs = 0, bins = 0, n = 0
        For Each r In rows
            Dim v = r(i)
            If v Is DBNull.Value Then Continue For
            n += 1
            If TypeOf v Is Long Then
                ints += 1 : If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then big += 1
            ElseIf TypeOf v Is Double Then
                dbl += 1
            ElseIf TypeOf v Is String Then
                strs += 1 : If IsoDate.IsMatch(CStr(v)) Then dates += 1
            Else
                bins += 1
            End If
        Next
        If n = 0 Then Return c
        If ints = n Then c.K = If(big > 0, Kind.Big, Kind.Int)
        If ints + dbl = n AndAlso dbl > 0 Then c.K = Kind.Flt
        If dates = n Then c.K = Kind.DateTime
        If bins = n Then c.K = Kind.Bin
        Return c
    End Function

    ''' Converts a SQLite value to the CLR value sent for this column (throws when it does not fit).
    Function Conv(v As Object) As Object
        If v Is DBNull.Value Then Return v
        Select Case K
            Case Kind.Int : Return CInt(Convert.ToInt64(v, CultureInfo.InvariantCulture))
            Case Kind.Big : Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
            Case Kind.Small : Return CShort(Convert.ToInt64(v, CultureInfo.InvariantCulture))
            Case Kind.Tiny : Return CByte(Convert.ToInt64(v, CultureInfo.InvariantCulture))
            Case Kind.Bit
                If TypeOf v Is String Then Return Boolean.Parse(CStr(v))
                Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
            Case Kind.Dec
                Dim d = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), Scale, MidpointRounding.AwayFromZero)
                Dim whole = Math.Abs(Math.Truncate(d))
                Dim digits = If(whole < 1, 1, CInt(Math.Floor(Math.Log10(CDbl(whole)))) + 1)
                Prec = Math.Max(Prec, Math.Min(38, digits + Scale))
                Return d
            Case Kind.Flt : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Case Kind.DateTime, Kind.Date : Return ParseDate(v)
            Case Kind.Time
                Dim s = CStr(v)
                If s.Length > 8 AndAlso s(2) <> ":"c Then Return ParseDate(v).TimeOfDay
                Return TimeSpan.Parse(s, CultureInfo.InvariantCulture)
            Case Kind.Guid : Return If(TypeOf v Is Byte(), New Guid(CType(v, Byte())), Guid.Parse(CStr(v)))
            Case Kind.Bin : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture)))
            Case Else : Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Select
    End Function

    Shared Function ParseDate(v As Object) As DateTime
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return New DateTime(1900, 1, 1).AddDays(CDbl(v))
        Dim s = CStr(v).Trim()
        If s.Length = 8 AndAlso IsNumeric(s) Then Return DateTime.ParseExact(s, "yyyyMMdd", CultureInfo.InvariantCulture)
        Return DateTime.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Private Function DecBytes() As Integer
        Return If(Prec <= 9, 4, If(Prec <= 19, 8, If(Prec <= 28, 12, 16)))
    End Function

    ''' <summary>
    ''' Every column is announced as nullable, including NOT NULL and identity table columns, which
    ''' SQL Server flags as such.
    ''' </summary>
    Sub Meta(o As TdsOut)
        o.I32(0) : o.U16(1) ' user type, flags: nullable
        Select Case K
            Case Kind.Int, Kind.Big, Kind.Small, Kind.Tiny
                o.U8(&H26) : o.U8(If(K = Kind.Int, 4, If(K = Kind.Big, 8, If(K = Kind.Small, 2, 1))))
            Case Kind.Bit : o.U8(&H68) : o.U8(1)
            Case Kind.Dec : o.U8(&H6A) : o.U8(DecBytes() + 1) : o.U8(Prec) : o.U8(Scale)
            Case Kind.Flt : o.U8(&H6D) : o.U8(8)
            Case Kind.DateTime : o.U8(&H6F) : o.U8(8)
            Case Kind.Date : o.U8(&H28)
            Case Kind.Time : o.U8(&H29) : o.U8(7)
            Case Kind.Guid : o.U8(&H24) : o.U8(16)
            Case Kind.Bin : o.U8(&HA5) : o.U16(If(IsMax, &HFFFF, 8000))
            Case Else : o.U8(&HE7) : o.U16(If(IsMax, &HFFFF, 8000)) : o.Bytes(TdsOut.Collation)
        End Select
        o.BVar(Name)
    End Sub

    Sub Value(o As TdsOut, v As Object)
        Dim isNull = v Is DBNull.Value
        Select Case K
            Case Kind.Int, Kind.Big, Kind.Small, Kind.Tiny
                If isNull Then o.U8(0) : Return
                Dim n = If(K = Kind.Int, 4, If(K = Kind.Big, 8, If(K = Kind.Small, 2, 1)))
                o.U8(n) : o.M.Write(BitConverter.GetBytes(Convert.ToInt64(v)), 0, n)
            Case Kind.Bit
                If isNull Then o.U8(0) Else o.U8(1) : o.U8(If(CBool(v), 1, 0))
            Case Kind.Dec
                If isNull Then o.U8(0) : Return
                Dim d = CDec(v), n = DecBytes(), bits = Decimal.GetBits(d)
                Dim mag = (New Numerics.BigInteger(bits(2) And &HFFFFFFFFL) << 64) + (New Numerics.BigInteger(bits(1) And &HFFFFFFFFL) << 32) + (bits(0) And &HFFFFFFFFL)
                mag *= Numerics.BigInteger.Pow(10, Math.Max(0, Scale - ((bits(3) >> 16) And &HFF)))
                Dim mb = mag.ToByteArray(isUnsigned:=True, isBigEndian:=False)
                o.U8(n + 1) : o.U8(If(d < 0, 0, 1)) : o.Bytes(mb) : o.Bytes(New Byte(n - mb.Length - 1) {})
            Case Kind.Flt
                If isNull Then o.U8(0) Else o.U8(8) : o.M.Write(BitConverter.GetBytes(CDbl(v)), 0, 8)
            Case Kind.DateTime
                If isNull Then o.U8(0) : Return
                Dim d = CDate(v), base = New DateTime(1900, 1, 1)
                o.U8(8) : o.I32(CInt((d.Date - base).TotalDays))
                o.I32(Math.Min(25919999, CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))))
            Case Kind.Date
                If isNull Then o.U8(0) : Return
                Dim days = CInt((CDate(v).Date - New DateTime(1, 1, 1)).TotalDays)
                o.U8(3) : o.M.Write(BitConverter.GetBytes(days), 0, 3)
            Case Kind.Time
                If isNull Then o.U8(0) Else o.U8(5) : o.M.Write(BitConverter.GetBytes(CType(v, TimeSpan).Ticks), 0, 5)
            Case Kind.Guid
                If isNull Then o.U8(0) Else o.U8(16) : o.Bytes(CType(v, Guid).ToByteArray())
            Case Else
                Dim b As Byte() = If(isNull, Nothing, If(K = Kind.Bin, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v))))
                If IsMax Then
                    If b Is Nothing Then o.I64(-1) : Return
                    o.I64(b.Length)
                    If b.Length > 0 Then o.I32(b.Length) : o.Bytes(b)
                    o.I32(0)
                ElseIf b Is Nothing Then
                    o.U16(&HFFFF)
                Else
                    o.U16(b.Length) : o.Bytes(b)
                End If
        End Select
    End Sub
End Class
