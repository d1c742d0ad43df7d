Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Xml
Imports System.Net
Imports Newtonsoft.Json
Imports System.EnterpriseServices
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Cargar Cotizacion al Listado de Anticipos"
    ''' <summary>
    ''' More mobile endpoints of the same service: lookups that run one stored procedure on
    ''' NORVALOR_BACKOFICE_ConnectionString and write the result into the response as JSON before
    ''' ending the request. The file also holds a reversible hex encoding used to pass a supervisor
    ''' password to SPLogin, and an ID lookup that reads a page from a configured URL. Whether a
    ''' DataSet is serialized once (a JSON object keyed by table name) or twice (a JSON string
    ''' holding that object) differs per endpoint, and the client has to decode each one
    ''' accordingly. Because Response.End aborts the thread, the declared return types of those
    ''' endpoints are never delivered, while GetCotizacionLineSeleccionNew returns its DataSet
    ''' through the framework. Every database call builds and disposes its own connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con detalles de una cotizacion al listado de anticipos")>
    Public Function GetCotizacionLineSeleccionNew(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        ' Fills the rows of sp_NORVALOR_COTIZACIONLINE_SelectRowSeleccion_New for the given
        ' document, CodCaja and CodApertura. It returns the DataSet itself, so the caller gets the
        ' framework's usual DataSet encoding, not hand-written JSON.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_cmd_frompos As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn

        With norvalor_cmd
            .CommandText = "sp_NORVALOR_COTIZACIONLINE_SelectRowSeleccion_New"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        norvalor_cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        norvalor_cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


        norvalor_da.SelectCommand = norvalor_cmd

        ' Fill opens and closes the connection on its own. There is no handler, so a database
        ' error propagates to the caller and the Close and Dispose lines are skipped.
        norvalor_da.Fill(ds)

        norvalor_cmd.Connection.Close()

        norvalor_cmd.Connection.Dispose()

        Return ds

    End Function
#End Region

    ''' <summary>
    ''' Encodes Pass by XOR-ing each character code with the key character at the same position,
    ''' cycling through sCodigo when Pass is longer. Each result is written as two hex digits, so
    ''' the output is always twice the length of the input, and an empty Pass gives an empty result.
    ''' </summary>
    Friend Function Encripta(ByVal Pass As String) As String
        Dim sCodigo As String
        sCodigo = ".;QAZWSXEDCRFVTGBYNHMJUIKLOPÑ|?kpmijoghjomlñuyfhndbgydstfvgcxdresadwwzqsxª!·$%&/()=?¿*^¨Ç_:;><º1234567890'¡+`´ç-.," & "/\@#~~€¬[]{}€"
        Dim lSeguro As Integer
        Dim sFinal As String = ""
        Dim sCambio As String
        Dim sBase As String
        Dim lLenCod As Integer
        Dim sCambio1 As String
        lLenCod = Len(Pass)
        For lSeguro = 1 To lLenCod Step 1
            sCambio = Mid(Pass, lSeguro, 1)
            ' Position lSeguro picks key character ((lSeguro - 1) Mod keyLength) + 1. Once
            ' keyLength input characters have been used, the key restarts at its first character.
            sBase = Mid(sCodigo, ((lSeguro - 1) Mod Len(sCodigo)) + 1, 1)
            ' Asc reads codes in the system ANSI code page, so the codes of the key's non-ASCII
            ' characters, and therefore the output, depend on that setting. DesEncripta has to run
            ' under the same code page to invert the result.
            sCambio1 = Hex(Asc(sBase) Xor Asc(sCambio))
            ' Right pads single-digit results: XOR of codes 0x30 and 0x31 is 1, Hex gives "1", and
            ' "01" is appended. A result above 0xFF would keep only its last two hex digits.
            sFinal = sFinal & Right("0" & sCambio1, 2)
        Next
        Return sFinal
    End Function

    ''' <summary>
    ''' Reverses Encripta. It reads the input two hex digits at a time, XORs each value with the key
    ''' character for that pair's position, and turns the code back into a character with Chr.
    ''' </summary>
    Friend Function DesEncripta(ByVal Pass As String) As String
        Dim sCodigo As String
        sCodigo = ".;QAZWSXEDCRFVTGBYNHMJUIKLOPÑ|?kpmijoghjomlñuyfhndbgydstfvgcxdresadwwzqsxª!·$%&/()=?¿*^¨Ç_:;><º1234567890'¡+`´ç-.," & "/\@#~~€¬[]{}€"
        Dim lSeguro As Integer
        Dim sFinal As String = ""
        Dim sCambio As String
        Dim sBase As String
        Dim lLenCod As Integer
        Dim sCambio1 As String
        ' dSol counts pairs rather than characters, because lSeguro advances by two. It must start
        ' at 1 so the first pair uses the key character Encripta used for the first input
        ' character.
        Dim dSol As Integer = 1
        lLenCod = Len(Pass)
        For lSeguro = 1 To lLenCod Step 2
            sCambio = Mid(Pass, lSeguro, 2)
            sBase = Mid(sCodigo, ((dSol - 1) Mod Len(sCodigo)) + 1, 1)
            ' Val with the "&h" prefix parses the pair as hex, so "01" XOR key code 0x30 gives
            ' 0x31. An odd-length input leaves a final single digit, which is parsed on its own.
            sCambio1 = Chr(Asc(sBase) Xor Val("&h" & sCambio))
            sFinal = sFinal & sCambio1
            dSol = dSol + 1
        Next
        Return sFinal
    End Function

#Region "Validar Cedula"
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function ValidarCedulaMovil(ByVal Cedula As String, ByVal prefijo As String) As String
        ' Prefixes J and G get a fixed message without any lookup. Any other prefix goes to
        ' JsonCedula, and its text is sent as a JSON string. The empty Catch ignores errors, but
        ' the runtime rethrows the abort raised by Response.End at the end of the Catch, so the
        ' request still ends.
        Try
            If prefijo = "J" Or prefijo = "G" Then
                Dim SerializedResult As String
                SerializedResult = JsonConvert.SerializeObject("Servidor del Seniat no puede ser accesado")
                HttpContext.Current.Response.ContentType = "application/json"
                HttpContext.Current.Response.Write(SerializedResult)
                HttpContext.Current.Response.End()
            Else
                Dim dataJSON As String
                dataJSON = JsonCedula(Cedula, prefijo)
                Dim SerializedResult As String
                SerializedResult = JsonConvert.SerializeObject(dataJSON)
                HttpContext.Current.Response.ContentType = "application/json"
                HttpContext.Current.Response.Write(SerializedResult)
                HttpContext.Current.Response.End()
            End If

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Fetches the page at the UrlRegistroElectoral app setting for the given nationality and
    ''' number, and returns the text of the fourth bold element on it. Every failure returns the
    ''' fixed CNE message instead of throwing.
    ''' </summary>
    Function JsonCedula(ByVal R As String, ByVal Nacionalidad As String) As String
        Try
        Dim CODIGO = R
        Dim original As String = CODIGO
        ' Only hyphens are removed, so "12-345" becomes "12345"; dots and spaces pass through
        ' unchanged.
        Dim resultado As String = original.Replace("-", "")
        Dim URL As String
        ' Only "E" and "V" set URL. Any other value leaves it Nothing, DownloadString then throws,
        ' and the Catch returns the message.
        Select Case Nacionalidad
            Case "E"
                URL = ConfigurationManager.AppSettings("UrlRegistroElectoral") + "?nacionalidad=E&cedula= " + resultado
            Case "V"
                URL = ConfigurationManager.AppSettings("UrlRegistroElectoral") + "?nacionalidad=V&cedula= " + resultado
        End Select
        Dim request As New System.Net.WebClient()
        Dim cadena As String = request.DownloadString(URL)
        ' The non-greedy pattern matches each <b>...</b> separately and does not cross line
        ' breaks. On a page with <b>A</b><b>B</b><b>C</b><b>D </b>, index 3 is "<b>D </b>", which
        ' becomes "D" once the tags are removed and trailing spaces trimmed. Fewer than four
        ' matches throws and yields the message.
        Dim coincidencias As MatchCollection = Regex.Matches(cadena, "<b>.*?</b>")
        Dim fcadena As String = coincidencias(3).Value
        fcadena = fcadena.Replace("<b>", "")
        fcadena = fcadena.Replace("</b>", "")
        fcadena = RTrim(fcadena)
        Return fcadena
        Catch ex As Exception
            Return "Servidor del CNE no puede ser accesado"
        End Try
    End Function
#End Region

#Region "Lista Precio con Impuesto"
    'LISTA PRECIO by Codigo Movil-----------------------------------------------------
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function LISTAPRECIOS_BY_CODIGO_Movil(ByVal Cadena As String) As String
        ' Runs sp_NORVALOR_SAP_LISTAPRECIOS_BY_CODIGO with the caller's Cadena and sends the
        ' DataSet double-encoded, as a JSON string whose content is the DataSet's JSON. Database
        ' errors are not caught.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "sp_NORVALOR_SAP_LISTAPRECIOS_BY_CODIGO"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@Cadena", SqlDbType.NVarChar).Value = Cadena
        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(dts)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        Dim SerializedResult2 As String
        SerializedResult2 = JsonConvert.SerializeObject(dts)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult2))
        HttpContext.Current.Response.End()
    End Function
    'LISTA EXISTENCIA ALMACEN by Codigo Movil-----------------------------------------------------
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function ExistenciaAlmacen_BY_CODIGO_Movil(ByVal Cadena As String) As String
        ' Same double-encoded pattern as LISTAPRECIOS_BY_CODIGO_Movil, with Cadena passed to
        ' NORVALOR_EXISTENCIA_ALMACEN_BY_CODIGO.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "NORVALOR_EXISTENCIA_ALMACEN_BY_CODIGO"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@Cadena", SqlDbType.NVarChar).Value = Cadena
        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(dts)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        Dim SerializedResult2 As String
        SerializedResult2 = JsonConvert.SerializeObject(dts)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult2))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Cambio de Almacen de Pedidos Segun Codigo Articulo"
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function CambioAlmacenPedidoMovil(ByVal CodArticulo As String, ByVal CodigoAlmacen As String) As String
        ' Passes CodArticulo and CodigoAlmacen to sp_norvalor_CambioAlmacenPedidoMovil and sends
        ' whatever rows it selects, double-encoded. Any change the procedure makes happens during
        ' Fill.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "sp_norvalor_CambioAlmacenPedidoMovil"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        norvalor_cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(dts)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()

        Dim SerializedResult As String
        SerializedResult = JsonConvert.SerializeObject(dts)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult))
        HttpContext.Current.Response.End()

    End Function
