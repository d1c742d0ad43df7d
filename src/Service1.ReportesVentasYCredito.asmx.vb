' Exposes back-office report queries as ASMX web methods on the partial Service1 class, covering
' sales by customer, hourly operations, cost and profit, credit sales, payments on credit
' invoices, receivables and daily collections. Every method except the credit-note listing follows
' the same path: it builds its own connection from Globales.NORVALOR_BACKOFICE_ConnectionString,
' binds its arguments as typed parameters of one stored procedure, lets a SqlDataAdapter fill a
' new DataSet and returns it. Only the two daily collection methods then rename their tables. The
' methods share no state beyond that connection setting, so clients may call them in any order.
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports WSPOS.Service
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports Newtonsoft


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Reportes Gerencias"

    ''' <summary>
    ''' Returns the rows of NORVALOR_FACTURAS_POR_CLIENTE for a date range, Cedula and currency, with
    ''' every result set as one table.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte con el Top de ventas, Recibe como Parametro Fecha desde - hasta - rango")>
    Public Function GetListadoReporteVentasPorCliente(ByVal FechaInicio As Date, FechaFin As Date, Cedula As String, Moneda As String) As DataSet
        ' Each call creates its own connection, command, adapter and DataSet and shares none of
        ' them, so simultaneous web requests never touch each other's objects; the same four
        ' declarations open every query method below.
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        ' Every query method in this class reads this one shared setting, so they all run against
        ' the same back-office database.
        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_FACTURAS_POR_CLIENTE"
        ' With StoredProcedure the CommandText is only the procedure name, and the parameters
        ' below are matched to the procedure by name, not by position; a misspelt name makes the
        ' call fail at execution time.
        Comando.CommandType = CommandType.StoredProcedure

        ' DateTime keeps the time of day, so a FechaFin at midnight includes that day's later rows
        ' only if the procedure's own comparison adds them.
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        ' An NVarChar parameter added without a size takes its length from the assigned string, so
        ' a long Cedula or Moneda is sent whole rather than cut short.
        Comando.Parameters.Add("@Cedula", SqlDbType.NVarChar).Value = Cedula
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda

        ' Fill opens the connection itself when it is closed and closes it again afterwards. Each
        ' result set the procedure returns becomes one table named Table, Table1 and so on, and
        ' clients must address the tables by those names.
        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        ' Fill has already closed the connection, so this Close changes nothing; Dispose then
        ' releases the connection object.
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        ' The DataSet is serialized into the SOAP response with its schema, so clients receive
        ' exactly the column names and types that the procedure produced.
        Return Dataset

    End Function

    ''' <summary>
    ''' Calls NORVALOR_FACTURAS_POR_CLIENTE_LINE for a single document identified by NumFactura,
    ''' CodCaja and CodApertura, with TipoDoc and Moneda also sent. Unlike the range reports around
    ''' it, it takes no dates at all.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte con el Top de ventas, Recibe como Parametro Fecha desde - hasta - rango")>
    Public Function GetListadoReporteVentasPorClienteLine(ByVal NumFactura As String, CodCaja As String, CodApertura As String, Moneda As String, TipoDoc As String) As DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_FACTURAS_POR_CLIENTE_LINE"
        Comando.CommandType = CommandType.StoredProcedure

        ' All five keys are sent as text, so codes must arrive in the exact text form the
        ' procedure compares against. For example, a code stored with leading zeros must be sent
        ' with those zeros.
        Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

    ''' <summary>
    ''' Same shape as the customer report, but filtered by CodCliente through
    ''' NORVALOR_FACTURAS_POR_CLIENTE_TODOS.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte con el Top de ventas, Recibe como Parametro Fecha desde - hasta - rango")>
    Public Function GetListadoReporteFacturasPorClienteTodas(ByVal FechaInicio As Date, FechaFin As Date, CodCliente As String, Moneda As String) As DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        ' The connection is configured exactly as in the customer report. Only the procedure name
        ' and the CodCliente parameter differ between the two methods.
        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_FACTURAS_POR_CLIENTE_TODOS"
        Comando.CommandType = CommandType.StoredProcedure

        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

    ''' <summary>
    ''' Applies a date range and a separate time-of-day window. For example, FechaInicio and
    ''' FechaFin a week apart, with HoraInicio 08:00 and HoraFin 12:00, ask the procedure for
    ''' operations in that hour band across those dates. How the two limits combine is decided
    ''' inside sp_NORVALOR_FACTURAHDR_SelectReportedeOperacionesPorHora.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con operaciones relizadas entre un intervalo de tiempo")>
    Public Function GetOperacionesPorHora(ByVal FechaInicio As Date, FechaFin As Date, HoraInicio As DateTime, HoraFin As DateTime, CodCaja As String, Moneda As String) As DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectReportedeOperacionesPorHora"
        Comando.CommandType = CommandType.StoredProcedure

        ' The two date bounds stay DateTime, so any time carried in them is sent too, next to the
        ' separate hour window.
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        ' TimeOfDay drops the date part and sends only a TimeSpan for the SQL time type. A
        ' HoraInicio reading 14:30 on any day goes as 14:30:00.
        Comando.Parameters.Add("@HoraInicio", SqlDbType.Time).Value = HoraInicio.TimeOfDay
        Comando.Parameters.Add("@HoraFin", SqlDbType.Time).Value = HoraFin.TimeOfDay
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

    ''' <summary>
    ''' Calls NORVALOR_GetReporteCostoGananciaByRangoFecha with a day range and four text filters:
    ''' currency, article code, article group and category. The procedure decides what an empty
    ''' filter matches.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetReporteCostoGananciaByFecha(FechaDesde As Date, FechaHasta As Date, Moneda As String, CodArticulo As String, GrpArt As String, Categoria As String) As DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_GetReporteCostoGananciaByRangoFecha"
        Comando.CommandType = CommandType.StoredProcedure
        ' SqlDbType.Date keeps only the calendar day. A FechaHasta carrying 18:00 is sent as that
        ' day with no time, unlike the DateTime ranges used by the sales methods.
        Comando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaDesde
        Comando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaHasta
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Comando.Parameters.Add("@GrpArt", SqlDbType.NVarChar).Value = GrpArt
        Comando.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria


        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

    ''' <summary>
    ''' Takes the same four filters as GetReporteCostoGananciaByFecha but no date bounds, and calls
    ''' NORVALOR_GetReporteCostoGanancia instead.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los Vendedores")>
    Public Function GetReporteCostoGanancia(Moneda As String, CodArticulo As String, GrpArt As String, Categoria As String) As DataSet
        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_GetReporteCostoGanancia"
        Comando.CommandType = CommandType.StoredProcedure
        ' The parameter list is identical to the dated variant minus @FechaInicio and @FechaFin,
        ' so the two procedures must keep matching filter names for the methods to stay
        ' interchangeable.
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Comando.Parameters.Add("@GrpArt", SqlDbType.NVarChar).Value = GrpArt
        Comando.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

