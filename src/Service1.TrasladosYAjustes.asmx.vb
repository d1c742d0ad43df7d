Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Web
Imports Newtonsoft.Json
Imports System.Security
Imports System.Security.Cryptography


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Records a warehouse transfer in one database transaction, in four ordered steps: the header
    ''' row, one line per item, a stock update at the origin warehouse, and a stock audit entry per
    ''' item. Every step shares one command object whose parameter set is rebuilt between steps. Any
    ''' failure rolls back all earlier steps and rethrows, so the caller gets either "SUCCESSFULL"
    ''' or an exception. Item rows are read from the second table of Datos and need the columns
    ''' CodArticulo, NomArticulo, Cantidad, Lote and NroLinea.
    ''' </summary>
    <WebMethod(Description:="Inserta traslado hdr, line, auditoria de stock y altera existencia")>
    Public Function CreateUpdateTrasladoHdrLine(ByVal NDocumento As String, ByVal CodSucursalOrigen As String, ByVal NomSucOrigen As String, ByVal CodAlmOrigen As String, ByVal NomAlmOrigen As String, ByVal CodSucursalDestino As String, ByVal NomSucDestino As String, ByVal CodigoAlmDestino As String,
                                           ByVal NomAlmDestino As String, ByVal Datos As DataSet) As String
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objTRANSACTION As SqlTransaction
        Dim intResult As Integer
        ' Holds the name of the step now running and is appended to the error text in the Catch
        ' block, so a failed call tells the caller which stage broke.
        Dim paso As String = ""
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        ' The connection is opened before the Try block, so a failed Open (for example a bad
        ' connection string) reaches the caller directly, with no step name and no rollback.
        If objConnection.State <> ConnectionState.Open Then
            objCommand.Connection.Open()
        End If
        ' The transaction must be attached to the command before any ExecuteNonQuery, because
        ' SqlClient rejects commands on a connection that has an open transaction unless the
        ' command is enlisted in it.
        objTRANSACTION = objConnection.BeginTransaction      'INICIA TRANSACCION
        objCommand.Transaction = objTRANSACTION
        Try
            '***** INSERT NORVALOR_TRASLADO_HDR 1ERO ******
            paso = "HDR"
            ' Parameters are declared here with their types and filled on the following lines; the
            ' procedure matches them by name, so each name must match a parameter of the
            ' procedure.
            objCommand.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NomAlmOrigen", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodAlmDestino", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NomAlmDestino", SqlDbType.NVarChar)
            ' The date is taken from the server clock, not from the client, so header and audit
            ' rows carry the web server's current day.
            objCommand.Parameters.Add("@Fecha", SqlDbType.Date)
            objCommand.Parameters.Add("@TotalCostoBs", SqlDbType.Decimal)
            objCommand.Parameters.Add("@TotalCostoOM", SqlDbType.Decimal)

            objCommand.Parameters("@NDocumento").Value = NDocumento
            objCommand.Parameters("@CodSucursalOrigen").Value = CodSucursalOrigen
            objCommand.Parameters("@CodAlmOrigen").Value = CodAlmOrigen
            objCommand.Parameters("@NomAlmOrigen").Value = NomAlmOrigen
            objCommand.Parameters("@CodSucursalDestino").Value = CodSucursalDestino
            objCommand.Parameters("@CodAlmDestino").Value = CodigoAlmDestino
            objCommand.Parameters("@NomAlmDestino").Value = NomAlmDestino
            objCommand.Parameters("@Fecha").Value = Date.Today
            ' Both cost totals start at zero; nothing in this method computes or updates them
            ' later.
            objCommand.Parameters("@TotalCostoBs").Value = 0
            objCommand.Parameters("@TotalCostoOM").Value = 0

            ' CommandType is set only once; the later steps change only CommandText and
            ' parameters, so they also run as stored procedures.
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "NORVALOR_INSERT_TRASLADO_HDR"
            intResult = objCommand.ExecuteNonQuery
            '**************************************

            '*********** INSERT TRASLADO LINE  2DO****************
            objCommand.Parameters.Clear()
            ' Clearing the header parameters before this step is needed because the line procedure
            ' takes a different parameter set, and unexpected leftover parameters would be sent to
            ' the procedure.
            paso = "LINEAS"
            objCommand.Parameters.Add("@NDocumento", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NomArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Precio", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Estado", SqlDbType.Bit)
            objCommand.Parameters.Add("@Lote", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NumLinea", SqlDbType.Int)

            ' The same parameter objects are reused for every item; each loop pass overwrites all
            ' eight values before it executes, so no value carries over from the previous row.
            objCommand.CommandText = "NORVALOR_INSERT_TRASLADO_LINE"
            ' Items come from Tables(1); if the DataSet has fewer than two tables this throws, the
            ' header insert is rolled back and the error text ends in "LINEAS". An empty item
            ' table is not an error: the header is committed with no lines.
            For a = 0 To Datos.Tables(1).Rows.Count - 1 '27-11-2018
                ' Rows marked Deleted are skipped because reading the current field values of a
                ' deleted DataRow throws; a client can remove lines from its grid without them
                ' being sent here.
                If Datos.Tables(1).Rows(a).RowState <> DataRowState.Deleted Then
                    objCommand.Parameters("@NDocumento").Value = NDocumento
                    objCommand.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(a)("CodArticulo")
                    objCommand.Parameters("@NomArticulo").Value = Datos.Tables(1).Rows(a)("NomArticulo")
                    objCommand.Parameters("@Cantidad").Value = Datos.Tables(1).Rows(a)("Cantidad")
                    ' Lines are stored with price zero and state False whatever the client sent;
                    ' these columns are not read from Datos.
                    objCommand.Parameters("@Precio").Value = 0
                    objCommand.Parameters("@Estado").Value = False
                    objCommand.Parameters("@Lote").Value = Datos.Tables(1).Rows(a)("Lote")
                    ' The client's NroLinea is used as the line number, so two rows with the same
                    ' NroLinea get the same number; any uniqueness check is left to the procedure.
                    objCommand.Parameters("@NumLinea").Value = Datos.Tables(1).Rows(a)("NroLinea")
                    intResult = objCommand.ExecuteNonQuery
                End If
            Next
            '*******************************************

            '*********** ALTERAR EXISTENCIA  3ERO****************
            objCommand.Parameters.Clear()
            ' This step runs only after every line insert has succeeded, and it loops over the
            ' same rows with the same Deleted filter, so each stock update matches exactly one
            ' inserted line.
            paso = "Existencia"
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Existencia", SqlDbType.Decimal)

            ' It calls the same procedure as UpdateExistenciaOrigenTraslado, but inside this
            ' transaction, so the stock change is undone if the audit step later fails.
            objCommand.CommandText = "NORVALOR_POS_UpdataExistenciaOrigenTraslado"
            For a = 0 To Datos.Tables(1).Rows.Count - 1 '07-11-2018
                If Datos.Tables(1).Rows(a).RowState <> DataRowState.Deleted Then
                    objCommand.Parameters("@CodArticulo").Value = Datos.Tables(1).Rows(a)("CodArticulo")
                    objCommand.Parameters("@CodigoAlmacen").Value = CodAlmOrigen
                    ' The moved quantity is passed as @Existencia for the origin warehouse only;
                    ' the destination warehouse's stock is not touched by this method.
                    objCommand.Parameters("@Existencia").Value = Datos.Tables(1).Rows(a)("Cantidad")
                    intResult = objCommand.ExecuteNonQuery
                End If
            Next
            '*******************************************

            '*********** AUDITORIADE STOCK 4TO****************
            objCommand.Parameters.Clear()
            ' Audit rows are written last, one per non-deleted item, after the stock change for
            ' that item is already in the transaction.
            paso = "AUDITORIA DE STOCK"
            objCommand.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocDate", SqlDbType.DateTime)
            objCommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Inqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Balance", SqlDbType.Decimal)
            objCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplId", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplName", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Hora", SqlDbType.Int)
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NumLine", SqlDbType.Int)
            objCommand.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            objCommand.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"

            For a = 0 To Datos.Tables(1).Rows.Count - 1
                If Datos.Tables(1).Rows(a).RowState <> DataRowState.Deleted Then
                    ' The object type here is the fixed text "67"; the origin and destination
                    ' audit methods below send "2" and "3" to the same procedure.
                    objCommand.Parameters("@ObjType").Value = "67"
                    objCommand.Parameters("@DocNum").Value = NDocumento
                    objCommand.Parameters("@DocDate").Value = Date.Today
                    objCommand.Parameters("@ItemCode").Value = Datos.Tables(1).Rows(a)("CodArticulo")
                    objCommand.Parameters("@Dscription").Value = Datos.Tables(1).Rows(a)("NomArticulo")
                    ' The item is logged as an outflow: incoming quantity 0 and outgoing quantity
                    ' equal to Cantidad, with the origin warehouse as @WhsCode. Balance is sent as
                    ' 0 rather than computed here.
                    objCommand.Parameters("@Inqty").Value = 0
                    objCommand.Parameters("@Ouqty").Value = Datos.Tables(1).Rows(a)("Cantidad")
                    objCommand.Parameters("@Balance").Value = 0
                    objCommand.Parameters("@WhsCode").Value = CodAlmOrigen
                    objCommand.Parameters("@BplId").Value = CodSucursalOrigen
                    objCommand.Parameters("@BplName").Value = NomSucOrigen
                    objCommand.Parameters("@ItmsGrpNam").Value = ""
                    ' The time is built as hour followed by two-digit minutes, with the hour not
                    ' padded: 9:05 gives "9" & "05" = "905", and 14:30 gives "1430". Without
                    ' padding, 9:05 would give "95". The string is converted when sent through the
                    ' Int parameter.
                    objCommand.Parameters("@Hora").Value = CStr(Date.Now.Hour) & IIf((Date.Now.Minute < 10), "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
                    objCommand.Parameters("@CodCaja").Value = ""
                    objCommand.Parameters("@CodApertura").Value = ""
                    ' The document type "TM" and the home/destination warehouse pair let audit
                    ' rows from this transfer be told apart from other movements in the same
                    ' table.
                    objCommand.Parameters("@TipoDoc").Value = "TM"
                    objCommand.Parameters("@NumLine").Value = Datos.Tables(1).Rows(a)("NroLinea")
                    objCommand.Parameters("@WhsCodeHome").Value = CodAlmOrigen
                    objCommand.Parameters("@WhsCodeDest").Value = CodigoAlmDestino
                    intResult = objCommand.ExecuteNonQuery
                End If
            Next
            '*******************************************
            objTRANSACTION.Commit()
            ' Commit happens before the connection is closed; closing first would discard the
            ' transaction.
            If objConnection.State = ConnectionState.Open Then    '***** SE CIERRA LA CONEXION EN CASO DE QUE ESTE ABIERTA ********
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
            End If
            ' The same fixed success text is used by other methods of this service, so callers can
            ' compare against it.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Rollback undoes every step that ran, including the header insert, so a partial
            ' transfer is never left behind.
            If Not IsNothing(objTRANSACTION) Then
                objTRANSACTION.Rollback()                     'ROLLBACK DE LA TRANSACCION
            End If
            If objConnection.State = ConnectionState.Open Then  '***** SE CIERRA LA CONEXION EN CASO DE QUE ESTE ABIERTA ********
                objCommand.Connection.Close()
                objCommand.Connection.Dispose()
            End If
            ' Err.Description holds the message of the caught exception; the step name is appended
            ' directly, so a failed stock step yields, for example, "<message>Existencia". The
            ' original exception object and its stack are not kept.
            Throw New Exception(Err.Description & paso)
        End Try
    End Function

    ''' <summary>
    ''' Runs the origin stock procedure once, on its own connection and with no transaction. It
    ''' reports the outcome as text instead of throwing, so a caller must check for the exact value
    ''' "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de articulos en Existencia")>
    Public Function UpdateExistenciaOrigenTraslado(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal Existencia As Decimal) As String
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim intResult As Integer
        Try
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.CommandText = "NORVALOR_POS_UpdataExistenciaOrigenTraslado"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            objCommand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            objCommand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            ' The connection is opened only after the parameters are set, so the time it stays
            ' open is kept short; the Finally block closes it even when Return runs inside Try.
            objCommand.Connection.Open()
            intResult = objCommand.ExecuteNonQuery
            ' Success depends on the reported rows-affected count: a procedure that affects no
            ' rows, or that turns row counting off (ExecuteNonQuery then returns -1), produces
            ' "UNSUCCESSFULL" even though no error occurred.
            If intResult > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors are returned as message text, so a database error and a real result come back
            ' on the same String channel.
            Return ex.Message
        Finally
            objConnection.Close()
            objConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever result sets the header lookup procedure produces for one document number,
    ''' filled into a new DataSet. Database errors are not caught and reach the client as a SOAP
    ''' fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla traslado HDR, Recibe como Parametro el numero de documento")>
    Public Function GetTrasladoHDRSelectRow(ByVal NDocumento As String) As DataSet
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objData As New SqlDataAdapter
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        objCommand.CommandText = "sp_NORVALOR_TRASLADO_HDR_SelectRow"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        objData.SelectCommand = objCommand
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed before this call.
        objData.Fill(objDataset)
        ' By this point Fill has already returned the connection to its closed state; the Close
        ' and Dispose that follow release it explicitly.
        objCommand.Connection.Close()        '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Loads the item lines of one transfer document into a new DataSet through the line lookup
    ''' procedure; only objCommand2 is given a connection and executed.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de Articulos")>
    Public Function GetTrasladoArticulo1(ByVal NDocumento As String) As DataSet
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand                    'PERMITE LA CONEXION PARA EJECAUTAR PROCEDIMIENTOS ALMACENADOS
        Dim objCommand2 As New SqlCommand
        Dim objData As New SqlDataAdapter                   'PERMITE TRAER LOS DATOS DEL COMMAND PARA GUARDARLO EN LA TABLA
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand2.Connection = objConnection
        ' A missing document gives a DataSet whose table has no rows, not an error, unless the
        ' procedure itself raises one.
        objCommand2.CommandText = "sp_NORVALOR_TRASLADOLINE_SelectRow1"
        objCommand2.CommandType = CommandType.StoredProcedure
        objCommand2.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        objData.SelectCommand = objCommand2
        objData.Fill(objDataset)
        objCommand2.Connection.Close()      '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
        objCommand2.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Writes a single stock audit row for one item, in its own connection and outside any
    ''' transaction, for a transfer's origin side. The caller supplies quantities, warehouse and
    ''' branch; the object type, document type, balance and time are set here. It returns "1" on
    ''' success and "0 " followed by the error message on failure.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function IntegradorAuditoriaStockTransferenciaOrigen(ByVal ObjectType As String, ByVal NDocumento As String, ByVal CodArticulo As String, ByVal NomArticulo As String, ByVal InQty As Decimal, ByVal OuQty As Decimal,
                                                                ByVal CodAlmacen As String, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal GrupoArticulo As String, ByVal TipoDoc As String, ByVal NumLine As Integer,
                                                                ByVal WhsCodeHome As String, ByVal WhsCodeDest As String) As String
        Try
            Dim objConnection As New SqlConnection
            Dim objCommand As New SqlCommand
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            ' The connection is opened before the parameters are built, so it stays open while
            ' they are filled; the inner Finally is what closes it.
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocDate", SqlDbType.DateTime)
            objCommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Inqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Balance", SqlDbType.Decimal)
            objCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplId", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplName", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Hora", SqlDbType.Int)
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NumLine", SqlDbType.Int)
            objCommand.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            ' Object type "2" is fixed here, whatever ObjectType value the caller sends.
            objCommand.Parameters("@ObjType").Value = "2"
            objCommand.Parameters("@DocNum").Value = NDocumento
            objCommand.Parameters("@DocDate").Value = Date.Today
            objCommand.Parameters("@ItemCode").Value = CodArticulo
            objCommand.Parameters("@Dscription").Value = NomArticulo
            ' Both InQty and OuQty are passed through as given, so the caller decides the
            ' direction of the movement; Balance is always sent as 0.
            objCommand.Parameters("@Inqty").Value = InQty
            objCommand.Parameters("@Ouqty").Value = OuQty
            objCommand.Parameters("@Balance").Value = 0
            objCommand.Parameters("@WhsCode").Value = CodAlmacen
            objCommand.Parameters("@BplId").Value = CodSucursal
            objCommand.Parameters("@BplName").Value = Sucursal
            objCommand.Parameters("@ItmsGrpNam").Value = GrupoArticulo
            ' Same hour-plus-padded-minute format as in CreateUpdateTrasladoHdrLine: 8:07 becomes
            ' "807".
            objCommand.Parameters("@Hora").Value = CStr(Date.Now.Hour) & IIf((Date.Now.Minute < 10), "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
            objCommand.Parameters("@CodCaja").Value = ""
            objCommand.Parameters("@CodApertura").Value = ""
            objCommand.Parameters("@TipoDoc").Value = "TM"
            objCommand.Parameters("@NumLine").Value = NumLine
            objCommand.Parameters("@WhsCodeHome").Value = WhsCodeHome
            objCommand.Parameters("@WhsCodeDest").Value = WhsCodeDest
            objCommand.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"
            objCommand.CommandType = CommandType.StoredProcedure
            ' The inner Try/Finally closes the connection whether or not the insert throws; the
            ' exception then continues to the outer Catch, which turns it into the "0 ..." result.
            Try
                objCommand.ExecuteNonQuery()
            Finally
                objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
                objCommand.Connection.Dispose()
            End Try
            ' "1" means only that the procedure ran without raising an error; the number of rows
            ' affected is not checked.
            Return "1"

        Catch ex As Exception
            Return "0 " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one stock audit row for the destination side of a transfer, with the same parameter
    ''' set and connection handling as the origin method, but with object type "3". On failure it
    ''' returns a bare "0" with no message, unlike the origin method.
    ''' </summary>
    <WebMethod(Description:="Actuliza  la auditoria stock en sucursal destino")>
    Public Function IntegradorAuditoriaStockTransferenciaDestino(ByVal ObjectType As String, ByVal NDocumento As String, ByVal CodArticulo As String, ByVal NomArticulo As String, ByVal InQty As Decimal, ByVal OuQty As Decimal,
                                                                 ByVal CodAlmacen As String, ByVal CodSucursal As String, ByVal Sucursal As String, ByVal GrupoArticulo As String, ByVal TipoDoc As String, ByVal NumLine As Integer,
                                                                 ByVal WhsCodeHome As String, ByVal WhsCodeDest As String) As String
        Try
            Dim objConnection As New SqlConnection
            Dim objCommand As New SqlCommand
            objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objConnection
            objCommand.Connection.Open()
            objCommand.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@DocDate", SqlDbType.DateTime)
            objCommand.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Inqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            objCommand.Parameters.Add("@Balance", SqlDbType.Decimal)
            objCommand.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplId", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@BplName", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@Hora", SqlDbType.Int)
            objCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@NumLine", SqlDbType.Int)
            objCommand.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            objCommand.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            ' Object type "3" tells these audit rows apart from the origin rows ("2") and from the
            ' rows written during the transaction ("67").
            objCommand.Parameters("@ObjType").Value = "3"
            objCommand.Parameters("@DocNum").Value = NDocumento
            objCommand.Parameters("@DocDate").Value = Date.Today
            objCommand.Parameters("@ItemCode").Value = CodArticulo
            objCommand.Parameters("@Dscription").Value = NomArticulo
            objCommand.Parameters("@Inqty").Value = InQty
            objCommand.Parameters("@Ouqty").Value = OuQty
            objCommand.Parameters("@Balance").Value = 0
            objCommand.Parameters("@WhsCode").Value = CodAlmacen
            objCommand.Parameters("@BplId").Value = CodSucursal
            objCommand.Parameters("@BplName").Value = Sucursal
            objCommand.Parameters("@ItmsGrpNam").Value = GrupoArticulo
            ' Same hour-plus-padded-minute format; 23:00 gives "2300".
            objCommand.Parameters("@Hora").Value = CStr(Date.Now.Hour) & IIf((Date.Now.Minute < 10), "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
            objCommand.Parameters("@CodCaja").Value = ""
            objCommand.Parameters("@CodApertura").Value = ""
            objCommand.Parameters("@TipoDoc").Value = "TM"
            objCommand.Parameters("@NumLine").Value = NumLine
            objCommand.Parameters("@WhsCodeHome").Value = WhsCodeHome
            objCommand.Parameters("@WhsCodeDest").Value = WhsCodeDest
            objCommand.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK"
            objCommand.CommandType = CommandType.StoredProcedure
            Try
                objCommand.ExecuteNonQuery()
            Finally
                objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
                objCommand.Connection.Dispose()
            End Try
            Return "1"
        Catch ex As Exception
            ' The error text is dropped, so a caller can only tell that the insert failed, not
            ' why.
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Returns transfer headers filtered by origin and destination warehouse codes, for a search
    ''' form. How empty or partial codes are matched is decided by the stored procedure.
    ''' </summary>
    <WebMethod(Description:="devuelve el dataset con filtro de almacenes para frm_buscar de trasladoHDR")>
    Public Function GetTRASLADOSHDR_Select_all(ByVal CodAlmOrigen As String, ByVal CodAlmDestino As String) As DataSet
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objData As New SqlDataAdapter
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        objCommand.CommandText = "sp_TRASLADOSHDR_Select_all"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
        objCommand.Parameters.Add("@CodAlmDestino", SqlDbType.NVarChar).Value = CodAlmDestino
        objData.SelectCommand = objCommand
        objData.Fill(objDataset)
        objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Returns the search-form data for one transfer header, looked up by document number; the
    ''' result shape is set by the procedure.
    ''' </summary>
    <WebMethod(Description:="devuelve la dataset con datos para frm_buscar de trasladoHDR")>
    Public Function GetTRASLADOSHDR_Select(ByVal NDocumento As String) As DataSet
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objData As New SqlDataAdapter
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        objCommand.CommandText = "sp_TRASLADOSHDR_Select"
        objCommand.CommandType = CommandType.StoredProcedure
        objCommand.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        objData.SelectCommand = objCommand
        objData.Fill(objDataset)
        objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
        objCommand.Connection.Dispose()
        Return objDataset
    End Function

    ''' <summary>
    ''' Marks a transfer document as received through the update procedure and reports the result as
    ''' fixed text.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo recibido a true al verificar que fue recibido")>
    Public Function UPDATE_NORVALOR_TRASLADOHDR_Recibido(ByVal NDocumento As String) As String
        Try
            Dim objconnection As New SqlClient.SqlConnection
            Dim objCommand As New SqlClient.SqlCommand
            objconnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objCommand.Connection = objconnection
            objCommand.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            objCommand.CommandText = "sp_UPDATE_NORVALOR_TRASLADOHDR_Recibido"
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.Connection.Open()
            ' The Finally closes the connection even when the update throws; the outer Catch then
            ' maps any failure, including a failed Open, to "UNSUCCESSFULL".
            Try
                objCommand.ExecuteNonQuery()
            Finally
                objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
                objCommand.Connection.Dispose()
            End Try
            ' Success is reported whenever the procedure runs without error, even if no header
            ' matched the document number; unlike UpdateExistenciaOrigenTraslado, the row count is
            ' not checked.
            Dim strResult = "SUCCESSFULL"
            Return strResult
        Catch ex As Exception
            Return "UNSUCCESSFULL"
        End Try
    End Function

    ''' <summary>
    ''' Computes the next stock-adjustment document number from the value the procedure returns in
    ''' the first column of its first row. The result is returned as a String, not as a DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de ajustes de inventario")>
    Public Function GetNextAjusteInventarioNumber() As String
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objData As New SqlDataAdapter
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        objCommand.CommandText = "NORVALOR_POSGetNextAjusteInventarioNumber"
        objCommand.CommandType = CommandType.StoredProcedure
        objData.SelectCommand = objCommand
        ' The procedure must return at least one row; if it returns none, Rows(0) throws and the
        ' error reaches the client as a SOAP fault.
        objData.Fill(objDataset)
        Dim strresult As String
        ' A DBNull value (for example, no adjustments saved yet) starts the sequence at "000001".
        If IsDBNull(objDataset.Tables(0).Rows(0)(0)) Then
            strresult = "000001"
        Else
            ' Otherwise the stored value is converted to text and passed to IncDecFunc with the
            ' "SUMA" mode; its return value is sent back unchanged.
            strresult = IncDecFunc(CStr(objDataset.Tables(0).Rows(0)(0)), "SUMA")
        End If
        Return strresult
    End Function


    ''' <summary>
    ''' Loads stock-adjustment rows for one code through the adjustment lookup procedure and returns
    ''' them in a new DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Usuarios para asigacion de encargado a una caja")>
    Public Function GetAjusteInventarioLineSelectRow(ByVal Codigo As String) As DataSet
        Dim objConnection As New SqlConnection
        Dim objCommand As New SqlCommand
        Dim objData As New SqlDataAdapter
        Dim objDataset As New DataSet
        objConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objCommand.Connection = objConnection
        objCommand.CommandText = "NORVALOR_AJUSTEINVENTARIO_SelectRow"
        objCommand.CommandType = CommandType.StoredProcedure
        ' Codigo is the only filter; which rows match it is decided entirely by the stored
        ' procedure.
        objCommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        objData.SelectCommand = objCommand
        objData.Fill(objDataset)
        objCommand.Connection.Close()       '****** SE CIERRA LA CONEXION PORQUE ESTABA ABIERTA ********
        objCommand.Connection.Dispose()
        Return objDataset
    End Function


End Class
