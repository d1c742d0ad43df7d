' Exposes four web methods that read and update payment records through stored procedures on the
' NORVALOR_BACKOFICE_ConnectionString database. One returns the pending headers and another
' returns the full record for a given number, cash register and opening. A third reports whether a
' header exists, and the last marks a payment as sent. Each call builds and disposes its own
' connection and command, so the methods share no state besides the connection string.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports System.Web.Script.Services
Imports System.Xml.XPath
Imports Newtonsoft.Json
Imports System.Xml.Serialization

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    <WebMethod(Description:="Devuelve Dataset con los cobros por integrar al servidor central")>
    Public Function GetTablaCobrosHDRStandAlone() As DataSet

        ' No explicit Open is needed because SqlDataAdapter.Fill opens a closed connection and
        ' closes it again afterwards, leaving only the Dispose call to have effect.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim cmdord As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBRO_HDR_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        ' Fill adds one DataTable per result set the procedure returns, with default names Table,
        ' Table1 and so on.
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function


    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Cobros")>
    Public Function GetTablaCobrosByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim cmdord As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBRO_SelectRow_StandAlone"
        cmd.CommandType = CommandType.StoredProcedure

        ' These three values together select one payment, and the same triple is used by the
        ' existence check and the update below.
        cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd
        da.Fill(ds)

        ' Renaming requires the procedure to return at least four result sets in this order; with
        ' fewer, Tables(n) throws and the method ends with an exception.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "DENOMINACIONES_SERIALES"
        ds.Tables(3).TableName = "VUELTOS"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetCobroExisteStandAlone(Cobro As String, Caja As String, CodApertura As String) As Boolean

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_COBROHDR_Existe_StandAlone"

        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = Cobro
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = cmd

        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' True only when the first result set has at least one row, so a procedure that returns no
        ' result set or an empty one both yield False.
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

    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateCobroEnviadoStandAlone(NumCobro As String, CodCaja As String, CodApertura As String) As String


        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_UpdateCobroEnviadoConsolidado"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = NumCobro
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            ' Open is explicit here because ExecuteNonQuery, unlike Fill, needs an already open
            ' connection.
            cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, so zero matching rows gives
            ' "UNSUCCESSFULL". If the procedure sets NOCOUNT ON, the result is -1, which also
            ' gives "UNSUCCESSFULL".
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors come back as message text instead of being thrown, so callers must compare
            ' the result against the two literal values to detect success.
            Return ex.Message
        Finally
            ' Finally runs after either Return, so the connection is closed and disposed on every
            ' path.
            cn.Close()
            cn.Dispose()
        End Try

    End Function

End Class