#Region "Punto de Venta 3.0 - Ventas Crédito"

    ''' <summary>
    ''' Lists credit-sale headers from sp_NORVALOR_FA_NC_SelectCabeceraListadoVentasACredito for one
    ''' till and a DateTime range, narrowed by currency, customer and seller.
    ''' GetListadoAbonosFacturasCreditoCabecera and GetListadoAbonosFacturasCreditoReporte accept
    ''' the same six arguments in the same order.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoCabecera(CodCaja As String, FechaInicio As DateTime, FechaFin As DateTime, Moneda As String, Cliente As String, Vendedor As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FA_NC_SelectCabeceraListadoVentasACredito"
        Comando.CommandType = CommandType.StoredProcedure
        ' CodCaja, Cliente and Vendedor are plain strings handed to the procedure. This method
        ' does nothing special with empty or missing values; the procedure defines what they
        ' match.
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@Cliente", SqlDbType.NVarChar).Value = Cliente
        Comando.Parameters.Add("@Vendedor", SqlDbType.NVarChar).Value = Vendedor

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Returns the detail rows of one credit-sale document from NORVALOR_FA_NC_VentasCredito_LINE.
    ''' The document is keyed by Ndoc, CodCaja, CodApertura and TipoDoc, and Moneda is also sent;
    ''' every key is a string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetDetallesVentasCredito(Ndoc As String, CodCaja As String, CodApertura As String, TipoDoc As String, Moneda As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_FA_NC_VentasCredito_LINE"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@Ndoc", SqlDbType.NVarChar).Value = Ndoc
        Comando.Parameters.Add("@CodCaja ", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura ", SqlDbType.NVarChar).Value = CodApertura
        Comando.Parameters.Add("@TipoDoc ", SqlDbType.NVarChar).Value = TipoDoc
        Comando.Parameters.Add("@Moneda ", SqlDbType.NVarChar).Value = Moneda

        ' As in every method here, the filled DataSet carries the procedure's default table names,
        ' because this method renames nothing.
        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Lists payment headers against credit invoices through
    ''' sp_NORVALOR_FACTURAHDR_SelectCabeceraListadoAbonoFactura. It takes exactly the filter
    ''' arguments of GetListadoFacturasCreditoCabecera, so a client can pass the same values to both
    ''' calls.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoAbonosFacturasCreditoCabecera(CodCaja As String, FechaInicio As DateTime, FechaFin As DateTime, Moneda As String, Cliente As String, Vendedor As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectCabeceraListadoAbonoFactura"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@Cliente", SqlDbType.NVarChar).Value = Cliente
        Comando.Parameters.Add("@Vendedor", SqlDbType.NVarChar).Value = Vendedor

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Returns the payment lines recorded against one invoice, keyed by NFactura, CodCaja and
    ''' CodApertura plus RefFacturaCred. Unlike the other detail queries in this region, it sends no
    ''' currency argument.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetDetallesAbonosVentasCredito(NFactura As String, CodCaja As String, CodApertura As String, RefFacturaCred As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "NORVALOR_RECIBOCOBROLINE_SelectListadoAbonoFactura"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@NFactura", SqlDbType.NVarChar).Value = NFactura
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Comando.Parameters.Add("@RefFacturaCred", SqlDbType.NVarChar).Value = RefFacturaCred

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Takes the same inputs as GetListadoAbonosFacturasCreditoCabecera but calls the Reporte
    ''' procedure instead of the Cabecera one, so the two can return differently shaped tables for
    ''' the same filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoAbonosFacturasCreditoReporte(CodCaja As String, FechaInicio As DateTime, FechaFin As DateTime, Moneda As String, Cliente As String, Vendedor As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_SelectReporteListadoAbonoFactura"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@Cliente", SqlDbType.NVarChar).Value = Cliente
        Comando.Parameters.Add("@Vendedor", SqlDbType.NVarChar).Value = Vendedor

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function


    ''' <summary>
    ''' Lists unpaid credit invoices for one customer without any date limit. The Caja variant below
    ''' filters by till instead, and the FechaEspec variants add a day range to each.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoPorCobrarCliente(CodCliente As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCliente"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Same query shape as the customer variant, with CodCaja as the only filter and no date limit.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoPorCobrarCaja(CodCaja As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCaja"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Adds a day range to the till-based receivables query. Both bounds are SqlDbType.Date, so
    ''' only their calendar days reach the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoPorCobrarCajaFechaEspec(CodCaja As String, FechaDesde As Date, FechaHasta As Date) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCajaFechaEspec"
        Comando.CommandType = CommandType.StoredProcedure
        ' @FechaDesde and @FechaHasta here use different names from the @FechaInicio and @FechaFin
        ' used by the sales reports, so each method must keep the exact names of its own
        ' procedure.
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Comando.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta


        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Mirrors GetListadoFacturasCreditoPorCobrarCajaFechaEspec with CodCliente as the filter. Its
    ''' dates are also truncated to whole days by SqlDbType.Date.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra apertura caja, Recibe como Parametro Id. de la apertura")>
    Public Function GetListadoFacturasCreditoPorCobrarClienteFechaEspec(CodCliente As String, FechaDesde As Date, FechaHasta As Date) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarClienteFechaEspec"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        Comando.Parameters.Add("@FechaDesde", SqlDbType.Date).Value = FechaDesde
        Comando.Parameters.Add("@FechaHasta", SqlDbType.Date).Value = FechaHasta

        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()


        Return Dataset

    End Function

    ''' <summary>
    ''' Passes all four arguments, in the same order, to
    ''' Informe.ConsultaNotasCredito.ConsultarNotasCreditoGenerales and returns its DataSet. The
    ''' query, its connection handling and its failure behaviour therefore live in that class, not
    ''' here.
    ''' </summary>
    <WebMethod(Description:="Consultar listado de Notas Credito generales")>
    Public Function ConsultarNotasCreditoGenerales(FechaDesde As Date, FechaHasta As Date, CodigoCaja As String, Moneda As String) As DataSet

        Return Informe.ConsultaNotasCredito.ConsultarNotasCreditoGenerales(FechaDesde, FechaHasta, CodigoCaja, Moneda)

    End Function

    ''' <summary>
    ''' Returns the lines of one credit note identified by NumNota, CodCaja and CodApertura, in the
    ''' given Moneda, from sp_NORVALOR_NCREDITOLINE_Solo_SelectRowSeleccion_New.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNotaCreditoLineSeleccionNew1(NumNota As String, CodCaja As String, CodApertura As String, Moneda As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim Comando1 As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "sp_NORVALOR_NCREDITOLINE_Solo_SelectRowSeleccion_New"
        Comando.CommandType = CommandType.StoredProcedure

        Comando.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda

        ' Only Comando is handed to the adapter, so it is the only command executed and the only
        ' source of the returned tables.
        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Dataset

    End Function

#End Region

#Region "INFORME DIARIO"
    ''' <summary>
    ''' Daily collections report for one till and a DateTime range, filtered by a single payment
    ''' form. Its result is post-processed by renaming the tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")>
    Public Function ConsultarPagosFormaPago(Caja As String, FechaInicio As DateTime, FechaFin As DateTime, FormaPago As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet
        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "PA_LISTADO_COBRO_FORMA_PAGO"
        Comando.CommandType = CommandType.StoredProcedure
        ' The method's argument names differ from the procedure's: FechaInicio goes to @FechaDesde
        ' and Caja goes to @CodigoCaja.
        Comando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaHasta ", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = Caja
        Comando.Parameters.Add("@FormaPago ", SqlDbType.NVarChar).Value = FormaPago


        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        ' The renaming requires the procedure to return at least two result sets, header first and
        ' payment forms second. With only one, Tables(1) throws and the client receives a fault
        ' instead of data. A client or report reading this DataSet must use Encabezado and
        ' FormaPago, not Table and Table1.
        Dataset.Tables(0).TableName = "Encabezado"
        Dataset.Tables(1).TableName = "FormaPago"


        Return Dataset

    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago otras monedas en el rango de fecha y por codigo de caja y forma de pago")>
    Public Function ConsultarPagosOtrasMonedas(FechaInicio As DateTime, FechaFin As DateTime, CodCaja As String, Fpago As String, Moneda As String, FpagoIGTF As String) As DataSet

        Dim Conexion As New SqlClient.SqlConnection
        Dim Comando As New SqlClient.SqlCommand
        Dim DataAdap As New SqlClient.SqlDataAdapter
        Dim Dataset As New DataSet

        Conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        Comando.Connection = Conexion
        Comando.CommandText = "PA_LISTADO_COBROS_OTRAS_MONEDAS"
        Comando.CommandType = CommandType.StoredProcedure
        Comando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        Comando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        Comando.Parameters.Add("@CodigoCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@TipoCobro", SqlDbType.NVarChar).Value = Fpago
        Comando.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Comando.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar).Value = FpagoIGTF

        ' The connection is opened and closed by Fill as in the other methods. The renaming below
        ' works only on the in-memory DataSet and needs no connection.
        DataAdap.SelectCommand = Comando
        DataAdap.Fill(Dataset)
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        ' The same two-result-set requirement applies here, in the same order. The second table is
        ' named OtrasMonedas rather than FormaPago, so code reading both daily reports must look
        ' up the detail table by a different name in each.
        Dataset.Tables(0).TableName = "Encabezado"
        Dataset.Tables(1).TableName = "OtrasMonedas"


        Return Dataset

    End Function

#End Region

#End Region

End Class
