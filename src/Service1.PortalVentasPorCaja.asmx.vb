' Provides sales, stock and branch reporting queries as ASMX web methods. Each method builds its
' own SqlConnection, SqlCommand, SqlDataAdapter and DataSet. It points them at the branch
' back-office connection string, binds a date range plus an optional caja, branch or article code
' to one stored procedure, and lets the adapter fill the DataSet. The methods keep no state
' between calls apart from that shared connection string, so they can be called in any order and
' at the same time. All but the last return the DataSet unchanged; the last reduces the first cell
' of its result to a Decimal.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Security.Cryptography
Imports System.Xml.XPath
Imports Newtonsoft.Json
Imports System.Web.UI

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns the result sets that PORTAL_CANTIDAD_ARTIC_VENDIDOS_POR_CAJA produces for one caja
    ''' between FechaInicio and FechaFinal. All filtering and aggregation happen inside the
    ''' procedure. This method only binds the inputs and copies the returned rows into the DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve la cantidad de articulos vendidos por caja")> _
    Public Function GetCantidadArticulosVendidosPorCaja(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal CodCaja As String) As DataSet
        ' Connection, command, adapter and result are all local to this call, so concurrent
        ' requests never share a command or connection. The connection only gets a connection
        ' string here and stays closed until Fill needs it.
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        ' A new DataSet per call means the returned object belongs to the caller alone; nothing in
        ' the class keeps a reference to it.
        Dim NORVALOR_dataDS As New System.Data.DataSet

        ' Every method in this file queries through this same branch back-office connection
        ' string, so changing it redirects all of them at once.
        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_CANTIDAD_ARTIC_VENDIDOS_POR_CAJA"
        ' StoredProcedure makes CommandText a procedure name rather than SQL text. SqlClient then
        ' passes parameters by name, so the order of the Add calls need not match the procedure's
        ' declaration order; only the names must match.
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        ' SqlDbType.DateTime keeps the time of day, so a FechaFinal at midnight reaches the
        ' procedure as midnight, not as the end of that day. An unset DateTime.MinValue lies
        ' outside the SQL datetime range and makes the call throw.
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        ' No size is given, so SqlClient sizes the NVarChar from the string's length. A Nothing
        ' CodCaja is not sent as SQL NULL: a parameter whose Value is null counts as not supplied,
        ' so the procedure's default applies, or the call fails if the procedure has no default.
        NORVALOR_sqlCommandData.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        ' Fill opens the closed connection, runs the procedure, and adds one DataTable per result
        ' set, named Table, Table1 and so on. It then closes the connection again. A result set
        ' with no rows becomes a table with zero rows, and a SQL error or timeout propagates to
        ' the web service caller as a SqlException.
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        ' Because Fill has already returned the connection to its closed state, Close has nothing
        ' left to do here. Dispose then releases the connection object, which is not used again.
        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        ' The ASMX runtime serializes the DataSet as XML together with its schema, so callers
        ' receive the column names and types the procedure defined.
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Takes only the date range, with no caja or branch filter, so every row
    ''' PORTAL_VENTAS_DIARIAS_POR_SUCURSAL returns reaches the caller. Any grouping of those rows is
    ''' decided inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve las ventas diarias por sucursal")> _
    Public Function GetVentasDiariasSucursal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_DIARIAS_POR_SUCURSAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Unfiltered counterpart of the next two methods: the same date pair goes to
    ''' PORTAL_VENTAS_POR_FORMAPAGO. GetVentasPorFormasdePagoCaja adds a caja code and
    ''' GetVentasPorFormasdePagoCajaGlobal adds a branch id, each calling its own procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve las ventas por formas de pago")> _
    Public Function GetVentasPorFormasdePagoTodas(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_POR_FORMAPAGO"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve las ventas por formas de pago por caja")> _
    Public Function GetVentasPorFormasdePagoCaja(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal CodigoCaja As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_POR_FORMAPAGO_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        NORVALOR_sqlCommandData.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve las ventas por formas de pago globales")> _
    Public Function GetVentasPorFormasdePagoCajaGlobal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_POR_FORMAPAGO_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        NORVALOR_sqlCommandData.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Same inputs and binding as GetVentasPorFormasdePagoCaja; only the procedure differs,
    ''' PORTAL_CANTIDAD_FACTURAS_POR_CAJA. Because the caja code is a string, leading zeros or
    ''' padding are sent exactly as given, and matching them is left to the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve el total de facturas por caja")> _
    Public Function GetCantidadFacturasPorCaja(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime, ByVal CodigoCaja As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_CANTIDAD_FACTURAS_POR_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        NORVALOR_sqlCommandData.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve las sucursales pasando como parametro el codigo de la sucursal")> _
    Public Function GetSucursalesPorCodigo(ByVal CodigoSucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_SUCURSAL_CODIGO"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve total de bolivares por caja")> _
    Public Function GetTotalBolivaresPorCaja(ByVal CodigoCaja As String, ByVal FechaInicial As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_TOTALBS_POR_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicial
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve total de bolivares general ")> _
    Public Function GetTotalBolivaresGeneral(ByVal fechaInicio As Date, ByVal fechafinal As Date) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_TOTALBS_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve total dolares general ")> _
    Public Function GetTotalDolaresGeneral(ByVal fechaInicio As Date, ByVal fechafinal As Date) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_TOTALOM_GENERAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Runs PORTAL_CANTIDAD_ARTIC_VENDIDOS_GLOBAL, the unfiltered companion of the per-caja
    ''' procedure in GetCantidadArticulosVendidosPorCaja. Any ranking or top-row selection must
    ''' happen in SQL, because the DataSet is returned here without sorting or trimming.
    ''' </summary>
    <WebMethod(Description:="Devuelve articulo mas vendido de todas las sucursales")> _
    Public Function GetArticuloMasVendidoGeneral(ByVal fechaInicio As Date, ByVal fechafinal As Date) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_CANTIDAD_ARTIC_VENDIDOS_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Mirrors GetTotalBolivaresPorCaja in parameter order and binding: caja code first, then the
    ''' two bounds. The same three arguments therefore fetch the OM and the Bs totals for one caja
    ''' and period.
    ''' </summary>
    <WebMethod(Description:="Devuelve total de otras monedas por caja")> _
    Public Function GetTotalOMPorCaja(ByVal CodigoCaja As String, ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_TOTALOM_POR_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodigoCaja
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve el total global Bs por sucursal")> _
    Public Function GetTotalVentasGlobalesBsPorSucursal(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_GLOBALES_BS_POR_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        NORVALOR_sqlCommandData.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' OM twin of the previous method, with an identical signature and parameters; only the
    ''' procedure differs. The same three arguments fetch the Bs and OM figures for one branch and
    ''' period.
    ''' </summary>
    <WebMethod(Description:="Devuelve el total global OM por sucursal")> _
    Public Function GetTotalVentasGlobalesOMPorSucursal(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_GLOBALES_OM_POR_CAJA"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        NORVALOR_sqlCommandData.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Binds the same date pair and branch id as the two preceding methods but runs
    ''' PORTAL_VENTAS_UNIDADES_VENDIDAS_GLOBAL, so its result comes from that procedure alone.
    ''' </summary>
    <WebMethod(Description:="Devuelve el total global OM por sucursal")> _
    Public Function GetTotalUnidadesVendidasCajaGlobal(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime, ByVal IdSucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_VENTAS_UNIDADES_VENDIDAS_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal
        NORVALOR_sqlCommandData.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Date range only: PORTAL_CATEGORIA_MAS_VENDIDA_GLOBAL receives no branch or caja, so its
    ''' category results cover every row the procedure reads in that period.
    ''' </summary>
    <WebMethod(Description:="Devuelve el total Ventas por categoria Global")> _
    Public Function GetTotalUnidadesVendidasPorCategoriaGlobal(ByVal fechaInicio As DateTime, ByVal fechafinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_CATEGORIA_MAS_VENDIDA_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = fechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = fechafinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Runs PORTAL_TOTAL_UNIDADES_VENDIDAS_SUCURSAL_GLOBAL with just the dates.
    ''' GetTotalUnidadesVendidasPorSucursal, by contrast, restricts the query to one branch and cuts
    ''' its dates to whole days.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas  por sucursal")> _
    Public Function GetTotalUnidadesVendidasSucursal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_TOTAL_UNIDADES_VENDIDAS_SUCURSAL_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Runs PORTAL_ARTICULO_MAS_VENDIDO_GLOBAL, not the PORTAL_CANTIDAD_ARTIC_VENDIDOS_GLOBAL
    ''' procedure that GetArticuloMasVendidoGeneral uses. The two similarly named methods can
    ''' therefore return different columns and rows for the same range.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas  por sucursal")> _
    Public Function GetTotalArticuloMasVendidoSucursal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_ARTICULO_MAS_VENDIDO_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Date range only. Returned pieces come back from PORTAL_PIEZAS_DEVUELTAS_GLOBAL as a separate
    ''' result; no method in this file subtracts them from any sales total.
    ''' </summary>
    <WebMethod(Description:="Devuelve piezas devueltas total")> _
    Public Function GetPiezasDevueltasGlobal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_PIEZAS_DEVUELTAS_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Runs PORTAL_CANTIDAD_MAS_VENDIDA_GLOBAL over the date pair with no further filter. As with
    ''' the other global queries, every returned row is buffered in memory before the response is
    ''' serialized, so a wider range means a larger response.
    ''' </summary>
    <WebMethod(Description:="Devuelve Cantidad piezas con codigo global")> _
    Public Function GetCantidadPiezasMasVendidaGlobal(ByVal FechaInicio As DateTime, ByVal FechaFinal As DateTime) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_CANTIDAD_MAS_VENDIDA_GLOBAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    <WebMethod(Description:="Devuelve las unidades vendidas por sucursal en un rango de fecha")> _
    Public Function GetTotalUnidadesVendidasPorSucursal(ByVal FechaInicio As Date, ByVal FechaFinal As Date, ByVal Sucursal As String) As DataSet
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_UNIDADES_VENDIDAS_POR_SUCURSAL"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        ' SqlDbType.Date sends only the calendar day: a FechaInicio at 18:30 arrives as midnight
        ' of that day, and a FechaFinal at 09:15 likewise loses its time. Whether the end day is
        ' included is decided by the procedure.
        NORVALOR_sqlCommandData.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        NORVALOR_sqlCommandData.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        NORVALOR_sqlCommandData.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        Return NORVALOR_dataDS
    End Function

    ''' <summary>
    ''' Unlike the other methods, this one returns a single Decimal rather than a DataSet. It takes
    ''' the first column of the first row of the first result set that
    ''' PORTAL_EXISTENCIA_ARTICULO_GALPON returns for the article code, and ignores any further rows
    ''' or columns.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")> _
    Public Function GetUnidadesDisponiblesGalpon(ByVal Articulo As String) As Decimal
        Dim NORVALOR_sqlConnectionData As New System.Data.SqlClient.SqlConnection
        Dim NORVALOR_sqlCommandData As New System.Data.SqlClient.SqlCommand
        Dim NORVALOR_sqlDataAdapterData As New System.Data.SqlClient.SqlDataAdapter
        Dim NORVALOR_dataDS As New System.Data.DataSet

        NORVALOR_sqlConnectionData.ConnectionString = NORVALOR_BACKOFICE_ConnectionString_Sucursal
        NORVALOR_sqlCommandData.Connection = NORVALOR_sqlConnectionData
        NORVALOR_sqlCommandData.CommandText = "PORTAL_EXISTENCIA_ARTICULO_GALPON"
        NORVALOR_sqlCommandData.CommandType = CommandType.StoredProcedure
        NORVALOR_sqlCommandData.Parameters.Add("@Articulo", SqlDbType.NVarChar).Value = Articulo

        NORVALOR_sqlDataAdapterData.SelectCommand = NORVALOR_sqlCommandData
        NORVALOR_sqlDataAdapterData.Fill(NORVALOR_dataDS)

        ' The connection is released before the result is read; this works because the DataSet
        ' already holds its own copy of the rows.
        NORVALOR_sqlCommandData.Connection.Close()
        NORVALOR_sqlCommandData.Connection.Dispose()
        ' Three ways of not getting a number all land in the Catch: no result set, a result set
        ' with no rows, or a first cell that is DBNull or not convertible by CDec. For example, a
        ' cell holding 42.5 returns 42.5, while an article with no row goes to the Catch.
        Try
            Return CDec(NORVALOR_dataDS.Tables(0).Rows(0).Item(0))
        Catch
            ' Nothing converted to Decimal is 0D, so the caller receives 0 both for an article
            ' with zero stock and for a lookup that found nothing, and cannot tell the two apart
            ' from the value alone.
            Return Nothing
        End Try

    End Function

End Class
