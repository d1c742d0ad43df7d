Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.CompilerServices
Imports System.Web


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "serial"

    ''' <summary>
    ''' Asks the availability procedure about one serial code and turns the first cell of its result
    ''' into a Boolean; the caller gets True only when the "available" column of the first row is
    ''' greater than zero.
    ''' </summary>
    <WebMethod(Description:="Verificar si el serial está disponible")>
    Public Function CheckSerialAvailability(ByVal CodSerial As String) As Boolean
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        ' Every method here builds its own connection from the NORVALOR_BACKOFICE_ConnectionString
        ' value, so no connection state carries over between web calls.
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CheckSerialAvailability"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSerial", SqlDbType.NVarChar).Value = CodSerial
        da.SelectCommand = cmd
        ' The adapter opens the closed connection itself, runs the procedure, and closes the
        ' connection again when filling finishes, so no explicit Open is needed before Fill.
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()


        ' The comparison is late-bound on the column value: a returned 3 gives True, while 0 or a
        ' negative number gives False. If the procedure returns no rows, Rows(0) raises an
        ' exception that reaches the client as a SOAP fault instead of False.
        If ds.Tables(0).Rows(0)("available") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Works like the serial check but keyed on the IMEI; the result depends only on the
    ''' "available" column of the first row from the IMEI procedure.
    ''' </summary>
    <WebMethod(Description:="Verificar si el serial está disponible")>
    Public Function CheckIMEIAvailability(ByVal IMEI As String) As Boolean
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_CheckIMEIAvailability"
        cmd.CommandType = CommandType.StoredProcedure
        ' NVarChar parameters are added without a size, so SqlClient sizes each one from the
        ' string passed in. A Nothing argument leaves the parameter unsent, so the procedure's
        ' default applies or the call fails.
        cmd.Parameters.Add("@IMEI", SqlDbType.NVarChar).Value = IMEI
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()


        If ds.Tables(0).Rows(0)("available") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function



    ''' <summary>
    ''' Returns whatever result sets the header-serial procedure yields, with no filtering here; the
    ''' DataSet is serialized to the SOAP client together with its schema.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Serial")>
    Public Function GetBuscarSerial() As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NorvalorHdrSerialSelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Differs from GetBuscarSerial only in the procedure it runs, so the tables it returns come
    ''' from the non-header serial procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cliente")>
    Public Function GetBuscarSerialSelectAll() As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NorvalorSerialSelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns the raw DataSet from the serialized-article check, leaving it to the caller to read
    ''' whatever table and column the procedure produces.
    ''' </summary>
    <WebMethod(Description:="Devuelve Serializado - Prueba")>
    Public Function GetSerializadoArticulo(articulo As String) As DataSet

        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_Check_Serializado"
        cmd.CommandType = CommandType.StoredProcedure
        ' This parameter is typed VarChar, not NVarChar as elsewhere in this class, so the article
        ' code travels as non-Unicode text.
        cmd.Parameters.Add("@CodArticulo", SqlDbType.VarChar).Value = articulo
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Sends article, serial, IMEI and origin warehouse to the procedure that marks the pair as not
    ''' available, and reports the outcome as a string rather than a Boolean or a fault.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza la maestra de articulos")>
    Public Function MarcarSerialesNoDisponibles(ByVal CodArticulo As String, ByVal Serial As String, ByVal Imei As String, ByVal CodAlmOrigen As String) As String
        Dim cnn As New SqlConnection
        Dim cmd As New SqlCommand

        Try
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.CommandText = "NORVALOR_SERIAL_MarcarImeiSerialNoDisponible"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
            cmd.Parameters.Add("@Imei", SqlDbType.NVarChar).Value = Imei
            cmd.Parameters.Add("@CodAlmOrigen", SqlDbType.NVarChar).Value = CodAlmOrigen

            ' Unlike the Fill-based methods, ExecuteNonQuery needs a connection that is already
            ' open, so it is opened here explicitly.
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the number of rows the procedure affected. If it changed 1
            ' row, the caller sees "SUCCESSFULL". If it changed none, or row counts are suppressed
            ' so the call returns -1, the caller sees "UNSUCCESSFULL".
            If cmd.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Any exception text is handed back as the return value, so callers have to compare
            ' the result with the exact "SUCCESSFULL" string rather than test for a single failure
            ' marker.
            Return ex.Message
        Finally
            ' Runs on every path, including the early Returns inside Try, so the connection is
            ' released whether the update succeeded, matched nothing or threw.
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists the serials for an article within one warehouse; both codes go to the serial lookup
    ''' procedure, and the resulting tables are returned unchanged.
    ''' </summary>
    <WebMethod(Description:="Obtener seriales de un artículo")>
    Public Function GetSerials(ByVal CodArticle As String, ByVal CodAlmacen As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GetSerial"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodArticle
        cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function


    ''' <summary>
    ''' Takes the same inputs and follows the same flow as GetSerials, but runs the second serial
    ''' lookup procedure, so the two can return different rows for the same article and warehouse.
    ''' </summary>
    <WebMethod(Description:="Obtener seriales de un artículo")>
    Public Function GetSerials1(ByVal CodArticle As String, ByVal CodAlmacen As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_GetSerial1"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodArticle
        cmd.Parameters.Add("@CodAlmacen", SqlDbType.NVarChar).Value = CodAlmacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Tells whether an article may use serials, from the HasSerial column of the first result row;
    ''' for example, 1 gives True and 0 gives False.
    ''' </summary>
    <WebMethod(Description:="Devolver booleano si está permitido el uso del serial")>
    Public Function CheckSerial(ByVal CodArticulo As String) As Boolean

        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "CheckSerial"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("HasSerial") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tells whether a serial exists for the given article in the given warehouse; all three values
    ''' go to the procedure, and only the SerialExists value of the first row decides the answer.
    ''' </summary>
    <WebMethod(Description:="Verificar si el serial existe y le pertenece a un artículo")>
    Public Function IsSerialExists(ByVal CodArticulo As String, ByVal Serial As String, ByVal Almacen As String) As Boolean
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "IsSerialExists"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Serial
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("SerialExists") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks a serial code on its own, with no article or warehouse, by reading the
    ''' IsCodSerialExists column of the first row.
    ''' </summary>
    <WebMethod(Description:="Devolver booleano si el serial existe")>
    Public Function IsUniqSerialExists(ByVal Serial As String) As Boolean

        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_IsCodSerialExists"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSerial", SqlDbType.NVarChar).Value = Serial
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("IsCodSerialExists") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirrors IsSerialExists for IMEIs: article, IMEI and warehouse go to the procedure, and an
    ''' ImeiExists value above zero in the first row means True.
    ''' </summary>
    <WebMethod(Description:="Devolver booleano si el imei existe")>
    Public Function IsImeiExists(ByVal CodArticulo As String, ByVal Imei As String, ByVal Almacen As String) As Boolean

        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "IsImeiExists"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@Imei", SqlDbType.NVarChar).Value = Imei
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("ImeiExists") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes no input, so the verification procedure alone decides which article, IMEI and serial
    ''' rows come back in the DataSet.
    ''' </summary>
    <WebMethod(Description:="De Vuelve la informacion de los Seriales e Imei")>
    Public Function GetArticulos_Seriales_Imei() As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SAP_ARTICULO_vERIFICACION_iMEI_SERIAL"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Fetches the serial and IMEI rows for an article in a warehouse, passing both values straight
    ''' to the search procedure.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los Imeis y Seriales disponibles por el código del artículo")>
    Public Function BuscarSerialeImeiByCodArticulo(ByVal CodArticulo As String, ByVal Almacen As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SearchSerialAndImeiByCodArticle"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Fetches the serial and IMEI rows tied to an invoice, narrowed by article, cash register code
    ''' and opening code; all four strings go to the procedure as NVarChar.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los Imeis y Seriales disponibles por el código del artículo")>
    Public Function BuscarSerialeImeiByFacturaNC(ByVal CodArticulo As String, ByVal Factura As String, ByVal Codigocaja As String, ByVal CodigoApertura As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_BuscarSerialeImeiByFactura"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@Factura", SqlDbType.NVarChar).Value = Factura
        cmd.Parameters.Add("@Codigocaja", SqlDbType.NVarChar).Value = Codigocaja
        cmd.Parameters.Add("@CodigoApertura", SqlDbType.NVarChar).Value = CodigoApertura
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Fetches only the IMEI rows for an article in a warehouse, using the CodArticle parameter
    ''' name rather than CodArticulo.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los imei disponibles por el código del artículo")>
    Public Function SearchImeiByCodArticle(ByVal CodArticle As String, ByVal Almacen As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_SearchImeiByCodArticle"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodArticle
        cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar).Value = Almacen
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Looks up serial and IMEI data for one article, starting from a known serial.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los Imeis y Seriales disponibles por el código del artículo")>
    Public Function buscar_SerialIMEI_Articulo(ByVal CodArticulo As String, ByVal serial As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_buscarSerialyEmei_especifico"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@serial", SqlDbType.NVarChar).Value = serial
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Looks up IMEI and serial data for one article, starting from a known IMEI, the reverse
    ''' direction of buscar_SerialIMEI_Articulo.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los Imeis y Seriales disponibles por el código del artículo")>
    Public Function buscar_IMEISerial_Articulo(ByVal CodArticulo As String, ByVal IMEI As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_buscarIMEIySerial_especifico"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@IMEI", SqlDbType.NVarChar).Value = IMEI
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Looks up an IMEI for one article; the value is sent under the EMEI parameter name.
    ''' </summary>
    <WebMethod(Description:="Obtener todos los Imeis y Seriales disponibles por el código del artículo")>
    Public Function buscar_IMEI_Articulo(ByVal CodArticulo As String, ByVal EMEI As String) As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_buscarEmei_especifico"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        cmd.Parameters.Add("@EMEI", SqlDbType.NVarChar).Value = EMEI
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()
        Return ds
    End Function

    ''' <summary>
    ''' Tells whether an article requires an IMEI by reading HasImei from the first result row; a
    ''' row holding 0 yields False.
    ''' </summary>
    <WebMethod(Description:="Verificar si un artículo requiere IMEI")>
    Public Function HasImei(ByVal CodArticle As String) As Boolean
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_HasImei"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticle", SqlDbType.NVarChar).Value = CodArticle
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Dispose()
        cmd.Connection.Close()

        If ds.Tables(0).Rows(0)("HasImei") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads the same HasImei column name as HasImei but from a different procedure, so the two
    ''' checks can disagree for one article.
    ''' </summary>
    <WebMethod(Description:="Devolver booleano si está permitido el uso del imei")>
    Public Function CheckImei(ByVal CodArticulo As String) As Boolean

        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "CheckImei"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("HasImei") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks whether an IMEI code exists, with no article or warehouse filter, using the
    ''' IsCodImeiExists column of the first row.
    ''' </summary>
    <WebMethod(Description:="Verificar si el código de imei existe")>
    Public Function IsCodImeiExists(ByVal CodImei As String) As Boolean
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_IsCodImeiExists"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodImei", SqlDbType.NVarChar).Value = CodImei
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        If ds.Tables(0).Rows(0)("IsCodImeiExists") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region


    ''' <summary>
    ''' Returns the warehouse parametrization tables as a DataSet and takes no input.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con la maestra de almacenes")>
    Public Function GetAlmacenParametrizacion() As DataSet
        Dim cnn As New SqlConnection()
        Dim cmd As New SqlCommand()
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cnn
        cmd.CommandText = "NORVALOR_PARAMETRIZACION_ALMACENES_All"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Runs the received-update procedure for one delivery document. The procedure's row count is
    ''' ignored, so "SUCCESSFULL" means only that no exception was raised.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")>
    Public Function UpdateRecibidoEntregaSap(ByVal NDocumento As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            ' Adding the parameter before setting CommandText does not change the call, since the
            ' parameter collection is sent with whatever procedure name is set when the command
            ' runs.
            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            cmd.CommandText = "NORVALOR_Update_TRANSACCIONAL_ENTREGAHDR_RECIBIDO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            ' The Finally block disposes the connection again, which has no further effect once
            ' the connection is already disposed.
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' The exception details are dropped here, unlike MarcarSerialesNoDisponibles, so
            ' callers see the same string for every kind of failure.
            Return "UNSUCCESSFULL"
        Finally
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as UpdateRecibidoEntregaSap but runs the rejected-update procedure,
    ''' and likewise reports success whenever the procedure runs without an exception.
    ''' </summary>
    <WebMethod(Description:="Actuliza la existencia y la auditoria stock en sucursal origen")> _
    Public Function UpdateRechazadoEntregaSap(ByVal NDocumento As String) As String
        Dim cnn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cnn
            cmd.Connection.Open()
            cmd.Parameters.Add("@NDocumento", SqlDbType.NVarChar).Value = NDocumento
            cmd.CommandText = "NORVALOR_Update_TRANSACCIONALHDR_RECHAZADO"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"
        Catch ex As Exception
            Return "UNSUCCESSFULL"
        Finally
            cnn.Dispose()
        End Try
    End Function
End Class