#End Region

#Region "Cargar Almacenes de SAP B1"
    <WebMethod(Description:="Devuelve DataSet con la consulta con las listas de precio de SAP B1")>
    Public Function GetAlmacenesSAPB1Movil() As String
        ' Unlike the double-encoded lookups, this writes the DataSet serialized once, as an object
        ' keyed by table name.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        ' Opened before Fill, so Fill leaves it open; the Finally around Fill closes it even when
        ' the query fails. An error from Open itself is outside the Try and propagates.
        norvalor_cmd.Connection.Open()
        With norvalor_cmd
            .CommandText = "sp_GetAlmacenesSAPB1Movil"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_da.SelectCommand = norvalor_cmd
        Try
            norvalor_da.Fill(dts)
        Finally
            norvalor_cmd.Connection.Close()
        End Try
        norvalor_cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(dts))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Permiso cambio de precio"
    <WebMethod(Description:="Devuelve DataSet indicando si 'UserID' tiene permisos para modificacion de precios en FRONT")>
    Public Function GetChangePriceMovil(ByVal UserID As String) As DataSet
        ' Declared to return a DataSet, but it writes the rows of
        ' SPGetUsersSecurityByIDToChangePrice for UserID as single-encoded JSON and ends the
        ' request, so nothing is returned.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "SPGetUsersSecurityByIDToChangePrice"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = UserID
        norvalor_cmd.Connection.Open()
        norvalor_da.SelectCommand = norvalor_cmd
        Try
            norvalor_da.Fill(dts)
        Finally
            norvalor_cmd.Connection.Close()
        End Try
        norvalor_cmd.Connection.Dispose()

        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(dts))
        HttpContext.Current.Response.End()

    End Function
