' Exposes SOAP web methods for stand-alone X cash closings, each backed by one stored procedure on
' the back-office connection string. One method returns every row that its select procedure
' yields. One method checks whether a closing exists for a given closing number, register and
' opening. One method runs an update procedure and reports whether any row changed. Each call
' builds and releases its own connection and command, so the methods share no state and may be
' called in any order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.EnterpriseServices
Imports System.Data
Imports System.Data.SqlClient
Imports System.xml.serialization
Imports System.io

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Métodos Cierre X OffLine"
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateCierreDeCajaEnviadoStandAlone(ByVal NroCierre As String _
                                                        , ByVal CodCaja As String _
                                                        , ByVal CodApertura As String) As String
        Dim sqlConn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Try
            sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlCmd.Connection = sqlConn
            sqlCmd.CommandText = "NORVALOR_UpdateCierreDeCajaEnviadoStandAlone"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = NroCierre
            sqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            sqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            sqlCmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, and any positive count is treated as
            ' success. If the procedure suppresses row counts, the call returns -1 and this
            ' reports UNSUCCESSFULL.
            If sqlCmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors come back as the exception text in place of a SOAP fault, so callers must
            ' compare the result against "SUCCESSFULL" rather than expect an exception.
            Return ex.Message
        Finally
            ' Runs on every path, including both early returns and the catch.
            sqlConn.Close()
            sqlConn.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetCierreXStandAlone() As DataSet
        Dim sqlConn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Dim sqlCmdDetFac As New SqlCommand
        Dim dap As New SqlDataAdapter
        Dim dsResultado As New DataSet
        sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = sqlConn
        sqlCmd.CommandText = "sp_NORVALOR_CIERRE_X_SelectRow_StandAlone"
        sqlCmd.CommandType = CommandType.StoredProcedure
        dap.SelectCommand = sqlCmd
        ' Fill opens the closed connection itself and closes it again, so no explicit Open is
        ' needed here.
        dap.Fill(dsResultado)
        sqlCmd.Connection.Close()
        sqlCmd.Connection.Dispose()
        Return dsResultado
    End Function

    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")> _
    Public Function GetCierreXExisteStandAlone(ByVal NcorteX As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean
        Dim sqlConn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Dim dap As New SqlDataAdapter
        Dim dsResultado As New DataSet
        sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlCmd.Connection = sqlConn
        sqlCmd.CommandText = "sp_NORVALOR_CIERRE_X_Existe_StandAlone"
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.Parameters.Add("@NcorteX", SqlDbType.NVarChar).Value = NcorteX
        sqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        sqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        dap.SelectCommand = sqlCmd
        dap.Fill(dsResultado)
        sqlCmd.Connection.Close()
        sqlCmd.Connection.Dispose()
        ' Both a result with no tables and an empty first table count as not found. Only the
        ' presence of a row matters, not its contents.
        If dsResultado.Tables.Count > 0 Then
            If dsResultado.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

End Class
