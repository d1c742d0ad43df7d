' Web methods that move point-of-sale records into the back-office database by calling stored
' procedures, each method opening its own connection from NORVALOR_BACKOFICE_ConnectionString.
' There are three groups: a vault pass (a header plus its lines), clients, and cash-closing
' summaries. The Get methods return whatever the listing procedures produce. The Update methods
' take one key and report whether any row changed. The Create methods read only the first row of
' table 0, plus every row of table 1 for the vault pass. Create methods signal failure by
' throwing, while Update methods return the error text as their result.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.HttpContext
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Writes one vault pass as a BOVEDAHDR header and its BOVEDALINE rows in a single transaction,
    ''' so the header and lines are either all committed or none are. It expects Tables(0) to hold
    ''' the header in row 0 and Tables(1) to hold the lines.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")>
    Public Function CreateUpdatePaseBovedaTransStandAlone(ByVal Recibo As DataSet) As String
        ' Holds the stage that was running when an error occurred, and is appended to the rethrown
        ' message. An error before it is first set adds nothing, because concatenating a Nothing
        ' string yields empty text.
        Dim tabla As String
        Try
            Using SQLConn As New SqlConnection
            Dim SQLCmd As New SqlCommand
            SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            tabla = "BOVEDAHDR"
            SQLCmd.Connection = SQLConn
            SQLCmd.Connection.Open()
            ' The header insert and every line insert run under this one transaction, and Commit
            ' is reached only after the last line. There is no explicit rollback. If any insert
            ' throws, the Using block disposes the connection before Commit, and the uncommitted
            ' work is discarded with it.
            SQLCmd.Transaction = SQLConn.BeginTransaction()

            SQLCmd.Parameters.Add("@NroPase", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Fecha", SqlDbType.DateTime)
            SQLCmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@RecibidoPor", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Contabilizado", SqlDbType.Bit)
            SQLCmd.Parameters.Add("@Rechazado", SqlDbType.Bit)
            SQLCmd.Parameters.Add("@FechaContabilizado", SqlDbType.DateTime)
            SQLCmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Comentario1", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NombreBoveda", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Principal", SqlDbType.Bit)
            SQLCmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CorteX", SqlDbType.Bit)

            ' Only row 0 of Tables(0) is read, and any further rows are ignored. An empty table
            ' throws here and is reported with "BOVEDAHDR". DBNull cell values pass straight
            ' through and reach the procedure as SQL NULL.
            SQLCmd.Parameters("@NroPase").Value = Recibo.Tables(0).Rows(0)("NroPase")
            SQLCmd.Parameters("@CodApertura").Value = Recibo.Tables(0).Rows(0)("CodApertura")
            SQLCmd.Parameters("@CodCaja").Value = Recibo.Tables(0).Rows(0)("CodCaja")
            SQLCmd.Parameters("@NomCaja").Value = Recibo.Tables(0).Rows(0)("NomCaja")
            SQLCmd.Parameters("@Fecha").Value = Recibo.Tables(0).Rows(0)("Fecha")
            SQLCmd.Parameters("@Monto").Value = Recibo.Tables(0).Rows(0)("Monto")
            SQLCmd.Parameters("@Usuario").Value = Recibo.Tables(0).Rows(0)("Usuario")
            SQLCmd.Parameters("@AprobadoPor").Value = Recibo.Tables(0).Rows(0)("AprobadoPor")
            SQLCmd.Parameters("@RecibidoPor").Value = Recibo.Tables(0).Rows(0)("RecibidoPor")
            SQLCmd.Parameters("@Contabilizado").Value = Recibo.Tables(0).Rows(0)("Contabilizado")
            SQLCmd.Parameters("@Rechazado").Value = Recibo.Tables(0).Rows(0)("Rechazado")
            SQLCmd.Parameters("@FechaContabilizado").Value = Recibo.Tables(0).Rows(0)("FechaContabilizado")
            SQLCmd.Parameters("@Comentario").Value = Recibo.Tables(0).Rows(0)("Comentario")
            SQLCmd.Parameters("@Comentario1").Value = Recibo.Tables(0).Rows(0)("Comentario1")
            SQLCmd.Parameters("@CodBovedaPrincipal").Value = Recibo.Tables(0).Rows(0)("CodBovedaPrincipal")
            SQLCmd.Parameters("@NombreBoveda").Value = Recibo.Tables(0).Rows(0)("NombreBoveda")
            SQLCmd.Parameters("@Principal").Value = Recibo.Tables(0).Rows(0)("Principal")
            SQLCmd.Parameters("@TasaUSD").Value = Recibo.Tables(0).Rows(0)("TasaUSD")
            SQLCmd.Parameters("@TasaEUR").Value = Recibo.Tables(0).Rows(0)("TasaEUR")
            SQLCmd.Parameters("@TasaCOP").Value = Recibo.Tables(0).Rows(0)("TasaCOP")
            SQLCmd.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(0).Rows(0)("CodigoVendedorPOS")
            SQLCmd.Parameters("@NombreVendedorPOS").Value = Recibo.Tables(0).Rows(0)("NombreVendedorPOS")
            SQLCmd.Parameters("@NCorteX").Value = Recibo.Tables(0).Rows(0)("NCorteX")
            SQLCmd.Parameters("@CorteX").Value = Recibo.Tables(0).Rows(0)("CorteX")

            SQLCmd.CommandType = Data.CommandType.StoredProcedure
            SQLCmd.CommandText = "NORVALOR_INSERTAR_BOVEDAHDR_STANDALONE"
            SQLCmd.ExecuteNonQuery()
            ' Clearing is required because the line procedure takes a different parameter set. It
            ' adds @NroLinea, @TipoMoneda and @Tipo_Pase and drops header-only fields such as
            ' @Usuario and @Rechazado. Leftover header parameters would be sent to it.
            SQLCmd.Parameters.Clear()

            ' The line parameters are declared once, outside the loop, and each iteration only
            ' overwrites their values, so every execution sends the same set.
            SQLCmd.Parameters.Add("@NroPase", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NroLinea", SqlDbType.Int)
            SQLCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Fecha", SqlDbType.DateTime)
            SQLCmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Tipo_Pase", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CodBovedaPrincipal", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NombreBoveda", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Principal", SqlDbType.Bit)
            SQLCmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CorteX", SqlDbType.Bit)

            ' From here on, any failure is reported with "BOVEDALINE", which separates a line
            ' failure from a header failure.
            tabla = "BOVEDALINE"
            SQLCmd.CommandText = "NORVALOR_INSERTAR_BOVEDALINE_STANDALONE"
            ' Runs one ExecuteNonQuery per line row. For example, three rows give three line calls
            ' plus the header call, four executions under one transaction. With zero rows the loop
            ' body never runs and only the header is committed.
            For i As Integer = 0 To Recibo.Tables(1).Rows.Count - 1 Step 1

                SQLCmd.Parameters("@NroPase").Value = Recibo.Tables(1).Rows(i)("NroPase")
                SQLCmd.Parameters("@NroLinea").Value = Recibo.Tables(1).Rows(i)("NroLinea")
                SQLCmd.Parameters("@CodApertura").Value = Recibo.Tables(1).Rows(i)("CodApertura")
                SQLCmd.Parameters("@CodCaja").Value = Recibo.Tables(1).Rows(i)("CodCaja")
                SQLCmd.Parameters("@NomCaja").Value = Recibo.Tables(1).Rows(i)("NomCaja")
                SQLCmd.Parameters("@Fecha").Value = Recibo.Tables(1).Rows(i)("Fecha")
                SQLCmd.Parameters("@TipoMoneda").Value = Recibo.Tables(1).Rows(i)("TipoMoneda")
                SQLCmd.Parameters("@Monto").Value = Recibo.Tables(1).Rows(i)("Monto")
                SQLCmd.Parameters("@Comentario").Value = Recibo.Tables(1).Rows(i)("Comentario")
                SQLCmd.Parameters("@Tipo_Pase").Value = Recibo.Tables(1).Rows(i)("Tipo_Pase")
                SQLCmd.Parameters("@CodBovedaPrincipal").Value = Recibo.Tables(1).Rows(i)("CodBovedaPrincipal")
                SQLCmd.Parameters("@NombreBoveda").Value = Recibo.Tables(1).Rows(i)("NombreBoveda")
                SQLCmd.Parameters("@Principal").Value = Recibo.Tables(1).Rows(i)("Principal")
                SQLCmd.Parameters("@TasaUSD").Value = Recibo.Tables(1).Rows(i)("TasaUSD")
                SQLCmd.Parameters("@TasaEUR").Value = Recibo.Tables(1).Rows(i)("TasaEUR")
                SQLCmd.Parameters("@TasaCOP").Value = Recibo.Tables(1).Rows(i)("TasaCOP")
                SQLCmd.Parameters("@CodigoVendedorPOS").Value = Recibo.Tables(1).Rows(i)("CodigoVendedorPOS")
                SQLCmd.Parameters("@NombreVendedorPOS").Value = Recibo.Tables(1).Rows(i)("NombreVendedorPOS")
                SQLCmd.Parameters("@NCorteX").Value = Recibo.Tables(1).Rows(i)("NCorteX")
                SQLCmd.Parameters("@CorteX").Value = Recibo.Tables(1).Rows(i)("CorteX")


                SQLCmd.ExecuteNonQuery()

            Next
            SQLCmd.Parameters.Clear()
            SQLCmd.Transaction.Commit()
            ' The return value is produced after the commit. Leaving the Using block then disposes
            ' the connection.
            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception
            ' Err.Description holds the message of the exception just caught. For example, a
            ' failing line insert reaches the caller as that message followed by " BOVEDALINE".
            Throw New Exception(Err.Description & " " & tabla)
        End Try
    End Function

    <WebMethod(Description:="Devuelve Dataset con los Cliente por integrar al servidor central")>
    Public Function GetClienteStandAlone() As DataSet
        ' Lists the clients returned by sp_NORVALOR_CLIENTE_StandAlone. The connection is never
        ' opened here. Fill opens it itself, runs the procedure and closes it again, and each
        ' result set the procedure returns becomes one table in Ds.
        Dim SQLConn As New SqlConnection
        Dim SQLCmd As New SqlCommand
        Dim SQLCmd2 As New SqlCommand
        Dim SQLAdaptador As New SqlDataAdapter
        Dim Ds As New DataSet

        SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLCmd.Connection = SQLConn
        SQLCmd.CommandText = "sp_NORVALOR_CLIENTE_StandAlone"
        SQLCmd.CommandType = CommandType.StoredProcedure
        SQLAdaptador.SelectCommand = SQLCmd
        SQLAdaptador.Fill(Ds)

        ' By this point Fill has already closed the connection, so Close has no further effect and
        ' Dispose releases it.
        SQLCmd.Connection.Close()
        SQLCmd.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Calls a procedure that marks one client, identified by CodCliente, as sent.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del Cliente")>
    Public Function UpdateClienteEnviadoStandAlone(ByVal CodCliente As String) As String
        Dim Conn As New SqlConnection
        Dim SQLCmd As New SqlCommand
        Try
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SQLCmd.Connection = Conn
            SQLCmd.CommandText = "NORVALOR_UpdateClienteEnviadoStandAlone"
            SQLCmd.CommandType = CommandType.StoredProcedure
            SQLCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

            SQLCmd.Connection.Open()

            ' Success depends on the affected-row count reported by ExecuteNonQuery. If the
            ' procedure changes no row, or suppresses row counts (in which case the call returns
            ' -1), the result is UNSUCCESSFULL.
            If SQLCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If


        Catch ex As Exception
            ' Errors are not rethrown. The caller receives the exception message as the result, so
            ' any value other than SUCCESSFULL has to be treated as a failure.
            Return ex.Message
        Finally
            ' Finally runs on every path, including the Return statements inside Try, so the
            ' connection is disposed after either result or an error.
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one client through a single procedure call, so no transaction is opened. Only row 0
    ''' of Tables(0) is read, and its column names must match those used below, or the indexer
    ''' throws.
    ''' </summary>
    <WebMethod(Description:="Crea el Cliente en el servidor central de POS")>
    Public Function CreateUpdateClienteStandAlone(ByVal DatosCliente As DataSet) As String
        Try
            Using SQLConn As New SqlConnection
            Dim SQLCmd As New SqlCommand

            SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SQLCmd.Connection = SQLConn
            SQLCmd.Connection.Open()
            SQLCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@RifCliente", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Telefono1", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Correo", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Estatus", SqlDbType.Bit)
            ' This is typed Date rather than DateTime, so any time of day in FechaUltimaTrans is
            ' dropped. The creation and modification stamps further down keep it.
            SQLCmd.Parameters.Add("@FechaUltimaTrans", SqlDbType.Date)
            SQLCmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@CreadoModificado", SqlDbType.Bit)
            SQLCmd.Parameters.Add("@Agente", SqlDbType.NVarChar)

            SQLCmd.Parameters.Add("@CodigoRet", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Tasa", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@CorreoElectronico", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Facebook", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Twitter", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Instagram", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@Contribuyente", SqlDbType.NVarChar)
            SQLCmd.Parameters.Add("@SaldoaFavorBs", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@SaldoaFavorUSD", SqlDbType.Decimal)
            SQLCmd.Parameters.Add("@FechaCreacionCliente", SqlDbType.DateTime)
            SQLCmd.Parameters.Add("@FechaModificacionCliente", SqlDbType.DateTime)

            ' Each value is copied from the row as is, including DBNull, so empty cells arrive at
            ' the procedure as NULL.
            SQLCmd.Parameters("@CodCliente").Value = DatosCliente.Tables(0).Rows(0)("CodCliente")
            SQLCmd.Parameters("@RifCliente").Value = DatosCliente.Tables(0).Rows(0)("RifCliente")
            SQLCmd.Parameters("@NomCliente").Value = DatosCliente.Tables(0).Rows(0)("NomCliente")
            SQLCmd.Parameters("@Telefono").Value = DatosCliente.Tables(0).Rows(0)("Telefono")
            SQLCmd.Parameters("@Telefono1").Value = DatosCliente.Tables(0).Rows(0)("Telefono1")
            SQLCmd.Parameters("@Correo").Value = DatosCliente.Tables(0).Rows(0)("Correo")
            SQLCmd.Parameters("@Direccion").Value = DatosCliente.Tables(0).Rows(0)("Direccion")
            SQLCmd.Parameters("@Estatus").Value = DatosCliente.Tables(0).Rows(0)("Estatus")
            SQLCmd.Parameters("@FechaUltimaTrans").Value = DatosCliente.Tables(0).Rows(0)("FechaUltimaTrans")
            SQLCmd.Parameters("@Error").Value = DatosCliente.Tables(0).Rows(0)("Error")
            SQLCmd.Parameters("@CreadoModificado").Value = DatosCliente.Tables(0).Rows(0)("CreadoModificado")
            SQLCmd.Parameters("@Agente").Value = DatosCliente.Tables(0).Rows(0)("Agente")

            SQLCmd.Parameters("@CodigoRet").Value = DatosCliente.Tables(0).Rows(0)("CodigoRet")
            SQLCmd.Parameters("@NombreRetencion").Value = DatosCliente.Tables(0).Rows(0)("NombreRetencion")
            SQLCmd.Parameters("@Tasa").Value = DatosCliente.Tables(0).Rows(0)("Tasa")
            SQLCmd.Parameters("@CorreoElectronico").Value = DatosCliente.Tables(0).Rows(0)("CorreoElectronico")
            SQLCmd.Parameters("@Facebook").Value = DatosCliente.Tables(0).Rows(0)("Facebook")
            SQLCmd.Parameters("@Twitter").Value = DatosCliente.Tables(0).Rows(0)("Twitter")
            SQLCmd.Parameters("@Instagram").Value = DatosCliente.Tables(0).Rows(0)("Instagram")
            SQLCmd.Parameters("@Contribuyente").Value = DatosCliente.Tables(0).Rows(0)("Contribuyente")
            SQLCmd.Parameters("@SaldoaFavorBs").Value = DatosCliente.Tables(0).Rows(0)("SaldoaFavorBs")
            SQLCmd.Parameters("@SaldoaFavorUSD").Value = DatosCliente.Tables(0).Rows(0)("SaldoaFavorUSD")
            SQLCmd.Parameters("@FechaCreacionCliente").Value = DatosCliente.Tables(0).Rows(0)("FechaCreacionCliente")
            SQLCmd.Parameters("@FechaModificacionCliente").Value = DatosCliente.Tables(0).Rows(0)("FechaModificacionCliente")

            SQLCmd.CommandType = Data.CommandType.StoredProcedure
            SQLCmd.CommandText = "NORVALOR_INSERTAR_CLIENTE_STANDALONE"
            SQLCmd.ExecuteNonQuery()
            ' Clearing the parameters leaves the command empty before it is disposed along with
            ' the Using scope. It has no bearing on the result.
            SQLCmd.Parameters.Clear()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' Failures reach the caller as a new exception carrying only the original message.
            ' Unlike the vault-pass method, no stage name is appended, since there is only one
            ' call.
            Throw New Exception(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Lists the closing summaries returned by sp_NORVALOR_RESUMENCIERRECAJA_StandAlone. As with
    ''' the client listing, Fill opens and closes the connection itself and builds one table per
    ''' result set.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con los Resumen Cierre Caja por integrar al servidor central")>
    Public Function GetResumenCierreCajaStandAlone() As DataSet
        Dim SQLConn As New SqlConnection
        Dim SQLCmd As New SqlCommand
        Dim SQLCmd2 As New SqlCommand
        Dim SQLAdaptador As New SqlDataAdapter
        Dim Ds As New DataSet

        SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLCmd.Connection = SQLConn
        SQLCmd.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_StandAlone"
        SQLCmd.CommandType = CommandType.StoredProcedure
        SQLAdaptador.SelectCommand = SQLCmd
        SQLAdaptador.Fill(Ds)

        SQLCmd.Connection.Close()
        SQLCmd.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Marks one closing summary, identified by NroCierre, as sent. It follows the same result
    ''' rules as the client version: SUCCESSFULL only when at least one row is reported changed,
    ''' otherwise UNSUCCESSFULL or the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza el status de envio del registro del ResumenCierreCaja")>
    Public Function UpdateResumenCierreCajaEnviadoStandAlone(ByVal NroCierre As String) As String
        Dim Conn As New SqlConnection
        Dim SQLCmd As New SqlCommand
        Try
            Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SQLCmd.Connection = Conn
            SQLCmd.CommandText = "NORVALOR_UpdateResumenCierreCajaEnviadoStandAlone"
            SQLCmd.CommandType = CommandType.StoredProcedure
            SQLCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = NroCierre

            SQLCmd.Connection.Open()

            ' A summary that is already marked, or that does not exist, can give zero affected
            ' rows and therefore UNSUCCESSFULL, depending on what the procedure updates.
            If SQLCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If


        Catch ex As Exception
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one closing summary from row 0 of Tables(0) through a single procedure call, without
    ''' a transaction.
    ''' </summary>
    <WebMethod(Description:="Crea el ResumenCierreCaja en el servidor central de POS")>
    Public Function CreateUpdateResumenCierreCajaStandAlone(ByVal DatosResumen As DataSet) As String
        Try
            Using SQLConn As New SqlConnection
            Dim SQLCmd As New SqlCommand

            SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            SQLCmd.Connection = SQLConn
            SQLCmd.Connection.Open()
            ' Each parameter is created and given its value in one statement, so declaration order
            ' and value assignment cannot drift apart.
            SQLCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("NroCierre")
            ' FechaCierre is sent as Date, so any time of day is dropped.
            SQLCmd.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = DatosResumen.Tables(0).Rows(0)("FechaCierre")
            ' The six totals are typed Int. A value in the row that cannot be converted to a
            ' 32-bit integer fails when the command executes, and the message is rethrown without
            ' a stage name.
            SQLCmd.Parameters.Add("@TotalFacturaHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalFacturaHDR")
            SQLCmd.Parameters.Add("@TotalFacturaLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalFacturaLINE")
            SQLCmd.Parameters.Add("@TotalCobroHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalCobroHDR")
            SQLCmd.Parameters.Add("@TotalCobroLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalCobroLINE")
            SQLCmd.Parameters.Add("@TotalNCreditoHDR", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalNCreditoHDR")
            SQLCmd.Parameters.Add("@TotalNCreditoLINE", SqlDbType.Int).Value = DatosResumen.Tables(0).Rows(0)("TotalNCreditoLINE")
            SQLCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("CodCaja")
            SQLCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("CodApertura")
            SQLCmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("IDSucursal")
            SQLCmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = DatosResumen.Tables(0).Rows(0)("Sucursal")
            SQLCmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit).Value = DatosResumen.Tables(0).Rows(0)("EnviadoASAP")

            SQLCmd.CommandType = Data.CommandType.StoredProcedure
            SQLCmd.CommandText = "NORVALOR_INSERTAR_RESUMENCIERRECAJA_STANDALONE"
            SQLCmd.ExecuteNonQuery()
            SQLCmd.Parameters.Clear()
            Return "SUCCESSFULL"
            End Using
        Catch ex As Exception
            ' Like the client insert, this reports failure as a new exception holding only the
            ' original message.
            Throw New Exception(Err.Description)
        End Try
    End Function

End Class
