' Serves report data as ASMX web methods: each method builds a SqlCommand for one stored
' procedure, binds its arguments as named parameters, lets a SqlDataAdapter fill a new DataSet,
' then closes and disposes the connection and returns the DataSet to the SOAP client. The methods
' share no state except the connection string read from Globales on every call, so they can be
' called in any order and at the same time. They differ only in the procedure name and the
' parameters sent. The expense and income groups each pair a date-filtered listing with a detail
' query keyed by transaction number and three lookups that take no input. ConsultarVentasProductos
' is the exception: it runs no SQL here and hands its arguments to Informe.ConsultaVenta.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security
Imports Newtonsoft
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json
Imports System.Web.Script.Services
Imports System.Web.Configuration
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Takes only a date range and a currency, with no register code and no opening id, so one call
    ''' returns rows across every register the procedure covers, in whatever tables it produces.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos para el reporte de cierre de caja agrupado, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoCierresAgrupadoCajas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Moneda As String) As DataSet
        ' All four ADO.NET objects are created fresh per request and never stored in fields, so
        ' overlapping web calls cannot interfere with each other's command or data.
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        ' The connection string comes from Globales each time the method runs; every method here
        ' uses the same one, so they all target the same database.
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' With CommandType.StoredProcedure the text must be the bare procedure name; SqlClient
        ' sends an RPC call and matches parameters by their string names, so the order of the Add
        ' calls below does not matter.
        MiConsulta.CommandText = "sp_NORVALOR_APERTURACAJA_SelectAllListadoCajas"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' SqlDbType.DateTime keeps the time of day, so a FechaInicio of 14:30 reaches the
        ' procedure as 14:30 rather than midnight.
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        ' No Size is given, so SqlClient takes the length from the string passed; a Nothing
        ' argument leaves the parameter with no value, which SQL Server reports as not supplied
        ' unless the procedure declares a default.
        MiConsulta.Parameters.Add("@Moneda ", SqlDbType.NVarChar).Value = Moneda
        ' Fill only runs the SelectCommand, so no insert, update or delete commands are
        ' configured.
        MiAdaptador.SelectCommand = MiConsulta
        ' Fill opens the closed connection, runs the procedure, adds one DataTable per result set
        ' (named Table, Table1 and so on), and closes the connection again because it found it
        ' closed; a procedure that returns no result set leaves the DataSet with no tables.
        MiAdaptador.Fill(MiDataset)
        ' The connection is already closed by Fill, so Close changes nothing here; Dispose then
        ' releases the connection object. A database error inside Fill is thrown from this method
        ' and reaches the client as a SOAP fault.
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        ' ASMX serializes the DataSet together with its schema, so the client gets column names
        ' and types as well as rows.
        Return MiDataset
    End Function

    <WebMethod(Description:="Devuelve DataSet con los datos para el reporte de cierre de caja")>
    Public Function GetListadoCierres(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Moneda As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "sp_NORVALOR_APERTURACAJA_SelectAllListado"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' The argument Caja is bound to @CodCaja; only the quoted string has to match the
        ' procedure, so the argument can be renamed freely but the string cannot.
        MiConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        MiConsulta.Parameters.Add("@Moneda ", SqlDbType.NVarChar).Value = Moneda
        MiAdaptador.SelectCommand = MiConsulta
        ' The same Fill, Close and Dispose sequence is used here; each procedure result becomes
        ' its own table in the returned DataSet.
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Closing data for one register and a date range; no currency parameter is sent, unlike the
    ''' two listings above.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos de cierre caja")>
    Public Function GetListadoCierresFecha(ByVal Caja As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' The procedure name here comes from the CIERRE family rather than APERTURACAJA, so its
        ' columns need not match the two listings above.
        MiConsulta.CommandText = "sp_NORVALOR_CIERRE_SelectRowFecha"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        ' The end date is DateTime like the start date, so a bound of 18:00 excludes or includes
        ' rows by exact time, depending on how the procedure compares.
        MiConsulta.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ' Carga Datos para el Listado de Egresos
    <WebMethod(Description:="Devuelve DataSet con listado de Egresos")>
    Public Function GetListadoReporteEgresos(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Motivo As String, ByVal CodTenedorV As String, ByVal AprobadoPor As String, ByVal TipoMoneda As String) As DataSet
        ' Six inputs drive the expense listing: a date range plus four text filters, all forwarded
        ' unchanged with no checks in this method.
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' The header procedure is paired with the BOVEDALINE detail procedure used by
        ' GetListadoReporteEgresosLine.
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_ListadoSelectRow"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' SqlDbType.Date sends only the calendar day: a FechaInicio of 14:30 arrives as that day
        ' with no time, unlike the DateTime bounds of the closing reports.
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        ' The four text filters are always sent, even when empty; this method does no defaulting
        ' or filtering of its own, so the meaning of an empty value rests with the procedure.
        MiConsulta.Parameters.Add("@Motivo", SqlDbType.NVarChar).Value = Motivo
        MiConsulta.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar).Value = CodTenedorV
        MiConsulta.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar).Value = AprobadoPor
        ' TipoMoneda is passed as free text; no currency code is validated here.
        MiConsulta.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Detail rows for one expense transaction, selected by transaction number and currency instead
    ''' of by dates.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con detalles de un Egreso al Listado de Egresos")>
    Public Function GetListadoReporteEgresosLine(ByVal NroTransaccion As String, ByVal TipoMoneda As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDALINE_ListadoSelectedRow"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' NroTransaccion is sent as text even if it looks numeric, so leading zeros or spaces
        ' reach the procedure exactly as given.
        MiConsulta.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        MiConsulta.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        MiAdaptador.SelectCommand = MiConsulta
        ' A transaction number with no matching rows is not an error here; the client simply
        ' receives whatever empty result the procedure returns.
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ' Carga Datos para los Combos del Listado de Egresos
    <WebMethod(Description:="Devuelve DataSet con Motivos de Egresos realizados al Listado de Egresos")>
    Public Function GetMotivosEgresosRealizados() As DataSet
        ' No parameters are added before Fill, so the result depends only on the data the
        ' procedure reads; clients can call it at any time.
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' Lists the reasons recorded on expenses already made, from the BOVEDAHDR header family.
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_MotivosEgresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Same parameterless pattern, returning the value holders found on recorded expenses.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Tenedores de Valor de Egresos realizados al Listado de Egresos")>
    Public Function GetTenedoresdeValorEgresosRealizados() As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' Only the procedure name differs from the motives lookup above; adapter setup and cleanup
        ' are identical.
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_TenedoresdeValorEgresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Parameterless lookup of the approving users found on recorded expenses.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Usuarios autorizantes de Egresos realizados al Listado de Egresos")>
    Public Function GetUsuariosEgresosRealizados() As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_UsuariosEgresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        ' An empty source yields an empty result rather than an exception, as Fill does not fail
        ' on zero rows.
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ' Carga Datos para el Listado de Ingresos
    <WebMethod(Description:="Devuelve DataSet con listado de Ingresos")>
    Public Function GetListadoReporteIngresos(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Motivo As String, ByVal CodTenedorV As String, ByVal AprobadoPor As String, ByVal TipoMoneda As String) As DataSet
        ' Mirrors GetListadoReporteEgresos with the same argument names and parameter types, but
        ' calls the BOVEDAINGRESOSHDR procedure; the two share no code, so a change to one must be
        ' repeated by hand in the other.
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_ListadoSelectRow"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' Date typing again truncates both bounds to the day, matching the expense listing.
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        MiConsulta.Parameters.Add("@Motivo", SqlDbType.NVarChar).Value = Motivo
        MiConsulta.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar).Value = CodTenedorV
        MiConsulta.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar).Value = AprobadoPor
        ' The currency filter comes last here, as in the expense listing, though order does not
        ' affect named binding.
        MiConsulta.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Detail rows for one income transaction, keyed by NroTransaccion and TipoMoneda like the
    ''' expense detail.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con detalles de un Ingresos al Listado de Ingresos")>
    Public Function GetListadoReporteIngresosLine(ByVal NroTransaccion As String, ByVal TipoMoneda As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        ' BOVEDAINGRESOSLINE is the line-level counterpart of the income header procedure.
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_ListadoSelectedRow"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
        MiConsulta.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ' Carga Datos para los Combos del Listado de Ingresos
    <WebMethod(Description:="Devuelve DataSet con Motivos de Ingresos realizados al Listado de Ingresos")>
    Public Function GetMotivosIngresosRealizados() As DataSet
        ' Parameterless lookup of the reasons recorded on income movements.
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_MotivosIngresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        ' The filled DataSet is returned as is, with no sorting or renaming of columns here.
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Parameterless lookup of the value holders found on income movements.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Tenedores de Valor de Ingresos realizados al Listado de Ingresos")>
    Public Function GetTenedoresdeValorIngresosRealizados() As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_TenedoresdeValorIngresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Parameterless lookup of the approving users found on income movements.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Usuarios autorizantes de Ingresos realizados al Listado de Ingresos")>
    Public Function GetUsuariosIngresosRealizados() As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_UsuariosIngresosRealizados"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiAdaptador.SelectCommand = MiConsulta
        ' Nothing is cached between calls, so every request runs the procedure again.
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Returns a DataTable rather than a DataSet, so the client receives a single table.
    ''' </summary>
    <WebMethod(Description:="Consultar listado de ventas por grupo de artículos o artículo")>
    Public Function ConsultarVentasProductos(ByVal CodigoCaja As String, ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime,
        ByVal CodigoSeleccionado As String, ByVal TipoBusqueda As String) As DataTable
        ' Runs no SQL here: the five arguments go unchanged, in the same order, to
        ' Informe.ConsultaVenta.ConsultarVentasProductos, and its DataTable or exception is passed
        ' straight back to the caller.
        Return Informe.ConsultaVenta.ConsultarVentasProductos(CodigoCaja, FechaDesde, FechaHasta, CodigoSeleccionado, TipoBusqueda)
    End Function

    ''' <summary>
    ''' Movement of articles by document type for one group over a date range.
    ''' </summary>
    <WebMethod(Description:="Trae los datos del reporte Movimiento de articulos por tipo de articulo")>
    Public Function GetReporteMovimientoProductosTipoDoc(ByVal Grupo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Reporte_MovimientoDeProductoTipoDoc"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' Grupo is the only selector; no article code is sent, unlike the next method.
        MiConsulta.Parameters.Add("@Grupo", SqlDbType.NVarChar).Value = Grupo
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        ' Both bounds are DateTime, so the time of day in FechaFin is kept.
        MiConsulta.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    <WebMethod(Description:="Trae los datos del reporte Movimiento de articulos por tipo de articulo")>
    Public Function GetReporteMovimientoProductosTipoDocPorArticulo(ByVal CodArticulo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "Reporte_MovimientoDeProductoTipoDoc_XCodArticulo"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' CodArticulo is passed through unchanged; an unknown code yields whatever the procedure
        ' returns for no match.
        MiConsulta.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Sales per seller over a date range in one currency.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetReporteVendedores(ByVal FechaDesde As Date, ByVal FechaHasta As Date,
                                         ByVal CodVendedor As String, ByVal Moneda As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "REPORTE_VentasPorVendedor"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' Date typing drops the time: a FechaHasta of 23:59 reaches the procedure as just that
        ' day.
        MiConsulta.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        MiConsulta.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta
        ' CodVendedor is sent as given, empty strings included.
        MiConsulta.Parameters.Add("@CodVendedor", SqlDbType.NVarChar).Value = CodVendedor
        MiConsulta.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Calls REPORTE_Vendedores with seller and currency filters; the attribute text speaks of
    ''' articles without movement, but the code only runs this seller procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve estructura del reporte de articulos sin movimiento")>
    Public Function GetReporteVendedoresCASIO(ByVal FechaI As Date, ByVal FechaF As Date, ByVal Vendedor As String, ByVal Moneda As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "REPORTE_Vendedores"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' Unlike GetReporteVendedores, these bounds are DateTime, so a time of 14:30 survives here
        ' while it is dropped there.
        MiConsulta.Parameters.Add("@FechaI", SqlDbType.DateTime).Value = FechaI
        MiConsulta.Parameters.Add("@FechaF", SqlDbType.DateTime).Value = FechaF
        MiConsulta.Parameters.Add("@Vendedor", SqlDbType.NVarChar).Value = Vendedor
        MiConsulta.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Advances recorded in one register between two dates.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con listado de anticipos en una caja especifica")>
    Public Function GetListadoAnticiposPorCaja(ByVal FechaInicio As Date,
                                               ByVal FechaFin As Date, ByVal CodCaja As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "NORVALOR_ANTICIPOCLIENTE_ListadoAnticiposPorCaja"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        ' FechaFin is bound to @FechaFinal and CodCaja to @CodigoCaja; the quoted names must
        ' follow the procedure, not the argument names.
        MiConsulta.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFin
        MiConsulta.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodCaja
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Same as the register version but filtered by customer code through a separate procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con listado de anticipos de un cliente especifico")>
    Public Function GetListadoAnticiposPorCliente(ByVal FechaInicio As Date,
                                               ByVal FechaFin As Date, ByVal CodCliente As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "NORVALOR_ANTICIPOCLIENTE_ListadoAnticiposPorCliente"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFin
        ' CodCliente replaces the register code; both dates keep the same binding as above.
        MiConsulta.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Movements that changed a customer's credit balance; the customer code comes first in the
    ''' signature, before the dates.
    ''' </summary>
    <WebMethod(Description:="Consulta los movimientos que afectaron el saldo a favor de un cliente")>
    Public Function GetSaldoAFavorCliente_EstadoCuenta_Listado(ByVal CodCliente As String,
                                                               ByVal FechaInicio As Date, ByVal FechaFinal As Date) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "NORVALOR_Select_EstadoCuenta_SaldoAFavorCliente_LISTADO"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        ' Date typing means only the day of each bound is sent.
        MiConsulta.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Quotation report for one register and date range; its signature and parameters are identical
    ''' to GetListadoCotizaciones, and only the procedure differs.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con reporte de cotizaciones")>
    Public Function GetListadoCotizacionesReporte(ByVal FechaInicio As Date,
                                                 ByVal FechaFin As Date, ByVal CodCaja As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "NORVALOR_COTIZACION_SelectReporte"
        MiConsulta.CommandType = CommandType.StoredProcedure
        ' FechaInicio and FechaFin are sent as @FechaDesde and @FechaHasta, the names the
        ' procedure expects.
        MiConsulta.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        MiConsulta.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodCaja
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function

    ''' <summary>
    ''' Quotation listing from the header procedure, with the same three inputs bound the same way
    ''' as the report above.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con listado de cotizaciones")>
    Public Function GetListadoCotizaciones(ByVal FechaInicio As Date,
                                                 ByVal FechaFin As Date, ByVal CodCaja As String) As DataSet
        Dim MiConexion As New SqlClient.SqlConnection
        Dim MiConsulta As New SqlClient.SqlCommand
        Dim MiAdaptador As New SqlClient.SqlDataAdapter
        Dim MiDataset As New DataSet
        MiConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        MiConsulta.Connection = MiConexion
        MiConsulta.CommandText = "NORVALOR_COTIZACIONHDR_SELECT_LISTADO"
        MiConsulta.CommandType = CommandType.StoredProcedure
        MiConsulta.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        MiConsulta.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        ' CodCaja goes as @CodigoCaja, matching the advance-by-register query rather than the
        ' @CodCaja used by the closing reports.
        MiConsulta.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodCaja
        MiAdaptador.SelectCommand = MiConsulta
        MiAdaptador.Fill(MiDataset)
        MiConsulta.Connection.Close()
        ' Dispose here ends this connection object; the next call builds its own.
        MiConsulta.Connection.Dispose()
        Return MiDataset
    End Function
End Class
