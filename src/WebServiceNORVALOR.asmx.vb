' Exposes ASMX web methods that move store-to-office inventory transfers between a SQL Server
' back-office database and an Oracle system reached through PL/SQL package functions. The read
' methods call SQL Server stored procedures and return DataSets. GetRegistrosTrasladoOficina and
' its Casio variant rename their first two tables HDR and LINE, which are the table names
' CreateTrasladoOracle reads. CreateTrasladoOracle sends one header call, one call per line and
' one final call, all on a single Oracle connection. It reads each function's result back through
' DBMS_OUTPUT and stops at the first result other than "0". The remaining methods each run one SQL
' Server procedure for stock, serials or stock-audit rows and report their status as strings.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Security.Cryptography

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Integración NORVALOR CRM"
    ''' <summary>
    ''' Returns "SUCCESSFULL" only when the header, every line and the final call each print "0".
    ''' Otherwise it returns a Spanish message containing the printed value, a no-response message,
    ''' or the exception text. Datos must hold a table named HDR whose first row carries the header,
    ''' and a table named LINE with one row per article.
    ''' </summary>
    <WebMethod(Description:="Envia un traslado a NAF utilizando paquetes")>
    Public Function CreateTrasladoOracle(ByVal Datos As DataSet) As String
        Dim dsDatos As New DataSet
        Dim dtDatos As New DataTable
        ' Header values come from row 0 of HDR and are converted to String implicitly, so a DBNull
        ' in any of these columns throws. These lines run before the Try, so such an exception
        ' reaches the caller as a SOAP fault rather than as a returned message.
        Dim No_cia As String = Datos.Tables("HDR").Rows(0).Item("NO_CIA")
        Dim Centro As String = Datos.Tables("HDR").Rows(0).Item("CENTRO")
        Dim Bod_orig As String = Datos.Tables("HDR").Rows(0).Item("BOD_ORIG")
        Dim Bod_dest As String = Datos.Tables("HDR").Rows(0).Item("BOD_DEST")
        Dim periodo As String = Datos.Tables("HDR").Rows(0).Item("PERIODO")
        Dim NoDocVista As String = Datos.Tables("HDR").Rows(0).Item("NO_DOC_VISTA")
        ' FECHA and TSTAMP are sent as ddMMyyyy text and rebuilt with TO_DATE(..., 'DDMMYYYY') in
        ' the PL/SQL, so both reach Oracle as dates with no time of day. The format strings on
        ' both sides must stay in step.
        Dim Fecha As String = CDate(Datos.Tables("HDR").Rows(0).Item("FECHA")).ToString("ddMMyyyy")
        Dim observ1 As String = Datos.Tables("HDR").Rows(0).Item("OBSERV1")
        Dim ind_borrando As String = Datos.Tables("HDR").Rows(0).Item("IND_BORRADO")
        Dim Tipo_traslado As String = Datos.Tables("HDR").Rows(0).Item("TIPO_TRASLADO")
        Dim Estado As String = Datos.Tables("HDR").Rows(0).Item("ESTADO")
        Dim Tstamp As String = CDate(Datos.Tables("HDR").Rows(0).Item("TSTAMP")).ToString("ddMMyyyy")
        Dim CodChefer As String = Datos.Tables("HDR").Rows(0).Item("CODCHEFER")

        ' Holds the last line read back from DBMS_OUTPUT. Each of the three checks below treats
        ' the value "0" as success.
        Dim ErrorStr As String = ""


        ' This anonymous PL/SQL block enables the session's DBMS_OUTPUT buffer, calls the header
        ' function with bind variables and prints its result, so that a later command on the same
        ' connection can read it. A fixed NULL is passed in the argument position after the date.
        Dim Query As String = "declare
                                    result VARCHAR(32767);
                                begin
                                    dbms_output.enable;
                                    result := pv_pkg_inventario_norvalor.f_traslado_tienda_ofc_e(:no_cia,:centro,:bod_orig,:bod_dest,:periodo,:no_doc_vista,TO_DATE(:fecha,'DDMMYYYY'),NULL,:observ1, :ind_borrado,:tipo_traslado,:estado,TO_DATE(:tstamp,'DDMMYYYY'),:codchefer);
                                    DBMS_OUTPUT.put_line (result);
                               end;"
        GuardarTxt(Query)
        Dim oracleConn As OracleConnection = Nothing
        Try

            ' One connection is opened for the whole transfer. DBMS_OUTPUT is per session, so a
            ' get_line command only sees what the preceding block printed if both run on this same
            ' connection.
            oracleConn = New OracleConnection(Globales.KLKPOS_ConnectionString_ORACLE)
            oracleConn.Open()
            Dim dr As OracleDataReader
            ' AddWithValue binds by name and every value here is a String, so the names must match
            ' the colon placeholders in Query.
            Dim oracleTodosCmd As OracleCommand = New OracleCommand(Query, oracleConn)
            With oracleTodosCmd.Parameters
                .AddWithValue("no_cia", No_cia)
                .AddWithValue("centro", Centro)
                .AddWithValue("bod_orig", Bod_orig)
                .AddWithValue("bod_dest", Bod_dest)
                .AddWithValue("periodo", periodo)
                .AddWithValue("no_doc_vista", NoDocVista)
                .AddWithValue("fecha", Fecha)
                .AddWithValue("observ1", observ1)
                .AddWithValue("ind_borrado", ind_borrando)
                .AddWithValue("tipo_traslado", Tipo_traslado)
                .AddWithValue("estado", Estado)
                .AddWithValue("tstamp", Tstamp)
                .AddWithValue("codchefer", CodChefer)
            End With
            Dim TodosDA As OracleDataAdapter = New OracleDataAdapter(oracleTodosCmd)
            ' ExecuteReader runs the block. The reader is closed at once because the block returns
            ' no rows; its only output goes to the DBMS_OUTPUT buffer.
            dr = oracleTodosCmd.ExecuteReader()
            dr.Close()
            ' Reads one line back from the session's DBMS_OUTPUT buffer into an NVarChar output
            ' parameter sized to 32000 characters. get_line sets status, but the code does not
            ' inspect it.
            Dim oraCmd As OracleCommand = New OracleCommand()
            oraCmd.Connection = oracleConn
            With oraCmd
                .CommandType = CommandType.Text
                .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                .Parameters.Add(New OracleParameter("line", OracleType.NVarChar)).Size = 32000
                .Parameters("line").Direction = ParameterDirection.Output
                .Parameters.Add(New OracleParameter("status", OracleType.Int32))
                .Parameters("status").Direction = ParameterDirection.Output
            End With

            oraCmd.ExecuteNonQuery()
            ' A DBNull line means nothing was printed, and the method reports this as no response
            ' from the package. Any printed value other than "0" also ends the method before any
            ' line is sent, and COMMITORACLE is not called.
            If Not oraCmd.Parameters("line").Value Is DBNull.Value Then
                ErrorStr = oraCmd.Parameters("line").Value.ToString()
                If Not ErrorStr = "0" Then
                    Return String.Format("Ha ocurrido un error actualizando la cabecera del traslado({0})", ErrorStr)
                End If
            Else
                Return "No se ha obtenido respuesta del paquete"
            End If

            ' The loop bound is taken from Tables(1) while the rows are read from Tables("LINE"),
            ' so LINE must be the second table of Datos, which is how GetRegistrosTrasladoOficina
            ' returns it.
            For i As Integer = 0 To Datos.Tables(1).Rows.Count - 1
                Dim Clase As String = Datos.Tables("LINE").Rows(i).Item("CLASE")
                Dim Categoria As String = Datos.Tables("LINE").Rows(i).Item("CATEGORIA")
                Dim NoArti As String = Datos.Tables("LINE").Rows(i).Item("NO_ARTI")
                ' Numeric columns are turned into text and any dot is swapped for a comma, so a
                ' quantity rendered as "2.5" is sent as "2,5". A value already rendered with a
                ' comma passes through unchanged. Oracle receives all of these as strings.
                Dim Cantidad As String = Datos.Tables("LINE").Rows(i).Item("CANTIDAD").ToString.Replace(".", ",")
                Dim Unidad_empaque As String = Datos.Tables("LINE").Rows(i).Item("UNIDAD_EMPAQUE")
                Dim razon As String = Datos.Tables("LINE").Rows(i).Item("RAZON")
                Dim cantidad_empaque As String = Datos.Tables("LINE").Rows(i).Item("CANTIDAD_EMPAQUE").ToString.Replace(".", ",")
                Dim codigo_alterno As String = Datos.Tables("LINE").Rows(i).Item("CODIGO_ALTERNO")
                Dim Cantidad_pedido As String = Datos.Tables("LINE").Rows(i).Item("CANTIDAD_PEDIDO").ToString.Replace(".", ",")
                Dim unidad_pedido As String = Datos.Tables("LINE").Rows(i).Item("UNIDAD_PEDIDO")
                Dim costo_unidad As String = Datos.Tables("LINE").Rows(i).Item("COSTO_UNI").ToString.Replace(".", ",")

                ' The line-level call repeats the header values (company, centre, both warehouses,
                ' period, document number, estado and tstamp) alongside the article data. Two
                ' fixed NULL arguments sit between cantidad_empaque and codigo_alterno.
                Query = "declare
                                    result VARCHAR(32767);
                                begin
                                    dbms_output.enable;
                                    result := pv_pkg_inventario_norvalor.f_traslado_tienda_ofc_d(:no_cia,:centro,:bod_orig,:bod_dest,:periodo,:no_doc_vista,:clase,:categoria,:no_arti,:cantidad,:unidad_empaque,:razon,:cantidad_empaque,NULL,NULL,:codigo_alterno,:cantidad_pedido,:unidad_pedido,:estado,TO_DATE(:tstamp,'DDMMYYYY'),:costo_uni);
                                    DBMS_OUTPUT.put_line (result);
                                end;"
                GuardarTxt(Query)
                ' A new command is built for each line on the same connection, so its parameter
                ' collection holds only this line's values.
                oracleTodosCmd = New OracleCommand(Query, oracleConn)
                With oracleTodosCmd.Parameters
                    .AddWithValue("no_cia", No_cia)
                    .AddWithValue("centro", Centro)
                    .AddWithValue("bod_orig", Bod_orig)
                    .AddWithValue("bod_dest", Bod_dest)
                    .AddWithValue("periodo", periodo)
                    .AddWithValue("no_doc_vista", NoDocVista)
                    .AddWithValue("clase", Clase)
                    .AddWithValue("categoria", Categoria)
                    .AddWithValue("no_arti", NoArti)
                    .AddWithValue("cantidad", Cantidad)
                    .AddWithValue("unidad_empaque", Unidad_empaque)
                    .AddWithValue("razon", razon)
                    .AddWithValue("cantidad_empaque", cantidad_empaque)
                    .AddWithValue("codigo_alterno", codigo_alterno)
                    .AddWithValue("cantidad_pedido", Cantidad_pedido)
                    .AddWithValue("unidad_pedido", unidad_pedido)
                    .AddWithValue("estado", Estado)
                    .AddWithValue("tstamp", Tstamp)
                    .AddWithValue("costo_uni", costo_unidad)
                End With
                TodosDA = New OracleDataAdapter(oracleTodosCmd)
                dr = oracleTodosCmd.ExecuteReader()
                dr.Close()
                ' This is the same DBMS_OUTPUT read as for the header. Each line's result is read
                ' right after its own call, before the next line's block runs.
                Dim oraCmdLinea As OracleCommand = New OracleCommand()
                oraCmdLinea.Connection = oracleConn
                With oraCmdLinea
                    .CommandType = CommandType.Text
                    .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                    .Parameters.Add(New OracleParameter("line", OracleType.NVarChar)).Size = 32000
                    .Parameters("line").Direction = ParameterDirection.Output
                    .Parameters.Add(New OracleParameter("status", OracleType.Int32))
                    .Parameters("status").Direction = ParameterDirection.Output
                End With

                oraCmdLinea.ExecuteNonQuery()
                ' The first line whose result is not "0" stops the loop and returns that article's
                ' NO_ARTI together with the printed value. Lines sent before it have already been
                ' passed to the package on this connection.
                If Not oraCmdLinea.Parameters("line").Value Is DBNull.Value Then
                    ErrorStr = oraCmdLinea.Parameters("line").Value.ToString()
                    If Not ErrorStr = "0" Then
                        Return String.Format("Ha ocurrido un error actualizando la linea del traslado ({0})({1})", NoArti, ErrorStr)
                    End If
                Else
                    Return "No se ha obtenido respuesta del paquete"
                End If

            Next

            ' The final call takes only the company code. It is reached only after every line has
            ' printed "0".
            Query = "declare
                        result VARCHAR(32767);
                      begin
                         dbms_output.enable;
                         result := pv_pkg_inventario_norvalor.f_traslado_tienda_oficina(:no_cia);
                         DBMS_OUTPUT.put_line (result);
                       end;"


            oracleTodosCmd = New OracleCommand(Query, oracleConn)
            oracleTodosCmd.Parameters.AddWithValue("no_cia", No_cia)
            TodosDA = New OracleDataAdapter(oracleTodosCmd)
            dr = oracleTodosCmd.ExecuteReader()
            dr.Close()
            Dim oraCmdFinal As OracleCommand = New OracleCommand()
            oraCmdFinal.Connection = oracleConn
            With oraCmdFinal
                .CommandType = CommandType.Text
                .CommandText = "begin dbms_output.get_line(:line, :status); end;"
                .Parameters.Add(New OracleParameter("line", OracleType.NVarChar)).Size = 32000
                .Parameters("line").Direction = ParameterDirection.Output
                .Parameters.Add(New OracleParameter("status", OracleType.Int32))
                .Parameters("status").Direction = ParameterDirection.Output
            End With

            oraCmdFinal.ExecuteNonQuery()
            ' The final result is checked the same way as the others. Only a "0" here lets the
            ' method go on to close the connection and call COMMITORACLE.
            If Not oraCmdFinal.Parameters("line").Value Is DBNull.Value Then
                ErrorStr = oraCmdFinal.Parameters("line").Value.ToString()
                If Not ErrorStr = "0" Then
                    Return String.Format("Ha ocurrido un error guardando el traslado({0})", ErrorStr)
                End If
            Else
                Return "No se ha obtenido respuesta del paquete"
            End If

            oracleConn.Close()

            ' Runs after the Oracle connection has been closed, and is reached only when the
            ' header, all the lines and the final call each printed "0".
            COMMITORACLE()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Sets errores to 1 and returns the exception text as the result string. Callers must
            ' therefore treat any value other than "SUCCESSFULL" as a failure.
            errores = 1
            Return ex.Message
        Finally
            ' Runs on every exit path, including the early returns, so the Oracle session ends
            ' even when a step fails.
            If oracleConn IsNot Nothing Then oracleConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs NORVALOR_POS_InsertOrUpdataExistencia2 and judges the outcome by rows affected. A
    ''' positive count gives SUCCESSFULL; zero, or the -1 that ADO.NET reports when the procedure
    ''' returns no count, gives UNSUCCESSFULL. Exceptions return their message.
    ''' </summary>
    <WebMethod(Description:="Resta o Actualiza la maestra de articulos en Existencia")>
    Public Function CreateUpdateExistencia2(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal Existencia As Decimal,
                                                 ByVal FechaCreacion As DateTime, ByVal FechaModificacion As DateTime) As String
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand

        Try
            Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comand.Connection = Conection
            Comand.CommandText = "NORVALOR_POS_InsertOrUpdataExistencia2"
            Comand.CommandType = CommandType.StoredProcedure

            Comand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            Comand.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            Comand.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia
            Comand.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            Comand.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion

            ' Comand.Connection is Conection, so opening it here opens the same connection that
            ' Finally disposes.
            Comand.Connection.Open()
            Dim ResultadoA As Integer = Comand.ExecuteNonQuery

            If (ResultadoA > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            Conection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever result sets NORVALOR_Verificar_Existencias produces for one article, with
    ''' default table names. There is no Try, so a database error reaches the caller as a SOAP
    ''' fault.
    ''' </summary>
    <WebMethod(Description:="Resta o Actualiza la maestra de articulos en Existencia")>
    Public Function VerificarExistencias(ByVal CodArticulo As String) As DataSet
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comand.Connection = Conection
        Comand.CommandText = "NORVALOR_Verificar_Existencias"
        Comand.CommandType = CommandType.StoredProcedure

        Comand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo

        adapter.SelectCommand = Comand
        ' Fill opens the closed connection itself and closes it again when done. The Close and
        ' Dispose below then release it.
        adapter.Fill(ds)

        Comand.Connection.Close()
        Comand.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Passes one transfer line to NORVALOR_InsertTrasladoOficinaLINE through Fill rather than
    ''' ExecuteNonQuery, so any rows the procedure selects come back in the DataSet. Each argument
    ''' maps to the parameter of the same name, and the Boolean arguments are sent as Bit.
    ''' </summary>
    <WebMethod(Description:="Inserta la cabecera de los traslados en las tablas de traslado y traslado a la oficina")>
    Public Function InsertTrasladoOficinaLINE(ByVal CodArticulo As String, ByVal NomArticulo As String, ByVal Cantidad As Integer,
                                                ByVal Precio As Decimal, ByVal Estado As Boolean, ByVal NDocumento As String, ByVal Id As Integer,
                                                ByVal Serial As String, ByVal Imei As String, ByVal Disponible As Boolean, ByVal Serializado As Boolean,
                                                ByVal EstadoDestino As Boolean, ByVal EstadoOrigen As Boolean, ByVal CodSucursalDestino As String, ByVal CodSucursalOrigen As String,
                                                ByVal CodAlmOrigen As String, ByVal CodAlDestino As String, ByVal Clase As String, ByVal Categoria As String, ByVal NArticulo As String, ByVal CodAlterArticulo As String) As DataSet
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comand.Connection = Conection
        Comand.CommandText = "NORVALOR_InsertTrasladoOficinaLINE"
        Comand.CommandType = CommandType.StoredProcedure

        Comand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        Comand.Parameters.Add("@NomArticulo", SqlDbType.NVarChar).Value = NomArticulo
        Comand.Parameters.Add("@Cantidad", SqlDbType.Int).Value = Cantidad
        Comand.Parameters.Add("@Precio", SqlDbType.Decimal).Value = Precio
        Comand.Parameters.Add("@Estado", SqlDbType.Bit).Value = Estado
        Comand.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        Comand.Parameters.Add("@Id", SqlDbType.Int).Value = Id
        Comand.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        Comand.Parameters.Add("@Imei", SqlDbType.NVarChar).Value = Imei
        Comand.Parameters.Add("@Disponible", SqlDbType.Bit).Value = Disponible
        Comand.Parameters.Add("@Serializado", SqlDbType.Bit).Value = Serializado
        Comand.Parameters.Add("@EstadoDestino", SqlDbType.Bit).Value = EstadoDestino
        Comand.Parameters.Add("@EstadoOrigen", SqlDbType.Bit).Value = EstadoOrigen
        Comand.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar).Value = CodSucursalDestino
        Comand.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar).Value = CodSucursalOrigen
        Comand.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen
        Comand.Parameters.Add("@CodAlDestino", SqlDbType.NVarChar).Value = CodAlDestino
        Comand.Parameters.Add("@Clase", SqlDbType.NVarChar).Value = Clase
        Comand.Parameters.Add("@Categoria", SqlDbType.NVarChar).Value = Categoria
        Comand.Parameters.Add("@NArticulo", SqlDbType.NVarChar).Value = NArticulo
        Comand.Parameters.Add("@CodAlterArticulo", SqlDbType.NVarChar).Value = CodAlterArticulo

        adapter.SelectCommand = Comand

        ' If the procedure fails, the exception propagates to the caller. Fill still closes the
        ' connection it opened.
        adapter.Fill(ds)

        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Fetches a stored transfer by request and document number and returns it with the table names
    ''' CreateTrasladoOracle reads: the first result set becomes HDR and the second becomes LINE.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de las tablas de traslado de almacén- Registros")>
    Public Function GetRegistrosTrasladoOficina(ByVal Solicitud As String, ByVal Ndocumento As String) As DataSet
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comand.Connection = Conection
        Comand.CommandText = "NORVALOR_POSGetRegistrosTrasladoOficina"
        Comand.CommandType = CommandType.StoredProcedure

        Comand.Parameters.Add("@Solicitud", SqlDbType.NVarChar).Value = Solicitud
        Comand.Parameters.Add("@Ndocumento", SqlDbType.NVarChar).Value = Ndocumento

        adapter.SelectCommand = Comand
        adapter.Fill(ds)

        ' The procedure must return at least two result sets. With fewer, Tables(1) throws
        ' IndexOutOfRangeException and the caller receives a fault.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"


        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Works like GetRegistrosTrasladoOficina but reads from
    ''' NORVALOR_POSGetRegistrosTrasladoOficinaCasio. The HDR/LINE renaming and the need for two
    ''' result sets are the same.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de las tablas de traslado de almacén- Registros")>
    Public Function GetRegistrosTrasladoOficinaCasio(ByVal Solicitud As String, ByVal Ndocumento As String) As DataSet
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim ds As New DataSet

        Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Comand.Connection = Conection
        Comand.CommandText = "NORVALOR_POSGetRegistrosTrasladoOficinaCasio"
        Comand.CommandType = CommandType.StoredProcedure

        Comand.Parameters.Add("@Solicitud", SqlDbType.NVarChar).Value = Solicitud
        Comand.Parameters.Add("@Ndocumento", SqlDbType.NVarChar).Value = Ndocumento

        adapter.SelectCommand = Comand
        adapter.Fill(ds)

        ' The renamed tables match the names CreateTrasladoOracle looks up, so this DataSet can be
        ' passed to it directly.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"


        Comand.Connection.Close()
        Comand.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Passes one serial number with its article, warehouse and location to
    ''' NORVALOR_SERIAL_InsertSerialDestinoTraslado. Success is judged by rows affected, as in
    ''' CreateUpdateExistencia2, and exceptions return their message.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de articulos")>
    Public Function InsertarSerialDestinoTraslado(ByVal CodArticulo As String, ByVal Serial As String, ByVal CodAlmacen As String,
                                                      ByVal Ubicacion As String, ByVal NombreUbicacion As String) As String
        Dim Conection As New SqlConnection
        Dim Comand As New SqlCommand

        Try
            Conection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comand.Connection = Conection
            Comand.CommandText = "NORVALOR_SERIAL_InsertSerialDestinoTraslado"
            Comand.CommandType = CommandType.StoredProcedure

            Comand.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            Comand.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            Comand.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
            Comand.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion
            Comand.Parameters.Add("@NombreUbicacion", SqlDbType.NVarChar).Value = NombreUbicacion

            Comand.Connection.Open()
            Dim ResultadoA As Integer = Comand.ExecuteNonQuery

            If (ResultadoA > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            Conection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes one stock-audit call through NORVALOR_INSERT_AUDITORIA_STOCK_2, with the quantity on
    ''' the inbound side (Inqty = Cantidad, Ouqty = 0) against CodAlmOrigen. Any exception is
    ''' reduced to "UNSUCCESSFULL", so the cause is not returned.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function IntegradorAuditoriaStockTransferenciaOrigen2(ByVal CodArticulo As String, ByVal CodAlmOrigen As String,
                                                                     ByVal CodAlDestino As String, ByVal Cantidad As Decimal, ByVal NDocumento As String, ByVal NomArticulo As String, ByVal BplId As String,
                                                                     ByVal BplName As String) As String
        Dim Conexion As New SqlConnection
        Try

            Dim Comando As New SqlCommand
            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = Conexion

            'Preparando el comando
            Comando.Connection.Open()
            ' Parameters are declared first and given values afterwards. Because the command runs
            ' as a stored procedure they are matched by name, so their order here does not matter.
            Comando.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            Comando.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            Comando.Parameters.Add("@DocDate", SqlDbType.DateTime)
            Comando.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Inqty", SqlDbType.Decimal)
            Comando.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            Comando.Parameters.Add("@Balance", SqlDbType.Decimal)
            Comando.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            Comando.Parameters.Add("@BplId", SqlDbType.NVarChar)
            Comando.Parameters.Add("@BplName", SqlDbType.NVarChar)
            Comando.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Hora", SqlDbType.Int)
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)

            ' ObjType "2", TipoDoc "TM", Balance 0 and empty CodCaja, CodApertura and ItmsGrpNam
            ' are sent on every call. DocDate is today's date at midnight.
            Comando.Parameters("@ObjType").Value = "2"
            Comando.Parameters("@DocNum").Value = NDocumento
            Comando.Parameters("@DocDate").Value = Date.Today
            Comando.Parameters("@ItemCode").Value = CodArticulo
            Comando.Parameters("@Dscription").Value = NomArticulo
            Comando.Parameters("@Inqty").Value = Cantidad
            Comando.Parameters("@Ouqty").Value = 0
            Comando.Parameters("@Balance").Value = 0
            Comando.Parameters("@WhsCode").Value = CodAlmOrigen
            Comando.Parameters("@BplId").Value = BplId
            Comando.Parameters("@BplName").Value = BplName
            Comando.Parameters("@ItmsGrpNam").Value = ""
            ' Hora is the hour followed by a two-digit minute, with no padding on the hour, so
            ' 9:05 gives "905" and 14:30 gives "1430". The string is converted to the Int
            ' parameter when the command runs.
            Comando.Parameters("@Hora").Value = CType(DateTime.Now.Hour, String) & IIf(DateTime.Now.Minute < 10, "0" & CType(DateTime.Now.Minute, String), CType(DateTime.Now.Minute, String))
            Comando.Parameters("@CodCaja").Value = ""
            Comando.Parameters("@CodApertura").Value = ""
            Comando.Parameters("@TipoDoc").Value = "TM"

            Comando.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK_2"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.ExecuteNonQuery()
            ' The connection is closed and disposed here and disposed again in Finally. Calling
            ' Dispose again on a SqlConnection has no further effect.
            Comando.Connection.Close()
            Comando.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            Return "UNSUCCESSFULL"
        Finally
            Conexion.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Mirrors IntegradorAuditoriaStockTransferenciaOrigen2 but puts the quantity on the outbound
    ''' side (Inqty = 0, Ouqty = Cantidad), still against CodAlmOrigen. The other fixed values, the
    ''' Hora format and the error handling are the same.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function InsertAuditoriaStockTrasladoOficina(ByVal CodArticulo As String, ByVal CodAlmOrigen As String,
                                                            ByVal CodAlDestino As String, ByVal Cantidad As Decimal, ByVal NDocumento As String, ByVal NomArticulo As String, ByVal BplId As String,
                                                            ByVal BplName As String) As String
        Dim Conexion As New SqlConnection
        Try

            Dim Comando As New SqlCommand
            Conexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = Conexion

            'Preparando el comando
            Comando.Connection.Open()
            Comando.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            Comando.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            Comando.Parameters.Add("@DocDate", SqlDbType.DateTime)
            Comando.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Inqty", SqlDbType.Decimal)
            Comando.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            Comando.Parameters.Add("@Balance", SqlDbType.Decimal)
            Comando.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            Comando.Parameters.Add("@BplId", SqlDbType.NVarChar)
            Comando.Parameters.Add("@BplName", SqlDbType.NVarChar)
            Comando.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            Comando.Parameters.Add("@Hora", SqlDbType.Int)
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Comando.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)

            Comando.Parameters("@ObjType").Value = "2"
            Comando.Parameters("@DocNum").Value = NDocumento
            Comando.Parameters("@DocDate").Value = Date.Today
            Comando.Parameters("@ItemCode").Value = CodArticulo
            Comando.Parameters("@Dscription").Value = NomArticulo
            ' Only these two quantities differ from the inbound method; Balance is sent as 0 in
            ' both.
            Comando.Parameters("@Inqty").Value = 0
            Comando.Parameters("@Ouqty").Value = Cantidad
            Comando.Parameters("@Balance").Value = 0
            Comando.Parameters("@WhsCode").Value = CodAlmOrigen
            Comando.Parameters("@BplId").Value = BplId
            Comando.Parameters("@BplName").Value = BplName
            Comando.Parameters("@ItmsGrpNam").Value = ""
            ' Uses the same hour-plus-padded-minute value as the inbound method; for example, 7:09
            ' gives "709".
            Comando.Parameters("@Hora").Value = CType(DateTime.Now.Hour, String) & IIf(DateTime.Now.Minute < 10, "0" & CType(DateTime.Now.Minute, String), CType(DateTime.Now.Minute, String))
            Comando.Parameters("@CodCaja").Value = ""
            Comando.Parameters("@CodApertura").Value = ""
            Comando.Parameters("@TipoDoc").Value = "TM"

            Comando.CommandText = "NORVALOR_INSERT_AUDITORIA_STOCK_2"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.ExecuteNonQuery()
            Comando.Connection.Close()
            Comando.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' The exception is discarded, so callers see only "UNSUCCESSFULL" and cannot tell a
            ' connection failure from a procedure error.
            Return "UNSUCCESSFULL"
        Finally
            Conexion.Dispose()
        End Try
    End Function
#End Region

End Class
