Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Web.Configuration

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "InventarioFisico"
    ''' <summary>
    ''' Calls sp_NORVALOR_SAP_ARTICULO_EXISTENCIA_ALMACEN with an item code and a warehouse code and
    ''' returns its result sets in a new DataSet. There is no Try block, so a database error reaches
    ''' the caller as a web service fault rather than as a status string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de articulos filtrados por almacen")> _
    Public Function GetArticuloExistenciaPorAlmacen(ByVal CodArticulo As String, ByVal CodAlmacen As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        ' The connection is never opened here. SqlDataAdapter.Fill opens a closed connection for
        ' the fill and closes it again, so the Close and Dispose calls afterwards only release the
        ' object.
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection


        Mycommand.CommandText = "sp_NORVALOR_SAP_ARTICULO_EXISTENCIA_ALMACEN"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Mycommand.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        Myadapter.SelectCommand = Mycommand
        ' Fill adds one DataTable per result set the procedure returns, named Table, Table1 and so
        ' on. If the procedure returns no rows, the caller gets empty tables, not Nothing.
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Saves an inventory adjustment as one header row plus its lines inside a single SQL
    ''' transaction, so the rows are written together or not at all. It returns "SUCCESSFULL" after
    ''' the commit and "UNSUCCESSFULL" on any exception. Callers must compare these exact strings,
    ''' because no exception reaches them.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla traslado HDR, Recibe como Parametro el numero de documento")> _
    Public Function CreateUpdateAjusteInventario(ByVal Codigo As String, ByVal Fecha As String, ByVal Comentario As String, ByVal Tipo As String, ByVal CodigoAlmacen As String, ByVal Datos As Data.DataSet) As String
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Try

            MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Mycommand.Connection = MyConnection
            ' The connection is opened before BeginTransaction can be called. Each later
            ' ExecuteNonQuery on this command runs inside that transaction only because the
            ' command's Transaction property is set here. SqlClient refuses to execute a command
            ' on a connection that has a pending transaction unless that property points to it.
            Mycommand.Connection.Open()
            Mycommand.Transaction = MyConnection.BeginTransaction()

            Mycommand.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Fecha", SqlDbType.Date)
            Mycommand.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Tipo", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            ' NVarChar parameters declared without a size take their length from the value
            ' assigned. A long comment is therefore sent in full rather than truncated on the
            ' client side.
            Mycommand.Parameters("@Codigo").Value = Codigo
            ' Fecha arrives as text but goes into a Date parameter. It is converted only when the
            ' command executes, so an unparseable date throws inside ExecuteNonQuery. That lands
            ' in the Catch and yields "UNSUCCESSFULL" before any row is written.
            Mycommand.Parameters("@Fecha").Value = Fecha
            Mycommand.Parameters("@Comentario").Value = Comentario
            Mycommand.Parameters("@Tipo").Value = Tipo
            Mycommand.Parameters("@CodigoAlmacen").Value = CodigoAlmacen
            Mycommand.CommandType = CommandType.StoredProcedure


            Mycommand.CommandText = "NORVALOR_INSERT_AJUSTE_HDR"
            Mycommand.ExecuteNonQuery()

            ' The header procedure and the line procedure take different parameter lists, so the
            ' collection is emptied and rebuilt. The same command object is reused so that the
            ' lines stay in the header's transaction.
            Mycommand.Parameters.Clear()

            ' Line values are read from each DataRow, not from the method arguments. Codigo, Tipo
            ' and CodigoAlmacen on the lines can therefore differ from the header's values if the
            ' client fills them differently.
            Mycommand.Parameters.Add("@Codigo", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Tipo", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Existencia", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@Diferencia", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)

            Mycommand.CommandText = "NORVALOR_INSERT_AJUSTE_LINE"

            ' Only the second table of Datos, at index 1, is read; table 0 is ignored. If that
            ' table is empty, the header alone is written and still committed. If table 1 does not
            ' exist, an exception is thrown and the transaction is never committed.
            For i = 0 To Datos.Tables(1).Rows.Count - 1
                ' Reading a column of a row whose state is Deleted throws
                ' DeletedRowInaccessibleException. Rows the client removed from its DataSet are
                ' skipped here so they do not abort the whole save.
                If Datos.Tables(1).Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If

                Mycommand.Parameters("@Codigo").Value = Datos.Tables(1).Rows(i)("Codigo")
                Mycommand.Parameters("@Tipo").Value = Datos.Tables(1).Rows(i)("Tipo")
                Mycommand.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(i)("CodArticulo")
                Mycommand.Parameters("@CodigoAlmacen").Value = Datos.Tables(1).Rows(i)("CodigoAlmacen")
                ' A DBNull in Existencia or Diferencia is passed through to the procedure as SQL
                ' NULL.
                Mycommand.Parameters("@Existencia").Value = Datos.Tables(1).Rows(i)("Existencia")
                Mycommand.Parameters("@Diferencia").Value = Datos.Tables(1).Rows(i)("Diferencia")
                Mycommand.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(i)("NomArticulo")

                ' There is one round trip per line: a table with 20 live rows means 20 executions
                ' of NORVALOR_INSERT_AJUSTE_LINE, all inside the same open transaction.
                Mycommand.ExecuteNonQuery()
            Next

            ' The commit runs only after every line has been inserted. If any ExecuteNonQuery
            ' above throws, control jumps to the Catch without committing.
            Mycommand.Transaction.Commit()
            Mycommand.Connection.Close()
            Mycommand.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Closing a SqlConnection that still has a pending transaction rolls that transaction
            ' back. This removes the header and any lines already inserted by this call.
            MyConnection.Close()
            MyConnection.Dispose()
            Return "UNSUCCESSFULL"
        End Try
    End Function

    ''' <summary>
    ''' Writes one stock-audit row for an item moved by an inventory adjustment, using the same
    ''' procedure as InsertarAuditoriaStockKLKPOS. Here most fields are fixed rather than supplied
    ''' by the caller. No transaction is opened, and the exception message is discarded in favour of
    ''' "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")> _
    Public Function IntegradorAuditoriaStockAjusteInventario(ByVal CodArticulo As String, ByVal CodAlmOrigen As String, ByVal CodAlDestino As String, ByVal CantidadEntrada As Decimal, ByVal CantidadSalida As Decimal, ByVal NDocumento As String, ByVal NomArticulo As String, ByVal BplId As String, ByVal BplName As String, ByVal NumLine As Integer, ByVal CodAlmDestino As String) As String


        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Try



            MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Mycommand.Connection = MyConnection
            Mycommand.Connection.Open()


            'INNSERTAR AUDITORIA DE STOCK  

            Mycommand.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@DocDate", SqlDbType.DateTime)
            Mycommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Inqty", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@Balance", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@BplId", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@BplName", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Hora", SqlDbType.Int)
            Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@NumLine", SqlDbType.Int)

            Mycommand.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)

            ' Every row from this method gets ObjType "2" and TipoDoc "IA". Balance and Hora are
            ' sent as 0, and the item group and till fields are sent as empty strings.
            Mycommand.Parameters("@ObjType").Value = "2"
            Mycommand.Parameters("@DocNum").Value = NDocumento
            ' DocDate is the server's current date without a time part, never a value from the
            ' caller.
            Mycommand.Parameters("@DocDate").Value = Date.Today
            Mycommand.Parameters("@ItemCode").Value = CodArticulo
            Mycommand.Parameters("@Dscription").Value = NomArticulo
            Mycommand.Parameters("@Inqty").Value = CantidadEntrada
            Mycommand.Parameters("@Ouqty").Value = CantidadSalida
            Mycommand.Parameters("@Balance").Value = 0
            ' @WhsCode takes CodAlDestino, while @WhsCodeDest takes the separate argument
            ' CodAlmDestino and @WhsCodeHome takes CodAlmOrigen. A caller therefore has to supply
            ' all three warehouse arguments.
            Mycommand.Parameters("@WhsCode").Value = CodAlDestino
            Mycommand.Parameters("@BplId").Value = BplId
            Mycommand.Parameters("@BplName").Value = BplName
            Mycommand.Parameters("@ItmsGrpNam").Value = ""
            Mycommand.Parameters("@Hora").Value = 0
            Mycommand.Parameters("@CodCaja").Value = ""
            Mycommand.Parameters("@CodApertura").Value = ""
            Mycommand.Parameters("@TipoDoc").Value = "IA"
            Mycommand.Parameters("@NumLine").Value = NumLine

            Mycommand.Parameters("@WhsCodeHome").Value = CodAlmOrigen
            Mycommand.Parameters("@WhsCodeDest").Value = CodAlmDestino

            Mycommand.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"
            Mycommand.CommandType = CommandType.StoredProcedure
            Mycommand.ExecuteNonQuery()

            Mycommand.Connection.Close()
            Mycommand.Connection.Dispose()


            Return "SUCCESSFULL"

        Catch ex As Exception
            MyConnection.Close()
            MyConnection.Dispose()
            Return "UNSUCCESSFULL"
        End Try
    End Function

    ''' <summary>
    ''' Runs NORVALOR_GET_AjusteInventarioLines for one adjustment code and returns its result sets.
    ''' Like the other readers, it relies on Fill to open and close the connection and lets any
    ''' exception propagate.
    ''' </summary>
    <WebMethod(Description:="devuelve el dataset con datos de la tabla cabecera de ajustes de inventario")> _
    Public Function GetAjusteInventarioLines(ByVal codigo As String) As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection

        Mycommand.CommandText = "NORVALOR_GET_AjusteInventarioLines"
        Mycommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = codigo
        Mycommand.CommandType = CommandType.StoredProcedure
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' NORVALOR_AJUSTEINVENTARIO_SelectAll takes no parameters, so the caller receives everything
    ''' the procedure selects, and any filtering happens on the client.
    ''' </summary>
    <WebMethod(Description:="devuelve el dataset con datos de la tabla cabecera de ajustes de inventario")> _
    Public Function GetAjusteInventarioAll() As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "NORVALOR_AJUSTEINVENTARIO_SelectAll"
        Mycommand.CommandType = CommandType.StoredProcedure
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function


    ''' <summary>
    ''' Follows the same pattern as GetArticuloExistenciaPorAlmacen but filters only by warehouse,
    ''' through sp_NORVALOR_SAP_ARTICULO_ALMACEN.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de articulos filtrados por almacen")> _
    Public Function GetArticulosPorAlmacen(ByVal CodAlmacen As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection


        Mycommand.CommandText = "sp_NORVALOR_SAP_ARTICULO_ALMACEN"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Inserts a general-purpose stock-audit row. The caller supplies the object type, document
    ''' type, item group and both warehouses, and the method adds today's date and the current hour
    ''' and minute. It returns "1" on success and "0 " followed by the exception message on failure.
    ''' This differs from the "SUCCESSFULL" strings above, so callers test the leading character.
    ''' </summary>
    <WebMethod(Description:="Inserta registro de auditoria a la auditoria de stock")> _
    Public Function InsertarAuditoriaStockKLKPOS(ByVal ObjectType As String, ByVal NDocumento As String, ByVal CodArticulo As String, ByVal NomArticulo As String, ByVal InQty As Decimal, ByVal OuQty As Decimal, ByVal CodAlmacen As String, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal GrupoArticulo As String, ByVal TipoDoc As String, ByVal NumLine As Integer, ByVal WhsCodeHome As String, ByVal WhsCodeDest As String) As String

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Try


            MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Mycommand.Connection = MyConnection
            Mycommand.Connection.Open()


            'INNSERTAR AUDITORIA DE STOCK  
            Mycommand.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@DocDate", SqlDbType.DateTime)
            Mycommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Inqty", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@Balance", SqlDbType.Decimal)
            Mycommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@BplId", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@BplName", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@Hora", SqlDbType.Int)
            Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@NumLine", SqlDbType.Int)
            Mycommand.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            Mycommand.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)

            Mycommand.Parameters("@ObjType").Value = ObjectType
            Mycommand.Parameters("@DocNum").Value = NDocumento
            Mycommand.Parameters("@DocDate").Value = Date.Today
            Mycommand.Parameters("@ItemCode").Value = CodArticulo
            Mycommand.Parameters("@Dscription").Value = NomArticulo
            Mycommand.Parameters("@Inqty").Value = InQty
            Mycommand.Parameters("@Ouqty").Value = OuQty
            ' Balance is always sent as 0, so the procedure receives no running balance from this
            ' method.
            Mycommand.Parameters("@Balance").Value = 0
            Mycommand.Parameters("@WhsCode").Value = CodAlmacen
            Mycommand.Parameters("@BplId").Value = CodSucursal
            Mycommand.Parameters("@BplName").Value = Sucursal
            Mycommand.Parameters("@ItmsGrpNam").Value = GrupoArticulo
            ' Hora packs local time as the hour followed by two-digit minutes: 9:05 builds "9" &
            ' "05" = "905", and 14:30 builds "1430". The leading zero on minutes below 10 keeps
            ' 14:05 as 1405 rather than 145. The hour itself is not padded, so values run from 0
            ' (midnight, "000") to 2359. The string is converted to the Int parameter when the
            ' command runs.
            Mycommand.Parameters("@Hora").Value = System.DateTime.Now.Hour & IIf(System.DateTime.Now.Minute < 10, "0" & System.DateTime.Now.Minute, System.DateTime.Now.Minute)
            Mycommand.Parameters("@CodCaja").Value = ""
            Mycommand.Parameters("@CodApertura").Value = ""
            Mycommand.Parameters("@TipoDoc").Value = TipoDoc
            Mycommand.Parameters("@NumLine").Value = NumLine

            Mycommand.Parameters("@WhsCodeHome").Value = WhsCodeHome
            Mycommand.Parameters("@WhsCodeDest").Value = WhsCodeDest

            Mycommand.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"
            Mycommand.CommandType = CommandType.StoredProcedure
            Mycommand.ExecuteNonQuery()

            Mycommand.Connection.Close()
            Mycommand.Connection.Dispose()

            Return "1"

        Catch ex As Exception
            MyConnection.Close()
            MyConnection.Dispose()
            ' The connection is closed before returning, and the exception text is appended after
            ' "0 " so the caller can show or log the cause.
            Return "0 " & ex.Message
        End Try


    End Function