#End Region

#Region "Promociones"
    <WebMethod(Description:="Cargar los datos de la promociones")>
    Public Function GetPromocionesMovil(ByVal CodArticulo As String) As String
        ' Opens the connection inside the With block before the command text is set. The order
        ' does not matter, because the command only runs at Fill, and the Finally closes the
        ' connection afterwards.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .Connection.Open()
            .CommandText = "sp_NORVALOR_PROMOCIONES_MOVIL"
            .CommandType = CommandType.StoredProcedure

        End With

        ' @CodArticulo is sent as VarChar rather than NVarChar like the other endpoints, so
        ' characters outside the database code page are converted on the way.
        norvalor_cmd.Parameters.Add("@CodArticulo", SqlDbType.VarChar).Value = CodArticulo
        norvalor_da.SelectCommand = norvalor_cmd


        Try
            norvalor_da.Fill(dts)
        Finally
            norvalor_cmd.Connection.Close()
        End Try

        norvalor_cmd.Connection.Dispose()

        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(dts))
        HttpContext.Current.Response.End()

    End Function
#End Region

    <WebMethod(Description:="Devuelve fecha del servidor")>
    Public Function GetFechaServidorMovil() As DateTime
        ' Uses the server's local time. Json.NET writes a local DateTime as an ISO 8601 string
        ' carrying the server's UTC offset, and the body is that quoted string.
        Dim dtFecha As DateTime = DateTime.Now
        Dim SerializedResult As String
        SerializedResult = JsonConvert.SerializeObject(dtFecha)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(SerializedResult)
        HttpContext.Current.Response.End()
    End Function


