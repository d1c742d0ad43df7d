Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports WSPOS.Globales
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization
Imports System.Data.OracleClient
Imports System.Math
Imports System.Web.HttpContext


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Sincronizacion NORVALOR - SAP"

#Region "Entradas Merca"
    ''' <summary>
    ''' Exposes SOAP web methods that read and update goods-receipt and purchase-order counting data
    ''' in a back-office SQL Server database, with one stored procedure per method. Each method
    ''' builds its own SqlConnection from NORVALOR_BACKOFICE_ConnectionString, so the methods share
    ''' no state beyond that setting. Read methods fill a DataSet through a SqlDataAdapter, which
    ''' opens and closes the connection itself. Write methods open the connection explicitly and
    ''' judge success from the ExecuteNonQuery row count. Failures surface in three ways: the
    ''' entrega readers, which have no Try, let exceptions propagate; the status methods return the
    ''' exception text as their result string; and the transactional methods rethrow the error
    ''' wrapped in a new Exception.
    ''' </summary>
    <WebMethod(Description:="Devuelve registros cabezera de entrada de mercancia enviada de sap")>
    Public Function Get_EntregasSapHdr(Documento As String) As DataSet
        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet()

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection
        Command.CommandText = "sp_NORVALOR_TRANSACCIONAL_ENTREGASHDR_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento

        da.SelectCommand = Command
        ' Fill opens the closed connection, runs the procedure and closes the connection again.
        ' The DataSet therefore gets one table per result set, named Table, Table1 and so on, and
        ' the Close that follows acts on an already closed connection.
        da.Fill(iDs)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs
    End Function

    <WebMethod(Description:="Devuelve registros linea de entrada de mercancia enviada de sap")>
    Public Function Get_EntregasSAPLine(Documento As String) As DataSet
        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet()

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection
        Command.CommandText = "sp_NORVALOR_ENTREGASLINE_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        ' This takes the same @Documento key as Get_EntregasSapHdr, so one document number gives
        ' both the header rows and the line rows.
        Command.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento

        da.SelectCommand = Command
        da.Fill(iDs)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs
    End Function

    <WebMethod(Description:="Obtener seriales de un artículo")>
    Public Function Get_EntregasSapSerial(CodigoArticulo As String, NroDoc As String) As DataSet
        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet()

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection
        Command.CommandText = "sp_NORVALOR_TRANSACCONAL_ENTREGA_SERIAL_SelectRow"
        Command.CommandType = CommandType.StoredProcedure
        ' Serials are filtered by both item code and document number. Both parameters are NVarChar
        ' with no size, so SqlClient sizes each one from the value passed.
        Command.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodigoArticulo
        Command.Parameters.Add("@NroDoc", SqlDbType.NVarChar).Value = NroDoc

        da.SelectCommand = Command
        da.Fill(iDs)
        Command.Connection.Dispose()
        Command.Connection.Close()

        Return iDs
    End Function

    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenPosTransaccionalEntrega() As DataSet

        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection
        Command.CommandText = "NORVALOR_PARAMETRIZACION_AlmacenPosTransaccionalEntrega"
        ' No parameters are sent, so the warehouse rows come back exactly as the procedure selects
        ' them.
        Command.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Command
        da.Fill(iDs)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs

    End Function

    <WebMethod(Description:="Actualiza la cantidad contada de articulos los articulos en una orden de compra")>
    Public Function UpdateCantidadesContadasEntrega(ByVal NrodocumentoSap As String, ByVal CodArticulo As String, ByVal NumLineas As Integer, ByVal CantidadContada As Decimal, Diferencia As Decimal, ByVal TipoDocumento As String) As String

        Dim toReturn As String
        Dim sqlConnection As New SqlConnection
        Dim Command As New SqlClient.SqlCommand

        Try


            sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = sqlConnection

            Command.CommandText = "NORVALOR_ENTREGASLINE_UpdateCantidadesContadasEntrega"
            Command.CommandType = CommandType.StoredProcedure

            Command.Parameters.Add("@NrodocumentoSap", SqlDbType.NVarChar).Value = NrodocumentoSap
            Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            ' Each count is tied to a document, an item and a line number. The procedure decides
            ' which line row these values match.
            Command.Parameters.Add("@NumLineas", SqlDbType.Int).Value = NumLineas
            Command.Parameters.Add("@CantidadContada", SqlDbType.Decimal).Value = CantidadContada
            Command.Parameters.Add("@Diferencia", SqlDbType.Decimal).Value = Diferencia
            Command.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar).Value = TipoDocumento

            Command.Connection.Open()

            ' ExecuteNonQuery returns the rows affected as reported by SQL Server. If the
            ' procedure suppresses counts with SET NOCOUNT ON, it returns -1, which falls into the
            ' "0" branch even when rows changed.
            Dim Filas As Integer = Command.ExecuteNonQuery

            ' The result is "1" when at least one row changed, "0" when none changed, and the
            ' exception message on any failure. Callers must compare against "1" and "0" exactly
            ' rather than parse the string as a number.
            If Filas > 0 Then
                toReturn = "1"
            Else
                toReturn = "0"
            End If

        Catch ex As Exception
            toReturn = ex.Message
        Finally
            ' Finally runs on both success and failure, so the connection is released even when
            ' the procedure throws and the message is returned instead.
            sqlConnection.Close()
            sqlConnection.Dispose()
        End Try

        Return toReturn

    End Function

    ''' <summary>
    ''' Records one serial for an item against a warehouse code and a location code and name. The
    ''' result reports whether any row was written.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de articulos")>
    Public Function InsertarSerialDestinoEntrega(ByVal CodArticulo As String _
                                            , ByVal Serial As String _
                                            , ByVal CodAlmacen As String _
                                            , ByVal Ubicacion As String _
                                            , ByVal NombreUbicacion As String) As String
        Dim oConnection As New SqlConnection
        Dim Command As New SqlClient.SqlCommand
        Dim toReturn As String

        Try

            oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = oConnection

            Command.CommandText = "NORVALOR_SERIAL_InsertSerialDestinoTraslado"
            Command.CommandType = CommandType.StoredProcedure

            Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            Command.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            Command.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
            Command.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            Command.Parameters.Add("@NombreUbicacion", SqlDbType.NVarChar).Value = NombreUbicacion

            Command.Connection.Open()

            Dim Filas As Integer = Command.ExecuteNonQuery

            ' For example, a procedure that inserts one row returns 1 here and yields
            ' "SUCCESSFULL". A count of 0 or -1 yields "UNSUCCESSFULL", and an exception yields
            ' its message.
            If Filas > 0 Then
                toReturn = "SUCCESSFULL"
            Else
                toReturn = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            toReturn = ex.Message
        Finally
            oConnection.Close()
            oConnection.Dispose()
        End Try
        Return toReturn
    End Function


    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetEntregaSapSelectAll() As DataSet

        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection
        Command.CommandText = "sp_NORVALOR_Transaccional_Entrega_SelectAll"
        ' No filter is passed; the procedure alone decides which entrega rows are returned.
        Command.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Command
        da.Fill(iDs)
        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs
    End Function


    <WebMethod(Description:="Devuelve DataSet con todos los documentos por enviar a SAP B1")>
    Public Function GetTransaccionalPorIntegrar() As DataSet

        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection

        Command.CommandText = "NORVALOR_Get_Transaccional_Entrega_HdrYLine"
        Command.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Command
        ' The procedure is expected to return the header result set first and the lines second.
        ' Renaming by position lets the client read the tables by these fixed names instead of
        ' Table and Table1.
        da.Fill(iDs)

        ' With one result set, only TransaccionalHDR exists. With none, the DataSet is empty and
        ' no table is renamed.
        If iDs.Tables.Count > 0 Then ' HDR
            iDs.Tables(0).TableName = "TransaccionalHDR"
            If iDs.Tables.Count > 1 Then 'LINE
                iDs.Tables(1).TableName = "TransaccionalLINE"
            End If
        End If

        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs

    End Function

    <WebMethod(Description:="Devuelve DataSet con todos los documentos por enviar a SAP B1")>
    Public Function GetTransaccionalPorIntegrarEstructura(Documento As String) As DataSet

        Dim oConnection As New SqlClient.SqlConnection()
        Dim Command As New SqlClient.SqlCommand()
        Dim da As New SqlClient.SqlDataAdapter()
        Dim iDs As New DataSet

        oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = oConnection

        Command.CommandType = CommandType.StoredProcedure
        ' The parameter is added before CommandText is set. The order does not matter, because the
        ' adapter reads both only when Fill runs.
        Command.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento

        Command.CommandText = "NORVALOR_Get_Transaccional_Entrega_HdrYLine_Estructura"
        Command.CommandType = CommandType.StoredProcedure

        da.SelectCommand = Command
        da.Fill(iDs)

        If iDs.Tables.Count > 0 Then ' HDR
            iDs.Tables(0).TableName = "TransaccionalHDR"
            If iDs.Tables.Count > 1 Then 'LINE
                iDs.Tables(1).TableName = "TransaccionalLINE"
                ' A third result set, when present, becomes Transaccionalseriales. A fourth or
                ' later one keeps its default name, such as Table3.
                If iDs.Tables.Count > 2 Then
                    iDs.Tables(2).TableName = "Transaccionalseriales"
                End If
            End If
        End If

        Command.Connection.Close()
        Command.Connection.Dispose()

        Return iDs

    End Function

    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateEntradaEnviadoASAPConsolidado(ByVal Documento As String) As String

        Dim toReturn As String
        Dim sqlConnection As New SqlConnection
        Dim Command As New SqlClient.SqlCommand

        Try

            sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = sqlConnection

            Command.CommandText = "NORVALOR_UpdateEntradaEnviadoASAPConsolidado"
            Command.CommandType = CommandType.StoredProcedure

            ' Updates the rows of one document through the procedure. It returns "SUCCESSFULL"
            ' when rows were affected, "UNSUCCESSFULL" when none were, or the exception message.
            Command.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento

            Command.Connection.Open()

            Dim Filas As Integer = Command.ExecuteNonQuery

            If Filas > 0 Then
                toReturn = "SUCCESSFULL"
            Else
                toReturn = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            toReturn = ex.Message
        Finally
            sqlConnection.Close()
            sqlConnection.Dispose()
        End Try

        Return toReturn

    End Function

