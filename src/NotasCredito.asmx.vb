' Exposes SOAP web methods that read and update stand-alone credit notes in the back-office SQL
' Server database, each by calling one stored procedure. Every method builds its own connection
' from NORVALOR_BACKOFICE_ConnectionString, so the methods share no state beyond that setting. The
' read methods rely on SqlDataAdapter.Fill to open and close the connection, while the update
' method opens it explicitly. Failures in the read methods propagate as SOAP faults, but the
' update method turns them into a returned string.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports SAPbobsCOM
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports Newtonsoft.Json
Imports System.Linq




Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "StandAlone"

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCHDRStandAlone() As DataSet
        ' Fill runs the parameterless procedure, and each result set becomes a table with its
        ' default name (Table, Table1, and so on).
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_NOTACREDITO_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' The note is identified by the note number together with the till and opening codes, since
    ''' all three are passed to the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasNCreditoByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_NOTACREDITO_SelectStandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd
        da.Fill(ds)
        ' These names follow the order of the procedure's result sets, so callers can read header,
        ' lines and audit by name; if fewer than three sets come back, indexing Tables(2) throws.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "AUDITORIA"
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' The result depends only on whether the procedure returns rows, not on their content.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetNCExisteStandAlone(ByVal NC As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_NCHDR_Existe_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NumNC", SqlDbType.NVarChar).Value = NC
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        ' Returns True only when the first result set has at least one row; no result set or an
        ' empty one both give False.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Marks the identified note as sent and reports the outcome as text rather than throwing.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateNCEnviadoStandAlone(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateNCEnviadoStandAlone"
            cm.CommandType = CommandType.StoredProcedure

            cm.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' ExecuteNonQuery, unlike Fill, needs an already open connection.
            cm.Connection.Open()

            ' If the procedure sets NOCOUNT on, ExecuteNonQuery returns -1, which yields
            ' UNSUCCESSFULL even when the update ran.
            If (cm.ExecuteNonQuery > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Callers must tell an error message apart from the two fixed status strings.
            Return ex.Message
        Finally
            ' Runs on every path, including the Returns inside Try, so the connection is always
            ' released.
            cn.Dispose()
        End Try
    End Function
#End Region


End Class
