Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Xml.XPath


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Serves purchase-order and goods-receipt data from the back-office database through stored
    ''' procedures. Read methods hand the command to SqlDataAdapter.Fill and return every result set
    ''' the procedure produces. Write methods open their own connection, set each argument on a
    ''' same-named parameter, run the procedure once and report the outcome as a string instead of
    ''' throwing. Each call builds a new connection from NORVALOR_BACKOFICE_ConnectionString, so no
    ''' state is shared between calls. Header and line inserts are separate calls with no shared
    ''' transaction, so a header already written stays even if a later line insert fails.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetArticuloTodosBusquedaEtiqueta() As DataSet
        Dim sqlConnection1 As New SqlConnection()
        Dim cmd As New SqlCommand
        Dim tableAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        sqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = sqlConnection1
        cmd.CommandText = "NORVALOR_ARTICULO_SelectAllBusquedaEtiqueta"
        cmd.CommandType = CommandType.StoredProcedure
        tableAdapter.SelectCommand = cmd
        tableAdapter.Fill(dataSet)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dataSet
    End Function

    ''' <summary>
    ''' Returns all result sets the procedure yields for one transaction id. Nothing renames them,
    ''' so Fill gives them its default names Table, Table1 and so on. There is no Try block, so a
    ''' database error reaches the caller as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con La Estructura de la Orden de Compra")>
    Public Function GetOrdenById(ByVal Id_Transaccion As String) As DataSet
        Dim sqlConnection1 As New SqlConnection()
        Dim cmd As New SqlCommand
        Dim tableAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        sqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = sqlConnection1
        cmd.CommandText = "NORVALOR_ORDENHDR_LINE_ById"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar).Value = Id_Transaccion
        tableAdapter.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it after reading, so the Close below
        ' changes nothing and Dispose only releases the object.
        tableAdapter.Fill(dataSet)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dataSet
    End Function

    <WebMethod(Description:="Devuelve DataSet con Informacion de un articulo,recibe como parametro el Id del articulo")>
    Public Function GetArticuloAByCodBusqueda(ByVal CodArticulo As String) As DataSet
        Dim sqlConnection1 As New SqlConnection()
        Dim cmd As New SqlCommand
        Dim tableAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        sqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = sqlConnection1
        cmd.CommandText = "NORVALOR_SAP_ARTICULO_ByCod"
        cmd.CommandType = CommandType.StoredProcedure
        ' The article code goes to the procedure exactly as received. Whether it must match
        ' exactly or partly, and what an unknown code returns, is decided there.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        tableAdapter.SelectCommand = cmd
        tableAdapter.Fill(dataSet)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dataSet
    End Function

    ''' <summary>
    ''' Writes one order header and returns "1" when the procedure reports affected rows and "0"
    ''' when it reports none. It never throws. Any failure comes back as ex.ToString, which holds
    ''' the exception type, message and stack trace, so callers must treat anything other than "1"
    ''' or "0" as an error.
    ''' </summary>
    <WebMethod(Description:="Crea la cabecera de una Orden de compra en la tabla NORVALOR_ORDENHDR")>
    Public Function CreateOrdenHDR(ByVal Id_Transaccion As String, ByVal Id_Proveedor As String, ByVal NombreProvedor As String, ByVal FechaModificacion As Date, ByVal FechaCreacion As Date, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal Comentario As String, ByVal Referencia As String, ByVal Enviado As Boolean, ByVal Id_Entrega As String, ByVal TotalBs As Decimal, ByVal TotalOM As Decimal, ByVal Moneda As String, ByVal Tasa As Decimal) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            ' The connection is opened inside the Try before any parameter is built, so a
            ' connection failure is also caught and returned as text.
            objCommand.Connection.Open()
            ' The parameters are declared first and given values by name below. SqlClient passes
            ' stored procedure parameters by name, so their order here does not have to match the
            ' procedure.
            objCommand.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Id_Proveedor", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NombreProvedor", SqlDbType.NVarChar)
            ' SqlDbType.Date keeps only the calendar day. A value of 14:30 on some day is stored
            ' as that day with no time.
            objCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            objCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            objCommand.Parameters.Add("@CodSucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Referencia", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Enviado", SqlDbType.Bit)
            objCommand.Parameters.Add("@Id_Entrega", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@TotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Moneda", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Tasa", SqlDbType.Decimal)
            objCommand.Parameters("@Id_Transaccion").Value = Id_Transaccion
            objCommand.Parameters("@Id_Proveedor").Value = Id_Proveedor
            objCommand.Parameters("@NombreProvedor").Value = NombreProvedor
            objCommand.Parameters("@FechaModificacion").Value = FechaModificacion
            objCommand.Parameters("@FechaCreacion").Value = FechaCreacion
            objCommand.Parameters("@CodSucursal").Value = CodSucursal
            objCommand.Parameters("@Sucursal").Value = Sucursal
            objCommand.Parameters("@Comentario").Value = Comentario
            objCommand.Parameters("@Referencia").Value = Referencia
            ' Every new header is written with @Enviado set to False, whatever the caller passes
            ' in.
            objCommand.Parameters("@Enviado").Value = False
            objCommand.Parameters("@Id_Entrega").Value = Id_Entrega
            objCommand.Parameters("@TotalBs").Value = TotalBs
            objCommand.Parameters("@TotalOM").Value = TotalOM
            objCommand.Parameters("@Moneda").Value = Moneda
            objCommand.Parameters("@Tasa").Value = Tasa
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_INSERT_ORDEN_HDR"
            Dim i, regi As Integer
            ' ExecuteNonQuery returns the affected row count, for example 1 for one inserted row,
            ' which gives regi = 1. It returns -1 when the procedure suppresses row counts, and
            ' that also maps to 0.
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            ' regi is an Integer. The String return type converts it, so the caller receives "1"
            ' or "0".
            Return regi
        Catch ex As Exception
            ' Dispose also closes the connection. This covers failures that happen after Open,
            ' where the Close in the Try was never reached.
            objConnection.Dispose()
            Return ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' Writes one order line, identified by Id_Transaccion and NroLinea. It follows the same "1",
    ''' "0" or exception-text result rule as CreateOrdenHDR. The call is independent of the header
    ''' insert, so lines can be written even if no header exists, unless the procedure itself
    ''' checks.
    ''' </summary>
    <WebMethod(Description:="Crea las Lineas de una Orden de compra en la tabla NORVALOR_ORDENLINE")>
    Public Function CreateOrdenLINE(ByVal Id_Transaccion As String, ByVal NroLinea As String, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal CodArticulo As String, ByVal NombreArticulo As String, ByVal Cantidad As Decimal, ByVal PrecioBs As Decimal, ByVal PrecioOM As Decimal, ByVal TotalBs As Decimal, ByVal TotalOM As Decimal, _
                               ByVal AlicuotaTransporte As Decimal, ByVal AlicuotaImpuesto As Decimal, ByVal AlicuotaOtros As Decimal, ByVal CostoUnitarioTotalBs As Decimal, ByVal CostoUnitarioTotalOM As Decimal, ByVal FechaExpiracion As Date, ByVal Lote As String) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NroLinea", SqlDbType.Int)
            objCommand.Parameters.Add("@CodSucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NombreArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            objCommand.Parameters.Add("@PrecioBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@PrecioOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal)
            objCommand.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@FechaExpiracion", SqlDbType.Date)
            objCommand.Parameters.Add("@Lote", SqlDbType.NVarChar)

            objCommand.Parameters("@Id_Transaccion").Value = Id_Transaccion
            ' NroLinea arrives as text but the parameter is Int. The conversion happens when the
            ' command runs, so "3" becomes 3, while text such as "3a" fails at ExecuteNonQuery and
            ' the Catch returns the exception text.
            objCommand.Parameters("@NroLinea").Value = NroLinea
            objCommand.Parameters("@CodSucursal").Value = CodSucursal
            objCommand.Parameters("@Sucursal").Value = Sucursal
            objCommand.Parameters("@CodArticulo").Value = CodArticulo
            objCommand.Parameters("@NombreArticulo").Value = NombreArticulo
            objCommand.Parameters("@Cantidad").Value = Cantidad
            objCommand.Parameters("@PrecioBs").Value = PrecioBs
            objCommand.Parameters("@PrecioOM").Value = PrecioOM
            objCommand.Parameters("@TotalBs").Value = TotalBs
            objCommand.Parameters("@TotalOM").Value = TotalOM
            objCommand.Parameters("@AlicuotaTransporte").Value = AlicuotaTransporte
            objCommand.Parameters("@AlicuotaImpuesto").Value = AlicuotaImpuesto
            objCommand.Parameters("@AlicuotaOtros").Value = AlicuotaOtros
            objCommand.Parameters("@CostoUnitarioTotalBs").Value = CostoUnitarioTotalBs
            objCommand.Parameters("@CostoUnitarioTotalOM").Value = CostoUnitarioTotalOM
            ' Date is a value type, so a line for an item without expiry still sends some date.
            ' Only its day part is kept.
            objCommand.Parameters("@FechaExpiracion").Value = FechaExpiracion
            objCommand.Parameters("@Lote").Value = Lote
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_INSERT_ORDEN_LINE"
            Dim i, regi As Integer
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return regi
        Catch ex As Exception
            objConnection.Dispose()
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Produces the next purchase-order number as a string from a single value returned by the
    ''' procedure. There is no Try block, so database errors reach the caller as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve Correlativo de la Orden de Compra")>
    Public Function GetNextOrdenNumber() As String
        Dim sqlConnection1 As New SqlConnection()
        Dim cmd As New SqlCommand
        Dim tableAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        sqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = sqlConnection1
        cmd.CommandText = "NORVALOR_POSGetNextOrdenNumber"
        cmd.CommandType = CommandType.StoredProcedure
        tableAdapter.SelectCommand = cmd
        tableAdapter.Fill(dataSet)
        ' A DBNull in the first cell means there is no previous value, so numbering starts at
        ' "000001". The check indexes table 0, row 0 directly, so a procedure that returns no rows
        ' makes this line throw instead of falling back.
        If IsDBNull(dataSet.Tables(0).Rows(0)(0)) Then
            Dim LastID As String = "000001"
            Return LastID
        Else
            ' The stored value is turned into text and passed to IncDecFunc with "SUMA". Its
            ' result is returned unchanged, so the number's format depends entirely on that
            ' function.
            Dim nextCorrelative As String = (IncDecFunc(CStr(dataSet.Tables(0).Rows(0)(0)), "SUMA"))
            Return nextCorrelative
        End If

    End Function

    ''' <summary>
    ''' Returns the result sets the procedure gives for one receipt transaction id. As in
    ''' GetOrdenById, the tables keep Fill's default names and errors are not caught.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con los impuestos de SAP B1")>
    Public Function GetEntradaById(ByVal Id_Transaccion As String) As DataSet
        Dim sqlConnection1 As New SqlConnection()
        Dim cmd As New SqlCommand
        Dim tableAdapter As New SqlDataAdapter
        Dim dataSet As New DataSet

        sqlConnection1.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = sqlConnection1
        cmd.CommandText = "NORVALOR_ENTRADAHDR_LINE_ById"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar).Value = Id_Transaccion
        tableAdapter.SelectCommand = cmd
        tableAdapter.Fill(dataSet)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return dataSet
    End Function

    ''' <summary>
    ''' Inserts or updates the stock of one article lot. The procedure decides which of the two
    ''' happens. Unlike CreateUpdateExistencia, every date written here comes from the caller. The
    ''' result is "1" for affected rows, "0" for none, or the full exception text.
    ''' </summary>
    <WebMethod(Description:="Ws en donde Actualizamos la existencia en los lotes")>
    Public Function InsertUpdateExistenciaLotes(ByVal CodArticulo As String, ByVal Lote As String, ByVal Existencia As Decimal, ByVal FechaExpiracion As Date, ByVal UltimaFechaCompra As Date, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date, ByVal Usuario As String) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Lote", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Existencia", SqlDbType.Decimal)
            ' All four date parameters use SqlDbType.Date, so any time of day sent by the caller
            ' is dropped.
            objCommand.Parameters.Add("@FechaExpiracion", SqlDbType.Date)
            objCommand.Parameters.Add("@UltimaFechaCompra", SqlDbType.Date)
            objCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            objCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            objCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            objCommand.Parameters("@CodArticulo").Value = CodArticulo
            objCommand.Parameters("@Lote").Value = Lote
            objCommand.Parameters("@Existencia").Value = Existencia
            objCommand.Parameters("@FechaExpiracion").Value = FechaExpiracion
            objCommand.Parameters("@UltimaFechaCompra").Value = UltimaFechaCompra
            objCommand.Parameters("@FechaCreacion").Value = FechaCreacion
            objCommand.Parameters("@FechaModificacion").Value = FechaModificacion
            objCommand.Parameters("@Usuario").Value = Usuario
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_EXISTENCIA_LOTE_InsertUpdate"
            Dim i, regi As Integer
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return regi
        Catch ex As Exception
            objConnection.Dispose()
            Return ex.ToString
        End Try


    End Function

    ''' <summary>
    ''' Sets the lot and expiry date of one article. "0" means the procedure reported no affected
    ''' rows, for example when nothing matched, and it is not an error. Failures come back as
    ''' exception text, as in the other writers.
    ''' </summary>
    <WebMethod(Description:="Ws en donde Actualizamos la existencia en los lotes")>
    Public Function UpdateLotesFechaExpiracionNORVALOR_SAP_ARTICULO(ByVal CodArticulo As String, ByVal Lote As String, ByVal FechaExpiracion As Date) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Lote", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@FechaExpiracion", SqlDbType.Date)
            objCommand.Parameters("@CodArticulo").Value = CodArticulo
            objCommand.Parameters("@Lote").Value = Lote
            objCommand.Parameters("@FechaExpiracion").Value = FechaExpiracion
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_SAP_ARTICULO_ActualizarLoteyFechaVencimiento"
            Dim i, regi As Integer
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return regi
        Catch ex As Exception
            objConnection.Dispose()
            Return ex.ToString
        End Try


    End Function

    ''' <summary>
    ''' Writes one goods-receipt header. Id_Orden carries the order reference and Anulado is passed
    ''' as text. The result follows the same "1", "0" or exception-text rule as CreateOrdenHDR, and
    ''' the lines are written separately by CreateEntradaLINE.
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure ")>
    Public Function CreateEntradaHDR(ByVal Id_Transaccion As String, ByVal Id_Proveedor As String, ByVal NombreProvedor As String, ByVal FechaModificacion As Date, ByVal FechaCreacion As Date, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal Comentario As String, ByVal Referencia As String, ByVal Enviado As Boolean, ByVal Id_Orden As String, ByVal TotalBs As Decimal, ByVal TotalOM As Decimal, ByVal Moneda As String, ByVal Tasa As Decimal, ByVal Anulado As String) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Id_Proveedor", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NombreProvedor", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            objCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            objCommand.Parameters.Add("@CodSucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Referencia", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Enviado", SqlDbType.Bit)
            objCommand.Parameters.Add("@Id_Orden", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@TotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Moneda", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Tasa", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Anulado", SqlDbType.NVarChar)
            objCommand.Parameters("@Id_Transaccion").Value = Id_Transaccion
            objCommand.Parameters("@Id_Proveedor").Value = Id_Proveedor
            objCommand.Parameters("@NombreProvedor").Value = NombreProvedor
            objCommand.Parameters("@FechaModificacion").Value = FechaModificacion
            objCommand.Parameters("@FechaCreacion").Value = FechaCreacion
            objCommand.Parameters("@CodSucursal").Value = CodSucursal
            objCommand.Parameters("@Sucursal").Value = Sucursal
            objCommand.Parameters("@Comentario").Value = Comentario
            objCommand.Parameters("@Referencia").Value = Referencia
            ' As with order headers, every new receipt header starts with @Enviado False,
            ' regardless of the Enviado argument.
            objCommand.Parameters("@Enviado").Value = False
            objCommand.Parameters("@Id_Orden").Value = Id_Orden
            objCommand.Parameters("@TotalBs").Value = TotalBs
            objCommand.Parameters("@TotalOM").Value = TotalOM
            objCommand.Parameters("@Moneda").Value = Moneda
            objCommand.Parameters("@Tasa").Value = Tasa
            ' Anulado is sent exactly as the caller wrote it. Any meaning of its values is up to
            ' the procedure.
            objCommand.Parameters("@Anulado").Value = Anulado
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_INSERT_ENTRADA_HDR"
            Dim i, regi As Integer
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return regi
        Catch ex As Exception
            objConnection.Dispose()
            Return ex.ToString
        End Try

    End Function


    ''' <summary>
    ''' Writes one receipt line. It has the same fields and result rule as CreateOrdenLINE plus
    ''' Estatus and CantPedido, and it runs outside any transaction shared with the header.
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure ")>
    Public Function CreateEntradaLINE(ByVal Id_Transaccion As String, ByVal NroLinea As String, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal CodArticulo As String, ByVal NombreArticulo As String, ByVal Cantidad As Decimal, ByVal Estatus As Boolean, ByVal CantPedido As Decimal, ByVal PrecioBs As Decimal, ByVal PrecioOM As Decimal, ByVal TotalBs As Decimal, ByVal TotalOM As Decimal, _
                               ByVal AlicuotaTransporte As Decimal, ByVal AlicuotaImpuesto As Decimal, ByVal AlicuotaOtros As Decimal, ByVal CostoUnitarioTotalBs As Decimal, ByVal CostoUnitarioTotalOM As Decimal, ByVal FechaExpiracion As Date, ByVal Lote As String) As String
        Dim objConnection As New SqlConnection
        Try
            Dim objCommand As New SqlCommand()
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NroLinea", SqlDbType.Int)
            objCommand.Parameters.Add("@CodSucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NombreArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Estatus", SqlDbType.Bit)
            objCommand.Parameters.Add("@CantPedido", SqlDbType.Decimal)
            objCommand.Parameters.Add("@PrecioBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@PrecioOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal)
            objCommand.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal)
            objCommand.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal)
            objCommand.Parameters.Add("@FechaExpiracion", SqlDbType.Date)
            objCommand.Parameters.Add("@Lote", SqlDbType.NVarChar)

            objCommand.Parameters("@Id_Transaccion").Value = Id_Transaccion
            ' As in CreateOrdenLINE, the text line number is converted to Int only when the
            ' command runs, so non-numeric text comes back as exception text.
            objCommand.Parameters("@NroLinea").Value = NroLinea
            objCommand.Parameters("@CodSucursal").Value = CodSucursal
            objCommand.Parameters("@Sucursal").Value = Sucursal
            objCommand.Parameters("@CodArticulo").Value = CodArticulo
            objCommand.Parameters("@NombreArticulo").Value = NombreArticulo
            objCommand.Parameters("@Cantidad").Value = Cantidad
            ' The Boolean goes to a Bit parameter, so True is stored as 1 and False as 0.
            objCommand.Parameters("@Estatus").Value = Estatus
            objCommand.Parameters("@CantPedido").Value = CantPedido
            objCommand.Parameters("@PrecioBs").Value = PrecioBs
            objCommand.Parameters("@PrecioOM").Value = PrecioOM
            objCommand.Parameters("@TotalBs").Value = TotalBs
            objCommand.Parameters("@TotalOM").Value = TotalOM
            objCommand.Parameters("@AlicuotaTransporte").Value = AlicuotaTransporte
            objCommand.Parameters("@AlicuotaImpuesto").Value = AlicuotaImpuesto
            objCommand.Parameters("@AlicuotaOtros").Value = AlicuotaOtros
            objCommand.Parameters("@CostoUnitarioTotalBs").Value = CostoUnitarioTotalBs
            objCommand.Parameters("@CostoUnitarioTotalOM").Value = CostoUnitarioTotalOM
            objCommand.Parameters("@FechaExpiracion").Value = FechaExpiracion
            objCommand.Parameters("@Lote").Value = Lote

            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_INSERT_ENTRADA_LINE"
            Dim i, regi As Integer
            i = objCommand.ExecuteNonQuery
            If i > 0 Then
                regi = 1
            Else
                regi = 0
            End If
            objCommand.Connection.Close()
            objCommand.Connection.Dispose()
            Return regi
        Catch ex As Exception
            objConnection.Dispose()
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one article's stock in one warehouse. It returns "SUCCESSFULL" or
    ''' "UNSUCCESSFULL", or on failure only ex.Message, not the full ex.ToString used by the methods
    ''' above. Callers must therefore compare against the two fixed words.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la Existencia por articulo")>
    Public Function CreateUpdateExistencia(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal Existencia As Decimal, ByVal FechaCreacion As Date, ByVal FechaModificacion As Date) As String

        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand()
        Dim rowsAffected As Integer
        Try
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.CommandText = "NORVALOR_POS_InsertOrUpdataExistencia"
            objCommand.CommandType = CommandType.StoredProcedure

            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            objCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            objCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            ' Both date parameters get the server's current date at midnight. The FechaCreacion
            ' and FechaModificacion arguments are not read.
            objCommand.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = DateTime.Today()
            objCommand.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = DateTime.Today()
            ' The connection is opened only after every parameter is set. The Finally disposes it
            ' on every path, which also closes it.
            objCommand.Connection.Open()
            rowsAffected = objCommand.ExecuteNonQuery

            ' A count of -1 from a procedure that suppresses row counts falls into the else
            ' branch, so it is reported as "UNSUCCESSFULL" even when the write took place.
            If rowsAffected > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            objConnection.Dispose()
        End Try
    End Function


End Class
