Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Data.OracleClient
Imports Newtonsoft
Imports System.Net.Mail
Imports System.Drawing.Imaging
Imports System.Drawing

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Reporte de Ventas"

    ''' <summary>
    ''' Runs REPORTE_VentasPorArticulo for the date range and currency and returns every result set
    ''' it yields, which Fill names Table, Table1 and so on. Fill opens the connection and closes it
    ''' again, so the Close and Dispose below only release the connection object. They run only
    ''' after Fill returns.
    ''' </summary>
    <WebMethod(Description:="Devuelve Tabla con reporte de VentasPorArticulo segun Rango de fecha")>
    Public Function GetReporteVentasPorArticulo(ByVal FechaI As Date, ByVal FechaF As Date, ByVal Moneda As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "REPORTE_VentasPorArticulo"
        objCommand.CommandType = CommandType.StoredProcedure
        ' SqlDbType.Date keeps only the date part, so any time of day in FechaI or FechaF is
        ' dropped before the procedure sees it.
        objCommand.Parameters.Add("@FechaI", SqlDbType.Date).Value = FechaI
        objCommand.Parameters.Add("@FechaF", SqlDbType.Date).Value = FechaF
        ' Moneda is passed as text without any check. Which values select a currency is up to the
        ' procedure.
        objCommand.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' This follows the same pattern as the article report, but the range is narrowed to one till
    ''' by CodCaja instead of a currency. Both dates are sent as whole days.
    ''' </summary>
    <WebMethod(Description:="Devuelve Tabla con reporte de VentasPorArticulo segun Rango de fecha")>
    Public Function GetReporteCuadreCaja(ByVal FechaI As Date, ByVal FechaF As Date, ByVal CodCaja As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "REPORTE_CuadreCaja"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@FechaI", SqlDbType.Date).Value = FechaI
        objCommand.Parameters.Add("@FechaF", SqlDbType.Date).Value = FechaF
        objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' This is the breakdown of one closing, picked by opening code and till. No date is sent, so
    ''' the procedure can select only by those two values.
    ''' </summary>
    <WebMethod(Description:="Devuelve Tabla con reporte de VentasPorArticulo segun Rango de fecha")>
    Public Function GetReporteCierreCajaDesglose(ByVal CodApertura As String, ByVal CodCaja As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "REPORTE_CierreCaja_Desglose"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

#End Region

#Region "Sincronizar Nombre Empresa"
    '----------------!!!!SINCRONIZAR NOMBRE DE LA EMPRESA!!!--------------
    <WebMethod(Description:="Devuelve dataset con datos de la información de la empresa")>
    Public Function CargarNombreEmpresa() As String
        ' Returns the RazonSocial of the first row from NORVALOR_POS_GetEmpresa as plain text, or
        ' "N/A" when there is nothing to read.
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Nombre As String = "N/A"

        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "NORVALOR_POS_GetEmpresa"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()

        ' With no result set, Tables.Count is 0 and the starting "N/A" stands. With a set but no
        ' rows, the Else assigns the same text. Rows after the first are ignored.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' CStr throws InvalidCastException on a DBNull RazonSocial, and a missing column
                ' throws too. Neither is caught here, so the caller receives a SOAP fault rather
                ' than "N/A".
                Nombre = CStr(ds.Tables(0).Rows(0)("RazonSocial"))
            Else
                Nombre = "N/A"
            End If
        End If

        Return Nombre
    End Function
#End Region

#Region "Módulo Cuenta Merchant"
    ''' <summary>
    ''' Reads a single value from NORVALOR_POSGetNextCuentaNumber and returns the number after it as
    ''' text. The number is only computed: nothing here stores or reserves it, so saving the account
    ''' is a separate call.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de cajas")>
    Public Function GetNextCuentaNumber() As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Consecutivo As String

        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "NORVALOR_POSGetNextCuentaNumber"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand
        ' Fill leaves the connection closed again, which is why this method has no Close call of
        ' its own.
        ObjDataAdapter.Fill(ds)

        ' Rows(0)(0) needs at least one row and one column, otherwise it throws. A DBNull value
        ' means there is no number yet, and numbering starts at "000001".
        If (IsDBNull(ds.Tables(0).Rows(0)(0))) Then
            Consecutivo = "000001"
        Else
            ' CStr turns the stored value into text before IncDecFunc receives it with "SUMA". The
            ' returned text is passed on unchanged.
            Consecutivo = IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")
        End If

        Return Consecutivo
    End Function

    ''' <summary>
    ''' Looks up merchant accounts by Codigo and returns the procedure's result sets as they come.
    ''' The procedure sets the shape of the rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cta Merchant, Recibbe parametro codigo")>
    Public Function GetBuscarCtaMerchant(ByVal Codigo As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim Ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "sp_NORVALOR_BUSCARCTAMERCHANT_SelectRow"
        objCommand.CommandType = CommandType.StoredProcedure
        ' The NVarChar parameter has no size set, so SqlClient sizes it from the length of the
        ' value.
        objCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        ObjDataAdapter.SelectCommand = objCommand

        ObjDataAdapter.Fill(Ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return Ds
    End Function
    ''' <summary>
    ''' Deletes by Codigo and reports the outcome as text: "SUCCESSFULL" when ExecuteNonQuery counts
    ''' at least one row, "UNSUCCESSFULL" when it counts none, and the exception message otherwise.
    ''' A procedure with SET NOCOUNT ON makes ExecuteNonQuery return -1, which also yields
    ''' "UNSUCCESSFULL" even after a delete.
    ''' </summary>
    <WebMethod(Description:="Elimina un Elemento del Maestro Usuarios")>
    Public Function DeleteCtaMerchant(ByVal Codigo As String) As String
        Dim objcn As New SqlConnection
        Try
            Dim objCommand As New SqlCommand
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.CommandText = "sp_NORVALOR_CTAMERCHANT_DeleteRow"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            objCommand.Connection.Open()
            ' Both branches clear the parameters and close and dispose the connection before
            ' returning, so only the result text differs.
            If objCommand.ExecuteNonQuery > 0 Then
                objCommand.Parameters.Clear()
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                objCommand.Parameters.Clear()
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' objcn is the same object as objCommand.Connection, so this disposes the connection
            ' that the success paths dispose through the command.
            objcn.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns every merchant account row. No parameter is sent, so any filtering is left to the
    ''' client.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Cuenta Merchat")>
    Public Function GetCuentaMerchantSelectAll() As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim Ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "sp_NORVALOR_CTAMERCHANT_SelectAll"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand

        ObjDataAdapter.Fill(Ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' Sends the five account fields to NORVALOR_INSERTAR_CUENTAMERCHANT. The procedure decides
    ''' whether Codigo creates a new account or changes an existing one. The result uses the same
    ''' three-way text as DeleteCtaMerchant.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una cuenta contable del merchant")>
    Public Function CreateUpdateCuentaMerchant(ByVal Codigo As String, ByVal CodBanco As String, ByVal NombreBanco As String, ByVal CodCtaContable As String, ByVal NombreCuenta As String) As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Try
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.CommandText = "NORVALOR_INSERTAR_CUENTAMERCHANT"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            objCommand.Parameters.Add("@CodBanco", SqlDbType.NVarChar).Value = CodBanco
            objCommand.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = NombreBanco
            objCommand.Parameters.Add("@CodCtaContable", SqlDbType.NVarChar).Value = CodCtaContable
            objCommand.Parameters.Add("@NombreCuenta", SqlDbType.NVarChar).Value = NombreCuenta

            objCommand.Connection.Open()
            ' Only a positive row count counts as success, so 0 or -1 returns "UNSUCCESSFULL"
            ' although no error was raised.
            If objCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Finally runs after the Return inside Try as well, so the connection is disposed on
            ' every path.
            objcn.Dispose()
        End Try
    End Function
#End Region

#Region "Modulo de Respuesta de Merchant"
    ''' <summary>
    ''' Records one card terminal response. Every field, including the amount and the terminal's own
    ''' date and time, arrives and is bound as text, so no format is checked here. The stored row
    ''' also gets the server's date and time.
    ''' </summary>
    <WebMethod(Description:="Crea o actualiza una cuenta contable del merchant")>
    Public Function CreateUpdateRespuestaMerchant(ByVal CodRespuesta As String, ByVal MensajeRespuesta As String,
                                                  ByVal NumSeq As String, ByVal NumeroTarjeta As String,
                                                  ByVal Cedula As String, ByVal MontoTransaccion As String,
                                                  ByVal TipoCuenta As String, ByVal TipoTarjeta As String,
                                                  ByVal FechaTransaccion As String, ByVal HoraTransaccion As String,
                                                  ByVal TerminalVirtual As String,
                                                  ByVal TipoTransaccion As String, ByVal NumeroAutorizacion As String, ByVal CodigoAfiliacion As String, ByVal Tid As String, ByVal NumeroReferencia As String, ByVal NombreAutorizador As String, ByVal CodigoAdquiriente As String, ByVal NumeroLote As String, ByVal TipoProducto As String, ByVal TipoMoneda As String, ByVal DescrMoneda As String, ByVal TipoCriptomoneda As String, ByVal DescrCriptomoneda As String, ByVal MontoCriptomoneda As String) As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Try
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.CommandText = "NORVALOR_INSERTAR_RESPUESTA_MERCHANT"
            objCommand.CommandType = CommandType.StoredProcedure
            ' Each parameter name must match one in NORVALOR_INSERTAR_RESPUESTA_MERCHANT. With
            ' CommandType.StoredProcedure they are bound by name, so their order here does not
            ' matter.
            objCommand.Parameters.Add("@CodRespuesta", SqlDbType.NVarChar).Value = CodRespuesta
            objCommand.Parameters.Add("@MensajeRespuesta", SqlDbType.NVarChar).Value = MensajeRespuesta
            objCommand.Parameters.Add("@NumSeq", SqlDbType.NVarChar).Value = NumSeq
            objCommand.Parameters.Add("@NumeroTarjeta", SqlDbType.NVarChar).Value = NumeroTarjeta
            objCommand.Parameters.Add("@Cedula", SqlDbType.NVarChar).Value = Cedula
            objCommand.Parameters.Add("@MontoTransaccion", SqlDbType.NVarChar).Value = MontoTransaccion
            objCommand.Parameters.Add("@TipoCuenta", SqlDbType.NVarChar).Value = TipoCuenta
            objCommand.Parameters.Add("@TipoTarjeta", SqlDbType.NVarChar).Value = TipoTarjeta
            objCommand.Parameters.Add("@FechaTransaccion", SqlDbType.NVarChar).Value = FechaTransaccion
            objCommand.Parameters.Add("@HoraTransaccion", SqlDbType.NVarChar).Value = HoraTransaccion
            objCommand.Parameters.Add("@TerminalVirtual", SqlDbType.NVarChar).Value = TerminalVirtual
            objCommand.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar).Value = TipoTransaccion
            objCommand.Parameters.Add("@NumeroAutorizacion", SqlDbType.NVarChar).Value = NumeroAutorizacion
            objCommand.Parameters.Add("@CodigoAfiliacion", SqlDbType.NVarChar).Value = CodigoAfiliacion
            objCommand.Parameters.Add("@Tid", SqlDbType.NVarChar).Value = Tid
            objCommand.Parameters.Add("@NumeroReferencia", SqlDbType.NVarChar).Value = NumeroReferencia
            objCommand.Parameters.Add("@NombreAutorizador", SqlDbType.NVarChar).Value = NombreAutorizador
            objCommand.Parameters.Add("@CodigoAdquiriente", SqlDbType.NVarChar).Value = CodigoAdquiriente
            objCommand.Parameters.Add("@NumeroLote", SqlDbType.NVarChar).Value = NumeroLote
            objCommand.Parameters.Add("@TipoProducto", SqlDbType.NVarChar).Value = TipoProducto
            objCommand.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
            objCommand.Parameters.Add("@DescrMoneda", SqlDbType.NVarChar).Value = DescrMoneda
            objCommand.Parameters.Add("@TipoCriptomoneda", SqlDbType.NVarChar).Value = TipoCriptomoneda
            objCommand.Parameters.Add("@DescrCriptomoneda", SqlDbType.NVarChar).Value = DescrCriptomoneda
            objCommand.Parameters.Add("@MontoCriptomoneda", SqlDbType.NVarChar).Value = MontoCriptomoneda
            ' Time and date are read in two separate calls. A request at the very end of a day can
            ' read the time before midnight and the date after it, storing a late time with the
            ' following day's date.
            objCommand.Parameters.Add("@Hora", SqlDbType.Time).Value = DateTime.Now.TimeOfDay
            objCommand.Parameters.Add("@Fecha", SqlDbType.Date).Value = DateTime.Today
            objCommand.Connection.Open()
            If objCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            objcn.Dispose()
        End Try
    End Function
#End Region

#Region "Modulo Vendedores"

    ''' <summary>
    ''' Returns all sellers from NORVALOR_SAP_VENDEDOR_GetAll, every result set included. No filter
    ''' is applied here.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetSapVendedoresAll() As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "NORVALOR_SAP_VENDEDOR_GetAll"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns one seller by CodigoVendedor. For an unknown code, the caller gets whatever the
    ''' procedure returns, with no check here.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetSapVendedoresById(CodigoVendedor As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "NORVALOR_SAP_VENDEDOR_GetById"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = CodigoVendedor
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Unlike GetNextCuentaNumber, the value from NORVALOR_SAP_VENDEDOR_NextId is returned as read.
    ''' There is no IncDecFunc step and no fallback for an empty value.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetNextIdVendedores() As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Consecutivo As String
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "NORVALOR_SAP_VENDEDOR_NextId"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        ' Rows(0)(0) throws when the procedure returns no row, and CStr throws
        ' InvalidCastException on DBNull. Both reach the caller as a SOAP fault.
        Consecutivo = CStr(ds.Tables(0).Rows(0)(0))
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return Consecutivo
    End Function

    ''' <summary>
    ''' Adds or updates one seller and returns "0" when a row was affected and "1" otherwise, the
    ''' reverse of the SUCCESSFULL/UNSUCCESSFULL texts used elsewhere in this class. Inside this
    ''' method the parameter usuario hides the module field Globales.usuario, so the caller's value
    ''' is what gets stored.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las entradas de mercancias de SAP al POS")>
    Public Function InsertVendedor(CodigoVendedor As String, NombreVendedor As String, Activo As String, usuario As String, PorcComision As String) As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        ' The connection opens before the Try, so a failure to connect reaches the caller as a
        ' SOAP fault and the Finally below does not run.
        objCommand.Connection.Open()
        objCommand.Parameters.Clear()
        objCommand.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = CodigoVendedor
        objCommand.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = NombreVendedor
        ' Activo and PorcComision arrive as strings bound to Bit and Decimal parameters. SqlClient
        ' converts them only when the command executes, so a value it cannot convert fails inside
        ' ExecuteNonQuery.
        objCommand.Parameters.Add("@Activo", SqlDbType.Bit).Value = Activo
        objCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
        objCommand.Parameters.Add("@PorcComision", SqlDbType.Decimal).Value = PorcComision
        ' CommandText and CommandType can be set after the parameters, since nothing runs until
        ' ExecuteNonQuery.
        objCommand.CommandText = "NORVALOR_SAP_VENDEDOR_InsertUpdate"
        objCommand.CommandType = CommandType.StoredProcedure

        Dim retorno As String
        Try
            ' There is no Catch. Finally closes and disposes the connection, then any exception
            ' goes on to the caller as a fault instead of a message string.
            If objCommand.ExecuteNonQuery > 0 Then
                retorno = "0"
            Else
                retorno = "1"
            End If
        Finally
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
        End Try
        Return retorno

    End Function
#End Region

#Region "Despacho P.O.S."

    ''' <summary>
    ''' Fetches one invoice for dispatch by number, till, opening and client, and returns it as
    ''' three named tables. The procedure must produce at least three result sets, or the renaming
    ''' below throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoApertura(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal CodCliente As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objCommand2 As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "sp_NORVALOR_FACTURA_SelectRowEspecificDespacho"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        objCommand.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        ' Fill names the sets Table, Table1 and Table2, and these become HDR, LINE and IMPUESTO so
        ' clients can read them by name. A fourth set, if any, keeps the name Table3.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "IMPUESTO"

        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Sets the delivery flag of one article line on an invoice of a given till. Despachado goes to
    ''' the Bit parameter as true or false. The result uses the same three-way text as the other
    ''' write methods.
    ''' </summary>
    <WebMethod(Description:="Actualiza los estatus de entrega en la factura de los articulos despachados")>
    Public Function EntregaMercanciaPorLinea(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodArticulo As String, ByVal Despachado As Boolean) As String
        Dim objcn As New SqlConnection
        Try
            Dim objCommand As New SqlCommand
            Dim ObjDataAdapter As New SqlDataAdapter
            Dim ds As New DataSet
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.Parameters.Clear()
            objCommand.CommandText = "sp_NORVALOR_UPDATE_FacturaLineEntregaDespacho"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            objCommand.Parameters.Add("@Despachado", SqlDbType.Bit).Value = Despachado
            objCommand.Connection.Open()
            If objCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            objcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Stores billed, counted and dispatched quantities for one article of an invoice, and the
    ''' procedure decides whether this inserts or updates. The three Decimal amounts are passed as
    ''' sent: nothing here compares them or checks for negatives.
    ''' </summary>
    <WebMethod(Description:="Guarda un registro en la tabla de Despacho")>
    Public Function InsertUpdateDespacho(ByVal NumFactura As String, ByVal CodArticulo As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal CantFacturada As Decimal, CantContada As Decimal, CantDespachada As Decimal) As String
        Dim objcn As New SqlConnection
        Try
            Dim objCommand As New SqlCommand
            Dim ObjDataAdapter As New SqlDataAdapter
            Dim ds As New DataSet
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.Parameters.Clear()
            objCommand.CommandText = "sp_NORVALOR_DESPACHO_InsertOrUpdateDespacho"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            objCommand.Parameters.Add("@CantFacturada", SqlDbType.Decimal).Value = CantFacturada
            objCommand.Parameters.Add("@CantContada", SqlDbType.Decimal).Value = CantContada
            objCommand.Parameters.Add("@CantDespachada", SqlDbType.Decimal).Value = CantDespachada
            objCommand.Connection.Open()
            If objCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            objcn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads an invoice by number alone, without till or opening. The parameter is added before the
    ''' connection is set, which works because nothing runs until Fill.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago por caja")>
    Public Function GetByFacturaEntrega(ByVal NFactura As String) As DataSet
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim ObjDataAdapter As New SqlDataAdapter
        Dim ds As New DataSet
        objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NFactura
        objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objcn
        objCommand.CommandText = "sp_NORVALOR_FACTURA_BYCLIENTEDespacho"
        objCommand.CommandType = CommandType.StoredProcedure
        ObjDataAdapter.SelectCommand = objCommand
        ObjDataAdapter.Fill(ds)
        objCommand.Connection.Close()
        objCommand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Marks a whole invoice as delivered by number, till and opening. Nothing here checks that
    ''' each line was dispatched first: the three keys are passed on and the row count is mapped to
    ''' the result text.
    ''' </summary>
    <WebMethod(Description:="Actualiza el estatus a entregado de una factura al momento de ser despachados todos sus items")>
    Public Function SetByFacturaEntrega(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim objcn As New SqlConnection
        Dim objCommand As New SqlCommand
        Try
            objcn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objcn
            objCommand.CommandText = "sp_NORVALOR_UPDATE_FACTURA_BYCLIENTEDespacho"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            objCommand.Connection.Open()
            If objCommand.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            objcn.Dispose()
        End Try
    End Function

#End Region

End Class
