Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OracleClient
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Runs the UPDATE_NORVALOR_TRASLADO_OFICINA procedure for one document number and reports the
    ''' outcome as a string instead of throwing. Callers must compare the result against
    ''' "SUCCESSFULL", because every exception is caught and turned into "UNSUCCESSFULL", including
    ''' a failed connection and an error raised by the procedure.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo de artículo trasladado 'EnviadoaSAP' ")>
    Public Function UpdateCampoTrasladoOficina(ByVal NDocumento As String) As String
        Try
            ' The Using block disposes the connection even when ExecuteNonQuery throws, so the
            ' explicit Close and Dispose below only take effect on the success path.
            Using cn As New SqlConnection
            Dim cmd As New SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()

            ' The document number is sent as a bound parameter and is never concatenated into the
            ' command text.
            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            cmd.CommandText = "UPDATE_NORVALOR_TRASLADO_OFICINA"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception

            ' The exception details are discarded, so only this fixed failure text reaches the
            ' caller.
            Return "UNSUCCESSFULL"

        End Try

    End Function

    <WebMethod(Description:="Devuelve DataSet con Proximo Numero de modulo de traslado")>
    Public Function GetNextTrasladoOficina(ByVal TiendaOrigen As String)

        Dim cn As New SqlConnection
        Dim md As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim Elemento As String

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        md.Connection = cn
        md.CommandText = "NORVALOR_POSGetNextTrasladoNumber1"
        md.CommandType = CommandType.StoredProcedure
        md.Parameters.Add("@Codsucursal", SqlDbType.NVarChar).Value = TiendaOrigen
        da.SelectCommand = md
        ' Fill opens the closed connection for the query and closes it again, which is why no Open
        ' or Close call appears here. The procedure must return at least one row, because Rows(0)
        ' is read without a count check.
        da.Fill(ds)

        ' A NULL result starts the numbering at "0001". Any other value is passed with "SUMA" to
        ' IncDecFunc, and its result becomes the returned number.
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Elemento = "0001"
        Else
            Elemento = IncDecFunc(ds.Tables(0).Rows(0)(0), "SUMA")
        End If

        Return Elemento

    End Function

    ''' <summary>
    ''' Returns the full result of sp_NORVALOR_Transaccional_SelectAll as an untyped DataSet. The
    ''' tables and columns are whatever the procedure selects, and Fill names the first table
    ''' "Table".
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    Public Function GetRecepcionTasladosNAFselectAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_Transaccional_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        ' Fill has already left the connection closed, so these calls only release the connection
        ' object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function
    <WebMethod(Description:="Devuelve registros linea de entrada de mercancia enviada de sap")>
    Public Function Get_RecepcionTrasladosLineNAF(ByVal Documento As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_TRANSACCIONALLINE_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Documento", SqlDbType.NVarChar).Value = Documento
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Runs NORVALOR_Update_TRANSACCIONALHDR_RECHAZADO for one document. It has the same structure
    ''' as UpdateTrasladoNAFRecibido and differs only in the procedure it calls, so any failure
    ''' comes back as "UNSUCCESSFULL" rather than as an exception.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function UpdateTrasladoNAFRechazado(NDocumento As String) As String
        Try
            Using cn As New SqlConnection
            Dim cmd As New SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()

            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            cmd.CommandText = "NORVALOR_Update_TRANSACCIONALHDR_RECHAZADO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception

            Return "UNSUCCESSFULL"

        End Try
    End Function

    ''' <summary>
    ''' Counterpart of the rejected update, running NORVALOR_Update_TRANSACCIONALHDR_RECIBIDO. The
    ''' Using block closes the connection on both the success path and the exception path.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function UpdateTrasladoNAFRecibido(NDocumento As String) As String
        Try
            Using cn As New SqlConnection
            Dim cmd As New SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.Connection.Open()

            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            cmd.CommandText = "NORVALOR_Update_TRANSACCIONALHDR_RECIBIDO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception

            Return "UNSUCCESSFULL"

        End Try
    End Function

    ''' <summary>
    ''' Reads the offer headers still marked IND_PROCESADO = 'N' for one branch from the Oracle
    ''' database. They are returned in a DataSet that holds one table named "TABLA".
    ''' GetPromocionesNAFDetalles reads the matching detail rows with the same filter, and
    ''' UpdatePromocionOracle calls the package function for a single offer code.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetPromocionesNAFHDR(CodSucursal As String) As DataSet
        Dim ds As New DataSet
        Dim tabla As New DataTable
        Dim sql As String
        Dim token As String
        Dim ds2 As New DataSet
        Dim da2 As OracleClient.OracleDataAdapter

        ' The branch code is bound through :CodSucursal rather than concatenated, so its value
        ' never alters the statement text.
        sql = "select NO_CIA,
                                     CENTROD,
                                     COD_OFERTA,
                                     DESCRIPCION,
                                     DESCRIPCION_FRONT,
                                     STATUS,
                                     FECHA_INICIO_OFERT,
                                     FECHA_FIN_OFERT,
                                     LUNES,
                                     MARTES,
                                     MIERCOLES,
                                     JUEVES,
                                     VIERNES,
                                     SABADO,
                                     DOMINGO,
                                     PORCENTAJE, 
                                     IND_PROCESADO
                                     FROM PVENCABEZADO_OFERTA_NORVALOR 
                                     WHERE CENTROD = :CodSucursal AND IND_PROCESADO='N'"

        Try
            Dim connString As String = Globales.KLKPOS_ConnectionString_ORACLE
            Using myConnection As New OracleClient.OracleConnection(connString)
            myConnection.Open()
            Dim myCommand As New OracleClient.OracleCommand(sql, myConnection)
            ' Nothing is replaced by an empty string, which Oracle treats as NULL, so the equality
            ' test matches no rows.
            myCommand.Parameters.AddWithValue("CodSucursal", If(CodSucursal, ""))
            Dim myDA As New OracleClient.OracleDataAdapter(myCommand)
            Dim myDR As OracleClient.OracleDataReader = myCommand.ExecuteReader()

            ' DataTable.Load reads the reader to its end, so the table is complete before End
            ' Using closes the connection.
            tabla.Load(myDR)
            tabla.TableName = "TABLA"
            ds.Tables.Add(tabla)

            Return ds
            End Using

        Catch ex As Exception
            ' On any failure the DataSet comes back with no tables at all, while a successful
            ' query with no matches returns one empty "TABLA". Callers can tell the two cases
            ' apart by checking Tables.Count.
            Return ds
        End Try

    End Function

    ''' <summary>
    ''' Uses the same flow as the header query to read the article lines (NO_ARTI, TIPO_ACCION) of
    ''' unprocessed offers for the branch. Both result sets carry NO_CIA, CENTROD and COD_OFERTA, so
    ''' detail rows can be matched to their headers.
    ''' </summary>
    <WebMethod(Description:="Devuelve los traslados por inventario de oracle")>
    Public Function GetPromocionesNAFDetalles(CodSucursal As String) As DataSet
        Dim ds As New DataSet
        Dim tabla As New DataTable
        Dim sql As String
        Dim token As String
        Dim ds2 As New DataSet
        Dim da2 As OracleClient.OracleDataAdapter

        sql = "select NO_CIA,
                                      CENTROD,
                                      COD_OFERTA,
                                      NO_ARTI,
                                      TIPO_ACCION,
                                      IND_PROCESADO
                                     FROM PVDETALLE_OFERTA_NORVALOR 
                                     WHERE CENTROD = :CodSucursal AND IND_PROCESADO='N'"

        Try
            Dim connString As String = Globales.KLKPOS_ConnectionString_ORACLE
            Using myConnection As New OracleClient.OracleConnection(connString)
            myConnection.Open()
            Dim myCommand As New OracleClient.OracleCommand(sql, myConnection)
            myCommand.Parameters.AddWithValue("CodSucursal", If(CodSucursal, ""))
            Dim myDA As New OracleClient.OracleDataAdapter(myCommand)
            Dim myDR As OracleClient.OracleDataReader = myCommand.ExecuteReader()

            tabla.Load(myDR)
            tabla.TableName = "TABLA"
            ds.Tables.Add(tabla)

            Return ds
            End Using

        Catch ex As Exception
            ' As with the header query, an exception yields a DataSet with zero tables instead of
            ' an error.
            Return ds
        End Try

    End Function

    ''' <summary>
    ''' Calls the Oracle package function for one branch and offer code and turns its text result
    ''' into a status string. The anonymous block writes the function's return value to the
    ''' DBMS_OUTPUT buffer. A second command on the same connection then reads that value back with
    ''' dbms_output.get_line.
    ''' </summary>
    <WebMethod(Description:="Retorna los ajustes de inventario realizados en NAF")>
    Function UpdatePromocionOracle(Sucursal As String, CodOferta As String) As String
        Dim ds As New DataSet
        Dim tabla As New DataTable
        Dim sql As String
        Dim resoult As String = ""

        ' dbms_output.enable runs inside the block so that the put_line result is buffered for the
        ' session. The literal '01' is passed as the first argument on every call.
        sql = "declare
                                    result VARCHAR(200);
                                begin
                                    dbms_output.enable;
                                    result :=  pv_pkg_ofertas_norvalor.f_act_ind_procesado_e('01',:Sucursal,:CodOferta);
                                    DBMS_OUTPUT.put_line (result);
                                end;"


        Try
            Dim connString As String = Globales.KLKPOS_ConnectionString_ORACLE
            Using myConnection As New OracleClient.OracleConnection(connString)
            myConnection.Open()
            Dim myCommand As New OracleClient.OracleCommand(sql, myConnection)
            myCommand.Parameters.AddWithValue("Sucursal", If(Sucursal, ""))
            myCommand.Parameters.AddWithValue("CodOferta", If(CodOferta, ""))
            Dim myDA As New OracleClient.OracleDataAdapter(myCommand)
            ' ExecuteReader runs the PL/SQL block, which returns no rows. The reader is closed
            ' right away, before the next command is issued on the connection.
            Dim myDR As OracleClient.OracleDataReader = myCommand.ExecuteReader()
            myDR.Close()
            ' This command must use the same connection, because the DBMS_OUTPUT buffer belongs to
            ' the database session that filled it.
            Dim cmd As New OracleClient.OracleCommand()
            cmd.Connection = myConnection
            With cmd
                .CommandType = CommandType.Text
                .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                ' The size of 32000 gives the output parameter room for the line written by
                ' put_line.
                .Parameters.Add(New OracleParameter("line", OracleType.NVarChar)).Size = 32000
                .Parameters("line").Direction = ParameterDirection.Output
                .Parameters.Add(New OracleParameter("status", OracleType.Int32))
                .Parameters("status").Direction = ParameterDirection.Output
            End With

            'To execute a simple SQL, use ExecuteNonQuery
            cmd.ExecuteNonQuery()

            ' Only the first buffered line is read. For example, a result of "0" becomes
            ' "SUCCESSFULL". A result of "7" for branch "10" and offer "A5" becomes the error text
            ' ending in "(7)('01', '10','A5')". A NULL line gives the no-response message.
            If cmd.Parameters("line").Value IsNot DBNull.Value Then
                resoult = cmd.Parameters("line").Value.ToString
                If resoult = "0" Then
                    resoult = "SUCCESSFULL"
                Else
                    resoult = String.Format("Ha ocurrido un error actualizando la promocion ({0})('01', '{1}','{2}')", resoult, Sucursal, CodOferta)
                End If
            Else
                resoult = "No se ha obtenido respuesta del paquete"
            End If
            ' COMMITORACLE is called after the result has been read, whether the package reported
            ' success or an error.
            COMMITORACLE()
            myConnection.Close()
            Return resoult
            End Using

        Catch ex As Exception
            ' On failure the shared errores field is set to 1 and the raw exception message is
            ' returned. In that case the caller sees neither "SUCCESSFULL" nor the package error
            ' format.
            errores = 1
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Reads the unlocked warehouses (Locked = 'N') from the SAP B1 OWHS table and returns them as
    ''' JSON text rather than as a DataSet.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Function GetAlmacenSAPB1() As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim json_result As String

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.CommandText = "Select WhsCode,WhsName from OWHS Where Locked = 'N'"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Json.NET writes a DataSet as an object keyed by table name, so the result looks like
        ' {"Table":[{"WhsCode":...,"WhsName":...}]}. "Table" is the default name that Fill gave
        ' the first table.
        json_result = JsonConvert.SerializeObject(ds)
        Return json_result

    End Function

    ''' <summary>
    ''' Replaces the POS warehouse table with the rows passed in Datos, whose first table must have
    ''' WhsCode and WhsName columns. A DataSet with no tables, or a first table with no rows, skips
    ''' all database work and still returns "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Sincroniza los almacenes de SAP B1 con el POS")>
    Function SincronizarAlmacenSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As System.Data.DataSet) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim cContaRegistros As Decimal
        Dim Max_Registros As Decimal

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                cmd.Connection.Open()
                ' The delete and every upsert share this transaction, so the table is either fully
                ' replaced or left unchanged.
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try
                'Elimino restricciones temporalmente para guardar los datos
                cmd.CommandText = "DELETE NORVALOR_SAP_ALMACEN"
                ' The delete runs while CommandType is still Text. It has to come before the loop,
                ' which switches the same command to StoredProcedure.
                cmd.ExecuteNonQuery()


                'aqui va el while por cada registro
                Max_Registros = Datos.Tables(0).Rows.Count - 1
                ' Max_Registros is the last row index and the loop includes it, so with 3 rows it
                ' runs for indexes 0, 1 and 2. Convert.ToInt32 turns the Decimal counter into a
                ' row index.
                cContaRegistros = 0
                While cContaRegistros <= Max_Registros
                    cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("WhsCode")
                    cmd.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("WhsName")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cContaRegistros += 1
                    ' The same command object is reused for each row. Its parameters must be
                    ' cleared after each execution, or the next Add would repeat the same names.
                    cmd.Parameters.Clear()
                End While
                ' The commit happens only after every row has been saved. If any call throws,
                ' Finally closes the connection without committing, which also rolls back the
                ' delete, and the exception reaches the caller.
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try
            End If
        End If

        ' With empty input the connection was never assigned and this block is skipped. Otherwise
        ' it closes the already closed connection again and disposes it.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Reads the unlocked banks from the SAP B1 ODSC table and returns them in the same table-keyed
    ''' JSON shape as GetAlmacenSAPB1, with BankCode, BankName and CountryCod in each row.
    ''' </summary>
    <WebMethod(Description:="Devuelve los bancos de sap")>
    Function GetBancosSAPAll() As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim json_result As String

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.CommandText = "Select BankCode,BankName, CountryCod from ODSC where Locked = 'N'"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        json_result = JsonConvert.SerializeObject(ds)
        Return json_result

    End Function

    ''' <summary>
    ''' Applies the same delete-then-upsert transaction as the warehouse sync to NORVALOR_SAP_BANCO.
    ''' The input table must have BankCode, BankName and CountryCod columns.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Function SincronizarBancosSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As System.Data.DataSet) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim cContaRegistros As Decimal
        Dim Max_Registros As Decimal

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try
                'Elimino restricciones temporalmente para guardar los datos
                cmd.CommandText = "DELETE NORVALOR_SAP_BANCO"
                cmd.ExecuteNonQuery()


                'aqui va el while por cada registro
                Max_Registros = Datos.Tables(0).Rows.Count - 1
                cContaRegistros = 0
                While cContaRegistros <= Max_Registros
                    ' A missing column in the input row raises an exception, which rolls back the
                    ' whole run, including the delete.
                    cmd.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("BankCode")
                    cmd.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("BankName")
                    cmd.Parameters.Add("@CodigoPais", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("CountryCod")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateBanco"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cContaRegistros += 1
                    cmd.Parameters.Clear()
                End While
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Reads code, name and rate from the SAP B1 OSTA table without any filter and returns them as
    ''' table-keyed JSON.
    ''' </summary>
    <WebMethod(Description:="Devuelve los impuestos de sap")>
    Function GetImpuestosSAPAll() As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim json_result As String

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.CommandText = "Select code, name, rate from OSTA"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        json_result = JsonConvert.SerializeObject(ds)
        Return json_result

    End Function

    ''' <summary>
    ''' Tax counterpart of the warehouse sync: it clears NORVALOR_SAP_IMPUESTOS and upserts each row
    ''' of Datos inside one transaction.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los bancos de SAP B1 con el POS")>
    Function SincronizarImpuestosSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As System.Data.DataSet) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim cContaRegistros As Decimal
        Dim Max_Registros As Decimal

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction()
                Try
                'Elimino restricciones temporalmente para guardar los datos
                cmd.CommandText = "DELETE NORVALOR_SAP_IMPUESTOS"
                cmd.ExecuteNonQuery()


                'aqui va el while por cada registro
                Max_Registros = Datos.Tables(0).Rows.Count - 1
                cContaRegistros = 0
                While cContaRegistros <= Max_Registros
                    cmd.Parameters.Add("@CodigoImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("code")
                    cmd.Parameters.Add("@NombreImpuesto", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("name")
                    ' The rate goes into a Decimal parameter, so the value in the rate column must
                    ' convert to a number when the command runs.
                    cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("rate")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateImpuesto"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cContaRegistros += 1
                    cmd.Parameters.Clear()
                End While
                cmd.Transaction.Commit()
                Finally
                    cmd.Connection.Close()
                End Try
            End If
        End If

        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Reads every price list from the SAP B1 OPLN table, including the U_LISTA_DEVENTA field used
    ''' by the price-list sync, and returns it as JSON.
    ''' </summary>
    <WebMethod(Description:="Devuelve los impuestos de sap")>
    Function GetListaPreciosSAPAll() As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        Dim json_result As String

        cn.ConnectionString = Globales.KLKPOS_ConnectionStringSAP
        cmd.Connection = cn
        cmd.CommandText = "SELECT ListNum,ListName,Factor,RoundSys,BASE_NUM,PrimCurr,ValidFor,U_LISTA_DEVENTA from OPLN"
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        json_result = JsonConvert.SerializeObject(ds)
        Return json_result

    End Function

    ''' <summary>
    ''' Upserts each price list from Datos without deleting existing rows and without a transaction.
    ''' Each row is therefore saved on its own, and a failure partway leaves the earlier rows in
    ''' place. Empty input returns "SUCCESSFULL" without touching the database.
    ''' </summary>
    <WebMethod(Description:="Sincroniza las listas de precios de SAP B1 con el POS")>
    Function SincronizarListaPrecioSAPB1All(ByVal TipoConexion As String, ByVal UrlERP As String, ByVal Datos As System.Data.DataSet) As String
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim cContaRegistros As Decimal
        Dim Max_Registros As Decimal

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                cmd.Connection = cn

                cmd.Connection.Open()

                'aqui va el while por cada registro
                Max_Registros = Datos.Tables(0).Rows.Count - 1
                cContaRegistros = 0
                While cContaRegistros <= Max_Registros
                    ' Clearing the parameters at the top of each pass resets the list before the
                    ' same command is filled for the next row.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("ListNum")
                    cmd.Parameters.Add("@NombreListaPrecio", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("ListName")
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario
                    cmd.Parameters.Add("@CodListaBase", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("BASE_NUM")
                    ' The factor is converted to text and its dots are replaced with commas before
                    ' it reaches the Decimal parameter. For example, a value whose text is "1.25"
                    ' arrives as "1,25".
                    cmd.Parameters.Add("@Factor", SqlDbType.Decimal).Value = Replace(Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("Factor"), ".", ",")
                    cmd.Parameters.Add("@CodMonedaPrimaria", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("PrimCurr")
                    'Invertimos el valor del bloqueado desde sap, true cuando sap se esta ocupando despues de invertido esto esta bien
                    cmd.Parameters.Add("@Bloqueado", SqlDbType.Bit).Value = IIf(UCase(Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("ValidFor")) = "Y", False, True)
                    ' A ValidFor of "Y" (any case) gives Bloqueado False, and any other value
                    ' gives True. Likewise, PermiteVenta is False only when U_LISTA_DEVENTA is
                    ' "N", so an empty value still allows sales.
                    cmd.Parameters.Add("@PermiteVenta", SqlDbType.Bit).Value = IIf(UCase(Datos.Tables(0).Rows(Convert.ToInt32(cContaRegistros))("U_LISTA_DEVENTA")) = "N", False, True)
                    cmd.CommandText = "NORVALOR_POS_InsertOrUpdateListaPrecio"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.ExecuteNonQuery()
                    cContaRegistros += 1
                End While
            End If
        End If

        ' This runs after the loop finishes or when no input rows were given. With empty input the
        ' command has no connection, so the block is skipped.
        If cmd.Connection IsNot Nothing Then
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End If

        Return "SUCCESSFULL"

    End Function
End Class
