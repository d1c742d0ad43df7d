Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Web
Imports System.Xml.Serialization
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports System.Net.Mime.MediaTypeNames
Imports System.Web.UI.WebControls
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Posts one collection's JSON to the ERP's /Cobro endpoint and returns the reply text. A
    ''' success body, an ERP error body and a local exception message all come back as plain
    ''' strings, so callers must read the content to tell them apart.
    ''' </summary>
    <WebMethod(Description:="Integra clientes del POS a PROFIT")>
    Public Function ProfitIntegrarCobro(ByVal jsonCobro As String) As String
        Dim wc As New Net.WebClient()
        ' UTF-8 is used both to encode the uploaded body and to decode the reply, so accented text
        ' survives in both directions.
        wc.Encoding = System.Text.Encoding.UTF8
        Dim uris As New Dictionary(Of String, Object)
        Try
            Dim respuesta As String
            Dim url As String = Globales.UrlAPIProfit & "/Cobro"
            wc.Headers.Add("Content-Type", "application/json")
            ' The payload is wrapped in square brackets, so jsonCobro must be one JSON object and
            ' not an array; {"a":1} is sent as [{"a":1}]. Braces inside jsonCobro are not read as
            ' format items because it is passed as an argument, not as the format string.
            respuesta = wc.UploadString(url, String.Format("[{0}]", jsonCobro))
            Return respuesta
        Catch ex As System.Net.WebException
            ' An HTTP error status raises WebException. When the ERP answered, its body is
            ' returned so the caller sees the ERP's own message. With no response, such as a
            ' name-resolution failure or a timeout, only the exception text is available.
            If Not IsNothing(ex.Response) Then
                Using reader As StreamReader = New StreamReader(ex.Response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            Else
                Return ex.Message
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same flow and return rules as ProfitIntegrarCobro, but the credit-note payload goes to
    ''' /DevolucionVenta.
    ''' </summary>
    <WebMethod(Description:="Integra clientes del POS a PROFIT")>
    Public Function ProfitIntegrarNotaCredito(ByVal jsonNC As String) As String
        Dim wc As New Net.WebClient()
        wc.Encoding = System.Text.Encoding.UTF8
        Dim uris As New Dictionary(Of String, Object)
        Try
            Dim respuesta As String
            Dim url As String = Globales.UrlAPIProfit & "/DevolucionVenta"
            wc.Headers.Add("Content-Type", "application/json")
            ' Same bracket wrapping as the collection call: jsonNC must be a single object, which
            ' is sent as a one-element array.
            respuesta = wc.UploadString(url, String.Format("[{0}]", jsonNC))
            Return respuesta
        Catch ex As System.Net.WebException
            If Not IsNothing(ex.Response) Then
                Using reader As StreamReader = New StreamReader(ex.Response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            Else
                Return ex.Message
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Fetches the ERP's /Sucursal endpoint and returns the JSON text unparsed.
    ''' </summary>
    <WebMethod(Description:="Obtiene las sucursales de profit")>
    Public Function ProfitGetSucursales() As String
        Dim wc As New Net.WebClient()
        wc.Encoding = System.Text.Encoding.UTF8
        Dim uris As New Dictionary(Of String, Object)
        Dim respuesta As String
        Dim objetos As JObject
        Try
            Dim url As String = Globales.UrlAPIProfit & "/Sucursal"
            respuesta = wc.DownloadString(url)
            Return respuesta
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns the POS stock totals from the back-office database. Any exception is swallowed by
    ''' the bare Catch, and the function then ends without a Return, so the caller receives Nothing
    ''' instead of a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todas las existencias de pos")>
    Public Function GetExistenciaTotalPOS() As DataSet
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim dta As New SqlDataAdapter
            Dim dts As New DataSet
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            ' The connection is opened explicitly, so Fill below finds it open and leaves it open;
            ' the Close and Dispose after Fill are what release it.
            cmd.Connection.Open()
            cmd.Parameters.Clear()
            cmd.CommandText = "sp_NORVALOR_GetExistenciaTotalPOS"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            dta.SelectCommand = cmd
            dta.Fill(dts)
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return dts
        Catch
            'quiere decir que no hay respuesta
        Finally
            ' Runs on every path, including the swallowed-exception path, where the connection
            ' would otherwise stay open; disposing an already disposed SqlConnection does nothing.
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Upserts each row of the first table into the consolidated stock for one branch and returns
    ''' "SUCCESSFULL" only after every row is sent. There is no Catch: a failing row ends the loop
    ''' and surfaces as a SOAP fault after Finally closes the connection. There is no transaction,
    ''' so rows before it stay written.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las existencia en consolidado")>
    Public Function SincronizarExistenciaConsolidado(ByVal Datos As DataSet, CodigoSucursal As String, Sucursal As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Try
        ' A DataSet with no tables or an empty first table skips the database entirely and still
        ' returns "SUCCESSFULL".
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnn
                cmd.Connection.Open()
                ' One command is reused for every row, so Parameters.Clear is needed; without it
                ' each pass would append another set of same-named parameters.
                For i As Decimal = 0 To Datos.Tables(0).Rows.Count - 1
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodArticulo")
                    cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i).Item("CodigoAlmacen")
                    ' The stock value is turned into text with its dot replaced by a comma before
                    ' it reaches the Decimal parameter; 12.5 becomes "12,5".
                    cmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(i).Item("Existencia"), ".", ",")
                    ' Both dates are today's date with no time part, sent the same way for every
                    ' row whether the procedure inserts or updates.
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    ' The user comes from the shared Globales setting, not from the caller, so
                    ' every row is stamped with the same user.
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Globales.usuario
                    cmd.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal
                    cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaConsolidado"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                Next
            End If
        End If
        Finally
        ' Connection is assigned only when there are rows, so for an empty DataSet it is still
        ' Nothing and this check keeps Finally from throwing.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If
        End Try
        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns the categories from the branch database in a table named "Table". The connection is
    ''' never opened here, so Fill opens and closes it itself. Errors are not caught and reach the
    ''' caller as SOAP faults, as in all the portal methods below.
    ''' </summary>
    <WebMethod(Description:="Devuelve las categorias")>
    Public Function GetObtenerCategoria() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        ' Uses the branch connection string, unlike the stock and synchronisation methods above,
        ' which use the main back-office one.
        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_OBTENER_CATEGORIA"
        cmd.CommandType = CommandType.StoredProcedure
        dta.SelectCommand = cmd
        dta.Fill(dts)
        ' Fill has already closed the connection by this point, so these calls only dispose it.
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Calls the same procedure as GetSucursalesAll but through the main back-office connection, so
    ''' the two methods can return different branch lists.
    ''' </summary>
    <WebMethod(Description:="Devuelve las sucursales para el portal estadistico")>
    Public Function GetSucursalesAllPortal() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Returns one result set from the main back-office database with default table names; it takes
    ''' no filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve las sucursales de SAP por almacen")>
    Public Function GetAlmacenSAPAll() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_ALMACEN_SAP"
        cmd.CommandType = CommandType.StoredProcedure
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Rango is passed through as text unchanged; its format and meaning are defined entirely by
    ''' the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades disponibles en todos los almacenes")>
    Public Function GetArticulosCatalogo(Rango As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_ARTICULO_TODOS"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' The category range goes to the procedure verbatim, and the branch database decides how it is
    ''' parsed.
    ''' </summary>
    <WebMethod(Description:="Devuelve los articulos por categoria")>
    Public Function GetArticulosPorCategoriaCatalogo(RangoCategoria As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_ARTICULO_POR_CATEGORIA"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@RangoCategoria", SqlDbType.NVarChar).Value = RangoCategoria
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Lists items without movement in a period for one branch, optionally narrowed by range and
    ''' item group, all passed as text.
    ''' </summary>
    <WebMethod(Description:="Devuelve todos los articulos sin movimiento")>
    Public Function GetArticuloSinMovimientoTodos(FechaInicio As Date, FechaFin As Date, IdSucursal As String, Rango As String, GrupoArt As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_ARTICULOS_SIN_MOVIMIENTO_TODOS"
        cmd.CommandType = CommandType.StoredProcedure
        ' SqlDbType.Date keeps only the calendar day, so any time of day in FechaInicio or
        ' FechaFin is dropped before the procedure sees it.
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        cmd.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        cmd.Parameters.Add("@GrupoArt", SqlDbType.NVarChar).Value = GrupoArt
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Units sold per category between two days for one branch and item group; both dates are sent
    ''' as Date, so time of day is discarded.
    ''' </summary>
    <WebMethod(Description:="Devuelve las unidades vendidas por categoria en un rango de fecha")>
    Public Function GetTotalUnidadesVendidasPorCategoria(FechaInicio As Date, FechaFinal As Date, IdSucursal As String, GrpArticulo As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_UNIDADES_VENDIDAS_POR_CATEGORIA"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        cmd.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = GrpArticulo
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Orden is passed as free text; which values sort ascending or descending is decided by the
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve los top por categorias")>
    Public Function GetTopVentas(FechaInicio As Date, FechaFin As Date, IdSucursal As String, Rango As String, Orden As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_TOPVENTAS"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        cmd.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        cmd.Parameters.Add("@Orden", SqlDbType.NVarChar).Value = Orden
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Same procedure as GetSucursalesAllPortal but read from the branch database.
    ''' </summary>
    <WebMethod(Description:="Devuelve las sucursales para el portal estadistico")>
    Public Function GetSucursalesAll() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Daily sales over a date range across all branches; it has no branch parameter.
    ''' </summary>
    <WebMethod(Description:="Devuelve las ventas en un rango de fecha")>
    Public Function GetTotalVentas(FechaInicio As Date, FechaFinal As Date) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_VENTAS_DIARIAS"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    <WebMethod(Description:="Devuelve las ventas por sucursal en un rango de fecha")>
    Public Function GetTotalVentasPorSucursal(FechaInicio As Date, FechaFinal As Date, Sucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_VENTAS_POR_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    <WebMethod(Description:="Devuelve las ventas brutas por sucursal en un rango de fecha")>
    Public Function GetTotalVentasBrutasPorSucursal(FechaInicio As Date, FechaFinal As Date, IdSucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_VENTAS_BRUTAS_POR_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@IdSucursal", SqlDbType.NVarChar).Value = IdSucursal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Dates go as Date, and the hour window goes separately as two strings, so the procedure alone
    ''' interprets the hour format.
    ''' </summary>
    <WebMethod(Description:="Devuelve las ventas por sucursal en un rango de fecha y hora")>
    Public Function GetTotalVentasPorSucursalHora(FechaInicio As Date, FechaFinal As Date, Sucursal As String, HoraInicio As String, HoraFinal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_VENTAS_POR_SUCURSAL_HORA"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.Date).Value = FechaFinal
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        cmd.Parameters.Add("@HoraInicio", SqlDbType.NVarChar).Value = HoraInicio
        cmd.Parameters.Add("@HoraFinal", SqlDbType.NVarChar).Value = HoraFinal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Unlike the methods above, the dates are sent as DateTime, so the time of day in FechaInicio
    ''' and FechaFinal is kept and narrows the range.
    ''' </summary>
    <WebMethod(Description:="Devuelve la factura mas alta por sucursal")>
    Public Function GetFacturaMasAltaSucursal(FechaInicio As Date, FechaFinal As Date, Sucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_FACTURA_MAS_ALTA_POR_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function

    ''' <summary>
    ''' Same DateTime handling as the per-branch version, but across every store.
    ''' </summary>
    <WebMethod(Description:="Devuelve la factura mas alta por tienda")>
    Public Function GetFacturaMasAltaTienda(FechaInicio As Date, FechaFinal As Date) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_FACTURA_MAS_ALTA_POR_TIENDA"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Highest amount for one register within a DateTime range, identified by CodCaja.
    ''' </summary>
    <WebMethod(Description:="Devuelve el monto mas alto por caja")>
    Public Function GetMontoMasAltoPorCaja(FechaInicio As Date, FechaFinal As Date, CodCaja As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_MONTO_ALTO_POR_CAJA"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
    ''' <summary>
    ''' Count of items sold by one branch, with DateTime bounds that keep their time of day.
    ''' </summary>
    <WebMethod(Description:="Devuelve la cantidad de articulos vendidos por sucursal en un rango de fecha")>
    Public Function GetCantidadArticulosVendidosSucursal(FechaInicio As Date, FechaFinal As Date, CodigoSucursal As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim dta As New SqlDataAdapter
        Dim dts As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        cmd.Connection = cnn
        cmd.CommandText = "PORTAL_CANTIDAD_ARTIC_VENDIDOS_POR_SUCURSAL"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFinal", SqlDbType.DateTime).Value = FechaFinal
        cmd.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal
        dta.SelectCommand = cmd
        dta.Fill(dts)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dts
    End Function
End Class