#Region "Facturas en Espera"

#Region "Tablas HDRD"
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function FacturasenEsperaHDRMovil(ByVal NumFactura As String) As String
        ' Sends the rows of NORVALOR_FACTURAHDR_en_Espera_Movil for NumFactura single-encoded,
        ' with no error handling.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_cmd_frompos As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "NORVALOR_FACTURAHDR_en_Espera_Movil"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(ds)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Eliminar Facturas en espera By CodCliente"
    'Elimina una factura en espera---------- de los 3 codigos
    <WebMethod(Description:="Elimina una factura en espera")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function FactEnEsperaByCodClientMovil(ByVal Cadena As String) As String
        ' Unlike its neighbours, this catches query failures and sends the exception text to the
        ' client as a JSON string.
        Try
            Dim norvalor_cn As New SqlClient.SqlConnection
            Dim norvalor_cmd As New SqlClient.SqlCommand
            Dim norvalor_cmd_frompos As New SqlClient.SqlCommand
            Dim norvalor_da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet
            norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            norvalor_cmd.Connection = norvalor_cn
            With norvalor_cmd
                .CommandText = "sp_norvalorFacturasEnEsperaByCodclient"
                .CommandType = CommandType.StoredProcedure
            End With
            norvalor_cmd.Parameters.Add("@Cadena", SqlDbType.NVarChar).Value = Cadena
            norvalor_da.SelectCommand = norvalor_cmd
            norvalor_da.Fill(ds)

            norvalor_cmd.Connection.Close()
            norvalor_cmd.Connection.Dispose()

            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True

            ' The abort raised here is also caught by the Catch below. SuppressContent is already
            ' set by then, so what that block writes is not sent, and the runtime rethrows the
            ' abort when the block ends.
            HttpContext.Current.Response.End()

        Catch ex As Exception
            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ex.ToString))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Try
        ' Reached only after a query failure, because on success the abort from Response.End is
        ' rethrown at the end of the Catch. SuppressContent keeps the framework's encoding of this
        ' Nothing from being sent.
        Return Nothing
    End Function
