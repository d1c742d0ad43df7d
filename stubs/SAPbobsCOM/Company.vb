' Stand-in for SAP Business One's DI API (SAPbobsCOM), used by WSPOS for tests and local runs:
' the company (its connection to the SAP catalog of the SQL Server stand-in, its business objects and
' last error), the base of the line collections, and the recordset.

''' The company database. Connect checks that it answers; each business object then opens its own
''' connection for its work, and reports a refusal through Fail, read back with GetLastError.
Public Class Company
    Public Property Server As String
    Public Property CompanyDB As String
    Public Property DbUserName As String
    Public Property DbPassword As String
    Private IsConnected As Boolean, LastCode As Integer, LastMsg As String = ""

    ''' 0 when the catalog answers, else -1 with the reason in GetLastError.
    Public Function Connect() As Integer
        Try
            Using cn = NewConnection()
                cn.Open()
            End Using
            IsConnected = True
            Return Fail(0, "")
        Catch ex As Exception
            IsConnected = False
            Return Fail(-1, "Failed to connect to the company database: " & ex.Message)
        End Try
    End Function

    Public Sub Disconnect()
        IsConnected = False
    End Sub

    Public Sub GetLastError(ByRef errCode As Integer, ByRef errMsg As String)
        errCode = LastCode
        errMsg = LastMsg
    End Sub

    Public Function GetBusinessObject(ObjectType As BoObjectTypes) As Object
        Select Case ObjectType
            Case BoObjectTypes.oInvoices : Return New Documents(Me, "OINV", "INV1")
            Case BoObjectTypes.oCreditNotes : Return New Documents(Me, "ORIN", "RIN1")
            Case BoObjectTypes.oBusinessPartners : Return New BusinessPartners(Me)
            Case BoObjectTypes.oIncomingPayments : Return New Payments(Me)
            Case BoObjectTypes.oJournalEntries : Return New JournalEntries(Me)
            Case BoObjectTypes.BoRecordset : Return New Recordset(Me)
        End Select
        Throw New ArgumentException("Object type " & ObjectType & " is not supported")
    End Function

    ''' Records the outcome of the last call and returns its code.
    Friend Function Fail(code As Integer, msg As String) As Integer
        LastCode = code
        LastMsg = msg
        Return code
    End Function

    ''' An open connection to the company database.
    Friend Function Open() As SqlConnection
        If Not IsConnected Then Throw New InvalidOperationException("Not connected to the company database")
        Dim cn = NewConnection()
        cn.Open()
        Return cn
    End Function

    Private Function NewConnection() As SqlConnection
        Return New SqlConnection(New SqlConnectionStringBuilder With {.DataSource = If(Server, ""), .InitialCatalog = If(CompanyDB, ""),
                                                                      .UserID = If(DbUserName, ""), .Password = If(DbPassword, "")}.ConnectionString)
    End Function

    ''' The first column of the first row of sql run with @p0, @p1... set to values (Nothing when no row).
    Friend Shared Function Exec(cn As SqlConnection, sql As String, ParamArray values() As Object) As Object
        Using cmd = Command(cn, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Friend Shared Function Query(cn As SqlConnection, sql As String, ParamArray values() As Object) As DataTable
        Dim t As New DataTable
        Using cmd = Command(cn, sql, values), da As New SqlDataAdapter(cmd)
            da.Fill(t)
        End Using
        Return t
    End Function

    ''' An unset string or date goes as NULL.
    Private Shared Function Command(cn As SqlConnection, sql As String, values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, cn)
        For i = 0 To values.Length - 1
            Dim v = values(i)
            If v Is Nothing OrElse (TypeOf v Is Date AndAlso CDate(v) = Date.MinValue) Then v = DBNull.Value
            cmd.Parameters.AddWithValue("@p" & i, v)
        Next
        Return cmd
    End Function

    ''' The one-letter code SAP stores for an enumeration value: codes(value).
    Friend Shared Function Letter(value As Integer, codes As String) As String
        Return codes.Substring(value, 1)
    End Function
End Class

''' A DI API line collection: the object's own properties are its current line; Add keeps that line
''' and starts a blank one after the last.
Public MustInherit Class LinesBase
    Private ReadOnly Kept As New List(Of LinesBase)
    Private Current As Integer

    Public Sub Add()
        Keep()
        Current = Kept.Count
        Load(DirectCast(Activator.CreateInstance(Me.GetType()), LinesBase))
    End Sub

    Friend Sub MoveTo(index As Integer)
        Keep()
        Current = index
        Load(Kept(index))
    End Sub

    ''' Every line in order, the current one included.
    Friend Function All(Of T As LinesBase)() As List(Of T)
        Keep()
        Return Kept.Cast(Of T)().ToList()
    End Function

    Private Sub Keep()
        Dim copy = DirectCast(MemberwiseClone(), LinesBase)
        If Current < Kept.Count Then Kept(Current) = copy Else Kept.Add(copy)
    End Sub

    Private Sub Load(source As LinesBase)
        For Each p In Me.GetType().GetProperties()
            If p.CanWrite Then p.SetValue(Me, p.GetValue(source))
        Next
    End Sub
End Class

''' The rows of a query run on the company database, read at the current row.
Public Class Recordset
    Private ReadOnly Co As Company
    Private Table As DataTable, Row As Integer

    Friend Sub New(co As Company)
        Me.Co = co
        Fields = New Fields(Me)
    End Sub

    Public ReadOnly Property Fields As Fields

    Public Sub DoQuery(QueryStr As String)
        Using cn = Co.Open()
            Table = Company.Query(cn, QueryStr)
        End Using
        Row = 0
    End Sub

    Public Sub MoveFirst()
        Row = 0
    End Sub

    ''' The value of a column (by name or position) at the current row; Nothing past the last row or
    ''' for NULL, which a caller reads as 0 or "" as it does SAP's empty values.
    Friend Function Value(index As Object) As Object
        If Table Is Nothing OrElse Row >= Table.Rows.Count Then Return Nothing
        Dim v = If(TypeOf index Is String, Table.Rows(Row)(CStr(index)), Table.Rows(Row)(CInt(index)))
        Return If(IsDBNull(v), Nothing, v)
    End Function
End Class

Public Class Fields
    Private ReadOnly Rs As Recordset

    Friend Sub New(rs As Recordset)
        Me.Rs = rs
    End Sub

    Public Function Item(Index As Object) As Field
        Return New Field(Rs.Value(Index))
    End Function
End Class

Public Class Field
    Friend Sub New(value As Object)
        Me.Value = value
    End Sub

    Public ReadOnly Property Value As Object
End Class
