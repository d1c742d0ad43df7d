Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.OracleClient
Imports System.Xml.Serialization
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports System.Data

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    '#############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con almacenes aignados a una caja")>
    Public Function GetCierreCajaSelect(ByVal NCierre As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet
        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "sp_NORVALOR_CIERRE_SelectRow"
        objCmd.CommandType = CommandType.StoredProcedure
        ' The NCierre argument is bound to @NroCierre. All three keys go as NVarChar.
        objCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = NCierre
        objCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        objCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        objDat.SelectCommand = objCmd
        ' The first result set is named "Tabla1", so callers can read it as ds.Tables("Tabla1").
        ' Any further result sets are named by the adapter as Tabla11, Tabla12 and so on.
        objDat.Fill(ds, "Tabla1")

        ' Fill has already closed the connection it opened, so these calls only release the
        ' object.
        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function
    '#############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetRetencionesAll() As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet

        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        ' Takes no parameters. The DataSet contains whatever the procedure selects.
        objCmd.CommandText = "sp_NORVALOR_SAPRETENCIONES_SelectAll"
        objCmd.CommandType = CommandType.StoredProcedure

        objDat.SelectCommand = objCmd
        ' With no source table name given, the result sets are named Table, Table1 and so on.
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaComprobanteNew(ByVal NumFactura As String, ByVal Comprobante As String, ByVal Caja As String, ByVal Apertura As String, ByVal FechaCompRet As Date, ByVal FechaRegistroComp As Date) As String

        Dim sqlConn2 As New SqlConnection()
        Dim sqlCmd2 As New SqlCommand()

        Try
            sqlConn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlCmd2.Connection = sqlConn2
            sqlCmd2.CommandText = "NORVALOR_UpdateFacturaRetencionNew"
            sqlCmd2.CommandType = CommandType.StoredProcedure

            sqlCmd2.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            sqlCmd2.Parameters.Add("@Comprobante", SqlDbType.NVarChar).Value = Comprobante
            ' Caja and Apertura are bound to @CodCaja and @CodApertura. Comprobante goes as
            ' NVarChar.
            sqlCmd2.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            sqlCmd2.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Apertura
            ' SqlDbType.Date keeps only the calendar date, so any time of day in FechaCompRet or
            ' FechaRegistroComp is dropped before it reaches the procedure.
            sqlCmd2.Parameters.Add("@FechaCompRet", SqlDbType.Date).Value = FechaCompRet
            sqlCmd2.Parameters.Add("@FechaRegistroComp", SqlDbType.Date).Value = FechaRegistroComp

            sqlCmd2.Connection.Open()

            ' Success needs a positive affected-row count. Zero, or -1 when row counts are
            ' suppressed, gives "UNSUCCESSFULL".
            If sqlCmd2.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            ' Errors come back as the exception message rather than a fault. Any string other than
            ' the two status words therefore signals a database or connection error.
            Return ex.Message
        Finally
            ' Runs on every exit, including the Returns inside the Try, so the connection is
            ' closed and disposed in all three outcomes.
            sqlConn2.Close()
            sqlConn2.Dispose()
        End Try
    End Function
    <WebMethod(Description:="Crea o Actualiza un Clientes")>
    Public Function CreateUpdateCliente(ByVal CodCliente As String, ByVal RifCliente As String, ByVal NomCliente As String, ByVal Telefono As String, ByVal Telefono1 As String, ByVal Correo As String, ByVal Estatus As Boolean, ByVal Direccion As String, ByVal E As String, ByVal CreadoModificado As Boolean, ByVal Agente As String, ByVal CodigoRet As String, ByVal NombreRet As String, ByVal Tasa As Decimal, ByVal correoe As String, ByVal face As String, ByVal twiter As String, ByVal instag As String, ByVal ListaPrecio As String, ByVal DiasCredito As Integer, ByVal LimiteCredito As Decimal) As String

        Dim sqlConn2 As New SqlConnection()
        Dim sqlCmd2 As New SqlCommand()

        Try
            sqlConn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlCmd2.Connection = sqlConn2
            ' Calls the same procedure as CreateUpdateClienteMovil, but here every value passes
            ' through as given. There is no upper-casing and no J/G prefix rule. Status, credit
            ' fields, price list and social handles all come from the caller.
            sqlCmd2.CommandText = "NORVALOR_POS_InsertOrUpdateCliente"
            sqlCmd2.CommandType = CommandType.StoredProcedure

            sqlCmd2.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            sqlCmd2.Parameters.Add("@RifCliente", SqlDbType.NVarChar).Value = RifCliente
            sqlCmd2.Parameters.Add("@NomCliente", SqlDbType.NVarChar).Value = NomCliente
            sqlCmd2.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            sqlCmd2.Parameters.Add("@Telefono1", SqlDbType.NVarChar).Value = Telefono1
            sqlCmd2.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo
            sqlCmd2.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
            sqlCmd2.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion
            sqlCmd2.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            ' CreadoModificado is a Boolean but is bound to NVarChar, so the procedure receives
            ' its text form. @Agente is also sent as NVarChar here, whereas the mobile method
            ' binds it as a bit.
            sqlCmd2.Parameters.Add("@CreadoModificado", SqlDbType.NVarChar).Value = CreadoModificado
            sqlCmd2.Parameters.Add("@Agente", SqlDbType.NVarChar).Value = Agente
            sqlCmd2.Parameters.Add("@CodigoRet", SqlDbType.NVarChar).Value = CodigoRet
            sqlCmd2.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar).Value = NombreRet
            sqlCmd2.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = Tasa
            sqlCmd2.Parameters.Add("@correoe", SqlDbType.NVarChar).Value = correoe
            sqlCmd2.Parameters.Add("@face", SqlDbType.NVarChar).Value = face
            sqlCmd2.Parameters.Add("@twiter", SqlDbType.NVarChar).Value = twiter
            sqlCmd2.Parameters.Add("@instag", SqlDbType.NVarChar).Value = instag
            ' This signature takes DiasCredito before LimiteCredito, the reverse of
            ' CreateUpdateClienteBackOffice. Callers that build arguments by position must follow
            ' each method's own order.
            sqlCmd2.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
            sqlCmd2.Parameters.Add("@LimiteCredito", SqlDbType.Decimal).Value = LimiteCredito
            sqlCmd2.Parameters.Add("@DiasCredito", SqlDbType.Int).Value = DiasCredito

            sqlCmd2.Connection.Open()

            ' Only a positive affected-row count reports "SUCCESSFULL". A procedure that
            ' suppresses row counts returns -1 and is reported as "UNSUCCESSFULL" even if it saved
            ' the client.
            If sqlCmd2.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            ' The exception message is returned as the result string, so callers must check for
            ' the exact "SUCCESSFULL" text.
            Return ex.Message
        Finally
            sqlConn2.Close()
            sqlConn2.Dispose()
        End Try
    End Function
    '#############################################################################################################
    <WebMethod(Description:="Crea o Actualiza un Clientes")>
    Public Function CreateUpdateClienteBackOffice(ByVal CodCliente As String, ByVal RifCliente As String, ByVal NomCliente As String, ByVal Telefono As String, ByVal Telefono1 As String, ByVal Correo As String, ByVal Estatus As Boolean, ByVal Direccion As String, ByVal E As String, ByVal CreadoModificado As Boolean, ByVal Agente As String, ByVal CodigoRet As String, ByVal NombreRet As String, ByVal Tasa As Decimal, ByVal correoe As String, ByVal face As String, ByVal twiter As String, ByVal instag As String, ByVal ListaPrecio As String, ByVal LimiteCredito As Decimal, ByVal DiasCredito As Integer, ByVal VentasACredito As Boolean, ByVal Bloqueado As Boolean, ByVal Fidelizacion As Boolean, ByVal PuntosAcumulados As Decimal, ByVal PuntosCambiados As Decimal, ByVal SaldoAcumulado As Decimal) As String

        Dim sqlConn2 As New SqlConnection()
        Dim sqlCmd2 As New SqlCommand()

        Try
            sqlConn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlCmd2.Connection = sqlConn2
            ' Uses a separate back-office procedure. It receives everything CreateUpdateCliente
            ' sends plus credit-sale, block and loyalty data.
            sqlCmd2.CommandText = "NORVALOR_POS_InsertOrUpdateCliente_BackOffice"
            sqlCmd2.CommandType = CommandType.StoredProcedure

            sqlCmd2.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            sqlCmd2.Parameters.Add("@RifCliente", SqlDbType.NVarChar).Value = RifCliente
            sqlCmd2.Parameters.Add("@NomCliente", SqlDbType.NVarChar).Value = NomCliente
            sqlCmd2.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            sqlCmd2.Parameters.Add("@Telefono1", SqlDbType.NVarChar).Value = Telefono1
            sqlCmd2.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo
            sqlCmd2.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
            sqlCmd2.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion
            sqlCmd2.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            ' As in CreateUpdateCliente, the Boolean CreadoModificado and the string Agente are
            ' both bound as NVarChar.
            sqlCmd2.Parameters.Add("@CreadoModificado", SqlDbType.NVarChar).Value = CreadoModificado
            sqlCmd2.Parameters.Add("@Agente", SqlDbType.NVarChar).Value = Agente
            sqlCmd2.Parameters.Add("@CodigoRet", SqlDbType.NVarChar).Value = CodigoRet
            sqlCmd2.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar).Value = NombreRet
            sqlCmd2.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = Tasa
            sqlCmd2.Parameters.Add("@correoe", SqlDbType.NVarChar).Value = correoe
            sqlCmd2.Parameters.Add("@face", SqlDbType.NVarChar).Value = face
            sqlCmd2.Parameters.Add("@twiter", SqlDbType.NVarChar).Value = twiter
            sqlCmd2.Parameters.Add("@instag", SqlDbType.NVarChar).Value = instag
            sqlCmd2.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
            sqlCmd2.Parameters.Add("@LimiteCredito", SqlDbType.Decimal).Value = LimiteCredito
            sqlCmd2.Parameters.Add("@DiasCredito", SqlDbType.Int).Value = DiasCredito
            ' The three flags go as bits. Accumulated points, redeemed points and accumulated
            ' balance go as decimals under the shorter names @PtosAcumulados, @PtosCambiados and
            ' @SaldoAcumulado.
            sqlCmd2.Parameters.Add("@VentasACredito", SqlDbType.Bit).Value = VentasACredito
            sqlCmd2.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = Bloqueado
            sqlCmd2.Parameters.Add("@Fidelizacion", SqlDbType.Bit).Value = Fidelizacion
            sqlCmd2.Parameters.Add("@PtosAcumulados", SqlDbType.Decimal).Value = PuntosAcumulados
            sqlCmd2.Parameters.Add("@PtosCambiados", SqlDbType.Decimal).Value = PuntosCambiados
            sqlCmd2.Parameters.Add("@SaldoAcumulado", SqlDbType.Decimal).Value = SaldoAcumulado

            sqlCmd2.Connection.Open()

            ' Uses the same status contract as the other update methods: positive count means
            ' success, anything else means not saved, and an exception returns its message.
            If sqlCmd2.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            ' Closing and disposing here covers the Return paths and the exception path alike.
            sqlConn2.Close()
            sqlConn2.Dispose()
        End Try
    End Function

    '#############################################################################################################
    <WebMethod(Description:="Devuelve Dataset con todos los precios que maneja un articulo en especifico")>
    Public Function GetDatosCreditoByCodCleinte(ByVal Cedula As String) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objCmd2 As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet

        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "NORVALOR_CLIENTE_SelectDatosCreditoByCodCliente"
        ' The parameter is added before CommandType is set. The order does not matter, because the
        ' command type is only read when Fill executes the command. Cedula is the only filter
        ' sent.
        objCmd.Parameters.Add("@Cedula", SqlDbType.NVarChar).Value = Cedula
        objCmd.CommandType = CommandType.StoredProcedure

        objDat.SelectCommand = objCmd
        ' Fill opens and closes the connection itself. The tables come back as Table, Table1 and
        ' so on.
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function
    '######################################################################################################################################################
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    '############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetClienteSelectAll() As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet

        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        ' No filter is sent, so the DataSet holds every row the procedure selects.
        objCmd.CommandText = "sp_NORVALOR_CLIENTE_SelectAll"
        objCmd.CommandType = CommandType.StoredProcedure

        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '############################################################################################################

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente con filtrado por fecha de ultima transacción")>
    Public Function GetClienteSelectAllFechaUltTrans(ByVal FechaUltimaTrans As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet

        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        ' The cutoff is sent as SqlDbType.Date, so only its calendar date reaches
        ' @FechaUltimaTrans.
        objCmd.Parameters.Add("@FechaUltimaTrans", SqlDbType.Date).Value = FechaUltimaTrans
        objCmd.CommandText = "sp_NORVALOR_CLIENTE_FechaUltTrans"
        objCmd.CommandType = CommandType.StoredProcedure

        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra proveedores, Recibe como Parametro Id. de la caja")>
    Public Function GetProveedorSelect(ByVal Rif As String) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet

        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "sp_NORVALOR_PROVEEDORES_SelectRow"
        objCmd.CommandType = CommandType.StoredProcedure
        ' Rif is the only key sent. A Rif the procedure does not find yields a DataSet whose
        ' tables have no rows rather than an error.
        objCmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '####################################################################################################################
    <WebMethod(Description:="Crea o Actualziar  Provedores")>
    Public Function CREATE_PROVEDOR_UPDATE(ByVal Id_Proveedor As String, ByVal NombreProveedor As String, ByVal Rif As String, ByVal Telefono As String, ByVal Correo As String, ByVal Direccion As String) As String
        Dim sqlConn2 As New SqlConnection()
        Dim sqlCmd2 As New SqlCommand()

        Try
            sqlConn2.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlCmd2.Connection = sqlConn2
            ' All six values go to the procedure as NVarChar. Whether an unknown Id_Proveedor
            ' inserts or changes nothing is decided there, and only a positive row count reports
            ' success.
            sqlCmd2.CommandText = "NORVALOR_UPDATE_PROVEEDOR"
            sqlCmd2.CommandType = CommandType.StoredProcedure

            sqlCmd2.Parameters.Add("@Id_Proveedor", SqlDbType.NVarChar).Value = Id_Proveedor
            sqlCmd2.Parameters.Add("@NombreProveedor", SqlDbType.NVarChar).Value = NombreProveedor
            sqlCmd2.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
            sqlCmd2.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            sqlCmd2.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo
            sqlCmd2.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion


            sqlCmd2.Connection.Open()

            ' Zero affected rows, or -1 when counts are suppressed, returns "UNSUCCESSFULL".
            If sqlCmd2.ExecuteNonQuery > 0 Then

                Return "SUCCESSFULL"
            Else

                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            ' Errors return the exception message instead of raising, so callers must compare the
            ' result with the exact "SUCCESSFULL" text.
            Return ex.Message
        Finally
            ' The Finally closes and disposes the connection whichever Return ran.
            sqlConn2.Close()
            sqlConn2.Dispose()
        End Try
    End Function
    '############################################################################################################
    <WebMethod(Description:="Elimina un Elemento del Maestro proveedores")>
    Public Function DeleteProveedor(ByVal Rif As String) As String
        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Try


            objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCmd.Connection = objConn
            objCmd.CommandText = "NORVALOR_PROVEEDOR_DeleteRow"
            objCmd.CommandType = CommandType.StoredProcedure
            ' The deletion is keyed only by Rif.
            objCmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif

            objCmd.Connection.Open()

            ' A count of zero, as when the procedure removes no row, returns "UNSUCCESSFULL"
            ' rather than an error.
            If objCmd.ExecuteNonQuery > 0 Then

                ' With no Finally in this method, each branch clears the parameters and closes and
                ' disposes the connection by hand before returning.
                objCmd.Parameters.Clear()
                objCmd.Connection.Close()
                objCmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                objCmd.Parameters.Clear()
                objCmd.Connection.Close()
                objCmd.Connection.Dispose()
                Return "UNSUCCESSFULL"

            End If

        Catch ex As Exception
            ' On an exception only Dispose runs, which also closes a connection that was opened.
            ' The message is then returned as the result string.
            objConn.Dispose()
            Return ex.Message
        End Try

    End Function


    '############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con los Proveedores")>
    Public Function GetProveedor() As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString


        objCmd.Connection = objConn
        objCmd.CommandText = "NORVALOR_PROVEEDOR_All"
        objCmd.CommandType = CommandType.StoredProcedure
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function
    '#############################################################################################################
    <WebMethod(Description:="Devuelve DataSet con los proveedores")>
    Public Function GetProveedoresAll() As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        ' Like GetProveedor, this fills an unnamed DataSet whose tables are Table, Table1 and so
        ' on.
        objCmd.CommandText = "sp_NORVALOR_PROVEEDOR_SelectAll"
        objCmd.CommandType = CommandType.StoredProcedure
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function
    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetVentasGlobales(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "VENTASGLOBALPORTIENDA"
        objCmd.CommandType = CommandType.StoredProcedure
        ' Both ends of the range go as SqlDbType.Date, so times of day are dropped. Whether
        ' FechaFinal is inclusive is decided in the procedure.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        ' Fill already closed the connection it opened, so this only releases it.
        objCmd.Connection.Dispose()

        Return ds

    End Function
    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetVentasGlobalesFormaPago(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "VENTAS_GLOBAL_POR_FORMAPAGO"
        objCmd.CommandType = CommandType.StoredProcedure
        ' Takes the same two-date contract as GetVentasGlobales: calendar dates only, passed as
        ' @FechaInicio and @FechaFinal. Only the procedure differs.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetVentasGlobalesBS(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "VENTAS_GLOBALES_BS_POR_CAJA"
        objCmd.CommandType = CommandType.StoredProcedure
        ' Again the range is sent as two SqlDbType.Date values, so times are dropped before the
        ' procedure sees them.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetVentasGlobalesUSD(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "VENTAS_GLOBALES_USD_POR_CAJA"
        objCmd.CommandType = CommandType.StoredProcedure
        ' Uses the same date-only range as GetVentasGlobalesBS. The procedure here is
        ' VENTAS_GLOBALES_USD_POR_CAJA.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function

    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetArticulosVendidosGlobales(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "CANTIDAD_ARTIC_VENDIDOS_GLOBAL"
        objCmd.CommandType = CommandType.StoredProcedure
        ' The range is sent as calendar dates. What the rows count or group by is decided in
        ' CANTIDAD_ARTIC_VENDIDOS_GLOBAL.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        Return ds

    End Function


    '############################################################################################################
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetArticulosVendidosCategoria(ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet

        Dim objConn As New SqlConnection()
        Dim objCmd As New SqlCommand()
        Dim objDat As New SqlDataAdapter
        Dim ds As New DataSet


        objConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        objCmd.Connection = objConn
        objCmd.CommandText = "UNIDADES_VENDIDAS_POR_GRUPO"
        objCmd.CommandType = CommandType.StoredProcedure
        ' The same two date-only parameters go to UNIDADES_VENDIDAS_POR_GRUPO, which decides the
        ' grouping of the returned rows.
        objCmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        objCmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        objDat.SelectCommand = objCmd
        objDat.Fill(ds)

        objCmd.Connection.Close()
        objCmd.Connection.Dispose()

        ' The DataSet's tables are named Table, Table1 and so on. With no rows in the range the
        ' tables exist but are empty.
        Return ds

    End Function

    '############################################################################################################

End Class