#End Region

#End Region

#Region "Lineas en facturas en espera"
#Region "Tablas HDRD"
    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function FacturasenEsperaLINEMovil(ByVal NumFactura As String) As String
        ' Sends the rows of NORVALOR_FACTURALINE_en_Espera_Movil for NumFactura single-encoded,
        ' with the same pattern as FacturasenEsperaHDRMovil.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_cmd_frompos As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "NORVALOR_FACTURALINE_en_Espera_Movil"
            .CommandType = CommandType.StoredProcedure

        End With
        norvalor_cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura


        norvalor_da.SelectCommand = norvalor_cmd

        norvalor_da.Fill(ds)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
        HttpContext.Current.Response.End()

    End Function
#End Region


#End Region

#Region "Permisos ventana FRONT para Moviles en base al usuario"
    <WebMethod(Description:="Devuelve DataSet indicando si 'UserID' tiene permisos para modificacion de precios en FRONT")>
    Public Function GetPermisosFrontByIdUser(ByVal UserID As String, ByVal WindowName As String) As DataSet
        ' Writes the rows of SPGetUsersSecurityFrontByID for the pair of UserID and WindowName as
        ' single-encoded JSON. The declared DataSet is never returned.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn
        With norvalor_cmd
            .CommandText = "SPGetUsersSecurityFrontByID"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@UserID", SqlDbType.NVarChar).Value = UserID
        norvalor_cmd.Parameters.Add("@WindowName", SqlDbType.NVarChar).Value = WindowName
        ' Opened before Fill for the same reason as in GetAlmacenesSAPB1Movil: Fill leaves an open
        ' connection open, so the Finally must close it.
        norvalor_cmd.Connection.Open()
        norvalor_da.SelectCommand = norvalor_cmd
        Try
            norvalor_da.Fill(dts)
        Finally
            norvalor_cmd.Connection.Close()
        End Try
        norvalor_cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(dts))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Verificacion de Pass Supervisor -Moviles"
    <WebMethod(Description:="Recibe ID de Usuario y Devuelve Dataset si existe o no")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function VerificaSupervisorMovil(ByVal Pass As String) As String
        ' Answers "0" when SPLogin's first row has "SUPERVISOR" in its seventh column (index 6),
        ' and "1" in every other case, including no table and no rows. Only the password is sent;
        ' no user ID goes with it.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn

        With norvalor_cmd
            .CommandText = "SPLogin"
            .CommandType = CommandType.StoredProcedure
        End With

        ' The procedure receives Encripta's hex form of the password, never the text as typed. Any
        ' change to Encripta therefore changes the value SPLogin receives for the same password.
        norvalor_cmd.Parameters.Add("@Pass", SqlDbType.NVarChar).Value = Encripta(Pass)

        norvalor_cmd.Connection.Open()

        norvalor_da.SelectCommand = norvalor_cmd
        Try
            norvalor_da.Fill(ds)
        Finally
            norvalor_cmd.Connection.Close()
        End Try

        norvalor_cmd.Connection.Dispose()
        Dim resp As String
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is examined when several come back. The column is read by
                ' position, so reordering the procedure's columns changes the answer.
                If ds.Tables(0).Rows(0).Item(6) = "SUPERVISOR" Then
                    resp = "0"
                Else
                    resp = "1"
                End If
            Else
                resp = "1"
            End If
        Else
            resp = "1"
        End If
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(resp))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Datos del Cliente para clientes de Tipo Juridico y Natural Con sus Campos"
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Rif del cliente")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function GetClienteSelectRifMovil(ByVal Rif As String) As String
        ' Sends the rows of sp_NORVALOR_CLIENTES_SelectRowRifMovil for the given Rif
        ' double-encoded, so the client decodes a JSON string before reading tables.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn

        With norvalor_cmd
            .CommandText = "sp_NORVALOR_CLIENTES_SelectRowRifMovil"
            .CommandType = CommandType.StoredProcedure
        End With
        norvalor_cmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(ds)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        Dim SerializedResult2 As String
        SerializedResult2 = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult2))
        HttpContext.Current.Response.End()
    End Function
