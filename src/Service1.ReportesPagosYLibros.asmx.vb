' Exposes reporting data for payments, sales books, inventory books and items without movement as
' ASMX web methods. Each read method opens nothing itself: it builds a fresh SqlConnection from
' the shared back-office connection string, binds its arguments to one stored procedure and lets a
' SqlDataAdapter fill a new DataSet that the service serializes back to the caller. The methods
' share no state besides that connection string, so they can be called in any order.
' CreateOrUpdateParametrizacionCajaLibrodeVentas is the only writer: it walks a date-by-register
' grid and runs one stored procedure call per cell, reporting success or the error text as a
' string.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Returns the two result sets of the procedure under fixed names, so report clients can bind
    ''' to "Encabezado" and "OtrasMonedas" rather than to positions.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte de otras monedas en el caso TODOS - TODOS")>
    Public Function ConsultarPagosOtrasMonedasTodos(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_LISTADO_OM_Todos"
        SQLComando.CommandType = CommandType.StoredProcedure
        ' Both dates are sent as DateTime, so any time of day in the arguments reaches the
        ' procedure unchanged.
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed in the read methods. Each result set of the procedure becomes one
        ' DataTable, named Table, Table1 and so on by default.
        SQLDataAdapter.Fill(SQLDataSet)
        ' Releases the connection object once the data is copied into the DataSet, which stays
        ' usable after the connection is gone. If Fill throws, the exception reaches the caller as
        ' a SOAP fault.
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()

        'Establecemos el nombre de las tablas del DataSet
        SQLDataSet.Tables(0).TableName = "Encabezado"
        ' The procedure must return at least two result sets; with only one, indexing Tables(1)
        ' throws before anything is returned.
        SQLDataSet.Tables(1).TableName = "OtrasMonedas"

        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Looks up serial records for one serial within a date range and an exact amount; the caller
    ''' gets whatever tables the procedure returns, under the default names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Seriales del POS")>
    Public Function GetConsultarSerialesCodigoFechaMonto(Serial As String, FechaDesde As Date, FechaHasta As Date, Monto As Decimal) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBRO_DENOMINACIONUSD_Fecha_Monto_SelectRow"
        SQLComando.CommandType = CommandType.StoredProcedure
        ' NVarChar is added without a size, so SqlClient sizes it from the value. A Nothing value
        ' leaves the parameter unsupplied rather than sent as SQL NULL, so the procedure's default
        ' applies or the call fails.
        SQLComando.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta
        ' Decimal is bound without explicit precision or scale, so they are taken from the value
        ' passed in.
        SQLComando.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Same lookup as the amount variant, but filtered by currency type text instead of an amount.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Seriales del POS")>
    Public Function GetConsultarSerialesCodigoFechaTipoMoneda(Serial As String, FechaDesde As Date, FechaHasta As Date, TipoMoneda As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBRO_DENOMINACIONUSD_Fecha_Moneda_SelectRow"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta
        SQLComando.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Narrows the currency-type lookup further by denomination, calling its own procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Seriales del POS")>
    Public Function GetConsultarSerialesCodigoFechaTipoMonedaDenominacion(Serial As String, FechaDesde As Date, FechaHasta As Date, TipoMoneda As String, Denominacion As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBRO_DENOMINACIONUSD_Moneda_Denominacion_SelectRow"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta
        SQLComando.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        ' Denominacion arrives as text but is bound as Decimal, so the value is converted when the
        ' command runs; text that is not a valid number makes Fill throw instead of returning
        ' data.
        SQLComando.Parameters.Add("@Denominacion", SqlDbType.Decimal).Value = Denominacion
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Base serial lookup with only serial and date range; the three variants above add one or two
    ''' filters each and call separate procedures.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Seriales del POS")>
    Public Function GetConsultarSeriales(Serial As String, FechaDesde As Date, FechaHasta As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBRO_DENOMINACIONUSD_SelectRow"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaDesde
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaHasta
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Returns IGTF collections for one register and one payment type over a date range.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Cobros de IGTF")>
    Public Function Get_ReportePagosIGTF(FechaInicio As Date, FechaFin As Date, CodCaja As String, TipoFpago As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBROLINE_Select_IGTF_reporte"
        ' SqlDbType.Date carries only the day, so a FechaInicio of some day at 17:30 reaches the
        ' procedure as that day with no time; the range is day-based here, unlike the DateTime
        ' methods above.
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SQLComando.Parameters.Add("@TipoFPago", SqlDbType.NVarChar).Value = TipoFpago
        ' Setting CommandType after adding parameters is fine, since nothing is sent until Fill
        ' runs.
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Same IGTF data over a date range and register, but grouped by payment form through a
    ''' separate procedure, so it takes no payment-type filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Cobros de IGTF agrupado por forma de pago")>
    Public Function Get_ReportePagosIGTFAgrupadoFormapago(FechaInicio As Date, FechaFin As Date, CodCaja As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_COBROLINE_Select_IGTFAgrupadoFormapago_reporte"
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Takes no arguments; returns the payment-form list the procedure prepares for filtering the
    ''' IGTF report, such as filling the TipoFpago choice of Get_ReportePagosIGTF.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra caja")>
    Public Function GetFpagoAll() As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_FORMAPAGO_FiltroReporteIGTF_SelectAll"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Returns surplus records for one register; the time of day in both dates is kept because they
    ''' are bound as DateTime.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte de sobrantes")>
    Public Function GetListadoReporteSobrante(FechaInicio As Date, FechaFin As Date, CodCaja As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_SOBRANTE_SelectRow"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Same surplus report across all registers, so no register code is sent and a different
    ''' procedure is called.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet para el reporte de sobrantes")>
    Public Function GetListadoReporteSobranteTodas(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_SOBRANTE_SelectRow_Todos"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaDesde", SqlDbType.DateTime).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaHasta", SqlDbType.DateTime).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Returns change given for one register and currency type, with day-only dates.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los vueltos")>
    Public Function GetReporteVueltos(FechaInicio As Date, FechaFin As Date, CodCaja As String, TipoMoneda As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_VUELTO"
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SQLComando.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar).Value = TipoMoneda
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Cash change with decimals for one register; it has no currency-type filter, unlike
    ''' GetReporteVueltos.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los vueltos en efectivo con decimal")>
    Public Function GetReporteVueltosEfectivoDecimal(FechaInicio As Date, FechaFin As Date, CodCaja As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_VUELTO_efectivo_decimal"
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Detailed sales book for a day-only date range, with the default command timeout of 30
    ''' seconds.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de ventas detallado")>
    Public Function GetLibrodeVentasDetallado(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_NORVALOR_LIBRO_DEVENTAS_DETALLADO"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' General sales book for a date range; this procedure may run long, hence the raised timeout.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de ventas")>
    Public Function GetLibrodeVentas(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        ' CommandTimeout is in seconds: 2000000 seconds is about 23 days, so in practice the call
        ' waits for the procedure however long it takes and only a connection or server error ends
        ' it early.
        SQLComando.CommandTimeout = 2000000
        SQLComando.CommandText = "REPORTE_LibroVentasGeneral"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Same inputs as GetLibrodeVentas but calls the variant procedure restricted to the selected
    ''' dates, with the same long timeout.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de ventas")>
    Public Function GetLibrodeVentasGeneralByParametros(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandTimeout = 2000000
        SQLComando.CommandText = "REPORTE_LibroVentasGeneral_ByFechasSelected"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Reads the per-register, per-date settings for the sales book over a date range;
    ''' CreateOrUpdateParametrizacionCajaLibrodeVentas writes the same settings back.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de ventas")>
    Public Function GetParametrizacionCajaLibrodeVentas(FechaInicio As Date, FechaFin As Date) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "sp_Parametrizacion_LibroVenta_SelectAll"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Saves a grid of sales-book settings: each row is a date, each column after the first is a
    ''' register code and each cell is that register's flag for that date. Returns "0" when every
    ''' cell was sent, otherwise the exception message; callers must compare the string rather than
    ''' expect a DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de ventas")>
    Public Function CreateOrUpdateParametrizacionCajaLibrodeVentas(DatosCajasLibro As DataTable) As String


        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion


        Try
            'Abrimos la conexión
            If SQLComando.Connection.State = System.Data.ConnectionState.Closed Then SQLComando.Connection.Open()
            SQLComando.CommandText = "sp_Parametrizacion_LibroVenta_InsertorUpdate"
            SQLComando.CommandType = CommandType.StoredProcedure

            'insertamos los detalles
            SQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            ' The three parameters are created once and only their values change per cell, so each
            ' execution sends the current row's date and the current column's code and flag.
            SQLComando.Parameters.Add("@Fecha", SqlDbType.Date)
            SQLComando.Parameters.Add("@Check", SqlDbType.Bit)

            ' A table with no rows skips all work and still returns "0".
            If DatosCajasLibro.Rows.Count > 0 Then
                For i As Integer = 0 To DatosCajasLibro.Rows.Count - 1


                    ' The date is read by column name, while the inner loop skips column index 0
                    ' by position, so the "Fecha" column has to be the first column or it would
                    ' also be sent as a register code.
                    SQLComando.Parameters("@Fecha").Value = DatosCajasLibro.Rows(i)("Fecha")
                    ' One call per register column per row: with columns Fecha, C01 and C02 and
                    ' three rows, the procedure runs 3 × 2 = 6 times. A table holding only Fecha
                    ' runs it zero times and returns "0".
                    For e As Integer = 1 To DatosCajasLibro.Columns.Count - 1


                        ' The column name itself is sent as the register code, so the grid's
                        ' headers must match register codes exactly.
                        SQLComando.Parameters("@CodCaja").Value = DatosCajasLibro.Columns(e).ColumnName
                        ' The cell goes into a Bit parameter; a DBNull cell is sent as SQL NULL,
                        ' and a value that cannot convert to a bit throws into the Catch.
                        SQLComando.Parameters("@Check").Value = DatosCajasLibro.Rows(i)(e)

                        '----ejecutamos la insercion de un detalle en la tabla de detalles
                        SQLComando.ExecuteNonQuery()

                    Next

                Next

            End If

            'Cerramos la conexión
            If SQLComando.Connection.State = System.Data.ConnectionState.Open Then
                ' Disposes the connection only if it is still open; Open above ran in this Try, so
                ' it normally is.
                SQLComando.Connection.Close()
                SQLComando.Connection.Dispose()
            End If
            ' "0" is the success marker the caller checks for.
            Return "0"
        Catch ex As Exception
            ' The inner Try makes a failure while closing invisible, so the original error message
            ' is still what the caller receives.
            Try
                'Cerramos la conexión
                If SQLComando.Connection.State = System.Data.ConnectionState.Open Then
                    SQLComando.Connection.Close()
                    SQLComando.Connection.Dispose()
                End If

            Catch

            End Try
            ' A Nothing table also lands here, since reading its Rows throws and that exception's
            ' message is returned.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Inventory book for a date range and one warehouse code, with the same long timeout as the
    ''' sales book.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de Inventario")>
    Public Function GetLibrodeInventario(FechaInicio As Date, FechaFin As Date, CodAlmacen As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        ' 2000000 seconds, about 23 days, as in the sales book methods.
        SQLComando.CommandTimeout = 2000000
        SQLComando.CommandText = "REPORTE_LibroDeInventario"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        ' The warehouse code is passed through as given; any meaning of an empty code is up to the
        ' procedure.
        SQLComando.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Same inputs as GetLibrodeInventario but calls the variant procedure restricted to the
    ''' selected dates.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con el libro de Inventario")>
    Public Function GetLibrodeInventarioByParametros(FechaInicio As Date, FechaFin As Date, CodAlmacen As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandTimeout = 2000000
        SQLComando.CommandText = "REPORTE_LibroDeInventario_ByFechasSelected"
        SQLComando.CommandType = CommandType.StoredProcedure
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        SQLComando.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Returns the table layout for the items-without-movement report for a date range and item
    ''' group, used alongside GetArticulosSinMovimiento, which returns the data itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve estructura del reporte de articulos sin movimiento")>
    Public Function GetArticulosSinMovimientoEstructura(FechaInicio As Date, FechaFinal As Date, GrpArticulo As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_SAP_ARTICULOS_Select_ArticulosSinMovimientoEstructura"
        SQLComando.CommandType = CommandType.StoredProcedure
        ' Bound as DateTime, so the time of day is kept, unlike the day-only sales and inventory
        ' books.
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        SQLComando.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = GrpArticulo
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

    ''' <summary>
    ''' Returns the items-without-movement rows for a date range, item group and category.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos del reporte de articulos sin movimiento")>
    Public Function GetArticulosSinMovimiento(FechaInicio As Date, FechaFinal As Date, GrpArticulo As String, Categoria As String) As DataSet
        Dim SQLConexion As New SqlConnection
        Dim SQLComando As New SqlCommand
        Dim SQLDataAdapter As New SqlDataAdapter
        Dim SQLDataSet As New DataSet
        SQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLComando.Connection = SQLConexion
        SQLComando.CommandText = "NORVALOR_SAP_ARTICULOS_Select_ArticulosSinMovimiento"
        SQLComando.CommandType = CommandType.StoredProcedure
        ' 999999999 seconds is about 31.7 years, so the call waits on the procedure without a
        ' practical limit.
        SQLComando.CommandTimeout = 999999999
        SQLComando.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        SQLComando.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        SQLComando.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = GrpArticulo
        SQLComando.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
        SQLDataAdapter.SelectCommand = SQLComando
        SQLDataAdapter.Fill(SQLDataSet)
        SQLComando.Connection.Close()
        SQLComando.Connection.Dispose()
        Return SQLDataSet
    End Function

End Class
