Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports System.Security.Cryptography

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Integrador"

    ''' <summary>
    ''' Reads the price lists pending for one branch by running
    ''' NORVALOR_@NORVALOR_LISTAS_PRECIO_SelectAll_PorEnviarSucursal. Fill creates one table per
    ''' result set the procedure returns, named Table, Table1 and so on. If no result set comes
    ''' back, the caller gets an empty DataSet rather than Nothing. Database errors are not caught
    ''' here: they reach the web service caller after the Finally block has closed the connection.
    ''' </summary>
    <WebMethod(Description:="Obtiene una lista donde muestra todas las listas de precio nuevas o modificadas por sincronizar.")> _
    Public Function GetListasPreciosIntegradorKLKPOS(ByVal Sucursal As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        ' Each method in this class builds its own connection from the same Globales connection
        ' string, so no connection or transaction is shared between web calls.
        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        Try
        ' Open sits inside the Try, so the Finally block also runs when Open itself fails. Close
        ' on a connection that never opened does nothing.
        cmd.Connection.Open()
        cmd.CommandText = "NORVALOR_@NORVALOR_LISTAS_PRECIO_SelectAll_PorEnviarSucursal"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

        da.SelectCommand = cmd
        da.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
        ' This line is reached only when Fill completed, because an exception leaves the method
        ' through the Finally block without coming here.
        GetListasPreciosIntegradorKLKPOS = ds

    End Function

    ''' <summary>
    ''' Marks one price list as sent for a branch through
    ''' NORVALOR_@NORVALOR_LISTAS_PRECIO_UpdateEnviadoSucursal, keyed by list code and branch. It
    ''' reports the outcome as text rather than as a Boolean.
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function ActualizaEstatusListasPrecioIntegradorKLKPOS(ByVal Codigo As String, ByVal Sucursal As String) As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_@NORVALOR_LISTAS_PRECIO_UpdateEnviadoSucursal"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

        ' The parameters are bound before the connection opens. This works because their values
        ' are only sent when ExecuteNonQuery runs.
        Try
        cmd.Connection.Open()
        ' The result rests on the affected-row count: one or more updated rows gives "SUCCESSFULL"
        ' and zero gives "UNSUCCESSFULL". If the procedure runs with row counting switched off,
        ' ExecuteNonQuery returns -1, and the answer is "UNSUCCESSFULL" even when rows changed.
        If cmd.ExecuteNonQuery > 0 Then
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            ' Finally runs after either Return as well as after an exception, so the connection is
            ' released on every path. A second Dispose of the same connection has no further
            ' effect.
            cmd.Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Answers whether the price list exists for the branch by running
    ''' NORVALOR_SAP_LISTAPRECIO_ExisteListaPrecio and testing for rows. The content of the rows is
    ''' never read, only whether any are present. Database errors propagate to the caller.
    ''' </summary>
    <WebMethod(Description:="Verifica la existencia del articulo en el almacen de destino especifico")> _
    Public Function ExisteListaDestino(ByVal CodListaPrecio As String, ByVal CodSucursal As String) As Boolean

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        Try
        cmd.Connection.Open()
        cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_ExisteListaPrecio"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal

        da.SelectCommand = cmd
        da.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
        ' Two empty cases both give False: a procedure that returns no result set leaves zero
        ' tables, and one that returns an empty result leaves a table with zero rows. Only the
        ' first table is examined, so extra result sets do not change the answer. For example, a
        ' first table with 3 rows gives True.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ExisteListaDestino = True
            Else
                ExisteListaDestino = False
            End If
        Else
            ExisteListaDestino = False
        End If


    End Function

    ''' <summary>
    ''' Returns the price lists related to one price list code. Unlike the methods above, it
    ''' swallows any exception and returns Nothing, so a caller must treat Nothing as failure and
    ''' cannot see the cause.
    ''' </summary>
    <WebMethod(Description:="Devuelve las listas de precios por sucursal")> _
   Public Function GetListasPreciosPPALSucursalIntegrador(ByVal CodListaPrecio As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Try

            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            cmd.Connection = cnn
            cmd.Connection.Open()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_LISTAPRECIO_GetListasPreciosPPALSucursalIntegrador"
            cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
            da.SelectCommand = cmd
            da.Fill(ds)
            ' On success the connection is closed here. The Catch path closes it through cnn,
            ' which is the same object as cmd.Connection.
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            GetListasPreciosPPALSucursalIntegrador = ds

        Catch ex As Exception
            cnn.Close()
            GetListasPreciosPPALSucursalIntegrador = Nothing
        End Try

    End Function


#End Region

#Region "PRECIOS INTEGRADOR"

    ''' <summary>
    ''' Follows the same read pattern as GetListasPreciosIntegradorKLKPOS, but over
    ''' NORVALOR_@NORVALOR_PRECIOS_SelectAll_PorEnviarSucursal. Errors propagate after the
    ''' connection is closed, and an empty DataSet means no result set came back.
    ''' </summary>
    <WebMethod(Description:="Obtiene una lista donde muestra todas las listas de precio nuevas o modificadas por sincronizar.")> _
    Public Function GetPreciosIntegradorKLKPOS(ByVal Sucursal As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        Try
        cmd.Connection.Open()
        cmd.CommandText = "NORVALOR_@NORVALOR_PRECIOS_SelectAll_PorEnviarSucursal"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal

        da.SelectCommand = cmd
        da.Fill(ds)
        Finally
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try
        GetPreciosIntegradorKLKPOS = ds

    End Function

    ''' <summary>
    ''' Returns the prices of one article within one price list. As in
    ''' GetListasPreciosPPALSucursalIntegrador, every failure, including a failed Open, yields
    ''' Nothing instead of an error.
    ''' </summary>
    <WebMethod(Description:="Devuelve las listas de precios por sucursal")> _
    Public Function GetPreciosSucursalIntegrador(ByVal CodArticulo As String, ByVal CodListaPrecio As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        Try

            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            cmd.Connection = cnn
            cmd.Connection.Open()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_PRECIO_SelectAllByCodigoIntegrador"
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
            da.SelectCommand = cmd
            da.Fill(ds)
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            GetPreciosSucursalIntegrador = ds

        Catch ex As Exception
            cnn.Close()
            GetPreciosSucursalIntegrador = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Marks one price as sent, keyed by article code, price list and branch together. The same
    ''' row-count rule as ActualizaEstatusListasPrecioIntegradorKLKPOS decides between "SUCCESSFULL"
    ''' and "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Devuelve la existencia de articulos de sap")> _
    Public Function ActualizaEstatusPrecioIntegradorKLKPOS(ByVal Codigo As String, ByVal ListaPrecio As String, ByVal Sucursal As String) As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_@NORVALOR_PRECIOS_UpdateEnviadoSucursal"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio

        Try
        cmd.Connection.Open()
        If cmd.ExecuteNonQuery > 0 Then
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Else
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "UNSUCCESSFULL"
        End If
        Finally
            cmd.Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one article price from a DataTable through
    ''' NORVALOR_SAP_PRECIOS_CreatePreciosArticulosBySincronizacion and returns a status string. The
    ''' string is "0" when the procedure affected rows, "1" when it affected none, or a message
    ''' starting with "Error in: " when anything throws. Only the first row of datos is read; any
    ''' further rows are ignored.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")> _
 Public Function CreatePreciosArticulosBySincronizacion(ByVal datos As DataTable) As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As DataSet

        Try

            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            cmd.Connection = cnn

            cmd.Connection.Open()
            ' Rows(0) throws when datos has no rows, and Item throws when a column is missing;
            ' both land in the Catch and come back as the error string. The incoming table must
            ' use these exact column names, which differ from the parameter names:
            ' "CodigoListaPrecio", "MargenGanacia", "CodigoAlmacen" and lower-case "usuario".
            cmd.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = datos.Rows(0).Item("CodigoListaPrecio")
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = datos.Rows(0).Item("CodArticulo")
            ' Values are passed exactly as read from the row, and a DBNull cell reaches the
            ' procedure as SQL NULL.
            cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = datos.Rows(0).Item("Precio")
            cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal).Value = datos.Rows(0).Item("PrecioUSD")
            cmd.Parameters.Add("@Costo", SqlDbType.Decimal).Value = datos.Rows(0).Item("Costo")
            cmd.Parameters.Add("@MargenGanancia", SqlDbType.Decimal).Value = datos.Rows(0).Item("MargenGanacia")
            cmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = datos.Rows(0).Item("CodMoneda")
            cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = datos.Rows(0).Item("CodigoAlmacen")
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = datos.Rows(0).Item("FechaCreacion")
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = datos.Rows(0).Item("FechaModificacion")
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = datos.Rows(0).Item("usuario")
            cmd.CommandText = "NORVALOR_SAP_PRECIOS_CreatePreciosArticulosBySincronizacion"
            cmd.CommandType = CommandType.StoredProcedure

            ' For example, a procedure reporting 1 affected row gives "0", and one that touches
            ' nothing gives "1". This is a different convention from the "SUCCESSFULL" and
            ' "UNSUCCESSFULL" text used by the status-update methods.
            If (cmd.ExecuteNonQuery > 0) Then
                CreatePreciosArticulosBySincronizacion = "0"
            Else
                CreatePreciosArticulosBySincronizacion = "1"
            End If

            cmd.Connection.Close()
            cmd.Connection.Dispose()

        Catch ex As Exception

            cnn.Close()
            ' The exception message is appended after a fixed label, so the caller receives text
            ' instead of a SOAP fault. No transaction is open here, so closing the connection
            ' undoes nothing.
            CreatePreciosArticulosBySincronizacion = String.Format("Error in: CreatePreciosArticulosByListaBase {0}", ex.Message)

        End Try

    End Function

#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Creates the delivery records for one document by running three procedures in order:
    ''' NORVALOR_SAP_ORDEN_VENTA_LINE_Create, then BIN_Create, then HDR_Create. Each receives the
    ''' same DocEntry, DocBase and Usuario, and all run inside one local transaction on a single
    ''' command. "0" is returned only after all three succeed and the transaction commits; any
    ''' failure is rethrown to the caller.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function CreateEntregaDeVentasIM(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal Usuario As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            ' The parameters are declared first and given values after the transaction starts.
            ' What matters is that the transaction is attached before the first ExecuteNonQuery: a
            ' command on a connection with a pending local transaction fails unless its
            ' Transaction property is set.
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ORDEN_VENTA_LINE_Create"
            ' The same command object keeps this transaction through the later steps, because
            ' Parameters.Clear and a new CommandText leave Transaction untouched. That is what
            ' places BIN and HDR in the same unit of work as LINE.
            cmd.Transaction = cnn.BeginTransaction()
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@Usuario").Value = Usuario
            cmd.ExecuteNonQuery()
            _error = "BIN"
            ' Clearing and re-adding rebuilds the parameter list, so the next procedure receives
            ' exactly these three named parameters.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ORDEN_VENTA_BIN_Create"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@Usuario").Value = Usuario
            cmd.ExecuteNonQuery()
            _error = "HDR"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ORDEN_VENTA_HDR_Create"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@Usuario").Value = Usuario
            cmd.ExecuteNonQuery()
            ' Commit happens only after HDR returns. For example, if the BIN step throws, HDR
            ' never runs and the Catch closes the connection. Closing a connection with a pending
            ' transaction rolls it back, so the LINE rows written earlier do not persist.
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            CreateEntregaDeVentasIM = "0"
        Catch ex As Exception
            cnn.Close()
            ' Err.Description holds the caught exception's message at this point. The caller
            ' therefore sees that text, but not the original exception type or stack trace.
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Updates quantities for one barcode in one box by running
    ''' NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateQuantity and then BIN_UpdateQuantity in one
    ''' transaction, committing only when both succeed. The two steps take different inputs: LINE
    ''' receives UserName but not AbsEntry, and BIN receives AbsEntry but not UserName. OpenQty,
    ''' CountQty and Quantity go to both unchanged.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function CreateUpdateEntregaDeVentasIM(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal CodeBars As String, ByVal BoxNumber As Int32, ByVal AbsEntry As Int32, ByVal OpenQty As Decimal, ByVal CountQty As Decimal, ByVal Quantity As Decimal, ByVal UserName As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumber", SqlDbType.Int)
            cmd.Parameters.Add("@OpenQty", SqlDbType.Decimal)
            cmd.Parameters.Add("@CountQty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Quantity", SqlDbType.Decimal)
            cmd.Parameters.Add("@UserName", SqlDbType.NVarChar)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateQuantity"
            cmd.Transaction = cnn.BeginTransaction()
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumber").Value = BoxNumber
            cmd.Parameters("@OpenQty").Value = OpenQty
            cmd.Parameters("@CountQty").Value = CountQty
            cmd.Parameters("@Quantity").Value = Quantity
            cmd.Parameters("@UserName").Value = UserName
            cmd.ExecuteNonQuery()
            _error = "BIN"
            ' The BIN parameter list is rebuilt with @AbsEntry in place of @UserName, matching
            ' what the BIN_UpdateQuantity procedure receives.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumber", SqlDbType.Int)
            cmd.Parameters.Add("@OpenQty", SqlDbType.Decimal)
            cmd.Parameters.Add("@CountQty", SqlDbType.Decimal)
            cmd.Parameters.Add("@Quantity", SqlDbType.Decimal)
            cmd.Parameters.Add("@AbsEntry", SqlDbType.Int)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateQuantity"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumber").Value = BoxNumber
            cmd.Parameters("@OpenQty").Value = OpenQty
            cmd.Parameters("@CountQty").Value = CountQty
            cmd.Parameters("@Quantity").Value = Quantity
            cmd.Parameters("@AbsEntry").Value = AbsEntry

            cmd.ExecuteNonQuery()
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            CreateUpdateEntregaDeVentasIM = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Sets the label flag for one barcode in one box with a single procedure call, and the Boolean
    ''' is sent as a Bit. No transaction is opened, so this work is not grouped with any other call.
    ''' The row count is not checked, so "0" is returned even when no row matched.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function UpdateEtiquetaEntregaDeVentasIM(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal CodeBars As String, ByVal BoxNumber As Int32, ByVal Etiqueta As Boolean) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumber", SqlDbType.Int)
            cmd.Parameters.Add("@Etiqueta", SqlDbType.Bit)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateEtiqueta"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumber").Value = BoxNumber
            cmd.Parameters("@Etiqueta").Value = Etiqueta
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            UpdateEtiquetaEntregaDeVentasIM = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Passes the old and new box numbers for one barcode to
    ''' NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateNSaco. It returns "0" once the call completes, however
    ''' many rows were touched, and rethrows any error with its message.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function UpdateNSacoEntregaDeVentasIM(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal CodeBars As String, ByVal BoxNumberAntes As Int32, ByVal BoxNumberDespues As Int32) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumberAntes", SqlDbType.Int)
            cmd.Parameters.Add("@BoxNumberDespues", SqlDbType.Int)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateNSaco"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumberAntes").Value = BoxNumberAntes
            cmd.Parameters("@BoxNumberDespues").Value = BoxNumberDespues
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            UpdateNSacoEntregaDeVentasIM = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Sends the same five values to NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateNSaco instead of the LINE
    ''' procedure. A caller that invokes both this and UpdateNSacoEntregaDeVentasIM makes two
    ''' separate web calls on separate connections. Nothing here ties them together, so one can
    ''' succeed while the other fails.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function UpdateNSacoEntregaDeVentasIMBIN(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal CodeBars As String, ByVal BoxNumberAntes As Int32, ByVal BoxNumberDespues As Int32) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumberAntes", SqlDbType.Int)
            cmd.Parameters.Add("@BoxNumberDespues", SqlDbType.Int)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateNSaco"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumberAntes").Value = BoxNumberAntes
            cmd.Parameters("@BoxNumberDespues").Value = BoxNumberDespues
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            UpdateNSacoEntregaDeVentasIMBIN = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Runs NORVALOR_SAP_ENTREGA_VENTA_UpdateEnviar keyed only by DocBase, with no per-line or
    ''' per-box key. It returns "0" when the procedure completes and rethrows any error with its
    ''' message.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function UpdateEntregaDeVentasDocStatusEnviarIM(ByVal DocBase As Int32) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_UpdateEnviar"
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            UpdateEntregaDeVentasDocStatusEnviarIM = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

