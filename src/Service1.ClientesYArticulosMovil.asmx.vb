Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Web
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Crea o Actualiza un cliente
    ''' </summary>
    ''' <remarks>Se debe Chequear que el procedimiento almacenado tenga Insert y Update</remarks>
    <WebMethod(Description:="Crea o Actualiza un departamento")> _
    Public Function CreateUpdateClienteMovil(CodCliente As String, RifCliente As String, NomCliente As String, Telefono As String, Telefono1 As String, Correo As String, Estatus As Boolean, Direccion As String, E As String, CreadoModificado As String, Fecha As String, Contribuyente As Boolean, CodigoRet As String, NombreRetencion As String, Tasa As Decimal, Facebook As String, Instagram As String, Twitter As String, Puntos As Decimal) As String
        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        ' CodListaPrecio comes from the first row of the first table that
        ' GetParametrizacionSelectAll returns. This runs before the Try, so an empty
        ' parametrization result throws to the caller as a fault instead of reaching the JSON
        ' error text. The value is later bound to @ListaPrecio, so each client saved here gets
        ' that configured price list.
        Dim CodListaPrecio As String = GetParametrizacionSelectAll.Tables(0).Rows(0)("CodListaPrecio")
        Try
            con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateCliente"
            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            cmd.Parameters.Add("@RifCliente", SqlDbType.NVarChar).Value = RifCliente
            ' The name, email (132) and address (134) are stored upper-cased. If any of them is
            ' Nothing, ToUpper throws inside the Try, and the request ends in the JSON error
            ' branch below.
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar).Value = NomCliente.ToUpper
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            cmd.Parameters.Add("@Telefono1", SqlDbType.NVarChar).Value = Telefono1
            cmd.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo.ToUpper
            ' Each client saved through this method is stored with @Estatus set to False.
            cmd.Parameters.Add("@Estatus", SqlDbType.Bit).Value = False
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion.ToUpper
            cmd.Parameters.Add("@Error", SqlDbType.NVarChar).Value = E
            cmd.Parameters.Add("@CreadoModificado", SqlDbType.NVarChar).Value = CreadoModificado
            ' Only codes whose first character is J or G keep the caller's retention data. For
            ' example, "J0123" sends Contribuyente, CodigoRet and NombreRetencion as given.
            ' "V0123", or an empty code (Mid then returns ""), sends False and two empty strings.
            If Mid(CodCliente, 1, 1) = "J" Or Mid(CodCliente, 1, 1) = "G" Then
                cmd.Parameters.Add("@Agente", SqlDbType.Bit).Value = Contribuyente
                cmd.Parameters.Add("@CodigoRet", SqlDbType.NVarChar).Value = CodigoRet
                cmd.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar).Value = NombreRetencion
            Else
                cmd.Parameters.Add("@Agente", SqlDbType.Bit).Value = False
                cmd.Parameters.Add("@CodigoRet", SqlDbType.NVarChar).Value = ""
                cmd.Parameters.Add("@NombreRetencion", SqlDbType.NVarChar).Value = ""
            End If
            cmd.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = Tasa
            cmd.Parameters.Add("@Face", SqlDbType.NVarChar).Value = Facebook
            cmd.Parameters.Add("@Twiter", SqlDbType.NVarChar).Value = Twitter
            cmd.Parameters.Add("@Instag", SqlDbType.NVarChar).Value = Instagram
            ' @correoe, @LimiteCredito and @DiasCredito are fixed at an empty string, 0 and 0.
            ' CreateUpdateCliente, by contrast, takes these values from its caller.
            cmd.Parameters.Add("@correoe", SqlDbType.NVarChar).Value = ""
            cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = CodListaPrecio
            cmd.Parameters.Add("@LimiteCredito", SqlDbType.Decimal).Value = 0
            cmd.Parameters.Add("@DiasCredito", SqlDbType.Int).Value = 0
            cmd.Connection.Open()

            ' Success needs a positive affected-row count. Zero, or -1 when the procedure
            ' suppresses row counts, answers "UNSUCCESSFULL".
            If cmd.ExecuteNonQuery > 0 Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                ' The status is written straight into the HTTP response as a JSON string. Flush
                ' sends it. SuppressContent then stops the web-service framework from appending
                ' its own serialized return value, and CompleteRequest skips the remaining
                ' pipeline events. The function's String result is therefore never what the client
                ' receives.
                HttpContext.Current.Response.ContentType = "application/json"
                HttpContext.Current.Response.Write(JsonConvert.SerializeObject("SUCCESSFULL"))
                HttpContext.Current.Response.Flush()
                HttpContext.Current.Response.SuppressContent = True
                HttpContext.Current.ApplicationInstance.CompleteRequest()
            Else
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                HttpContext.Current.Response.ContentType = "application/json"
                HttpContext.Current.Response.Write(JsonConvert.SerializeObject("UNSUCCESSFULL"))
                HttpContext.Current.Response.Flush()
                HttpContext.Current.Response.SuppressContent = True
                HttpContext.Current.ApplicationInstance.CompleteRequest()
            End If

        Catch ex As Exception
            HttpContext.Current.Response.ContentType = "application/json"
            ' Failures are written as the full exception text encoded as a JSON string. A client
            ' must compare the payload with the exact "SUCCESSFULL" text to know the client was
            ' saved.
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ex.ToString))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        Finally
            ' This is the only close on the exception path. The success and failure branches have
            ' already closed and disposed the connection.
            con.Close()
        End Try

    End Function

    ''' <summary>
    ''' Devuelve DataSet con la consulta de un articulo
    ''' </summary>
    ''' <param name="CodigoBarra">Cadena de Comparación</param>
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")> _
    <Script.Services.ScriptMethod(ResponseFormat:=Script.Services.ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)> _
    Public Function GetArticuloConsultaPrecioMovil(CodigoBarra As String, ListaPrecio As String) As String

        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim JSONString As String
        Dim dsParam As New DataSet
        ' The parametrization lookup runs before the article query. It throws when its first table
        ' has no rows, and then no article data is written.
        dsParam = GetParametrizacionSelectAll()
        Dim CodListaPrecio As String = dsParam.Tables(0).Rows(0).Item("CodListaPrecio")

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_SAP_ARTICULO_SelectRowMovil"
        cmd.CommandType = CommandType.StoredProcedure
        ' The CodigoBarra argument is bound to @CodArticulo. The price list sent is the caller's
        ' ListaPrecio argument.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodigoBarra
        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio


        da.SelectCommand = cmd
        ' Fill opens the closed connection for the call and closes it again, so no explicit Open
        ' is needed.
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        JSONString = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(JSONString))
        ' Response.End stops the request here by aborting the thread. In the normal path the
        ' Return "" below is not what the client receives.
        HttpContext.Current.Response.End()
        Return ""

    End Function


    ''' <summary>
    ''' Devuelve DataSet con todos los articulos
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con todos los articulos")> _
    <Script.Services.ScriptMethod(ResponseFormat:=Script.Services.ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)> _
    Public Function GetArticulosMovil(Cadena As String, ListaPrecio As String) As String

        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim JSONString As String
        Dim dsParam As New DataSet
        dsParam = GetParametrizacionSelectAll()
        Dim CodListaPrecio As String = dsParam.Tables(0).Rows(0).Item("CodListaPrecio")

        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "NORVALOR_ARTICULO_SelectDescripcion"
        cmd.CommandType = CommandType.StoredProcedure
        ' Cadena is passed as @Cadena. How it matches articles is decided inside the procedure.
        ' The response is double-encoded JSON, as in GetArticuloConsultaPrecioMovil.
        cmd.Parameters.Add("@Cadena", SqlDbType.NVarChar).Value = Cadena
        cmd.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = ListaPrecio

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        JSONString = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(JSONString))
        HttpContext.Current.Response.End()
        Return ""

    End Function

    ''' <summary>
    ''' Devuelve Dataset con la Estructura de todas Tablas de Facturas 
    ''' </summary>
    ''' <param name="TipoDoc">Tipo Documento</param>
    ''' <param name="NDocumento">Número de Documento</param>
    ''' <param name="Caja">Codigo de Caja</param>
    ''' <param name="CodApertura">Código de Apertura de Caja</param>
    ''' <returns>Dataset con la estructura de FacturaLine con un registro y FacturaHdr</returns>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetFacturaLineSeleccionNewVendedor(TipoDoc As String, NDocumento As String, Caja As String, CodApertura As String, Vendedor As String) As DataSet
        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim cmd1 As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_New_Vendedor"
        cmd.CommandType = System.Data.CommandType.StoredProcedure
        cmd.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = TipoDoc
        cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        ' All five arguments go to the procedure as NVarChar. Caja is bound to @CodCaja.
        cmd.Parameters.Add("@Vendedor", SqlDbType.NVarChar).Value = Vendedor
        da.SelectCommand = cmd
        ' The returned DataSet holds the procedure's result sets in order, named Table, Table1 and
        ' so on. Fill opens and closes the connection itself.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Obtiene un dataset con las ventas para todos los clientes para un determinado cargo de fecha y estatus de factura
    ''' </summary>
    ''' <param name="FechaInicio">Fecha Inicio</param>
    ''' <param name="FechaFin">Fecha Fin</param>
    ''' <param name="Moneda">Codigo Moneda</param>
    ''' <returns>Dataset con los items, descuento, impuesto, total de las facturas en las reglas</returns>
    <WebMethod(Description:="Obtiene un dataset con las ventas para todos los clientes para un determinado cargo de fecha y estatus de factura")> _
    Public Function GetTransacVendedoresSelectxVendedor(FechaInicio As Date, FechaFin As Date, CodVendedor As String, Moneda As String) As DataSet
        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_FACTURAHDR_TransacVendedoresSelectxVendedor"
        cmd.CommandType = System.Data.CommandType.StoredProcedure
        ' Both dates go as DateTime, so any time of day in FechaInicio or FechaFin reaches the
        ' procedure unchanged.
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        ' The CodVendedor argument is bound to @CodigoVendedorSAP.
        cmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar).Value = CodVendedor
        cmd.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Obtiene un dataset con las ventas para todos los clientes para un determinado cargo de fecha
    ''' </summary>
    ''' <param name="FechaInicio">Fecha Inicio</param>
    ''' <param name="FechaFin">Fecha Fin</param>
    ''' <param name="Moneda">Codigo Moneda</param>
    ''' <returns>Dataset con los items, descuento, impuesto, total de las facturas en las reglas</returns>
    <WebMethod(Description:="Obtiene un dataset con las ventas para todos los clientes para un determinado cargo de fecha")> _
    Public Function GetTransacVendedoresAll(FechaInicio As Date, FechaFin As Date, Moneda As String) As DataSet
        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = con
        cmd.CommandText = "sp_NORVALOR_FACTURAHDR_TransacVendedoresSelectAll"
        cmd.CommandType = System.Data.CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.DateTime).Value = FechaFin
        ' This takes the same date range and currency as GetTransacVendedoresSelectxVendedor but
        ' passes no seller code.
        cmd.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = Moneda
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Actualiza existencia
    ''' </summary>
    ''' <param name="NumFactura">Número de Factura</param>
    ''' <param name="CodCaja">Código de Caja</param>
    ''' <param name="CodApertura">Código de Apertura de Caja</param>
    ''' <param name="Valor">Valor True o False</param>
    ''' <returns>Devuelve Unsuccessfull si no inserta/actualiza, Successfull si se inserta/actualiza</returns>
    ''' <remarks>Se debe Chequear que el procedimiento almacenado tenga Insert y Update</remarks>
    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateFacturaEsperaPermanente(NumFactura As String, CodCaja As String, CodApertura As String, Valor As Boolean) As String

        Dim con As New System.Data.SqlClient.SqlConnection
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Try
            con.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = con
            cmd.CommandText = "NORVALOR_UpdateFacturaEsperaPermanente"
            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' The Boolean Valor is bound to an NVarChar parameter, so the procedure receives its
            ' text form rather than a bit.
            cmd.Parameters.Add("@Valor", SqlDbType.NVarChar).Value = Valor
            cmd.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' The Finally closes the connection on every exit, including the Return statements
            ' inside the Try.
            con.Close()
        End Try

    End Function


End Class
