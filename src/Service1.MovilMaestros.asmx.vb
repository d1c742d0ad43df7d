Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Web.Services.WebServiceBinding
Imports System.Collections.Generic
Imports System.Linq
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports Newtonsoft.Json
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.Directory

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Web service endpoints for a mobile client, each running one stored procedure against
    ''' Globales.NORVALOR_BACKOFICE_ConnectionString and returning what it selects. Most endpoints
    ''' fill a DataSet through a SqlDataAdapter, serialize it with Json.NET, write the text straight
    ''' into the HTTP response and then end the request, so their declared return value never
    ''' reaches the caller. GetExistenciaPOSArticulo and CreateUpdateFacturaEnEsperaTransMovil
    ''' instead return their result to the web service framework. Several endpoints serialize twice,
    ''' so the client receives a JSON string whose content is itself JSON and must decode it twice.
    ''' The two delete endpoints answer SUCCESSFULL or UNSUCCESSFULL from the affected-row count,
    ''' and every database call builds and disposes its own connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function GetArticuloSerialAlmacenMovil(CodArticulo As String, serial As String) As String
        ' Checks the article and serial pair through NORVALOR_ARTICULO_SerialAlmacenMovil. The
        ' first column of the first row is compared with True, and the answer is sent as the JSON
        ' string "True" or "False".
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim cmd1 As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_ARTICULO_SerialAlmacenMovil"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = serial

        da.SelectCommand = cmd
        ' Fill opens the closed connection itself and closes it again when it finishes, so no
        ' explicit Open is needed here, and the Close and Dispose further down only release the
        ' object.
        da.Fill(ds)

        Dim res As String
        Try
            If ds.Tables.Count > 0 Then

                ' An empty first table makes Rows(0) throw, and a value that cannot be read as a
                ' Boolean fails the late-bound comparison. Both cases land in the Catch and give
                ' "False", as does a procedure that returns no table at all.
                If ds.Tables(0).Rows(0).Item(0) = True Then
                    res = "True"
                Else
                    res = "False"
                End If

            Else
                res = "False"
            End If
        Catch ex As Exception
            res = "False"
        End Try


        cmd.Connection.Close()
        cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        ' res is a plain string, so the body is a quoted JSON string literal such as "True", not a
        ' JSON boolean.
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(res))
        ' Response.End stops the request by aborting the thread, so the function never returns
        ' normally and its String return value is not used by the service.
        HttpContext.Current.Response.[End]()


    End Function
    <WebMethod(Description:="Devuelve DataSet con los articulos a facturar con su respectiva existencia en POS")>
    Public Function GetExistenciaPOSArticulo(CodArticulo As String) As DataSet

        ' Returns the DataSet to the web service framework instead of writing the response itself.
        ' The empty Catch swallows any failure, and the function then falls through and returns
        ' Nothing.
        Dim cn As New SqlClient.SqlConnection
        Try
            Dim cmd As New SqlClient.SqlCommand
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet()

            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' The connection is opened explicitly, so Fill below finds it open and leaves it open.
            ' The Close after Fill, or the Dispose in Finally on an error, releases it.
            cmd.Connection.Open()
            cmd.Parameters.Clear()

            cmd.CommandText = "sp_NORVALOR_GetExistenciaPOSArticulo"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cmd.ExecuteNonQuery()

            da.SelectCommand = cmd
            da.Fill(ds)

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return ds
        Catch
        Finally
            ' Runs after the Return as well as after a failure. Disposing a connection that was
            ' already disposed above has no further effect.
            cn.Dispose()
        End Try

    End Function
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Rif del cliente")>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function GetParentescoMovil() As String
        ' Sends every row of sp_NORVALOR_PARENTESCO_SelectAll as double-encoded JSON. There are no
        ' parameters and no error handling, so a database failure surfaces as an unhandled
        ' exception from the web method.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_PARENTESCO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' The DataSet is serialized here and the resulting text is serialized again below. A
        ' DataSet that serializes as {"Table":[{"Id":1}]} is therefore sent as the string
        ' "{\"Table\":[{\"Id\":1}]}", and the client must decode it twice.
        Dim res As String = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(res))
        HttpContext.Current.Response.[End]()

    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Rif del cliente")>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function GetTipoVentaMovil() As String
        ' Same double-encoded pattern as GetParentescoMovil, over the rows of
        ' sp_NORVALOR_TIPO_VENTA_SelectAll, also without error handling.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_TIPO_VENTA_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Dim res As String = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(res))
        HttpContext.Current.Response.[End]()


    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Rif del cliente")>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=True, XmlSerializeString:=False)>
    Public Function GetGeneroMovil() As String
        ' Same double-encoded pattern again, over the rows of sp_NORVALOR_GENERO_SelectAll.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_NORVALOR_GENERO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Dim res As String = JsonConvert.SerializeObject(ds)
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(res))
        HttpContext.Current.Response.[End]()


    End Function

    <WebMethod(Description:="Devuelve en JSON los datos de la información de la empresa")>
    Public Sub CargarEmpresaMovil()
        ' Reshapes each row of NORVALOR_POS_GetEmpresa into a dictionary keyed by seven fixed
        ' column names. It collects the dictionaries in a list and passes that list, wrapped under
        ' the key "result", to WriteDictAsResponse, giving a shape like
        ' {"result":[{"Rif":...,"RazonSocial":...}]}.
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        Dim cmd As New SqlClient.SqlCommand

        cmd.Connection = cn

        cmd.CommandText = "NORVALOR_POS_GetEmpresa"
        cmd.CommandType = CommandType.StoredProcedure

        Dim ds As New DataSet()
        Dim da As New SqlClient.SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)

        Dim empresa As New List(Of Dictionary(Of String, Object))()

        ' Tables(0) throws if the procedure returns no result set. Zero rows simply produce an
        ' empty list under "result".
        For Each drow As DataRow In ds.Tables(0).Rows
            Dim dict As New Dictionary(Of String, Object)()

            ' CStr throws InvalidCastException on a DBNull value, and a column name missing from
            ' the result throws ArgumentException. Nothing here catches either, so all seven
            ' columns must be present and non-null in every row.
            Dim RifEmpresa As String = CStr(drow("Rif"))
            Dim RazonSocialEmpresa As String = CStr(drow("RazonSocial"))
            Dim DireccionEmpresa As String = CStr(drow("Direccion"))
            Dim TelefonoEmpresa As String = CStr(drow("Telefono"))
            Dim Telefono1Empresa As String = CStr(drow("Telefono1"))
            Dim CorreoEmpresa As String = CStr(drow("Correo"))
            Dim PaginaWEbEmpresa As String = CStr(drow("PaginaWeb"))


            dict.Add("Rif", RifEmpresa)
            dict.Add("RazonSocial", RazonSocialEmpresa)
            dict.Add("Direccion", DireccionEmpresa)
            dict.Add("Telefono", TelefonoEmpresa)
            dict.Add("Telefono1", Telefono1Empresa)
            dict.Add("Correo", CorreoEmpresa)
            dict.Add("PaginaWeb", PaginaWEbEmpresa)

            empresa.Add(dict)
        Next

        Dim d = New Dictionary(Of String, Object)()
        d.Add("result", empresa)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        WriteDictAsResponse(d)
    End Sub
    <WebMethod(Description:="Elimina una factura en espera")> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function EliminarPedido(NumFactura As String, CodCliente As String) As String

        ' Deletes an invoice through NORVALOR_DELETE_FACTURA_EnEspera, keyed by invoice number and
        ' customer code. It answers "SUCCESSFULL" when at least one row was affected and
        ' "UNSUCCESSFULL" otherwise. Any exception, including one from
        ' GetParametrizacionSelectAll, is written to the trace and also answered with
        ' "UNSUCCESSFULL".
        Dim cn As New SqlClient.SqlConnection
        Try
            Dim dsAlmacen As New DataSet
            Dim dsSerie As New DataSet
            Dim dsCajero As New DataSet
            dsCajero = GetParametrizacionSelectAll()

            Dim cmd As New SqlClient.SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_DELETE_FACTURA_EnEspera"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = CodCliente
            ' @CodApertura is always the fixed literal "000001" and is never taken from the
            ' caller.
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = "000001"

            cmd.Connection.Open()
            ' ExecuteNonQuery returns the number of affected rows. It returns -1 when the
            ' procedure reports none, for instance under SET NOCOUNT ON, and that case also falls
            ' into the UNSUCCESSFULL branch.
            If cmd.ExecuteNonQuery > 0 Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()

                HttpContext.Current.Response.ContentType = "application/json"
                HttpContext.Current.Response.Write(JsonConvert.SerializeObject("SUCCESSFULL"))
                ' Flush sends the JSON now, and SuppressContent stops any later output, such as
                ' the framework's serialization of the return value, from being sent.
                ' CompleteRequest then skips the rest of the pipeline without the thread abort
                ' that Response.End raises.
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

            System.Diagnostics.Trace.TraceError(ex.ToString())

            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject("UNSUCCESSFULL"))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Finally
            cn.Dispose()
        End Try
    End Function
    <WebMethod(Description:="Devuelve DataSet con la consulta con los almacenes de SAP B1")>
    Public Function GetBarrasPOSMovil(Codigo As String) As String
        ' Looks up a barcode through sp_NORVALOR_SAP_Barras_SelectAll and sends the first column
        ' of the first row as a JSON string. There is no error handling, so failures propagate out
        ' of the web method.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.Parameters.Add("CodBarra", SqlDbType.NVarChar).Value = Codigo
        cmd.CommandText = "sp_NORVALOR_SAP_Barras_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        ' Stays empty when no table or no row comes back, in which case the client receives an
        ' empty JSON string.
        Dim cod = ""

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' cod was inferred as String from its initializer, so the Object value is
                ' converted on assignment. A DBNull value makes that conversion throw, and nothing
                ' here catches it.
                cod = ds.Tables(0).Rows(0).Item(0)
            End If
        End If

        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(cod))
        HttpContext.Current.Response.[End]()
    End Function

    <WebMethod(Description:="Elimina una factura en espera")> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function EliminarPedidoMovil(NumFactura As String) As String

        ' Same flow and answers as EliminarPedido, but NORVALOR_DELETE_PEDIDO_MOVIL is keyed only
        ' by the invoice number and no other lookup runs first.
        Dim cn As New SqlClient.SqlConnection
        Try
            Dim dsAlmacen As New DataSet
            Dim dsSerie As New DataSet
            Dim dsCajero As New DataSet

            Dim cmd As New SqlClient.SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_DELETE_PEDIDO_MOVIL"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura

            cmd.Connection.Open()
            ' Any positive count counts as success, so deleting several rows still answers
            ' "SUCCESSFULL"; a count of 0 or -1 answers "UNSUCCESSFULL".
            If cmd.ExecuteNonQuery > 0 Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()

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

            System.Diagnostics.Trace.TraceError(ex.ToString())

            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject("UNSUCCESSFULL"))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Finally
            cn.Dispose()
        End Try
    End Function

    <WebMethod(Description:="Devuelve Dataset con las facturas en espera")>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function UnidadMedidaByArticuloMovil(CodArticulo As String) As String


        ' Unlike the lookups above, the DataSet here is serialized only once. The body is
        ' therefore a JSON object keyed by table name, for example {"Table":[...]}, with one
        ' object per row.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim cmd1 As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet()

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn

        cmd.CommandText = "sp_UnidadMedidaByArticulo"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()
        HttpContext.Current.Response.ContentType = "application/json"
        HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ds))
        HttpContext.Current.Response.[End]()


    End Function
    <WebMethod(Description:="Devuelve DataSet con la consulta de un articulo")>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)>
    Public Function CreateUpdateFacturaEnEsperaTransMovil(factura As String) As Object
        ' Parses the JSON text into a DataSet using ReadAheadDataTableConverter and hands it to
        ' CreateUpdateFacturaenEsperaPreTrans. No response is written here, so whatever that call
        ' returns is serialized by the framework as the method result. Malformed JSON throws and
        ' is not caught.
        Dim factura_result As DataSet = JsonConvert.DeserializeObject(Of DataSet)(factura, New ReadAheadDataTableConverter())
        Return CreateUpdateFacturaenEsperaPreTrans(factura_result)
    End Function

End Class
