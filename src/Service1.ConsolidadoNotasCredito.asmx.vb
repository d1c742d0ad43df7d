' Exposes three web methods on Service1 that run stored procedures in the back-office SQL database
' for a credit note, identified by note number, cash register code and opening code. One returns
' the note's header and line tables. One reports whether a matching note exists for a branch. One
' runs an update procedure and reports whether any row changed. Each method builds its own
' connection from NORVALOR_BACKOFICE_ConnectionString and keeps no shared state, so they can be
' called in any order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Security.Cryptography
Imports System.Web
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols.SoapHttpClientProtocol
Imports System.Web.Script.Serialization
Imports System.IO.Compression
Imports SAPbobsCOM

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region ".DECLARACIONES GLOBALES."

#End Region

#Region ".FUNCIONES.CONSOLIDADO."

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasNCreditoByCodigoConsolidado(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As Data.DataSet
        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim command2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataSet

        connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_NOTACREDITO_SelectConsolidado"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        da.SelectCommand = command
        ' Fill opens and closes a closed connection itself, so no explicit Open is needed. The
        ' procedure must return at least two result sets, or the renaming below throws.
        da.Fill(dt)
        ' Naming the tables HDR and LINE lets callers look them up by name. Indexes 0 and 1 follow
        ' the order in which the procedure emits its result sets.
        dt.Tables(0).TableName = "HDR"
        dt.Tables(1).TableName = "LINE"
        command.Connection.Close()
        command.Connection.Dispose()
        Return dt
    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    Public Function GetNCExisteConsolidado(ByVal NC As String, ByVal Caja As String, ByVal CodApertura As String, ByVal Sucursal As String) As Boolean
        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataSet

        connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_NCHDR_Existe_Consolidado"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumNC", SqlDbType.NVarChar).Value = NC
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        command.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = Sucursal

        da.SelectCommand = command
        da.Fill(dt)
        command.Connection.Close()
        command.Connection.Dispose()
        ' Existence is decided only by the first result set having at least one row. A call that
        ' returns no result set at all also yields False.
        If dt.Tables.Count > 0 Then
            If dt.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False

        End If

    End Function

    <WebMethod(Description:="Actualiza status de envio al consolidado")> _
    Public Function UpdateNCEnviadoASAPConsolidado(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Try
            connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.CommandText = "NORVALOR_UpdateNCEnviadoASAPConsolidado"
            command.CommandType = CommandType.StoredProcedure

            command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            command.Connection.Open()
            ' ExecuteNonQuery returns the number of affected rows, so a call that matches no row
            ' yields "UNSUCCESSFULL".
            If command.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Exceptions are not passed to the caller. The exception message is returned in place
            ' of the status string, so callers must compare the result exactly against
            ' "SUCCESSFULL".
            Return ex.Message
        Finally
            ' The Finally block closes and disposes the connection on the success, failure and
            ' exception paths.
            connection.Close()
            connection.Dispose()
        End Try

    End Function


#End Region

End Class
