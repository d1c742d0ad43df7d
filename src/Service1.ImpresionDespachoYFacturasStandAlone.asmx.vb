Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports WSPOS.Globales
Imports System.Web.Script.Serialization
Imports System.Dynamic
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Linq



Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "IMPRESION DE FACTURAS STAND ALONE"

    ''' <summary>
    ''' Exposes web methods that run stored procedures on the back-office database to support
    ''' printing invoices and credit notes for dispatch, and to move stand-alone invoices and stock
    ''' figures. Read methods build a stored-procedure command, fill a DataSet through a
    ''' SqlDataAdapter, and return it unchanged, except for the invoice-table and existence methods,
    ''' which rename or test the result. Update methods open the connection themselves, report the
    ''' affected-row count as a status string, and return exception text instead of throwing. No
    ''' state is kept between calls beyond the shared connection string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")> _
   Public Function VerificarTodasLineasImpresasFacturaLINE(ByVal NumFactura As String) As DataSet


        Dim cnn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim Adt As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        ' Every method in this region connects with this same connection string, so all of them
        ' read and write one database.
        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmd.Connection = cnn

        Cmd.CommandText = "NORVALOR_FACTURALINE_VerificarTodasImpresas"
        Cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        Cmd.CommandType = CommandType.StoredProcedure
        Adt.SelectCommand = Cmd
        ' Fill opens the closed connection, runs the procedure and closes it again. Each result
        ' set becomes a table named Table, Table1 and so on, and deciding whether all lines are
        ' printed is left to the caller.
        Adt.Fill(ds)
        Cmd.Connection.Close()
        Cmd.Connection.Dispose()

        ' There is no Try here, so a SQL or connection error reaches the caller as an exception,
        ' and the Close and Dispose calls above are skipped in that case.
        Return ds

    End Function

    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateFacturaLineImpresoDespacho(ByVal NumFactura As String, ByVal Ubicacion As String) As String

        Dim Mensaje As String
        Dim conn = New SqlConnection
        Dim command = New SqlCommand

        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = conn
            command.CommandText = "PA_NORVALOR_UpdateFacturaLineImpreso_Despacho"
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            command.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion

            ' Unlike the read methods, ExecuteNonQuery needs an explicitly opened connection.
            command.Connection.Open()

            ' ExecuteNonQuery returns the affected-row count. For example, if three invoice lines
            ' are marked, 3 > 0 gives "0". Zero rows, or -1 when the procedure suppresses row
            ' counts, gives "1". Here "0" means success.
            If command.ExecuteNonQuery > 0 Then
                Mensaje = "0"
            Else
                Mensaje = "1"
            End If
        Catch ex As Exception
            ' The exception message is returned in place of the status, so callers must treat any
            ' value other than "0" or "1" as error text.
            Mensaje = ex.Message
        Finally
            ' Close runs on every path, and calling it on a connection that never opened is
            ' harmless, so an Open failure still ends here cleanly.
            conn.Close()
        End Try

        Return Mensaje

    End Function



    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra clientes, Recibe como Parametro Id. del cliente")> _
    Public Function VerificarTodasLineasImpresasNCLINE(ByVal NumNota As String) As DataSet


        Dim cnn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim Adt As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        Cmd.Connection = cnn
        ' This is the credit-note counterpart of the invoice check above. It takes the note number
        ' instead of the invoice number and returns the procedure's result sets unchanged.
        Cmd.CommandText = "NORVALOR_NCREDITOLINE_VerificarTodasImpresas"
        Cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
        Cmd.CommandType = CommandType.StoredProcedure
        Adt.SelectCommand = Cmd
        Adt.Fill(ds)
        Cmd.Connection.Close()
        Cmd.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Actualiza existencia")> _
    Public Function UpdateNCLineImpresoDespacho(ByVal NumNota As String, ByVal Ubicacion As String) As String

        Dim Mensaje As String
        Dim conn = New SqlConnection
        Dim command = New SqlCommand

        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = conn
            command.CommandText = "PA_NORVALOR_UpdateNCreditoLineImpreso_Despacho"
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            command.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion

            command.Connection.Open()

            ' This uses the same codes as the invoice version: "0" when at least one row changed,
            ' "1" when none did, and exception text otherwise.
            If command.ExecuteNonQuery > 0 Then
                Mensaje = "0"
            Else
                Mensaje = "1"
            End If
        Catch ex As Exception
            Mensaje = ex.Message
        Finally
            conn.Close()
        End Try

        Return Mensaje

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetRutaImpresionDespachoByUbicacion(ByVal Ubicacion As String) As DataSet
        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim command2 As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim oDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn
        command.CommandText = "NORVALOR_IMPRESION_DESPACHO_SelectRutaImpresora_ByUbicacion"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@Ubicacion", SqlDbType.NVarChar).Value = Ubicacion


        oDataAdapter.SelectCommand = command
        ' The returned tables come straight from the procedure, so the caller must know which
        ' column holds the printer route for the given location.
        oDataAdapter.Fill(ds)


        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Actualiza existencia en el servidor central")> _
    Public Function UpdateExistenciaStandAlone(ByVal CodArticulo As String, ByVal CodigoAlmacen As String, ByVal Existencia As Decimal) As String

        Dim Mensaje As String
        Dim conn = New SqlConnection
        Dim command = New SqlCommand

        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = conn
            command.CommandText = "NORVALOR_UpdateExistenciaStandAlone"
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = CodArticulo
            command.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = CodigoAlmacen
            command.Parameters.Add("@Existencia", SqlDbType.Decimal).Value = Existencia

            command.Connection.Open()

            ' This method uses a different status convention from the dispatch updates:
            ' "SUCCESSFULL" when rows changed, "UNSUCCESSFULL" when none did, or the exception
            ' text.
            If command.ExecuteNonQuery > 0 Then
                Mensaje = "SUCCESSFULL"
            Else
                Mensaje = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Mensaje = ex.Message
        Finally
            conn.Close()
        End Try

        Return Mensaje

    End Function

    <WebMethod(Description:="Devuelve Dataset con las Facturas por integrar al servidor central")> _
    Public Function GetFacturasHDRStandAlone() As DataSet
        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim command2 As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim oDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn
        ' The procedure takes no parameters, so which invoices are returned depends only on data
        ' already in the database.
        command.CommandText = "sp_NORVALOR_FACTURAHDR_StandAlone"
        command.CommandType = CommandType.StoredProcedure


        oDataAdapter.SelectCommand = command
        oDataAdapter.Fill(ds)


        command.Connection.Close()
        command.Connection.Dispose()
        Return ds
    End Function


    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
   Public Function GetTablasFacturasByCodigoStandAlone(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet 'Devuelve Dataset Factura Estructura

        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim command2 As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim oDataAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet


        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        command.Connection = conn
        command.CommandText = "sp_NORVALOR_FACTURA_SelectRowStandAlone"
        command.CommandType = CommandType.StoredProcedure
        ' The NDocumento argument is sent as @NumFactura. CodCaja and CodApertura further narrow
        ' the same invoice number to one register session.
        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        oDataAdapter.SelectCommand = command


        oDataAdapter.Fill(ds)

        ' The tables are renamed by position, so the procedure must return at least three result
        ' sets in header, lines, audit order. With fewer, Tables(2) throws
        ' IndexOutOfRangeException and the connection cleanup below never runs.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "AUDITORIA"

        command.Connection.Close()
        command.Connection.Dispose()

        Return ds

    End Function

    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")> _
   Public Function GetFacturaExisteStandAlone(ByVal Factura As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean

        Dim cnn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim Adt As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim ds As New DataSet

        cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Cmd.Connection = cnn

        Cmd.CommandText = "sp_NORVALOR_FACTURAHDR_Existe_StandAlone"
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = Factura
        Cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

        Adt.SelectCommand = Cmd
        Adt.Fill(ds)

        Cmd.Connection.Close()
        Cmd.Connection.Dispose()

        ' The invoice counts as existing only if the first result set has at least one row. No
        ' result sets, or an empty first set, both give False, and columns and values are not
        ' inspected.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    <WebMethod(Description:="Actualiza el status de envio del registro de la factura")> _
    Public Function UpdateFacturaEnviadoStandAlone(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim Mensaje As String
        Dim conn = New SqlConnection
        Dim command = New SqlCommand

        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = conn
            command.CommandText = "NORVALOR_UpdateFacturaEnviadoStandAlone"
            command.CommandType = CommandType.StoredProcedure
            ' The same three keys as the existence check identify the invoice, so a caller can
            ' check it, fetch its tables and then mark it sent using one set of arguments.
            command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            command.Connection.Open()

            ' "SUCCESSFULL" requires the procedure to report at least one affected row. If it
            ' changes nothing, or suppresses row counts, the result is "UNSUCCESSFULL" even though
            ' no error occurred.
            If command.ExecuteNonQuery > 0 Then
                Mensaje = "SUCCESSFULL"
            Else
                Mensaje = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Mensaje = ex.Message
        Finally
            conn.Close()
        End Try

        Return Mensaje

    End Function

#End Region


End Class