#End Region

#Region "Informe Reporte de Ventas NORVALOR_POS"


    ''' <summary>
    ''' Delegates to Informe.ConsultaVenta.ConsultarVentasGenerales with the same arguments in the
    ''' same order and returns its DataSet unchanged.
    ''' </summary>
    <WebMethod(Description:="Consultar listado de ventas generales")> _
    Public Function ConsultarVentasGenerales(ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, ByVal CodigoCaja As String, ByVal Moneda As String, ByVal Tipo As String) As DataSet
        Return Informe.ConsultaVenta.ConsultarVentasGenerales(FechaDesde, FechaHasta, CodigoCaja, Moneda, Tipo)
    End Function

    ''' <summary>
    ''' Fetches the lines of one sale for the general sales listing through
    ''' sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_New. It is keyed by invoice number, note
    ''' number, till, opening code and currency, all passed as text exactly as received.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con detalles de una Factura para el listado de ventas general")> _
    Public Function GetFacturaLineSeleccionNew(ByVal NDocumento As String, ByVal NNota As String, ByVal Caja As String, ByVal CodApertura As String, ByVal Moneda As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Mycommand2 As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_New"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        Mycommand.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NNota
        Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Mycommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Mycommand.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Reads the payment lines of one invoice. Fecha is sent as a Date parameter, so any time part
    ''' of the DateTime argument is dropped before the procedure sees it.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con detalles del cobro de una factura para el listado de ventas general")> _
    Public Function GetCobrosSeleccion(ByVal Factura As String, ByVal Caja As String, ByVal Fecha As DateTime, ByVal Moneda As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "sp_NORVALOR_COBROLINE_Seleccion"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@NroFactura", SqlDbType.NVarChar).Value = Factura
        Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Mycommand.Parameters.Add("@Fecha", SqlDbType.Date).Value = Fecha
        Mycommand.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Works as the counterpart of GetFacturaLineSeleccionNew for credit notes: it uses the same
    ''' till, opening and currency keys, but the note number alone instead of invoice plus note.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con detalles de una Nota de Credito para el listado de ventas general")> _
    Public Function GetNotaCreditoLineSeleccionRow(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String, ByVal Moneda As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Mycommand2 As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "sp_NORVALOR_NCREDITOLINE_Solo_SelectRowSeleccion_row"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
        Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Mycommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Mycommand.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Returns discount data for one till over a date range. Both limits are sent as DateTime with
    ''' their time parts, so whether the last day is fully covered depends on the time the caller
    ''' passes in FechaHasta.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Descuentos realizados para el listado de ventas general")> _
    Public Function GetListadoFacturasTotalDescuento(ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, ByVal CodigoCaja As String) As DataSet

        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "sp_NORVALOR_FACTURA_LISTADODESCUENTO"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodigoCaja
        Mycommand.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaDesde
        Mycommand.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaHasta
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Delegates to Informe.ConsultaVenta.ConsultarVentasDetalle and returns a single DataTable
    ''' rather than a DataSet. The till code comes first in the argument list here, unlike in
    ''' ConsultarVentasGenerales.
    ''' </summary>
    <WebMethod(Description:="Consultar listado de ventas detalladas")> _
    Public Function ConsultarVentasDetalle(ByVal CodigoCaja As String, ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime) As DataTable
        Return Informe.ConsultaVenta.ConsultarVentasDetalle(CodigoCaja, FechaDesde, FechaHasta)
    End Function

    ''' <summary>
    ''' The WebMethod attribute carries no Description. All filters, including TipoDescuento, are
    ''' forwarded unchanged to Informe.ConsultaVenta.ConsultarVentasConDescuento.
    ''' </summary>
    <WebMethod()> _
    Public Function ConsultarVentasConDescuento(ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, ByVal CodigoCaja As String, ByVal TipoDescuento As String, ByVal Moneda As String) As DataSet
        Return Informe.ConsultaVenta.ConsultarVentasConDescuento(FechaDesde, FechaHasta, CodigoCaja, TipoDescuento, Moneda)
    End Function

    ''' <summary>
    ''' Looks up one invoice by number, till and opening code through sp_NORVALOR_FACTURAHDR_LINE.
    ''' Unlike the listing methods above, it applies no currency filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con detalles de una factura con descuento")> _
    Public Function GetFacturaLineReporteDescto(ByVal NroFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Mycommand2 As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "sp_NORVALOR_FACTURAHDR_LINE"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@nroFactura", SqlDbType.NVarChar).Value = NroFactura
        Mycommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Mycommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()
        Return Ds
    End Function

#End Region

#Region "Informe Top de Ventas NORVALOR_POS"

    <WebMethod(Description:="Devuelve DataSet para el reporte con el Top de ventas, Recibe como Parametro Fecha desde - hasta - rango")> _
    Public Function GetListadoReporteTopVentas(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal Rango As String, ByVal Orden As String, ByVal GrupoArticulo As String, ByVal Categoria As String) As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet

        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection
        Mycommand.CommandText = "NORVALOR_TOPVENTAS"
        Mycommand.CommandType = CommandType.StoredProcedure

        Mycommand.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        Mycommand.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        Mycommand.Parameters.Add("@Rango", SqlDbType.NVarChar).Value = Rango
        Mycommand.Parameters.Add("@Orden", SqlDbType.NVarChar).Value = Orden
        Mycommand.Parameters.Add("@GrpArticulo", SqlDbType.NVarChar).Value = GrupoArticulo
        Mycommand.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)

        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds

    End Function


#End Region

#Region "Reposicion de Articulos NORVALOR_POS"

    ''' <summary>
    ''' sp_NORVALOR_REPOSICION_SelectRow is called with no parameters, so each call returns whatever
    ''' the procedure selects at that moment.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los articulos para enviar a reposicion")> _
    Public Function GetEnvioArticuloReposicion() As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection

        Mycommand.CommandText = "sp_NORVALOR_REPOSICION_SelectRow"
        Mycommand.CommandType = CommandType.StoredProcedure

        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Passes Codigo to sp_NORVALOR_REPOSICION_SelectRowItem and returns its result sets. As with
    ''' the other readers here, Fill manages the connection and errors propagate to the caller.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la estructura de la tabla")> _
    Public Function GetReposicionTabla(ByVal Codigo As String) As DataSet
        Dim MyConnection As SqlConnection = New SqlConnection
        Dim Mycommand As SqlCommand = New SqlCommand
        Dim Myadapter As SqlDataAdapter = New SqlDataAdapter
        Dim Ds As DataSet = New DataSet
        MyConnection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Mycommand.Connection = MyConnection

        Mycommand.CommandText = "sp_NORVALOR_REPOSICION_SelectRowItem"
        Mycommand.CommandType = CommandType.StoredProcedure
        Mycommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        Myadapter.SelectCommand = Mycommand
        Myadapter.Fill(Ds)
        Mycommand.Connection.Close()
        Mycommand.Connection.Dispose()

        Return Ds
    End Function

#End Region

End Class