#End Region

#End Region

#Region "Transaccional NORVALOR"

    <WebMethod(Description:="Valida el acceso del usuario")>
    Public Function Usuarios_ValidarAcceso(ByVal CodigoUsuario As String, ByVal Password As String) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con


            ' The code and password go to the procedure as parameters. The method does not inspect
            ' the rows that come back, so the caller decides access from their content.
            cmd.Parameters.Add("@pCodigoUsuario", SqlDbType.NVarChar).Value = CodigoUsuario
            cmd.Parameters.Add("@pPassword", SqlDbType.NVarChar).Value = Password
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "NORVALOR_USUARIOS_ValidarUsuario"
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            ' The original exception becomes InnerException, so its stack and type stay reachable
            ' while the outer message repeats the original text.
            Throw New Exception(String.Format(ex.Message), ex)
        End Try
        ' Setting the adapter to Nothing only drops the reference. The connection was already
        ' closed by Fill.
        da = Nothing
        Return ds
    End Function


    <WebMethod(Description:="Busca los datos específicos de un registro")>
    Public Function Configuraciones_Buscar() As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con

            ' No parameters are sent; every configuration row the procedure selects is returned.
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "NORVALOR_PARAMETRIZACIONES_PDA_SelectAll"
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        End Try
        da = Nothing
        Return ds
    End Function


    <WebMethod(Description:="Busca los datos específicos de un registro")>
    Public Function Seguridad_Buscar(ByVal CodigoUsuario As String) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con

            ' Security rows are selected for the single user code passed in.
            cmd.Parameters.Add("@pCodigoUsuario", SqlDbType.NVarChar).Value = CodigoUsuario
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "PA_Seguridad_NORVALOR_Sel"
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        End Try
        da = Nothing
        Return ds
    End Function

    <WebMethod(Description:="Busca los datos específicos de un registro")>
    Public Function Roles_Buscar_Todos(ByVal CodigoRol As String, ByVal Tipo As String, ByVal Caso As Integer) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.Parameters.Add("@pCodigoRol", SqlDbType.NVarChar).Value = CodigoRol
            cmd.Parameters.Add("@pTipo", SqlDbType.NVarChar).Value = Tipo
            ' Caso arrives as an Integer but is sent as NVarChar, so the procedure receives its
            ' decimal text; for example, 2 goes as "2".
            cmd.Parameters.Add("@pCaso", SqlDbType.NVarChar).Value = Caso
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "PA_Roles_NORVALOR_Sel_all"

            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        End Try
        da = Nothing
        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con Orden Compras de SAP B1")>
    Public Function OrdenesCompras_Buscar() As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandType = CommandType.StoredProcedure

            ' No filter is sent from here, so which purchase orders come back is decided entirely
            ' by the procedure.
            cmd.CommandText = "NORVALOR_ENTRADAPDA_HDR_selectStatusOpen"
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        End Try
        da = Nothing
        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con articulos de SAP B1")>
    Public Function ConsultarArticulo_ManejaSerial(ByVal CodeBars As String) As String
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Valor As String = "NO"
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            'Definir comandtimeout en 0 evita el vencimiento de tiempo de ejecución agotado
            cmd.CommandTimeout = 0
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@pCodeBars", SqlDbType.NVarChar).Value = CodeBars
            cmd.CommandText = "NORVALOR_SAP_ARTICULO_ManejaSerial"
            da.SelectCommand = cmd
            da.Fill(ds)

            ' The answer is the first column of the first row, trimmed, so " X " comes back as
            ' "X". When there is no result set or no row, the "NO" set above is returned
            ' unchanged.
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Valor = ds.Tables(0).Rows(0).Item(0).ToString.Trim
                End If
            End If


        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            ' Fill normally leaves the connection closed already. This check closes it only if it
            ' is still open after a failure.
            If con.State <> ConnectionState.Closed Then con.Close()
        End Try

        ' These assignments only release references; nothing here disposes the objects.
        con = Nothing
        cmd = Nothing
        da = Nothing
        ds = Nothing

        Return Valor
    End Function

    <WebMethod(Description:="Inserta o modifica los registros de la tabla")>
    Public Sub TempDeOrdenCompras_InsertarModificar_Articulo(ByVal DocEntry As Integer,
                                               ByVal CrtUserId As String,
                                               ByVal CodeBars As String,
                                               ByVal LineNum As Decimal,
                                               ByVal ItemCode As String,
                                               ByVal LineStatus As String,
                                               ByVal Quantity As Decimal,
                                               ByVal CountQuantity As Decimal,
                                               ByVal OpenQty As Decimal,
                                               ByVal LeftOverQty As Decimal,
                                               ByVal Price As Decimal,
                                               ByVal Currency As String,
                                               ByVal Dscription As String,
                                               ByVal UomCode As String,
                                               ByVal UomEntry As Integer,
                                               ByVal BaseQty As Decimal,
                                               ByVal TaxCode As String,
                                               ByVal WhsCode As String,
                                               ByVal ArtNoPedido As Boolean,
                                               ByVal BinAbs As String,
                                               ByVal ScanEndTime As DateTime,
                                               ByVal ScanDuration As Decimal)

        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        Try

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandType = CommandType.StoredProcedure
            ' The twenty-two arguments map one to one onto procedure parameters, and the procedure
            ' decides whether to insert a new line or update an existing one.
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId
            ' LineNum is a Decimal but goes into an Int parameter, so it should hold a whole
            ' number. The conversion happens when the command executes.
            cmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = LineNum
            cmd.Parameters.Add("@pCodeBars", SqlDbType.NVarChar).Value = CodeBars
            cmd.Parameters.Add("@pOpenQty", SqlDbType.Decimal).Value = OpenQty
            cmd.Parameters.Add("@pCountQuantity", SqlDbType.Decimal).Value = CountQuantity
            cmd.Parameters.Add("@pLeftOverQty", SqlDbType.Decimal).Value = LeftOverQty
            cmd.Parameters.Add("@Quantity", SqlDbType.Decimal).Value = Quantity
            cmd.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = ItemCode
            cmd.Parameters.Add("@LineStatus", SqlDbType.NVarChar).Value = LineStatus
            cmd.Parameters.Add("@Price", SqlDbType.Decimal).Value = Price
            cmd.Parameters.Add("@Currency", SqlDbType.NVarChar).Value = Currency
            cmd.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = Dscription
            cmd.Parameters.Add("@UomCode", SqlDbType.NVarChar).Value = UomCode
            cmd.Parameters.Add("@UomEntry", SqlDbType.Int).Value = UomEntry
            cmd.Parameters.Add("@BaseQty", SqlDbType.Decimal).Value = BaseQty
            cmd.Parameters.Add("@TaxCode", SqlDbType.NVarChar).Value = TaxCode
            cmd.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = WhsCode
            cmd.Parameters.Add("@ArtNoPedido", SqlDbType.Bit).Value = ArtNoPedido
            ' BinAbs is a String sent as Int, so it must hold text that converts to an integer.
            ' Otherwise ExecuteNonQuery fails and the error is rethrown below.
            cmd.Parameters.Add("@BinAbs", SqlDbType.Int).Value = BinAbs
            cmd.Parameters.Add("@ScanEndTime", SqlDbType.DateTime).Value = ScanEndTime
            ' ScanDuration is a Decimal stored through an Int parameter, so any fraction it
            ' carries does not reach the database as a fraction.
            cmd.Parameters.Add("@ScanDuration", SqlDbType.Int).Value = ScanDuration

            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_InsUpd_Articulo"

            ' Unlike Fill, ExecuteNonQuery needs an open connection, so it is opened explicitly
            ' here.
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()

            ' On success the connection is closed here, and the Finally check then skips a second
            ' Close. On failure, Finally is what closes it.
            cmd.Connection.Close()

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If con.State <> ConnectionState.Closed Then con.Close()
        End Try

        con = Nothing
        cmd = Nothing

    End Sub

    <WebMethod(Description:="Devuelve Dataset con Lineas de SAP B1")>
    Public Function ConsultarLineaProducto(ByVal Codebars As String, ByVal Entrada As String) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlClient.SqlDataAdapter
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            'Definir comandtimeout en 0 evita el vencimiento de tiempo de ejecución agotado
            cmd.CommandTimeout = 0
            cmd.CommandType = CommandType.StoredProcedure

            ' Lines are looked up by barcode within one entry, so the same barcode in another
            ' entry is not matched.
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = Codebars
            cmd.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = Entrada
            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_Sel_Articulos"
            da.SelectCommand = cmd
            da.Fill(ds)

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If con.State <> ConnectionState.Closed Then con.Close()
        End Try

        con = Nothing
        cmd = Nothing
        da = Nothing

        Return ds
    End Function

    <WebMethod(Description:="Inserta o modifica los registros de la tabla")>
    Public Sub UPDATE_NORVALOR_ENTRADAPDA_LINE(ByVal CodeBars As String,
                                          ByVal Entrada As String,
                                          ByVal UomCode As String,
                                          ByVal UomEntry As String,
                                          ByVal Cantidad As Decimal,
                                          ByVal Precio As Decimal,
                                          ByVal LineNum As Integer
                                          )

        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand

        Try

            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Clear()

            ' UomEntry is sent here as NVarChar, while
            ' TempDeOrdenCompras_InsertarModificar_Articulo sends it as Int. Callers of this
            ' method pass the unit entry as text.
            cmd.Parameters.Add("@CodeBars", SqlDbType.NVarChar).Value = CodeBars
            cmd.Parameters.Add("@Entrada", SqlDbType.NVarChar).Value = Entrada
            cmd.Parameters.Add("@UomCode", SqlDbType.NVarChar).Value = UomCode
            cmd.Parameters.Add("@UomEntry", SqlDbType.NVarChar).Value = UomEntry
            cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal).Value = Cantidad
            cmd.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
            cmd.Parameters.Add("@LineNum", SqlDbType.Int).Value = LineNum

            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_Upd_Articulos"

            cmd.Connection.Open()
            ' No row count is checked, so a call that matches no line completes silently. Only SQL
            ' errors reach the caller, through the rethrow below.
            cmd.ExecuteNonQuery()

            cmd.Connection.Close()

        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If con.State <> ConnectionState.Closed Then con.Close()
        End Try

        con = Nothing
        cmd = Nothing

    End Sub

    <WebMethod(Description:="Devuelve Dataset con datos del articulo en pedido de compras de SAP B1")>
    Public Function OrdenesCompras_Buscar_Articulo(ByVal DocEntry As Integer, ByVal CodeBars As String, ByVal CrtUserId As String) As DataSet
        Dim con As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlClient.SqlDataAdapter
        Try
            con.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandType = CommandType.StoredProcedure

            ' The article is looked up by purchase-order entry, barcode and the user who created
            ' the count.
            cmd.Parameters.Add("@pDocEntry", SqlDbType.Int).Value = DocEntry
            ' CodeBars has an explicit size of 254, so a longer input value is cut to 254
            ' characters when sent.
            cmd.Parameters.Add("@pCodeBars", SqlDbType.NVarChar, 254).Value = CodeBars
            cmd.Parameters.Add("@pCrtUserId", SqlDbType.NVarChar).Value = CrtUserId
            cmd.CommandText = "NORVALOR_ENTRADAPDA_LINE_SelectByCodBars"
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Throw New Exception(String.Format(ex.Message), ex)
        Finally
            If con.State <> ConnectionState.Closed Then con.Close()
        End Try

        con = Nothing
        cmd = Nothing
        da = Nothing

        Return ds
    End Function

#End Region

End Class