#Region "Entrega De Ventas"
    ''' <summary>
    ''' Runs NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateDelete and then BIN_UpdateDelete for one barcode
    ''' in one box within one transaction. Either both take effect, or the Catch closes the
    ''' connection and the pending work is rolled back. UserName goes only to the LINE step.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")> _
    Public Function UpdateDeleteEntregaDeVentasIM(ByVal DocEntry As Int32, ByVal DocBase As Int32, ByVal CodeBars As String, ByVal BoxNumber As Int32, ByVal UserName As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim _error As String
            cnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            _error = "LINE"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumber", SqlDbType.Int)
            cmd.Parameters.Add("@UserName", SqlDbType.NVarChar)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_LINE_UpdateDelete"
            cmd.Transaction = cnn.BeginTransaction()
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumber").Value = BoxNumber
            cmd.Parameters("@UserName").Value = UserName
            cmd.ExecuteNonQuery()
            _error = "BIN"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)
            cmd.Parameters.Add("@DocBase", SqlDbType.Int)
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar)
            cmd.Parameters.Add("@BoxNumber", SqlDbType.Int)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_SAP_ENTREGA_VENTA_BIN_UpdateDelete"
            cmd.Parameters("@DocEntry").Value = DocEntry
            cmd.Parameters("@DocBase").Value = DocBase
            cmd.Parameters("@CodeBars").Value = CodeBars
            cmd.Parameters("@BoxNumber").Value = BoxNumber
            cmd.ExecuteNonQuery()
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            UpdateDeleteEntregaDeVentasIM = "0"
        Catch ex As Exception
            cnn.Close()
            Throw New Exception(Err.Description)
        End Try
    End Function
#End Region

End Class
