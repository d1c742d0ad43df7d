' Exposes each query as a SOAP web method that runs one SQL Server stored procedure and hands its
' result back to the caller. Every method follows the same path: it creates its own connection,
' command and adapter, binds its arguments as named parameters, fills a DataSet with
' SqlDataAdapter.Fill, then closes and disposes the connection. Nothing is kept between calls, so
' requests share no state and need no call order. The methods depend only on connection-string
' members of the partial class that are not declared in this file. Most methods return the whole
' DataSet; the two date lookups at the top reduce it to a single DateTime with a fallback value.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.OracleClient
Imports System.Web.Script.Services
Imports System.EnterpriseServices

Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns the first column of the first row of the first result set from
    ''' NORVALOR_GetDiferenciaFecha. This and GetDiferenciaFechaReposicion use
    ''' NORVALOR_BACKOFICE_ConnectionString, while every other method in this class uses the
    ''' _Sucursal one.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")>
    Public Function GetDiferenciaFecha(ByVal Articulo As String) As DateTime
        ' Every object is created fresh for each request, so concurrent calls to this service
        ' never share a connection or command.
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        DBComm.Connection = dbConn
        ' With CommandType.StoredProcedure, CommandText is read as a procedure name, and SqlClient
        ' binds parameters by name rather than by position.
        DBComm.CommandText = "NORVALOR_GetDiferenciaFecha"
        DBComm.CommandType = CommandType.StoredProcedure

        ' No size is given, so SqlClient takes the NVarChar length from the string value. A
        ' Nothing argument leaves Value null, which SqlClient treats as "not supplied" rather than
        ' DBNull: the procedure's default is used, or the call fails if the procedure has none.
        DBComm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo

        da.SelectCommand = DBComm
        ' Fill opens the closed connection itself and closes it again when done. Because this call
        ' sits outside the Try below, SQL errors and timeouts (30 seconds by default, since
        ' CommandTimeout is not set) reach the SOAP caller as a fault and do not fall back to a
        ' date.
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        ' Only reading the value is guarded. A procedure that returns no result set, an empty set
        ' or a NULL first column makes Tables(0), Rows(0) or the implicit Object-to-DateTime
        ' conversion throw, and the Catch turns that into the fallback.
        Try
            Return ds.Tables(0).Rows(0).Item(0)
        Catch
            ' The fallback is midnight of the server's current date, so a caller cannot tell "no
            ' row" apart from a real value equal to today.
            Return System.DateTime.Today

        End Try

    End Function

    ''' <summary>
    ''' Same lookup shape as GetDiferenciaFecha, against NORVALOR_GetDiferenciaFechaReposicion, with
    ''' a different fallback date.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")>
    Public Function GetDiferenciaFechaReposicion(ByVal Articulo As String) As DateTime
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Uses the same connection string as GetDiferenciaFecha, not the _Sucursal one used by the
        ' methods further down.
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        DBComm.Connection = dbConn
        DBComm.CommandText = "NORVALOR_GetDiferenciaFechaReposicion"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        Try
            ' A single DateTime is read the same way as in GetDiferenciaFecha, so the same
            ' missing-table, empty-set and NULL cases fall through to the Catch.
            Return ds.Tables(0).Rows(0).Item(0)
        Catch
            ' Here the fallback is 300 days before the server's current date at midnight, so a
            ' missing or NULL value shows up as a date far in the past rather than as today.
            Return System.DateTime.Today.AddDays(-300)

        End Try

    End Function


    ''' <summary>
    ''' Devuelve las unidades mas vendidas  por tienda
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades mas vendidas  por tienda")>
    Public Function GetTotalArticuloMasVendidoTienda(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' This method and every method below it read from the _Sucursal connection string and
        ' return the filled DataSet unchanged.
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_ARTICULO_MAS_VENDIDO_TIENDA"
        DBComm.CommandType = CommandType.StoredProcedure

        ' SqlDbType.DateTime is SQL Server's datetime type, which starts in the year 1753. A
        ' client that sends an earlier DateTime, such as DateTime.MinValue, gets an exception from
        ' Fill instead of a result.
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = DBComm
        ' Each result set the procedure returns becomes one table. With no table mappings these
        ' are named Table, Table1, Table2 and so on, in the order the procedure emits them.
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        ' The DataSet is serialized with its schema into the SOAP response. A procedure that
        ' selects nothing still yields tables with no rows, so callers should test Rows.Count
        ' rather than expect Nothing.
        Return ds

    End Function

    ''' <summary>
    ''' Devuelve piezas devueltas por tienda
    ''' </summary>
    <WebMethod(Description:="Devuelve piezas devueltas por tienda")>
    Public Function GetPiezasDevueltasTienda(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' The same three-argument shape as GetTotalArticuloMasVendidoTienda; only the procedure
        ' name differs, so any change to the shared pattern must be made in each copy.
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_PIEZAS_DEVUELTAS_TIENDA"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Devuelve Cantidad piezas con codigo tienda
    ''' </summary>
    <WebMethod(Description:="Devuelve Cantidad piezas con codigo tienda")>
    Public Function GetCantidadPiezasMasVendidaTienda(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        ' The date range and branch id are passed through as given. Checking that FechaInicio is
        ' not after FechaFinal, and what an unknown IdSucursal returns, is left to the procedure.
        DBComm.CommandText = "PORTAL_CANTIDAD_MAS_VENDIDA_TIENDA"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Devuelve Cantidad operaciones Global
    ''' </summary>
    <WebMethod(Description:="Devuelve Cantidad operaciones Global")>
    Public Function GetCantidadOperacionesGlobal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Unlike the per-branch methods around it, this one sends only the date range, so the
        ' procedure receives no branch filter.
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_CANTIDAD_OPERACIONES_GLOBAL"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Devuelve Cantidad operaciones tienda
    ''' </summary>
    <WebMethod(Description:="Devuelve Cantidad operaciones tienda")>
    Public Function GetCantidadOperacionesTienda(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Same inputs as GetCantidadOperacionesGlobal plus @IdSucursal, which narrows the count to
        ' one branch.
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_CANTIDAD_OPERACIONES_TIENDA"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Tasa dolar del dia
    ''' </summary>
    <WebMethod(Description:="Tasa dolar del dia")>
    Public Function TasaDolar() As DataSet
        ' Takes no input; the rate returned, and which day it belongs to, is decided entirely
        ' inside the procedure.
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_TASA_DOLAR"
        DBComm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Forwards two free-text range values to a catalogue procedure. Both are bound as NVarChar
    ''' parameters, so their content is sent as data and never spliced into the SQL text.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos por categoria y por rango")>
    Public Function GetArticulosPorCategoriaRangoCatalogo(ByVal Rango As String, ByVal RangoCategoria As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_ARTICULO_POR_CATEGORIA_RANGO"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        DBComm.Parameters.Add("@RangoCategoria", SqlDbType.NVarChar).Value = RangoCategoria
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Runs a parameterless procedure and returns every table it produces, so the shape of the
    ''' response changes whenever the procedure changes.
    ''' </summary>
    <WebMethod(Description:="Devuelve las sucursales de SAP por almacen")>
    Public Function GetAlmacenExistenciaSAPAll() As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_ALMACEN_SAP"
        DBComm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Date arguments here are bound as SqlDbType.Date rather than DateTime, so only the calendar
    ''' day reaches the procedure and the time of day is dropped.
    ''' </summary>
    <WebMethod(Description:="Devuelve eL Egreso por Rango de fecha y descripcion de moneda")>
    Public Function GetArqueoCajaEgresos(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO"
        DBComm.CommandType = CommandType.StoredProcedure
        ' For example, a FechaInicio sent as 14:30 on some day arrives as midnight of that day;
        ' how FechaFinal then bounds the range depends on how the procedure compares dates.
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    <WebMethod(Description:="Devuelve el Egreso por Rango de fecha, descripcion de moneda e idsucursal")>
    Public Function GetEgresoPorSucursal(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO_POR_SUCURSAL"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' The narrowest of the expense queries: the date range, currency and branch, plus a
    ''' cash-register code passed as NVarChar.
    ''' </summary>
    <WebMethod(Description:="Devuelve el Egreso por Caja")>
    Public Function GetEgresoPorCaja(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String, ByVal IdSucursal As String, ByVal CodCaja As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO_POR_CAJA"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        ' Adding @CodCaja last has no effect on binding, since stored-procedure parameters are
        ' matched by name; its name must still match the procedure's declaration exactly.
        DBComm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Takes the same three inputs as GetArqueoCajaEgresos but calls a different procedure, so the
    ''' two can return different shapes for the same range and currency.
    ''' </summary>
    <WebMethod(Description:="Devuelve el Egreso por todas las sucursales")>
    Public Function GetEgresoSucursal(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO_SUCURSALES"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Also takes a currency description even though it returns a total; whether the procedure
    ''' filters on that value or ignores it is decided on the server side.
    ''' </summary>
    <WebMethod(Description:="Devuelve el Egreso Total de todas las monedas")>
    Public Function GetEgresoTotalMoneda(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO_TOTAL"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Pairs the per-branch filter of GetEgresoPorSucursal with the totals procedure, again binding
    ''' dates as Date only.
    ''' </summary>
    <WebMethod(Description:="Devuelve el Egreso total de monedas por Rango de fecha, descripcion de moneda e idsucursal")>
    Public Function GetEgresoPorSucursalTotalMoneda(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal DescripMoneda As String, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_EGRESO_POR_SUCURSAL_TOTAL"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        DBComm.Parameters.Add("@DescripMoneda", SqlDbType.NVarChar).Value = DescripMoneda
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Dates here use SqlDbType.DateTime, so, unlike the expense methods above, the time of day is
    ''' kept and a range ending at midnight leaves out that final day's later records.
    ''' </summary>
    <WebMethod(Description:="Devuelve total dolares general ")>
    Public Function GetTotalPesosGeneral(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_TOTALPESOS_GENERAL"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Devuelve el total global OM 3 tables por sucursal
    ''' </summary>
    <WebMethod(Description:="Devuelve el total global OM 3 tables por sucursal")>
    Public Function GetTotalVentasGlobalesOM2PorSucursal(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        ' Sends the date range and @IdSucursal to this procedure; its tables are returned as they
        ' come, with no post-processing.
        DBComm.CommandText = "PORTAL_VENTAS_GLOBALES_OM2_POR_CAJA"
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Devuelve total de otras monedas por caja2
    ''' </summary>
    <WebMethod(Description:="Devuelve total de otras monedas por caja2")>
    Public Function GetTotalOM2PorCaja(ByVal CodigoCaja As String, ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_TOTALOM2_POR_CAJA"
        DBComm.CommandType = CommandType.StoredProcedure
        ' The register code is bound before the dates. Because binding is by name, this order does
        ' not need to match the order in which the procedure declares its parameters.
        DBComm.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja
        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Takes no arguments, so each call reflects whatever the procedure reads at the moment it
    ''' runs.
    ''' </summary>
    <WebMethod(Description:="Devuelve el saldo disponible de la boveda")>
    Public Function GetSaldoDisponibleBoveda() As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_SALDO_DISPONIBLE_BOVEDA"
        DBComm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Devuelve las cantidad de operaciones por sucursal
    ''' </summary>
    <WebMethod(Description:="Devuelve las cantidad de operaciones por sucursal")>
    Public Function GetCantidadOperacionesPorSucursal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IDSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        DBComm.CommandText = "PORTAL_CANTIDAD_OPERACIONES_POR_SUCURSAL"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        ' The parameter is spelled @IDSucursal in this method, unlike the @IdSucursal used
        ' elsewhere; when changing it, keep the spelling the procedure declares.
        DBComm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal

        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function


    ''' <summary>
    ''' Devuelve El egreso por sucursal by Id
    ''' </summary>
    <WebMethod(Description:="Devuelve El egreso por sucursal by Id")>
    Public Function GetEgresoPorSucursalById(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim dbConn As New SqlClient.SqlConnection
        Dim DBComm As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        dbConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        DBComm.Connection = dbConn
        ' This variant binds its dates as DateTime and takes no currency, whereas
        ' GetEgresoPorSucursal binds Date and filters by currency, so the two can disagree on
        ' records near the range edges.
        DBComm.CommandText = "PORTAL_EGRESO_POR_SUCURSAL_BY_ID"
        DBComm.CommandType = CommandType.StoredProcedure

        DBComm.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        DBComm.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        DBComm.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        da.SelectCommand = DBComm
        da.Fill(ds)
        DBComm.Connection.Close()
        DBComm.Connection.Dispose()

        Return ds

    End Function


End Class
