Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.WebService
Imports System.Web.Services.WebMethodAttribute
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Data.OleDb

Imports Newtonsoft.Json

Imports System.Data.OracleClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Sends the bolívar and dollar amounts for one client to the
    ''' NORVALOR_UpdateSaldoAFavorClienteSuma procedure and reports the outcome as text instead of
    ''' throwing. Callers must compare the result with the exact strings "SUCCESSFULL" and
    ''' "UNSUCCESSFULL". Any other value is the message of an exception raised while connecting or
    ''' executing.
    ''' </summary>
    <WebMethod(Description:="Actualiza Saldo a favor del cliente")>
    Public Function UpdateSaldoAFavorCliente(ByVal CodCliente As String, ByVal MontoBs As Decimal, ByVal MontoUSD As Decimal) As String
        ' The connection is created outside the Try so that the Finally block can close and
        ' dispose it on every path out of the method.
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()

        Try
            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_UpdateSaldoAFavorClienteSuma"
            Comando.CommandType = System.Data.CommandType.StoredProcedure
            ' If CodCliente is Nothing, the parameter value is null. SqlClient then treats the
            ' parameter as not supplied rather than as SQL NULL, so the procedure fails unless it
            ' declares a default for it.
            Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            Comando.Parameters.Add("@MontoBs", SqlDbType.Decimal).Value = MontoBs
            Comando.Parameters.Add("@MontoUSD", SqlDbType.Decimal).Value = MontoUSD


            ' The connection is opened only after every parameter is attached. A failure to reach
            ' the server therefore lands in the Catch below and comes back as its message.
            Comando.Connection.Open()
            ' ExecuteNonQuery returns the row count the procedure reports. Zero is returned as
            ' UNSUCCESSFULL even though no error occurred, and so is -1, which is what the
            ' procedure reports when it switches row counts off.
            If (Comando.ExecuteNonQuery() > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Error text goes back as the normal return value, so a database failure never reaches
            ' the caller as a SOAP fault.
            Return ex.Message
        Finally
            ' This runs after either Return and after the Catch, so the connection is released on
            ' success, on zero rows and on an exception alike.
            dbConexion.Close()
            dbConexion.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one dollar history entry for a client's saldo a favor through a create-or-update
    ''' procedure. It uses the same text result convention as UpdateSaldoAFavorCliente.
    ''' </summary>
    <WebMethod(Description:="Actualiza Historico del Saldo a favor del cliente")>
    Public Function CreateUpdateSaldoAFavorHistorico(ByVal CodCliente As String, ByVal NomCliente As String,
                                                     ByVal NumDoc As String, ByVal TipoDoc As String,
                                                     ByVal CodApertura As String, ByVal CodCaja As String,
                                                     ByVal MontoAFavorUSD As Decimal, ByVal SaldoUSD As Decimal,
                                                     ByVal SaldoUSDAnterior As Decimal, ByVal Tasa As String) As String

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()

        Try
            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_CreateORUpdate_SaldoAFavorClienteHistorico"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            Comando.Parameters.Add("@NomCliente", SqlDbType.NVarChar).Value = NomCliente
            ' Fecha and Hora come from the web server's clock at the moment of the call, not from
            ' the caller. Fecha carries only the date part and Hora only the time of day.
            Comando.Parameters.Add("@Fecha", SqlDbType.Date).Value = Date.Today
            Comando.Parameters.Add("@Hora", SqlDbType.Time).Value = DateTime.Now.TimeOfDay
            Comando.Parameters.Add("@NumDoc", SqlDbType.NVarChar).Value = NumDoc
            Comando.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comando.Parameters.Add("@MontoAFavorUSD", SqlDbType.Decimal).Value = MontoAFavorUSD
            Comando.Parameters.Add("@SaldoUSD", SqlDbType.Decimal).Value = SaldoUSD
            Comando.Parameters.Add("@SaldoUSDAnterior", SqlDbType.Decimal).Value = SaldoUSDAnterior
            ' Tasa arrives as a String but is bound to a Decimal parameter, so the conversion
            ' happens when the command executes. Text that is not a valid number makes the call
            ' fail, and the conversion error's message is returned as the result.
            Comando.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = Tasa

            Comando.Connection.Open()
            If (Comando.ExecuteNonQuery() > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the full result of the article listing procedure with no filter and no Try. A
    ''' database failure propagates to the caller as a fault rather than as a message string.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de arreglo detalles ")> Public Function GetArticulosAllCotizacion() As DataSet

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_ARTICULO_SelectAllArticulos"
        Comando.CommandType = System.Data.CommandType.StoredProcedure

        ' The connection is never opened here. Fill opens a closed connection itself and closes it
        ' again after reading. The result sets take the adapter's default names: Table, Table1 and
        ' so on.
        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)

        ' Fill has already closed the connection, so these calls only release it. They are skipped
        ' if Fill throws.
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Looks up data for one article code through the quotation article procedure. It returns every
    ''' result set the procedure produces, under the default table names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetArticuloSapArticulosCodigo(ByVal Codigo As String) As DataSet
        Dim dbConexion = New SqlConnection()
        Dim Comando = New SqlCommand()
        Dim Adapter = New SqlDataAdapter()
        Dim Ds = New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_SAP_ARTICULO_COTIZACION"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)
        Comando.Connection.Close()
        Comando.Connection.Dispose()
        Return Ds
    End Function

    ''' <summary>
    ''' With CommandType.Text, the procedure name is sent as a one-statement batch. SQL Server runs
    ''' a procedure name that stands alone as the first statement of a batch, and no parameters are
    ''' bound here.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la consulta con todos los arreglos creados")> Public Function GetCotizacionesHDR() As DataSet

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACIONHDR_SelectRow"
        Comando.CommandType = System.Data.CommandType.Text
        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Deletes a quotation header by code. It reports SUCCESSFULL only when the procedure reports
    ''' at least one affected row.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de arreglo detalles ")> Public Function DeleteCotizacionHDRCodigo(ByVal Codigo As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Try

            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_COTIZACIONHDR_DELETE"
            Comando.CommandType = System.Data.CommandType.StoredProcedure
            Comando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo

            Comando.Connection.Open()
            If (Comando.ExecuteNonQuery() > 0) Then

                ' The parameters are cleared and the connection is closed before each Return. The
                ' Finally block then closes and disposes the same connection again, and
                ' SqlConnection accepts Close on a connection that is already closed.
                Comando.Parameters.Clear()
                Comando.Connection.Close()
                Comando.Connection.Dispose()

                Return "SUCCESSFULL"
            Else
                Comando.Parameters.Clear()
                Comando.Connection.Close()
                Comando.Connection.Dispose()

                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns unchanged the result sets that the print procedure produces for one quotation code.
    ''' </summary>
    <WebMethod(Description:="Llena un DataSet con los datos de cotizacionline y hdr segun el numero de factura ")> Public Function GetCotizacionImprime(ByVal Codigo As String) As DataSet

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()


        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACION_IMPRIME"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        Adapter.SelectCommand = Comando

        Adapter.Fill(Ds)

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Lists the waiting quotation headers for one till opening, identified by the pair CodCaja and
    ''' CodApertura.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")> Public Function GetCotizacionEnEspera(ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Comando2 As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACIONHDR_en_Espera_SelectAllNew"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Adapter.SelectCommand = Comando
        ' Naming the table in Fill stores the first result set as "HDR", so callers can read
        ' Ds.Tables("HDR"). Any further result sets would be named HDR1, HDR2 and so on.
        Adapter.Fill(Ds, "HDR")

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> Public Function GetCOTIZACIONLINEEnEspera(ByVal NDocumento As String) As DataSet
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Comando2 As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()


        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACIONLINE_SelectRow"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento

        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' This variant of the line lookup calls a separate procedure and passes CodCaja and
    ''' CodApertura along with the document number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> Public Function GetCOTIZACIONLINEEnEsperaNew(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Comando2 As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()


        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACIONLINE_EnEspera_SelectRow"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)
        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function


    ''' <summary>
    ''' Loads the result sets for one waiting document in a single round trip and gives the first
    ''' three of them fixed names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> Public Function GetTablasCotizacionByCodigoEspera(ByVal NDocumento As String) As DataSet
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Comando2 As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()


        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACION_SelectRowEspera"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento

        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)

        ' Renaming by position requires the procedure to return at least three result sets, in the
        ' order header, lines, taxes. With fewer, Tables(n) throws, and since there is no Try the
        ' caller receives a fault.
        Ds.Tables(0).TableName = "HDR"
        Ds.Tables(1).TableName = "LINE"
        Ds.Tables(2).TableName = "IMPUESTO"


        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' This variant also passes the till and opening, and it expects five result sets instead of
    ''' three.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> Public Function GetTablasCotizacionByCodigoEsperaNew(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Comando2 As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()


        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACION_SelectRowEsperaNew"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)

        ' The first three names match GetTablasCotizacionByCodigoEspera, so code that reads HDR,
        ' LINE and IMPUESTO works with either method. The two article tables must come fourth and
        ' fifth, or the indexing throws.
        Ds.Tables(0).TableName = "HDR"
        Ds.Tables(1).TableName = "LINE"
        Ds.Tables(2).TableName = "IMPUESTO"
        Ds.Tables(3).TableName = "DatosArticulos"
        Ds.Tables(4).TableName = "DatosArticulosCombo"

        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function

    ''' <summary>
    ''' Deletes a waiting quotation for the given document, Rif and opening. Unlike the header
    ''' delete, this method discards the affected-row count. SUCCESSFULL therefore means only that
    ''' no exception occurred, even if no row matched.
    ''' </summary>
    <WebMethod(Description:="Elimina una cotizacion en espera")> Public Function DeletecotizacionEnEspera(ByVal NumFactura As String, ByVal Rif As String, ByVal CodApertura As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Try

            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_DELETE_COTIZACION_EnEspera"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            Comando.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Comando.Connection.Open()
            Comando.ExecuteNonQuery()

            Comando.Connection.Close()
            Comando.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the document, till, Rif and opening to the waiting-quotation update procedure. As in
    ''' DeletecotizacionEnEspera, it reports success whenever execution does not throw, whatever the
    ''' number of rows touched.
    ''' </summary>
    <WebMethod(Description:="Elimina una cotizacion en espera")> Public Function UpdateCotizacionEnEspera(ByVal NumFactura As String, ByVal CodCaja As String, ByVal Rif As String, ByVal CodApertura As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Try

            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_UPDATE_COTIZACION_EnEspera"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comando.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Comando.Connection.Open()
            Comando.ExecuteNonQuery()

            Comando.Connection.Close()
            Comando.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Marcca como procesada una cotizacion en espera")> Public Function UpdateCotizacionProcesada(ByVal NCotizacion As String, ByVal CodCaja As String, ByVal Rif As String, ByVal CodApertura As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Try

            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_UPDATE_COTIZACION_Procesada"
            Comando.CommandType = CommandType.StoredProcedure
            Comando.Parameters.Add("@NCotizacion", SqlDbType.NVarChar).Value = NCotizacion
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comando.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            Comando.Connection.Open()
            Comando.ExecuteNonQuery()

            Comando.Connection.Close()
            Comando.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the next quotation number for a till from the first column of the first row the
    ''' procedure returns. Fill opens and closes the connection, so no Open or Close appears here.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero  de nota de entrega")> Public Function GetNextCorrelativoCotizacion(ByVal CodCaja As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_POSGetNextCotizacion"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)

        ' A NULL in that cell yields the fixed starting value CT-00000001. If the procedure
        ' returns no rows, Rows(0) throws, and with no Try the caller receives a fault.
        If IsDBNull(Ds.Tables(0).Rows(0).Item(0)) = True Then
            Return "CT-00000001"
        Else
            Return CStr(Ds.Tables(0).Rows(0).Item(0))
        End If

    End Function

    ''' <summary>
    ''' Stores a correlativo for a till. The value saved is not the argument itself but the result
    ''' of IncDecFunc applied to it with "SUMA".
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo de Cotizacion por caja")> Public Function UpdateCorrelativoCotizacion(ByVal Correlativo As String, ByVal CodCaja As String) As String

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()

        ' This call runs before the Try, so an exception from IncDecFunc reaches the caller as a
        ' fault instead of being returned as text.
        Correlativo = IncDecFunc(Correlativo, "SUMA")

        Try
            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_UpdateCorrelativoCajaCotizacion"
            Comando.CommandType = System.Data.CommandType.StoredProcedure
            ' The trim happens inside the Try, so a Nothing CodCaja raises a
            ' NullReferenceException, and its message becomes the return value.
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim()
            Comando.Parameters.Add("@Correlativo", SqlDbType.NVarChar).Value = Correlativo

            Comando.Connection.Open()
            ' SUCCESSFULL requires at least one affected row. Zero rows or a suppressed count is
            ' returned as UNSUCCESSFULL.
            If (Comando.ExecuteNonQuery() > 0) Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try

    End Function

    <WebMethod(Description:="Llena un DataSet con los datos de cotizacionline y hdr segun el numero de factura ")> Public Function GetcotizacionLineYHdrNumfactura(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Dim Adapter As New SqlDataAdapter()
        Dim Ds As New DataSet()

        dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Comando.Connection = dbConexion
        Comando.CommandText = "NORVALOR_COTIZACIONHDR_COTIZACIONLINE_SelectRow"
        Comando.CommandType = System.Data.CommandType.StoredProcedure
        Comando.Parameters.Add("@NroDoc", SqlDbType.NVarChar).Value = NumDoc
        Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        Adapter.SelectCommand = Comando
        Adapter.Fill(Ds)


        Comando.Connection.Close()
        Comando.Connection.Dispose()

        Return Ds
    End Function


    ''' <summary>
    ''' Deletes the lines of one document, keyed by number, till and opening. It reports SUCCESSFULL
    ''' only when rows were affected, and the cleanup before each Return repeats what the Finally
    ''' block does.
    ''' </summary>
    <WebMethod(Description:="Crea un Registro en la Tabla de arreglo detalles ")> Public Function DeleteCotizacionLINECodigo(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim dbConexion As New SqlConnection()
        Dim Comando As New SqlCommand()
        Try

            dbConexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            Comando.Connection = dbConexion
            Comando.CommandText = "NORVALOR_COTIZACIONLINE_DELETE"
            Comando.CommandType = System.Data.CommandType.StoredProcedure
            Comando.Parameters.Add("@NroDoc", SqlDbType.NVarChar).Value = NumDoc
            Comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            Comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            Comando.Connection.Open()
            If (Comando.ExecuteNonQuery() > 0) Then

                Comando.Parameters.Clear()
                Comando.Connection.Close()
                Comando.Connection.Dispose()

                Return "SUCCESSFULL"
            Else
                Comando.Parameters.Clear()
                Comando.Connection.Close()
                Comando.Connection.Dispose()

                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors come back as message text, so the caller must treat any result other than the
            ' two fixed strings as a failure.
            Return ex.Message
        Finally
            dbConexion.Close()
            dbConexion.Dispose()
        End Try
    End Function

End Class
