Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System
Imports System.Xml.Serialization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.OracleClient
Imports System.Data.SqlTypes
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Data.OleDb


Imports System.IO.Ports

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Exposes Service1 web methods that read and write configuration in the back-office SQL Server
    ''' database: branch settings, discount percentages, currency serial requests, ticket printer
    ''' and fiscal printer settings, and company data. Each call goes through one stored procedure.
    ''' Every method builds its own SqlConnection from NORVALOR_BACKOFICE_ConnectionString, so the
    ''' methods share no state and can be called in any order. Readers pass the command to a
    ''' SqlDataAdapter, whose Fill opens and closes the connection, and return the result sets as a
    ''' DataSet or its first table. Writers open the connection themselves, run ExecuteNonQuery and
    ''' return either the string "SUCCESSFULL" or the exception message, instead of throwing.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con parametrizacion de la sucursal")>
    Public Function GetParametrizacionSucursal(ByVal CodigoAlmacen As String) As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand

        Dim SQLdat As New SqlDataAdapter

        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "sp_NORVALOR_PARAMETRIZACIONESLINE_SelectSucursal"
        SQLcmd.CommandType = CommandType.StoredProcedure
        SQLcmd.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = CodigoAlmacen

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Sends no branch code, unlike GetParametrizacionSucursal, so the stored procedure alone
    ''' decides which rows come back. Each result set it emits becomes one table of the returned
    ''' DataSet.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con parametrizacion de la sucursal para SMS")>
    Public Function GetParametrizacionSucursalSMS() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand

        Dim SQLdat As New SqlDataAdapter

        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "sp_NORVALOR_PARAMETRIZACION_SelectSucursal"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        ' Fill opens the closed connection, reads every result set and closes it again. The Close
        ' and Dispose that follow only release the connection object.
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns every configured discount-percentage row. If the procedure emits no result set, the
    ''' caller gets a DataSet with zero tables rather than an error, so callers should check
    ''' Tables.Count.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con los Porcentajes de descuento parametrizados")>
    Public Function Get_PorcDescuentoParametizacion() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_PORC_DESCUENTO_SelectAll"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds
    End Function


    ''' <summary>
    ''' Reads the full branch configuration with no filter. The connection handling matches the
    ''' other readers: Fill manages open and close, and Dispose runs only on the success path.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos de la sucursal de la tienda")>
    Public Function GetParametrizacionesSucursalAll() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand

        Dim SQLdat As New SqlDataAdapter

        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_SUCURSAL_all"
        SQLcmd.CommandType = CommandType.StoredProcedure
        SQLdat.SelectCommand = SQLcmd

        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Answers whether a serial must be captured for a given currency code and denomination. The
    ''' stored procedure is asked for the matching row, and only the SerialSolicitado column of its
    ''' first row is used.
    ''' </summary>
    <WebMethod(Description:="Devuelve un booleano indicando si es requerido el serial")>
    Public Function GetSerialSolicitado(ByVal CodMoneda As String, ByVal ValorMoneda As Decimal) As Boolean
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        ' True is the starting answer because every path that finds no configuration row returns
        ' True.
        Dim respuesta As Boolean = True

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_SERIALES_OM_SolicitaSerial"
        SQLcmd.CommandType = CommandType.StoredProcedure
        SQLcmd.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = CodMoneda
        SQLcmd.Parameters.Add("@ValorMoneda", SqlDbType.Decimal).Value = ValorMoneda

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        ' With no result set, or an empty first table, the answer falls back to True. A code and
        ' value pair with no configuration row is therefore treated as needing a serial. For
        ' example, a pair whose row holds SerialSolicitado = 0 returns False, while the same pair
        ' with no row at all returns True.
        If (ds.Tables.Count > 0) Then
            If (ds.Tables(0).Rows.Count > 0) Then
                ' Only the first row is read, and any further matching rows are ignored. CBool
                ' turns a bit value of 1 or 0 into True or False.
                respuesta = CBool(ds.Tables(0).Rows(0)("SerialSolicitado"))
                Return respuesta
            Else
                'La respuesta por defecto es si
                Return True
            End If
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Returns the whole serial-request configuration as a DataSet. Unlike GetSerialSolicitado, it
    ''' applies no default and does no per-value filtering.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos de la parametrizacion de solicitudes de serial OM")>
    Public Function GetParametrizacionSerialOMSolicitado() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Dim respuesta As Boolean = True

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_SERIALES_OM_ALL"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Saves each non-deleted row of the first table through an insert-or-update procedure,
    ''' stamping every row with the given user and the server's current time. The result is
    ''' "SUCCESSFULL" or the text of the first exception raised.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro de Parametrizaciones de petición de Seriales de OM")>
    Public Function CreateUpdateParametrizacionSerialesOM(ByVal DatosSeriales As DataSet, ByVal IdUsuario As String) As String
        Dim ConexionLocal As New SqlConnection()
        Dim Consulta As New SqlCommand()

        Try

            ConexionLocal.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Consulta.Connection = ConexionLocal
            ' The connection is opened explicitly, unlike in the readers. ExecuteNonQuery needs an
            ' open connection, and the same connection serves every row of the loop.
            Consulta.Connection.Open()

            Consulta.CommandType = CommandType.StoredProcedure
            Consulta.CommandText = "NORVALOR_POS_InsertOrUpdatePARAMETRIZACION_SERIALES_OM"

            ' The six parameters are declared once without values. The loop only reassigns their
            ' values, so each execution sends the same parameter set.
            Consulta.Parameters.Add("@CodMoneda", SqlDbType.NVarChar)
            Consulta.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            Consulta.Parameters.Add("@ValorMoneda", SqlDbType.Decimal)
            Consulta.Parameters.Add("@SerialSolicitado", SqlDbType.Bit)
            Consulta.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            Consulta.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            ' Only Tables(0) is processed. If the DataSet has no table, the exception is caught
            ' below and its message is returned. An empty table runs no command and still reports
            ' "SUCCESSFULL".
            For Fila As Integer = 0 To DatosSeriales.Tables(0).Rows.Count - 1

                ' Reading column values from a row marked Deleted throws, so such rows are
                ' skipped. Rows removed on the client are therefore never sent to the procedure at
                ' all.
                If DatosSeriales.Tables(0).Rows(Fila).RowState = DataRowState.Deleted Then
                    Continue For
                End If

                Consulta.Parameters("@CodMoneda").Value = DatosSeriales.Tables(0).Rows(Fila).Item("CodMoneda")
                Consulta.Parameters("@TipoMoneda").Value = DatosSeriales.Tables(0).Rows(Fila).Item("TipoMoneda")
                Consulta.Parameters("@ValorMoneda").Value = DatosSeriales.Tables(0).Rows(Fila).Item("ValorMoneda")
                Consulta.Parameters("@SerialSolicitado").Value = DatosSeriales.Tables(0).Rows(Fila).Item("SerialSolicitado")
                ' The timestamp comes from the web server's clock and is taken per row. Rows saved
                ' in one call can therefore carry slightly different times.
                Consulta.Parameters("@FechaModificacion").Value = DateTime.Now
                Consulta.Parameters("@Usuario").Value = IdUsuario

                ' Each row is committed on its own, with no enclosing transaction. If row 3 of 5
                ' fails, rows 1 and 2 remain written and the caller receives only the error text.
                Consulta.ExecuteNonQuery()

            Next Fila

            Consulta.Parameters.Clear()
            Consulta.Connection.Close()
            ' Callers detect success by comparing against this exact string, so its spelling must
            ' stay as it is.
            Return "SUCCESSFULL"


        Catch ex As Exception
            ' The exception becomes the return value, so a SOAP client sees a failure only by
            ' noticing that the text differs from "SUCCESSFULL".
            Return ex.Message
        Finally
            ' Dispose in Finally closes the connection when an exception skipped the Close above.
            ConexionLocal.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the ticket printer configuration rows exactly as the stored procedure emits them.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos de la parametrizacion de la tickera")>
    Public Function Get_ParametrizacionTickera() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_TICKERA_SelectAll"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Sends one ticket printer configuration, taken from the first row of the first table, to an
    ''' insert-or-update procedure. Any extra rows are ignored, and the result is reported as a
    ''' string like the other writers.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro de Parametrizaciones de la Tickera")>
    Public Function CreateUpdateParametrizacionTickera(ByVal DatosConfiguracionTickera As DataSet) As String
        Try
            Dim ConexionLocal As New SqlConnection()
            Dim Consulta As New SqlCommand()

            ConexionLocal.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Consulta.Connection = ConexionLocal

            Consulta.CommandText = "NORVALOR_POS_InsertOrUpdateParametrizacionTickera"
            Consulta.CommandType = CommandType.StoredProcedure

            ' Each value is read by column name. A missing column raises an exception while the
            ' parameters are being built, before any connection is opened, and the outer Catch
            ' returns its message.
            Consulta.Parameters.Add("@Id_Printer", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("Id_Printer")
            Consulta.Parameters.Add("@PrinterName", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PrinterName")
            Consulta.Parameters.Add("@HeaderSizeFont", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderSizeFont")
            Consulta.Parameters.Add("@BodySizeFont", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("BodySizeFont")
            Consulta.Parameters.Add("@PaperWidth", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PaperWidth")
            Consulta.Parameters.Add("@InterlineHeader", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("InterlineHeader")
            Consulta.Parameters.Add("@InterlineBody", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("InterlineBody")
            Consulta.Parameters.Add("@DescriptionLong", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("DescriptionLong")
            Consulta.Parameters.Add("@DirectionLong1", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("DirectionLong1")
            Consulta.Parameters.Add("@DirectionLong2", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("DirectionLong2")
            Consulta.Parameters.Add("@CodeBarVisible", SqlDbType.Bit).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CodeBarVisible")
            Consulta.Parameters.Add("@IvaVisible", SqlDbType.Bit).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("IvaVisible")
            ' Values are passed through unconverted. A DBNull in the row reaches the procedure as
            ' SQL NULL, and a value the parameter type cannot take fails at execution.
            Consulta.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("Rif")
            Consulta.Parameters.Add("@company", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("Company")
            Consulta.Parameters.Add("@AddressLine1", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("AddressLine1")
            Consulta.Parameters.Add("@AddressLine2", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("AddressLine2")
            Consulta.Parameters.Add("@AddressLine3", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("AddressLine3")
            Consulta.Parameters.Add("@AddressLine4", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("AddressLine4")
            Consulta.Parameters.Add("@AddressLine5", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("AddressLine5")
            Consulta.Parameters.Add("@zipcode", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("zipcode")
            Consulta.Parameters.Add("@SerialImpresora", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("SerialImpresora")
            Consulta.Parameters.Add("@PositionX_rif", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_rif")
            Consulta.Parameters.Add("@PositionX_company", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_company")
            Consulta.Parameters.Add("@PositionX_AddressLine1", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_AddressLine1")
            Consulta.Parameters.Add("@PositionX_AddressLine2", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_AddressLine2")
            Consulta.Parameters.Add("@PositionX_AddressLine3", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_AddressLine3")
            Consulta.Parameters.Add("@PositionX_AddressLine4", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_AddressLine4")
            Consulta.Parameters.Add("@PositionX_AddressLine5", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_AddressLine5")
            Consulta.Parameters.Add("@PositionX_zipcode", SqlDbType.Int).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("PositionX_zipcode")
            Consulta.Parameters.Add("@CommentLine1", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine1")
            Consulta.Parameters.Add("@CommentLine2", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine2")
            Consulta.Parameters.Add("@CommentLine3", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine3")
            Consulta.Parameters.Add("@CommentLine4", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine4")
            Consulta.Parameters.Add("@CommentLine5", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine5")
            Consulta.Parameters.Add("@CommentLine6", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine6")
            Consulta.Parameters.Add("@CommentLine7", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine7")
            Consulta.Parameters.Add("@CommentLine8", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("CommentLine8")
            Consulta.Parameters.Add("@HeaderCommentLine1", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine1")
            Consulta.Parameters.Add("@HeaderCommentLine2", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine2")
            Consulta.Parameters.Add("@HeaderCommentLine3", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine3")
            Consulta.Parameters.Add("@HeaderCommentLine4", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine4")
            Consulta.Parameters.Add("@HeaderCommentLine5", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine5")
            Consulta.Parameters.Add("@HeaderCommentLine6", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine6")
            Consulta.Parameters.Add("@HeaderCommentLine7", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine7")
            Consulta.Parameters.Add("@HeaderCommentLine8", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("HeaderCommentLine8")
            Consulta.Parameters.Add("@TipoDocumento", SqlDbType.NVarChar).Value = DatosConfiguracionTickera.Tables(0).Rows(0).Item("TipoDocumento")

            ' The connection is opened only after every parameter has been filled, so bad input
            ' never opens a connection.
            Consulta.Connection.Open()
            ' The inner Finally closes the connection even when execution throws. The exception
            ' then reaches the outer Catch. The affected row count is not checked here, so any run
            ' without an error counts as success.
            Try
                Consulta.ExecuteNonQuery()
            Finally
                Consulta.Connection.Close()
            End Try
            Return "SUCCESSFULL"


        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns only the first result set of the fiscal printer procedure, as a DataTable. This
    ''' method has no Try, so if the procedure emits no result set, Tables(0) throws and the caller
    ''' receives a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve datos de la parametrizacion de la tickera")>
    Public Function Get_ParametrizacionImpresoraFiscal() As DataTable
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_PARAMETRIZACION_IMPRESORA_FISCAL_SelectAll"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds.Tables(0)

    End Function

    <WebMethod(Description:="Devuelve Dataset con los telefonos a notificar")>
    Public Function GetInfoAppPOS(ByVal Caso As String) As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn
        SQLcmd.CommandText = "NORVALOR_POS_GetInfoAppByID"
        SQLcmd.CommandType = CommandType.StoredProcedure
        SQLcmd.Parameters.Add("@Caso", SqlDbType.NVarChar).Value = Caso

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)

        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds

    End Function

    ''' <summary>
    ''' Saves the single set of company data through an insert-or-update procedure. It reports
    ''' "SUCCESSFULL" only when the procedure reports at least one affected row.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza los datos de la empresa")>
    Public Function CreateUpdateEmpresa(ByVal Rif As String, ByVal RazonSocial As String, ByVal Direccion As String, ByVal Telefono As String, ByVal Telefono1 As String, ByVal Correo As String, ByVal PaginaWeb As String, ByVal IGTF As Boolean, ByVal CodRetencion As String) As String
        Dim ConexionLocal As New SqlConnection
        Dim Consulta As New SqlCommand

        Try

            ConexionLocal.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Consulta.Connection = ConexionLocal

            Consulta.CommandText = "NORVALOR_POS_InsertOrUpdateEmpresa"
            Consulta.CommandType = CommandType.StoredProcedure

            Consulta.Parameters.Add("@Rif", SqlDbType.NVarChar).Value = Rif
            Consulta.Parameters.Add("@RazonSocial", SqlDbType.NVarChar).Value = RazonSocial
            Consulta.Parameters.Add("@Direccion", SqlDbType.NVarChar).Value = Direccion
            Consulta.Parameters.Add("@Telefono", SqlDbType.NVarChar).Value = Telefono
            Consulta.Parameters.Add("@Telefono1", SqlDbType.NVarChar).Value = Telefono1
            Consulta.Parameters.Add("@Correo", SqlDbType.NVarChar).Value = Correo
            Consulta.Parameters.Add("@PaginaWeb", SqlDbType.NVarChar).Value = PaginaWeb
            Consulta.Parameters.Add("@IGTF", SqlDbType.Bit).Value = IGTF
            Consulta.Parameters.Add("@CodRetencion", SqlDbType.NVarChar).Value = CodRetencion
            ' Estado is fixed at 1, so every save sends the same state regardless of the caller.
            Consulta.Parameters.Add("@Estado", SqlDbType.Int).Value = 1
            Consulta.Connection.Open()

            ' ExecuteNonQuery returns the number of rows touched by the procedure's insert, update
            ' or delete statements. If the procedure suppresses row counts, the result is -1.
            Dim FilasAfectadas As Integer = Consulta.ExecuteNonQuery
            Consulta.Connection.Close()

            ' A count of 0, or -1 from suppressed counts, returns "UNSUCCESSFULL" even when no
            ' exception occurred. One or more returns "SUCCESSFULL".
            If FilasAfectadas > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Errors come back as message text, so three outcomes reach the caller: the two status
            ' strings, or an exception message.
            Return ex.Message
        Finally
            ' Dispose releases the connection on every path, including when ExecuteNonQuery threw
            ' before the Close above ran.
            ConexionLocal.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the company information saved by CreateUpdateEmpresa, in whatever result sets the
    ''' retrieval procedure emits.
    ''' </summary>
    <WebMethod(Description:="Devuelve dataset con datos de la información de la empresa")>
    Public Function CargarEmpresa() As DataSet
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn

        SQLcmd.CommandText = "NORVALOR_POS_GetEmpresa"
        SQLcmd.CommandType = CommandType.StoredProcedure

        SQLdat.SelectCommand = SQLcmd
        SQLdat.Fill(ds)
        SQLcmd.Connection.Close()
        SQLcmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the next till number as a string. It reads the first cell of the procedure's first
    ''' result set and hands that value to IncDecFunc with "SUMA"; when no number exists yet, it
    ''' starts at "000001".
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de cajas")>
    Public Function GetNextCajasNumber() As String
        Dim Conn As New SqlConnection
        Dim SQLcmd As New SqlCommand
        Dim SQLcmdH As New SqlCommand
        Dim SQLdat As New SqlDataAdapter
        Dim ds As New DataSet

        Conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        SQLcmd.Connection = Conn
        SQLcmd.CommandText = ("NORVALOR_POSGetNextCajaNumber")
        SQLcmd.CommandType = CommandType.StoredProcedure
        SQLdat.SelectCommand = SQLcmd
        ' Fill opens and closes the connection itself, so no explicit Open or Close is needed
        ' before the first cell is read.
        SQLdat.Fill(ds)

        ' A DBNull in the first cell means there is no existing number, and the sequence starts at
        ' "000001". Otherwise the value is converted to a string, passed to IncDecFunc in "SUMA"
        ' mode, and that function's result is returned as is.
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            Return "000001"
        Else
            Return IncDecFunc(CStr(ds.Tables(0).Rows(0).Item(0)), "SUMA")
        End If

    End Function

End Class
