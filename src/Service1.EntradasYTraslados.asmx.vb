Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail
Imports System.Runtime.Serialization.Json
Imports System.Web.Script.Serialization
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Sends an order code, article code and quantity to a stored procedure and turns its
    ''' affected-row count into "SUCCESSFULL" or "UNSUCCESSFULL". On error it returns the exception
    ''' message instead.
    ''' </summary>
    <WebMethod(Description:="Update de Cantidad Despachada en Orderline")> _
    Public Function SetEXistenciaOrderlineporArticuloEstatus(ByVal codigoorden As String, ByVal codigoart As String, existencia As Decimal) As String


        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet


        Dim resultado As String

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "SetEXistenciaOrderlineporArticuloEstatus"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@codigoorden", SqlDbType.NVarChar).Value = codigoorden
            cm.Parameters.Add("@codigoart", SqlDbType.NVarChar).Value = codigoart
            cm.Parameters.Add("@existencia", SqlDbType.Decimal).Value = existencia


            'Open Connection 
            cm.Connection.Open()

            Dim estado As String = ""
            ' The outcome depends only on the row count. At least one row gives "SUCCESSFULL", and
            ' zero gives "UNSUCCESSFULL". A procedure that suppresses counts returns -1, which
            ' also gives "UNSUCCESSFULL".
            If cm.ExecuteNonQuery() > 0 Then
                estado = "SUCCESSFULL"
            Else
                estado = "UNSUCCESSFULL"
            End If


            ' Clearing the parameters after execution leaves the command empty. The command is not
            ' used again in this method.
            cm.Parameters.Clear()

            'Close and Clean 
            cm.Connection.Close()
            cm.Connection.Dispose()

            resultado = estado

        Catch ex As Exception

            ' On failure the connection is closed here rather than in a Finally block. The message
            ' is returned as the result string instead of being raised.
            cn.Close()
            resultado = ex.Message
        End Try

        Return resultado

    End Function
    ''' <summary>
    ''' Runs a stored procedure over order lines with no parameters and reports by affected-row
    ''' count, the same way as the method above.
    ''' </summary>
    <WebMethod(Description:="Update Estatus Ordenline")> _
    Public Function UpdateEstatusOrdenLineporArticulo() As String


        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet


        Dim resultado As String

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "UpdateEstatusOrdenLineporArticulo"
            cm.CommandType = CommandType.StoredProcedure



            'Open Connection 
            cm.Connection.Open()

            Dim estado As String = ""
            If cm.ExecuteNonQuery() > 0 Then
                estado = "SUCCESSFULL"
            Else
                estado = "UNSUCCESSFULL"
            End If


            cm.Parameters.Clear()

            'Close and Clean 
            cm.Connection.Close()
            cm.Connection.Dispose()

            resultado = estado

        Catch ex As Exception

            cn.Close()
            resultado = ex.Message
        End Try

        Return resultado

    End Function
    ''' <summary>
    ''' Updates entry lines for one article. It returns "1" when any row changed, "0" when none did,
    ''' or the full exception text.
    ''' </summary>
    <WebMethod(Description:="Ws en donde Actualizamos status en ENTRADALINE")> _
    Public Function UpdateStatusEntradaLINE(ByVal CodArticulo As String) As String

        Dim connection As New SqlConnection
        Try


            Dim command As New SqlCommand


            'Definiendo Argumentos en Nivel de Base de datos
            connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

            'Definimos argumentos de Session, conexiones comandos, consultas
            command.Connection = connection
            ' The connection is opened before the command type and text are set. That order works
            ' because nothing runs until ExecuteNonQuery, but the open must still come before that
            ' call.
            command.Connection.Open()

            command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            command.Parameters("@CodArticulo").Value = CodArticulo

            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "NORVALOR_ENTRADALINE_UpdateStatus"


            Dim FilasAfectadas As String

            If command.ExecuteNonQuery() > 0 Then
                FilasAfectadas = "1"
            Else
                FilasAfectadas = "0"
            End If

            command.Connection.Close()
            command.Connection.Dispose()

            Return FilasAfectadas

        Catch ex As Exception
            connection.Close()
            ' ex.ToString includes the exception type and stack trace, not only the message. The
            ' other methods here that catch errors return ex.Message.
            Return ex.ToString
        End Try

    End Function
    <WebMethod(Description:="Actualiza el costo del articulo")> _
    Public Function UpdateCostoArticulo(ByVal CodArticulo As String, ByVal Costo As Decimal, ByVal CostoBs As Decimal, ByVal AlicuotaTransporte As Decimal, ByVal AlicuotaImpuesto As Decimal, ByVal AlicuotaOtros As Decimal, ByVal CostoUnitarioTotalBs As Decimal, ByVal CostoUnitarioTotalOM As Decimal) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_POS_UpdateCostoEntrada"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            ' The remaining figures are passed through as given; no cost is computed or checked
            ' against the others here.
            cm.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Costo
            cm.Parameters.Add("@CostoBs", SqlDbType.Decimal).Value = CostoBs
            cm.Parameters.Add("@AlicuotaTransporte", SqlDbType.Decimal).Value = AlicuotaTransporte
            cm.Parameters.Add("@AlicuotaImpuesto", SqlDbType.Decimal).Value = AlicuotaImpuesto
            cm.Parameters.Add("@AlicuotaOtros", SqlDbType.Decimal).Value = AlicuotaOtros
            cm.Parameters.Add("@CostoUnitarioTotalBs", SqlDbType.Decimal).Value = CostoUnitarioTotalBs
            cm.Parameters.Add("@CostoUnitarioTotalOM", SqlDbType.Decimal).Value = CostoUnitarioTotalOM


            'Open Connection 
            cm.Connection.Open()

            ' Assigning to the function name sets the return value without leaving the method. The
            ' Finally block still runs before the string reaches the caller.
            If cm.ExecuteNonQuery() > 0 Then
                UpdateCostoArticulo = "SUCCESSFULL"
            Else
                UpdateCostoArticulo = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            UpdateCostoArticulo = ex.Message
        Finally
            ' Dispose also closes the connection, so this one call releases it on every path.
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Builds the next goods-entry number as a string from the single value the procedure returns.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de modulo de entrada de mercancia")> _
    Public Function GetNextEntradaNumber() As String
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "NORVALOR_POSGetNextEntradaNumber"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)
        ' Requires at least one row in the first table, or Rows(0) throws. A DBNull there, for
        ' example when no entry exists yet, starts the sequence at "000001".
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            GetNextEntradaNumber = "000001"
        Else
            ' Otherwise the stored value is converted to text and passed to IncDecFunc with the
            ' "SUMA" option, and its result becomes the returned number.
            GetNextEntradaNumber = IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")
        End If
    End Function
    ''' <summary>
    ''' Voids a goods entry by transaction id, storing the given comment, and reports by
    ''' affected-row count. An id that matches nothing gives "UNSUCCESSFULL" rather than an error.
    ''' </summary>
    <WebMethod(Description:="Anula una entrada de mercancia")> _
    Public Function UpdateKLKENTRADAHDRAnuladoById(ByVal Id_Transaccion As String, ByVal Comentario As String) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_ENTRADAHDR_UpdateAnuladoById"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@Id_Transaccion", SqlDbType.NVarChar).Value = Id_Transaccion
            cm.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Comentario


            'Open Connection 
            cm.Connection.Open()

            If cm.ExecuteNonQuery() > 0 Then
                UpdateKLKENTRADAHDRAnuladoById = "SUCCESSFULL"
            Else
                UpdateKLKENTRADAHDRAnuladoById = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            UpdateKLKENTRADAHDRAnuladoById = ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Returns all goods-entry header rows from the procedure. Fill manages the connection, and any
    ''' error reaches the caller as a fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos de la Entrada de Mercancia")> _
    Public Function GetBuscarEntradaSelectAll() As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "NORVALOR_ENTRADA_HDR_SelectAll"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function
    ''' <summary>
    ''' Returns the result sets of the branch data procedure unchanged; no parameters are sent.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Razon social y Codigo de la sucursal")> _
    Public Function GetDatosEmpresaSucursal() As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "NORVALOR_EMPRESA_DatosSucursal"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
    ''' <summary>
    ''' Returns all order header rows. Unlike the readers around it, it opens the connection itself
    ''' and closes it in Finally.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")> _
    Public Function GetBuscarOrdenSelectAll2() As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "NORVALOR_ORDEN_HDR_SelectAll2"
        cm.CommandType = CommandType.StoredProcedure
        ' Because the connection is already open, Fill leaves it open afterwards. The Finally
        ' block is what closes it, including when Fill throws.
        cm.Connection.Open()
        da.SelectCommand = cm
        Try
            da.Fill(ds)
        Finally
            cm.Connection.Close()
            cm.Connection.Dispose()
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Reads a transfer's header and lines by document number from the branch database and renames
    ''' the first two result sets HDR and LINE.
    ''' </summary>
    <WebMethod(Description:="Verifica si el traslado existe en el consolidado")> _
    Public Function GetTablasTrasladoBySucursalCons(ByVal NDocumento As String) As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim cm_2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        ' Runs the same procedure as GetTablasTrasladoBySucursal, but against the branch
        ' connection string instead of the main one. Only the target database differs.
        cm.CommandText = "sp_NORVALOR_TRASLADO_SelectDoc"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento


        da.SelectCommand = cm
        da.Fill(ds)

        ' Needs the procedure to return at least two result sets, or Tables(1) throws before the
        ' dataset is returned.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Inserts a transfer header and its lines in one transaction on the main database. The header
    ''' fields come from the first row of table 0, the lines from table 1, and the document number
    ''' from the separate argument.
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure ")> _
    Public Function CreateUpdateTrasladosConsolidado(ByVal Datos As DataSet, ByVal Ndocumento As String) As String
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        ' The connection must be open before BeginTransaction can run. The same transaction object
        ' stays on the command for both the header and the line procedure.
        cm.Connection.Open()
        cm.Transaction = cnApoyo.BeginTransaction()
        Try
        'HDR
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomAlmDestino", SqlDbType.NVarChar)
        cm.Parameters.Add("@Fecha", SqlDbType.Date)
        cm.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)

        cm.Parameters("@NDocumento").Value = Ndocumento
        ' Only Rows(0) of table 0 is read. An empty header table throws here, which goes to the
        ' Catch and leaves nothing committed.
        cm.Parameters("@CodAlmOrigen").Value = Datos.Tables(0).Rows(0)("CodAlmOrigen")
        cm.Parameters("@NomAlmOrigen").Value = Datos.Tables(0).Rows(0)("NomAlmOrigen")
        cm.Parameters("@CodAlDestino").Value = Datos.Tables(0).Rows(0)("CodAlDestino")
        cm.Parameters("@NomAlmDestino").Value = Datos.Tables(0).Rows(0)("NomAlmDestino")
        cm.Parameters("@Fecha").Value = Datos.Tables(0).Rows(0)("Fecha")
        cm.Parameters("@CodSucursalOrigen").Value = Datos.Tables(0).Rows(0)("CodSucursalOrigen")
        cm.Parameters("@CodSucursalDestino").Value = Datos.Tables(0).Rows(0)("CodSucursalDestino")

        cm.CommandType = CommandType.StoredProcedure
        cm.CommandText = "NORVALOR_INSERT_TRASLADO_HDR_CONS"
        cm.ExecuteNonQuery()
        ' Removes the header parameters so that the line procedure receives only its own parameter
        ' list.
        cm.Parameters.Clear()

        'LINE
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
        cm.Parameters.Add("@Cantidad", SqlDbType.Int)
        cm.Parameters.Add("@Precio", SqlDbType.Decimal)
        cm.Parameters.Add("@Estado", SqlDbType.Bit)
        cm.Parameters.Add("@NroLinea", SqlDbType.Int)

        cm.CommandText = "NORVALOR_INSERT_TRASLADO_LINE_CONS"

        ' Walks the row indices of table 1 in order, reusing one set of parameters and changing
        ' only their values for each row.
        For i As Integer = 0 To Datos.Tables(1).Rows.Count - 1 Step 1
            ' Deleted rows stay in the collection, but their current values cannot be read. They
            ' are skipped and never sent to the database.
            If Datos.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                cm.Parameters("@NDocumento").Value = Ndocumento
                cm.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(i)("CodArticulo")
                cm.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(i)("NomArticulo")
                cm.Parameters("@Cantidad").Value = Datos.Tables(1).Rows(i)("Cantidad")
                cm.Parameters("@Precio").Value = Datos.Tables(1).Rows(i)("Precio")
                ' Every line is stored with @Estado set to False, whatever the incoming row holds.
                cm.Parameters("@Estado").Value = False
                ' The line number is the row index, and skipped rows still count. With three rows
                ' where the second is deleted, the lines are stored as 0 and 2.
                cm.Parameters("@NroLinea").Value = i
                cm.ExecuteNonQuery()
            End If
        Next i
        ' Commit happens only after the header and every non-deleted line succeed. An empty line
        ' table still commits the header alone.
        cm.Transaction.Commit()
        Catch
            ' Closing the connection while the transaction is still open discards it, so a failure
            ' at any step keeps neither header nor lines. The exception is then rethrown to the
            ' caller.
            cnApoyo.Close()
            Throw
        End Try

        cm.Connection.Close()
        cm.Connection.Dispose()

        ' Reached only after a successful commit, since every failure rethrows instead of
        ' returning a string.
        CreateUpdateTrasladosConsolidado = "SUCCESSFULL"

    End Function
    ''' <summary>
    ''' Lists transfers waiting to be sent, read from the branch database through a procedure with
    ''' no parameters. The second command is never used.
    ''' </summary>
    <WebMethod(Description:="Devuelve los Traslados Por enviar a SAP B1")> _
    Public Function GetTrasladosPorEnviarCons() As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim cm2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "sp_NORVALOR_Get_TrasladosPorEnviar_CONS"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function
    ''' <summary>
    ''' Lists transfers waiting to be sent from the main database. The procedure name differs from
    ''' the branch version only by its suffix.
    ''' </summary>
    <WebMethod(Description:="Devuelve los Traslados Por enviar al consolidado")> _
    Public Function GetTrasladosPorEnviar() As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim cm2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "sp_NORVALOR_Get_TrasladosPorEnviar"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function
    ''' <summary>
    ''' Lists transfers waiting to be received by the given branch code, read from the main
    ''' database.
    ''' </summary>
    <WebMethod(Description:="Devuelve los Traslados Por enviar al consolidado")> _
    Public Function GetTrasladosPorRecibirTienda(ByVal CodigoSucursal As String) As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim cm2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        ' The parameter is added before the command text and type are set. The order does not
        ' matter as long as all three are in place before Fill.
        cm.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal

        cm.CommandText = "sp_NORVALOR_Get_TrasladosPorRecibir_ByCodSucusalCONS"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds

    End Function
    ''' <summary>
    ''' Same document lookup as GetTablasTrasladoBySucursalCons, run against the main connection
    ''' string. It has the same need for two result sets.
    ''' </summary>
    <WebMethod(Description:="Verifica si el traslado existe en el consolidado")> _
    Public Function GetTablasTrasladoBySucursal(ByVal NDocumento As String) As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim cm_2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.CommandText = "sp_NORVALOR_TRASLADO_SelectDoc"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento


        da.SelectCommand = cm
        da.Fill(ds)

        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"

        cm.Connection.Close()
        cm.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Updates a transfer's sent field in the branch database and reports by affected-row count.
    ''' </summary>
    <WebMethod(Description:="Actualiza Campo Enviado")> _
    Public Function UpdateTrasladoSAPEnviadoCons(ByVal NDocumento As String) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString_Sucursal
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateTrasladoEnviado_Cons"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento

            'Open Connection 
            cm.Connection.Open()

            If cm.ExecuteNonQuery() > 0 Then
                UpdateTrasladoSAPEnviadoCons = "SUCCESSFULL"
            Else
                UpdateTrasladoSAPEnviadoCons = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            UpdateTrasladoSAPEnviadoCons = ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Does the same update as UpdateTrasladoSAPEnviadoCons, through a different procedure on the
    ''' main database.
    ''' </summary>
    <WebMethod(Description:="Actualiza Campo Enviado")> _
    Public Function UpdateTrasladoSAPEnviado(ByVal NDocumento As String) As String

        Dim cn As New SqlConnection
        Dim cm As New SqlCommand

        Try

            'Create Command
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateTrasladoEnviado"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento

            'Open Connection 
            cm.Connection.Open()

            If cm.ExecuteNonQuery() > 0 Then
                UpdateTrasladoSAPEnviado = "SUCCESSFULL"
            Else
                UpdateTrasladoSAPEnviado = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            UpdateTrasladoSAPEnviado = ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Inserts a transfer header from scalar arguments and its lines from table 1 of Datos, all in
    ''' one transaction. Unlike the consolidated version, table 0 of Datos is not read.
    ''' </summary>
    <WebMethod(Description:="Ws en donde guardamos HDR y LINE, usando dos Procedure ")> _
    Public Function CreateUpdateTraslados(ByVal NDocumento As String, _
                                          ByVal CodAlmOrigen As String, _
                                          ByVal NbmAlmOrigen As String, _
                                          ByVal CodAlDestino As String, _
                                          ByVal NbmAlDestino As String, _
                                          ByVal Fecha As String, _
                                          ByVal CodSucOrigen As String, _
                                          ByVal CodSucDestino As String, _
                                          ByVal Datos As DataSet) As String

        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.Connection.Open()
        cm.Transaction = cnApoyo.BeginTransaction()
        Try
        'HDR
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomAlmDestino", SqlDbType.NVarChar)
        cm.Parameters.Add("@Fecha", SqlDbType.Date)
        cm.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)

        cm.Parameters("@NDocumento").Value = NDocumento
        cm.Parameters("@CodAlmOrigen").Value = CodAlmOrigen
        cm.Parameters("@NomAlmOrigen").Value = NbmAlmOrigen
        cm.Parameters("@CodAlDestino").Value = CodAlDestino
        cm.Parameters("@NomAlmDestino").Value = NbmAlDestino
        ' Fecha arrives as text but is bound to a Date parameter. It must convert to a date when
        ' the command runs, or the exception abandons the whole transaction.
        cm.Parameters("@Fecha").Value = Fecha
        cm.Parameters("@CodSucursalOrigen").Value = CodSucOrigen
        cm.Parameters("@CodSucursalDestino").Value = CodSucDestino

        cm.CommandType = CommandType.StoredProcedure
        cm.CommandText = "NORVALOR_INSERT_TRASLADO_HDR"
        cm.ExecuteNonQuery()
        cm.Parameters.Clear()

        'LINE
        cm.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
        cm.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
        cm.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
        cm.Parameters.Add("@Cantidad", SqlDbType.Int)
        cm.Parameters.Add("@Precio", SqlDbType.Decimal)
        cm.Parameters.Add("@Estado", SqlDbType.Bit)
        cm.Parameters.Add("@NroLinea", SqlDbType.Int)

        cm.CommandText = "NORVALOR_INSERT_TRASLADO_LINE"

        ' Same line loop as the consolidated version: deleted rows are skipped, @Estado is always
        ' False, and the line number is the row index with skipped rows counted.
        For i As Integer = 0 To Datos.Tables(1).Rows.Count - 1 Step 1
            If Datos.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                cm.Parameters("@NDocumento").Value = NDocumento
                cm.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(i)("CodArticulo")
                cm.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(i)("NomArticulo")
                cm.Parameters("@Cantidad").Value = Datos.Tables(1).Rows(i)("Cantidad")
                cm.Parameters("@Precio").Value = Datos.Tables(1).Rows(i)("Precio")
                cm.Parameters("@Estado").Value = False
                cm.Parameters("@NroLinea").Value = i
                cm.ExecuteNonQuery()
            End If
        Next i
        ' The commit covers the header and all lines together; nothing is stored unless every
        ' insert ran.
        cm.Transaction.Commit()
        Catch
            ' Closing the connection here discards the open transaction before the exception is
            ' rethrown.
            cnApoyo.Close()
            Throw
        End Try

        cm.Connection.Close()
        cm.Connection.Dispose()

        CreateUpdateTraslados = "SUCCESSFULL"

    End Function
    ''' <summary>
    ''' Returns the articles of one source warehouse; Fill opens and closes the connection itself.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Articulos de Sucursal y almacen Origen")> _
    Public Function GetListadeArtAlmacenOrigen(ByVal CodAlmacen As String) As DataSet
        Dim cnApoyo As New SqlConnection
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        'Definiendo Argumentos en Nivel de Base de datos
        cnApoyo.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString

        'Definimos argumentos de Session, conexiones comandos, consultas
        cm.Connection = cnApoyo
        cm.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        cm.CommandText = "sp_NORVALOR_ARTICULOS_ALM_ORIGEN"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function
End Class
