' Exposes web methods that read from and write to a back-office SQL Server database, plus a second
' database reached through KLKPOS_ConnectionStringSAP for bill-of-materials queries. Most methods
' follow one pattern. Each builds a fresh SqlConnection from a connection-string member, sets up a
' stored-procedure or parameterized text command, fills a DataSet through a SqlDataAdapter, closes
' and disposes the connection, and returns the DataSet. The two bill-of-materials methods
' serialize that DataSet to a JSON string instead, the article upsert returns a status string, and
' the sales check returns one decimal. The methods share no state beyond the connection-string
' members, so callers may invoke them in any order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.EnterpriseServices.Internal
Imports Newtonsoft.Json
Imports System.Web.UI.WebControls

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Upserts one article by passing all twelve arguments to NORVALOR_POS_InsertOrUpdateArticulos.
    ''' The outcome is reported as a string, never as an exception: "SUCCESSFULL", "UNSUCCESSFULL",
    ''' or the text of whatever exception occurred. Callers must therefore compare the returned text
    ''' rather than rely on a fault.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de articulos")>
    Public Function CreateUpdateArticulos(CodArticulo As String, NomArticulo As String, GrpArticulo As String, ListaPrecio As String, _
        CodBarra As String, Existencia As Decimal, Precio As Decimal, _
        Estatus As Boolean, FechaCreacion As Date, FechaModificacion As Date, Usuario As String, Exento As Boolean) As String
        ' The connection is created outside the Try so that the Finally block can dispose it on
        ' every path, including the early Returns inside the Try.
        Dim oSqlCn As New SqlConnection
        Try
            Dim oSqlCmd As New SqlCommand
            oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            oSqlCmd.Connection = oSqlCn
            oSqlCmd.CommandText = "NORVALOR_POS_InsertOrUpdateArticulos"
            oSqlCmd.CommandType = CommandType.StoredProcedure
            oSqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            oSqlCmd.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = NomArticulo
            oSqlCmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = GrpArticulo
            oSqlCmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio
            oSqlCmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar).Value = CodBarra
            oSqlCmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            oSqlCmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
            oSqlCmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
            oSqlCmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            oSqlCmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            oSqlCmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            oSqlCmd.Parameters.Add("@Exento", SqlDbType.Bit).Value = Exento
            ' The connection must be opened explicitly here. ExecuteNonQuery does not open a
            ' closed connection, unlike the adapter Fill calls used by the other methods.
            oSqlCmd.Connection.Open()
            ' ExecuteNonQuery returns the number of rows the procedure reports as affected. For
            ' example, a procedure that inserts or updates one row returns 1 and gives success. A
            ' procedure that touches nothing returns 0, and one that suppresses row counts returns
            ' -1; both give "UNSUCCESSFULL" even when no error occurred.
            If oSqlCmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Connection, parameter and procedure errors all end up here, and only the message
            ' text reaches the caller; the exception type and stack are discarded.
            Return ex.Message
        Finally
            oSqlCn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns, as JSON text, the header rows of the trees whose treetype is 'S' and that have at
    ''' least one component line in the given warehouse. Because of the inner join without grouping,
    ''' a header appears once per matching component line. A tree with three lines in that warehouse
    ''' therefore yields three identical rows.
    ''' </summary>
    <WebMethod(Description:="Devuelve la lista de materiales HDR de sap")> _
    Public Function GetListaMaterialesHDRSapB1(ByVal CodAlmacen As String) As String
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oDataAdapter As New SqlDataAdapter
        Dim oDataSet As New DataSet
        Dim statusText As String = ""
        oSqlCn.ConnectionString = KLKPOS_ConnectionStringSAP
        oSqlCmd.Connection = oSqlCn

        ' A CommandTimeout of 0 makes the command wait indefinitely instead of failing after the
        ' default 30 seconds.
        oSqlCmd.CommandTimeout = 0
        ' A null Name is returned as 'COMBO', so consumers always receive a non-null name column.
        oSqlCmd.CommandText = "select OITT.Code,isnull(OITT.Name,'COMBO')Name from OITT INNER JOIN ITT1 ON oitt.Code=ITT1.Father where oitt.treetype = 'S' and itt1.Warehouse = @CodAlmacen"
        ' A Nothing warehouse code becomes an empty string rather than DBNull. The filter then
        ' matches only rows whose Warehouse is literally empty, instead of failing on the
        ' parameter.
        oSqlCmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = If(CodAlmacen, "")
        oSqlCmd.CommandType = CommandType.Text
        oDataAdapter.SelectCommand = oSqlCmd
        ' Fill opens the closed connection itself and closes it again afterwards. A query error is
        ' not caught in this method and reaches the client as a SOAP fault.
        oDataAdapter.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Dim jsonString As String
        ' Json.NET writes a DataSet as an object keyed by table name; an unnamed first table
        ' becomes "Table". Each key holds an array of row objects with one property per column.
        jsonString = JsonConvert.SerializeObject(oDataSet)
        Return jsonString
    End Function

    ''' <summary>
    ''' Returns, as JSON text, the component lines for the same warehouse and treetype filter as the
    ''' header method. Each row's Father matches a header Code, so a client can group these lines
    ''' under the headers from GetListaMaterialesHDRSapB1.
    ''' </summary>
    <WebMethod(Description:="Devuelve la lista de materiales LINE de sap")> _
    Public Function GetListaMaterialesLINESapB1(ByVal CodAlmacen As String) As String
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oDataAdapter As New SqlDataAdapter
        Dim oDataSet As New DataSet
        Dim statusText As String = ""
        oSqlCn.ConnectionString = KLKPOS_ConnectionStringSAP
        oSqlCmd.Connection = oSqlCn

        oSqlCmd.CommandTimeout = 0
        ' One row per ITT1 line, carrying the component code, name, quantity and price as stored
        ' on the line.
        oSqlCmd.CommandText = "select itt1.Father,itt1.code,itt1.ItemName,itt1.Quantity,itt1.Price from ITT1 INNER JOIN OITT ON ITT1.Father = oitt.Code where oitt.treetype = 'S' and itt1.Warehouse = @CodAlmacen"
        oSqlCmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = If(CodAlmacen, "")
        oSqlCmd.CommandType = CommandType.Text
        oDataAdapter.SelectCommand = oSqlCmd
        oDataAdapter.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Dim jsonString As String
        jsonString = JsonConvert.SerializeObject(oDataSet)
        Return jsonString
    End Function

    ''' <summary>
    ''' Returns the closed-register data produced by sp_NORVALOR_CAJA_SelectAllClose. The procedure
    ''' takes no parameters, and the DataSet is returned as-is for the web-service layer to
    ''' serialize as XML.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra caja cerradas")> _
    Public Function GetCajaSelectAllClose() As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CAJA_SelectAllClose"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns the transactions selected by NORVALOR_FACTURA_TRANSACCIONES_aenviar with no filter
    ''' argument. Which rows count as pending is decided entirely inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Obtiene transacciones para ser enviar a SAP")> _
    Public Function GetTransaccionesAEnviar() As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_FACTURA_TRANSACCIONES_aenviar"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    <WebMethod(Description:="Obtiene transacciones por cajas para ser enviar a SAP")> _
    Public Function GetTransaccionesAEnviarPorCajas(ByVal CodCaja As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        ' Parameters can be added before CommandText is set; the parameter collection does not
        ' depend on the command text.
        oSqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        oSqlCmd.CommandText = "NORVALOR_FACTURA_TRANSACCIONES_aenviarporcajas"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    <WebMethod(Description:="Obtiene transacciones por cajas para ser enviar a SAP")> _
    Public Function GetTransaccionesAEnviarIndividual(ByVal CodCaja As String, NumFactura As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        oSqlCmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        oSqlCmd.CommandText = "NORVALOR_FACTURA_TRANSACCIONES_EnviarIndividual"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function


    ''' <summary>
    ''' Returns the credit transactions chosen by NORVALOR_FACTURA_TRANSACCIONES_aenviarcredito,
    ''' following the same parameterless pattern as GetTransaccionesAEnviar.
    ''' </summary>
    <WebMethod(Description:="Obtiene transacciones a credito para ser enviar a SAP")> _
    Public Function GetTransaccionesAEnviarCredito() As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_FACTURA_TRANSACCIONES_aenviarcredito"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function


    ''' <summary>
    ''' Returns the collection records chosen by NORVALOR_COBROS_TRANSACCIONES_aenviar, with no
    ''' arguments.
    ''' </summary>
    <WebMethod(Description:="Obtiene cobros para ser enviar a SAP")> _
    Public Function GetCobrosAEnviar() As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_COBROS_TRANSACCIONES_aenviar"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function


    ''' <summary>
    ''' Returns the row from sp_NORVALOR_CAJA_SelectRowCorrelativo for one register code. The result
    ''' is whatever that procedure yields for the code, possibly an empty table.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cajas, Recibe como Parametro Id. de la caja")> _
    Public Function GetCajaSelectCorrelativos(ByVal CodCaja As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CAJA_SelectRowCorrelativo"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Looks up a customer by its Rif value rather than by customer code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Rif del cliente")> _
    Public Function GetClienteSelectRif(ByVal Rif As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CLIENTES_SelectRowRif"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Looks up a customer by customer code through sp_NORVALOR_CLIENTES_SelectRow.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")> _
    Public Function GetClienteSelect(ByVal CodCliente As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CLIENTES_SelectRow"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns the Cantidad column of the first row produced by
    ''' NORVALOR_CLIENTES_VerificarVentaArticulo for the customer, article and date. For example, a
    ''' first row with Cantidad 3.5 returns 3.5, while no result set or no rows returns 0. A DBNull
    ''' Cantidad makes CDec throw rather than return 0.
    ''' </summary>
    <WebMethod(Description:="Devuelve la cantidad de producto vendido a un cliente en un dia especifico")> _
    Public Function GetCliente_VerificarVenta(ByVal CodCliente As String, CodArticulo As String, Fecha As Date) As Decimal
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_CLIENTES_VerificarVentaArticulo"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        oSqlCmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        ' The date goes in as SqlDbType.Date, so any time portion of Fecha is dropped before the
        ' procedure sees it.
        oSqlCmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)

        ' Tables.Count is 0 when the procedure produces no result set at all; that case returns 0
        ' like an empty one.
        If oDataSet.Tables.Count > 0 Then
            If oDataSet.Tables(0).Rows.Count > 0 Then
                Return CDec(oDataSet.Tables(0).Rows(0).Item("Cantidad"))
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Returns the data from NORVALOR_CLIENTES_SelectRowCreadoModificado for one customer code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente creado o modificado")> _
    Public Function GetClienteSelectCreadoModificado(ByVal CodCliente As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_CLIENTES_SelectRowCreadoModificado"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")> _
    Public Function GetClienteSelectModificado(ByVal CodCliente As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "NORVALOR_CLIENTE_CreadoModificado"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns price data from sp_NORVALOR_SAP_ARTICULO_LISTADOPRECIOS, filtered by warehouse code
    ''' and price-list code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoPrecios(ByVal CodigoAlmacen As String, CodListaPrecio As String) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_SAP_ARTICULO_LISTADOPRECIOS"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        oSqlCmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns the full customer listing from sp_NORVALOR_CLIENTE_SelectAllListado; the method
    ''' takes no arguments.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoClientes() As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CLIENTE_SelectAllListado"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns customers from sp_NORVALOR_CLIENTE_SelectALLTipo for the integer type passed in. How
    ''' each type value maps to customers is decided inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve un Listado de Clientes")> _
    Public Function GetListadoClientesTipo(ByVal Tipo As Integer) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_CLIENTE_SelectALLTipo"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@Tipo ", SqlDbType.Int).Value = Tipo
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

    ''' <summary>
    ''' Returns invoice-header report rows for one register between two date-times, passed as
    ''' DateTime so their time portions are kept. Whether the bounds are inclusive is decided inside
    ''' sp_NORVALOR_FACTURAHDR_SelectINFORME.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")> _
    Public Function GetListadoFacturas(ByVal Caja As String, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataSet
        Dim oSqlCn As New SqlConnection
        Dim oSqlCmd As New SqlCommand
        Dim oSqlDa As New SqlDataAdapter
        Dim oDataSet As New DataSet
        oSqlCn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        oSqlCmd.Connection = oSqlCn
        oSqlCmd.CommandText = "sp_NORVALOR_FACTURAHDR_SelectINFORME"
        oSqlCmd.CommandType = CommandType.StoredProcedure
        oSqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        oSqlCmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        oSqlCmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        oSqlDa.SelectCommand = oSqlCmd
        oSqlDa.Fill(oDataSet)
        oSqlCmd.Connection.Close()
        oSqlCmd.Connection.Dispose()
        Return oDataSet
    End Function

End Class
