' Exposes SOAP web methods on the partial Service1 class that read and write purchase-order
' receiving lines, stock audit rows, counted stock, and item class and category lookups in the
' back-office SQL Server database, each through one stored procedure. Every method builds its own
' SqlConnection from the shared NORVALOR_BACKOFICE_ConnectionString and shares no other state, so
' this code puts no order on calls. Reads return the procedure's result sets as a DataSet. Writes
' report status as strings whose meaning differs per method, and failures are either rethrown or
' returned as text, so callers must follow each method's own convention.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports Newtonsoft

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "-[ ORDENES DE COMPRAS ]-"

    ''' <summary>
    ''' Returns every result set the procedure produces for one document entry and user. The DataSet
    ''' can hold no tables or empty tables, so callers must check. Fill opens the connection itself
    ''' because it is still closed, and closes it again afterwards.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos de los articulos en tabla temporal del pedido de compras de SAP B1")> _
    Public Function TempDeOrdenCompras_Buscar_Articulos(ByVal DocEntry As Integer, ByVal CrtUserId As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId

            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_Sel_ArticuloAll" 'Obtiene todos los articulos registrados en la tabla temporal, con excepcion de los que ya fuero enviados a SAP B1
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            ' Wrapping keeps the original exception as InnerException and the same message, so the
            ' SOAP fault shows the database error text. Nothing caught here is swallowed.
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            ' ConnectionState converts to Boolean here. Closed is zero, so any other state
            ' triggers Close. This runs on both the success path and the failure path.
            If cnn.State Then cnn.Close()
        End Try

        ' This is reached only when no exception was thrown, so the caller gets either a filled
        ' DataSet or a fault, never a partial result.
        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

    ''' <summary>
    ''' Same flow as the previous method, with an extra bar-code filter so the procedure can return
    ''' the matching line of the document.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")> _
    Public Function OrdenesCompras_Buscar_ArticuloPedido(ByVal DocEntry As Integer, ByVal CodeBars As String, ByVal CrtUserId As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            ' The bar-code parameter is declared with size 254. The other NVarChar parameters in
            ' this file take their size from the value.
            cmd.Parameters.Add("@pCodeBars", SqlDbType.NVarChar, 254).Value = CodeBars
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId

            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_Select"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

    ''' <summary>
    ''' Same read flow, filtered only by document entry and user. The result is whatever the
    ''' procedure selects as lines to send.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")> _
    Public Function OrdenesCompras_Buscar_ArticuloAEnviar(ByVal DocEntry As Integer, ByVal CrtUserId As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId
            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_SelectArticulosAEnviar"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

    ''' <summary>
    ''' Marks a document header through the procedure. It returns "0" when at least one row was
    ''' affected and "1" otherwise, and any database error is rethrown. ExecuteNonQuery needs an
    ''' open connection, so this method opens it explicitly, unlike the Fill-based reads.
    ''' </summary>
    <WebMethod(Description:="Inserta o modifica los registros de la tabla")> _
    Public Function UpdateEntradaHDRPdaEnviado(ByVal DocEntry As String) As String
        Dim retorno As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Clear()

            ' DocEntry arrives as a string and is passed as NVarChar. The procedure must accept
            ' text for it.
            cmd.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
            cmd.CommandText = "NORVALOR_ENTRADAPDA_HDR_UpdEnviado"
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the number of affected rows, or -1 when the procedure runs
            ' with NOCOUNT on. Both 0 and -1 give "1".
            If cmd.ExecuteNonQuery() > 0 Then
                retorno = "0"
            Else
                retorno = "1"
            End If
            ' The Finally block checks State before closing, so this explicit Close makes that
            ' check a no-op on success.
            cmd.Connection.Close()
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : Return retorno

    End Function

    ''' <summary>
    ''' Writes one stock audit row from the caller's values plus server-side date and time. The
    ''' convention here is the reverse of its neighbours: "1" means no exception occurred, and a
    ''' failure returns "0 " followed by the exception message instead of rethrowing. Callers must
    ''' test the first character.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")> _
    Public Function InsertarAuditoriaStock(ByVal ObjectType As String, ByVal NDocumento As String, ByVal CodArticulo As String, _
                                         ByVal NomArticulo As String, ByVal InQty As Decimal, ByVal OuQty As Decimal, _
                                         ByVal CodAlmacen As String, ByVal CodSucursal As String, ByVal Sucursal As String, _
                                         ByVal GrupoArticulo As String, ByVal TipoDoc As String, ByVal NumLine As Integer, _
                                         ByVal WhsCodeHome As String, ByVal WhsCodeDest As String, ByVal Balance As Decimal, _
                                         ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim cn As New SqlConnection
        Try

            Dim cm As New SqlCommand
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.Connection.Open()

            ' Parameters are declared first and assigned by name below. Each name used in the
            ' assignments must match one declared here exactly, or the indexer throws.
            cm.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            cm.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            cm.Parameters.Add("@DocDate", SqlDbType.DateTime)
            cm.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            cm.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            cm.Parameters.Add("@Inqty", SqlDbType.Decimal)
            cm.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            cm.Parameters.Add("@Balance", SqlDbType.Decimal)
            cm.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            cm.Parameters.Add("@BplId", SqlDbType.NVarChar)
            cm.Parameters.Add("@BplName", SqlDbType.NVarChar)
            cm.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            cm.Parameters.Add("@Hora", SqlDbType.Int)
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cm.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            cm.Parameters.Add("@NumLine", SqlDbType.Int)
            cm.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            cm.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)

            cm.Parameters("@ObjType").Value = ObjectType
            cm.Parameters("@DocNum").Value = NDocumento
            ' DocDate is always the server's current date at midnight. Callers cannot supply a
            ' different document date.
            cm.Parameters("@DocDate").Value = Date.Today
            cm.Parameters("@ItemCode").Value = CodArticulo
            cm.Parameters("@Dscription").Value = NomArticulo
            cm.Parameters("@Inqty").Value = InQty
            cm.Parameters("@Ouqty").Value = OuQty
            cm.Parameters("@Balance").Value = Balance
            cm.Parameters("@WhsCode").Value = CodAlmacen
            cm.Parameters("@BplId").Value = CodSucursal
            cm.Parameters("@BplName").Value = Sucursal
            cm.Parameters("@ItmsGrpNam").Value = GrupoArticulo
            ' Hora is built as hour followed by two-digit minute. For example, 9:05 gives "9" &
            ' "05" = "905" and 14:30 gives "1430". The string is then converted to the Int
            ' parameter, so the hour is not zero-padded.
            cm.Parameters("@Hora").Value = (CStr(DateTime.Now.Hour) & IIf(DateTime.Now.Minute < 10, "0" + CStr(DateTime.Now.Minute), CStr(DateTime.Now.Minute)))
            cm.Parameters("@CodCaja").Value = CodCaja
            cm.Parameters("@CodApertura").Value = CodApertura
            cm.Parameters("@TipoDoc").Value = TipoDoc
            cm.Parameters("@NumLine").Value = NumLine
            cm.Parameters("@WhsCodeHome").Value = WhsCodeHome
            cm.Parameters("@WhsCodeDest").Value = WhsCodeDest
            cm.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"
            cm.CommandType = CommandType.StoredProcedure
            ' The affected-row count is ignored. "1" therefore only says the procedure ran without
            ' error, not that a row was inserted.
            cm.ExecuteNonQuery()
            cm.Connection.Close()
            cm.Connection.Dispose()

            Return "1"

        Catch ex As Exception
            Return "0 " & ex.Message
        Finally
            ' After the Dispose above, State reads Closed. This only acts when an exception left
            ' the connection open.
            If cn.State Then cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a string, or "N/A" when the procedure returns
    ''' no table or no rows. Extra rows and columns are ignored.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")> _
    Public Function GetGrupoArticuloByCodArticulo(ByVal CodArticulo As String) As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter
        Dim retorno As String

        Try

            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cmd.CommandText = "NORVALOR_SAP_ARTICULO_SelectGrpArticuloByCodArticulo"
            da.SelectCommand = cmd
            da.Fill(ds)

            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' The cell is an Object and is converted to String implicitly, which needs
                    ' Option Strict off.
                    retorno = ds.Tables(0).Rows(0)(0)
                Else
                    retorno = "N/A"
                End If
            Else
                retorno = "N/A"
            End If

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return retorno

    End Function

#End Region

#Region "-[ TRASLADOS DE INVENTARIO ]-"
    ''' <summary>
    ''' Sends each counted-stock row of the incoming DataSet to the procedure over one connection
    ''' that stays open for the whole loop. It returns "0" whenever no exception occurs, including
    ''' when nothing was sent.
    ''' </summary>
    <WebMethod(Description:="Sincroniza la existencia de SAP B1 con el POS")> _
    Public Function InsertOrUpdateExistenciasPDA(ByVal Datos As Data.DataSet) As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        ' Only the first table is tested for rows. If it is missing or empty, no connection is
        ' opened and nothing is written.
        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cnn
                cmd.Connection.Open()
                Try

                ' Rows are read from the second table of Datos. Each row must have itemcode,
                ' whscode, CountQuantity and CrtUserId columns, or the row indexer throws.
                For i = 0 To Datos.Tables(1).Rows.Count - 1
                    ' The same command is reused for every row. Clearing stops each pass from
                    ' adding a second set of same-named parameters to the call.
                    cmd.Parameters.Clear()

                    cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(i)("itemcode")
                    cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(i)("whscode")
                    cmd.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Datos.Tables(1).Rows(i)("CountQuantity")
                    ' Both the creation and modification dates are set to today's date. The
                    ' procedure decides which of them it keeps.
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Datos.Tables(1).Rows(i)("CrtUserId")

                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateExistenciaPDA"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                Next
                Finally
                    ' There is no Catch, so an error on any row ends the loop and reaches the
                    ' caller. Each call commits on its own with no transaction around the loop, so
                    ' rows sent before the failure remain.
                    cmd.Connection.Close()
                End Try
            End If
        End If
        ' This runs even when the guard skipped the work. Closing a connection that was never
        ' opened has no effect.
        cnn.Close()
        cnn.Dispose()

        Return "0"

    End Function

#End Region

#Region "-[ AUDITORIA DE CIERRE DE PDA ]-"

    ''' <summary>
    ''' Inserts one PDA closing-audit row for an item of a document. It returns "0" when rows were
    ''' affected and "1" otherwise, and rethrows database errors with their message.
    ''' </summary>
    <WebMethod(Description:="Inserta o modifica los registros de la tabla")>
    Public Function InsertAuditoriaPDA(DocEntry As Integer, ItemCode As String, OpenQty As Decimal, LeftOverQty As Decimal,
                                       ArtNoEnviado As Boolean, CreateDate As Date, CorreoEnviado As Boolean,
                                       CreateUser As String) As String
        Dim retorno As String

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Clear()

            ' The Integer DocEntry is sent through an NVarChar parameter, so it reaches the
            ' procedure as its decimal text, for example 1523 becomes "1523".
            cmd.Parameters.Add("@DocEntry", SqlDbType.NVarChar).Value = DocEntry
            cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
            cmd.Parameters.Add("@OpenQty", SqlDbType.Decimal).Value = OpenQty
            cmd.Parameters.Add("@LeftOverQty", SqlDbType.Decimal).Value = LeftOverQty
            cmd.Parameters.Add("@ArtNoEnviado", SqlDbType.Bit).Value = ArtNoEnviado
            cmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = CreateDate
            cmd.Parameters.Add("@CorreoEnviado", SqlDbType.Bit).Value = CorreoEnviado
            cmd.Parameters.Add("@CreateUser", SqlDbType.NVarChar).Value = CreateUser
            cmd.CommandText = "NORVALOR_AUDITORIA_PDA_Insert"
            cmd.Connection.Open()

            ' As in UpdateEntradaHDRPdaEnviado, a procedure running with NOCOUNT on yields -1 here
            ' and so reports "1".
            If cmd.ExecuteNonQuery() > 0 Then
                retorno = "0"
            Else
                retorno = "1"
            End If
            cmd.Connection.Close()
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : Return retorno

    End Function

    ''' <summary>
    ''' Returns the closing-audit rows through the select-all procedure with no filter parameters.
    ''' Any filtering, for example by the sent flag, happens inside the procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")>
    Public Function SeleccionarDatosAuditoriaPDANoEnviado() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try

            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_AUDITORIA_PDA_SelectAll"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

    ''' <summary>
    ''' Returns the lines of one document and user that the procedure selects for the closing audit.
    ''' It uses the same read-and-rethrow pattern as the purchase-order lookups.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")>
    Public Function SeleccionarArticulosParaAuditoriaPDA(ByVal DocEntry As Integer, ByVal CrtUserId As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId
            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_Sel_ArticulosAuditoriaPDA"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

    ''' <summary>
    ''' Sends one free-text search value to the price-and-stock procedure and returns its result
    ''' sets unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")>
    Public Function SeleccionarPrecioExistenciaPDA(ByVal Busqueda As String) As DataSet

        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter

        Try

            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Busqueda", SqlDbType.NVarChar).Value = Busqueda
            cmd.CommandText = "NORVALOR_SAP_ARTICULO_SelectPrecioExistenciaPDA"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If cnn.State Then cnn.Close()
        End Try

        cnn = Nothing : cmd = Nothing : da = Nothing : Return ds

    End Function

#End Region

#Region "-[ INTEGRACION DE ENTRADAS A SAP B1 ]-"

    ''' <summary>
    ''' Returns the header and line sets waiting for integration. There is no Try block, so any
    ''' database error reaches the caller unwrapped.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los documentos por enviar a SAP B1")>
    Public Function GetEntregaSap_PDAPorIntegrar() As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Get_EntregaPDA_HdrYLine"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        ' Tables are renamed by position so clients can address them by name. The first set
        ' becomes the header and the second becomes the lines, and a missing set is simply not
        ' renamed.
        If ds.Tables.Count > 0 Then
            ds.Tables(0).TableName = "TransaccionalHDR"
            If ds.Tables.Count > 1 Then
                ds.Tables(1).TableName = "TransaccionalLINE"
            End If
        End If

        ' Fill has already closed the connection, so Close does nothing. Dispose releases the
        ' connection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function


    ''' <summary>
    ''' Same as GetEntregaSap_PDAPorIntegrar but filtered by one document. It names a third result
    ''' set, when the procedure returns one, for the serial numbers.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los documentos por enviar a SAP B1")>
    Public Function GetEntregaSap_PDAPorIntegrarEstructura(ByVal Documento As String) As DataSet
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        cmd.CommandText = "NORVALOR_Get_EntregaPDA_HdrYLine_Estructura"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        If ds.Tables.Count > 0 Then
            ds.Tables(0).TableName = "TransaccionalHDR"
            If ds.Tables.Count > 1 Then
                ds.Tables(1).TableName = "TransaccionalLINE"
                If ds.Tables.Count > 2 Then
                    ds.Tables(2).TableName = "Transaccionalseriales"
                End If
            End If
        End If

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Reports the outcome as text rather than a fault. It returns "SUCCESSFULL" when rows were
    ''' affected, "UNSUCCESSFULL" when none were, and otherwise the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateEntradaPDAEnviadoASAPConsolidado(ByVal Documento As String) As String


        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_UpdateEntradaPDAEnviadoASAPConsolidado"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Because the message is returned as a plain string, callers must treat any value
            ' other than the two status words as error text.
            Return ex.Message
        Finally
            ' Finally runs after either Return above, so the connection is closed whether the
            ' update succeeded, affected nothing, or failed.
            If cnn.State Then cnn.Close()
        End Try

    End Function

#End Region

#Region "Clases"

    ''' <summary>
    ''' Returns every item class as the procedure's result sets. Errors propagate unwrapped, and the
    ''' connection is opened and closed by Fill.
    ''' </summary>
    <WebMethod(Description:="Devuelve todas las clases de articulos")>
    Public Function GetClaseAll() As DataSet

        Dim cmd As New SqlClient.SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CLASE_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the class matching one code. An unknown code yields whatever the procedure returns,
    ''' usually an empty table.
    ''' </summary>
    <WebMethod(Description:="Devuelve clase segun su codigo")>
    Public Function GetClaseByCodigo(ByVal Codigo As String) As DataSet

        Dim cmd As New SqlClient.SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CLASE_ByCodigo"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

#End Region

#Region "Categoria Articulo"

    ''' <summary>
    ''' Returns every item category. It follows the same unguarded read pattern as GetClaseAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve todas las clases de articulos")>
    Public Function GetCategoriaArticuloAll() As DataSet

        Dim cmd As New SqlClient.SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CATEGORIA_ARTICULO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Returns the category matching one code through the category lookup procedure, with the same
    ''' close-and-dispose sequence as the other reads.
    ''' </summary>
    <WebMethod(Description:="Devuelve clase segun su codigo")>
    Public Function GetCategoriaArticuloByCodigo(ByVal Codigo As String) As DataSet

        Dim cmd As New SqlClient.SqlCommand
        Dim cnn As New SqlClient.SqlConnection
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CATEGORIA_ARTICULO_ByCodigo"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function

#End Region

End Class