#End Region

#Region "Retenciones"
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Apertura Caja")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function GetRetencionesAllMovil() As String
        ' Sends every row of sp_NORVALOR_SAPRETENCIONES_SelectAll double-encoded. It takes no
        ' parameters and has no error handling.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn

        With norvalor_cmd
            .CommandText = "sp_NORVALOR_SAPRETENCIONES_SelectAll"
            .CommandType = CommandType.StoredProcedure
        End With

        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(ds)
        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()

        Dim SerializedResult As String
        SerializedResult = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult))
        HttpContext.Current.Response.End()
    End Function
#End Region

    ''' <summary>
    ''' Turns a JSON object into a DataSet by going through XML. The object's members are wrapped in
    ''' a single rootNode property, because DeserializeXmlNode needs one root element, and the
    ''' resulting XML is read by DataSet.ReadXml.
    ''' </summary>
    Public Function convertJsonStringToDataSet(ByVal jsonString As String) As DataSet
        Dim xonvertedXml = New XmlDocument()
        ' For '{"Table":[{"A":1}]}' the outer braces are stripped and the text becomes '{
        ' "rootNode": {"Table":[{"A":1}]} }', which converts to
        ' <rootNode><Table><A>1</A></Table></rootNode>.
        jsonString = "{ ""rootNode"": {" + jsonString.Trim().TrimStart("{"c).TrimEnd("}"c) + "} }"
        xonvertedXml = JsonConvert.DeserializeXmlNode(jsonString)
        Dim convertedDataSet = New DataSet()
        ' ReadXml infers tables from repeated elements, so each array item becomes one row of a
        ' table named after its property, with one column per member.
        convertedDataSet.ReadXml(New XmlNodeReader(xonvertedXml))
        Return convertedDataSet
    End Function

#Region "Parametrizacion"
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Parametrizaciones")>
    <Script.Services.ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function GetParametrizacionSelectAllMovil() As DataSet
        ' Declared as DataSet, but it writes the result of NORVALOR_PARAMETRIZACIONES_SelectAll as
        ' double-encoded JSON and ends the request.
        Dim norvalor_cn As New SqlClient.SqlConnection
        Dim norvalor_cmd As New SqlClient.SqlCommand
        Dim norvalor_da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        norvalor_cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        norvalor_cmd.Connection = norvalor_cn

        With norvalor_cmd
            .CommandText = "NORVALOR_PARAMETRIZACIONES_SelectAll"
            .CommandType = CommandType.StoredProcedure
        End With

        norvalor_da.SelectCommand = norvalor_cmd
        norvalor_da.Fill(ds)

        ' The procedure must return at least three result sets, or Tables(2) throws. The renames
        ' make the JSON keys Principal, Almacen and Dias instead of Table, Table1 and Table2.
        ds.Tables(0).TableName = "Principal"
        ds.Tables(1).TableName = "Almacen"
        ds.Tables(2).TableName = "Dias"

        norvalor_cmd.Connection.Close()
        norvalor_cmd.Connection.Dispose()
        Dim SerializedResult As String
        SerializedResult = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(SerializedResult))

        HttpContext.Current.Response.End()
    End Function
#End Region

End Class
