' Exposes SOAP web methods that move credit notes, invoices and payments between the back-office
' SQL Server database and an ERP, track which invoice lines have been dispatched in the ERP, and
' relay calls to the ERP's HTTP API at Globales.UrlAPIProfit. Each database method builds its own
' SqlConnection from Globales.NORVALOR_BACKOFICE_ConnectionString, runs one stored procedure and
' returns either a DataSet or a status string, so calls share no state beyond the Globales
' settings. A document is identified by its number plus cash register code and opening code. List
' methods return pending headers, by-code methods return a HDR/LINE pair for one document, and
' Update methods write the ERP result back. Update methods report failure as text ("UNSUCCESSFULL"
' or an exception message) instead of throwing, while DataSet getters let exceptions escape to the
' caller as SOAP faults.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Nota de Credito Sincronizacion Profit"

    ''' <summary>
    ''' Fetches one credit note by number, cash register and opening as two result sets. Fill opens
    ''' the closed connection itself and closes it again when done, so no explicit Open is needed
    ''' here.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasNCreditoByCodigoConsolidadoProfit(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_NOTACREDITO_SelectConsolidadoProfit"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        ' Renames the first two result sets so clients can address them as "HDR" and "LINE"
        ' instead of the default "Table" and "Table1". If the procedure returns fewer than two
        ' result sets, Tables(1) throws and the call fails as a SOAP fault.
        dset.Tables(0).TableName = "HDR"
        dset.Tables(1).TableName = "LINE"

        ' Fill has already closed the connection, so Close is a no-op here; Dispose releases it.
        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Same contract and HDR/LINE naming as GetTablasNCreditoByCodigoConsolidadoProfit, but it
    ''' reads through the 2K8 variant of the stored procedure, with identical parameter names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasNCreditoByCodigoConsolidadoProfit2K8(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_NOTACREDITO_SelectConsolidadoProfit2K8"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        dset.Tables(0).TableName = "HDR"
        dset.Tables(1).TableName = "LINE"

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Returns the pending credit-note headers with no filter. The result sets keep their default
    ''' names ("Table", "Table1", ...), so clients must address them by index or by those names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCHDRConsolidadoProfit() As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_NOTACREDITO_ConsolidadoProfit"
        command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Records the ERP document number for a payment identified by number, cash register and
    ''' opening. It returns "SUCCESSFULL" only when the procedure reports at least one affected row.
    ''' A procedure that suppresses row counts makes ExecuteNonQuery return -1, which yields
    ''' "UNSUCCESSFULL" even if data changed.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateCobroEnviadoASAPConsolidadoProfit(ByVal NumCobro As String,
                                                ByVal CodCaja As String,
                                                ByVal CodApertura As String,
                                                ByVal NumDocERP As String) As String

        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Try
            connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.CommandText = "NORVALOR_UpdateCobroEnviadoASAPConsolidadoProfit"
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@NumCobro", SqlDbType.NVarChar).Value = NumCobro
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            command.Parameters.Add("@NumDocERP", SqlDbType.NVarChar).Value = NumDocERP

            ' Unlike Fill, ExecuteNonQuery needs an open connection, so it is opened explicitly
            ' here.
            command.Connection.Open()

            If command.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Any error text comes back in the same string channel as the status, so callers must
            ' treat anything other than the two status literals as an error message.
            Return ex.Message
        Finally
            ' Finally runs after both Return statements and after the Catch, so the connection is
            ' released on every path.
            connection.Close()
            connection.Dispose()
        End Try
    End Function

#End Region

#Region "Sincronizacion Facturacion"


    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Facturas")>
    Public Function GetTablaCobrosByCodigoConsolidadoProfit(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_COBRO_SelectRowConsolidadoProfit"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        dset.Tables(0).TableName = "HDR"
        dset.Tables(1).TableName = "LINE"

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function


    ''' <summary>
    ''' Lists payment headers pending for the ERP. Table names are left at their defaults.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Facturas")>
    Public Function GetTablaCobrosHDRConsolidadoProfit() As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_COBRO_HDR_CONSOLIDADO_PROFIT"
        command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = command
        adapter.Fill(dset)


        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Invoice counterpart of UpdateCobroEnviadoASAPConsolidadoProfit. It has the same affected-row
    ''' rule and the same string results, and its keys are invoice number, cash register and
    ''' opening.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateFacturaEnviadoASAPConsolidadoProfit(ByVal NumFactura As String,
                                                ByVal CodCaja As String,
                                                ByVal CodApertura As String,
                                                ByVal NumDocERP As String) As String

        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Try
            connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.CommandText = "NORVALOR_UpdateFacturaEnviadoASAPConsolidadoProfit"
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            command.Parameters.Add("@NumDocERP", SqlDbType.NVarChar).Value = NumDocERP

            command.Connection.Open()

            If command.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally
            connection.Close()
            connection.Dispose()
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Fetches one invoice as HDR/LINE tables, keyed the same way as the credit-note and payment
    ''' lookups.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetTablasFacturasByCodigoConsolidadoProfit(ByVal NDocumento As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_FACTURA_SelectRowConsolidadoProfit"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NDocumento
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        dset.Tables(0).TableName = "HDR"
        dset.Tables(1).TableName = "LINE"

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

#Region "Nuevos Cabos Nota de Credito"

#Region "Cabio de GetCuentaBancoAll"

    ''' <summary>
    ''' Returns all bank accounts from the back office with no parameters. Result tables keep their
    ''' default names.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los bancos del POS")>
    Public Function GetCuentaBancoAll() As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_CUENTABANCO_SelectAll"
        command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

#End Region

#Region "Nuevo Metodo de Tarjetas"

    ''' <summary>
    ''' Returns all cards, with the same shape and handling as GetCuentaBancoAll.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las tarjetas del POS")>
    Public Function GetTarjetaAll() As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "sp_NORVALOR_TARJETA_SelectAll"
        command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

#End Region

#End Region

#Region "Mantenimiento de seriales Profit"

    ''' <summary>
    ''' Returns dispatch-check data for a single invoice. Tables are not renamed, so the first
    ''' result set is "Table".
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas cuyo despacho no han sido totalmente entregados")>
    Public Function GetFacturasCheckDespachoERP(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "NORVALOR_GET_FacturasCheckDespachoERP"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Marks a whole invoice as dispatched in the ERP and returns "SUCCESSFULL", "UNSUCCESSFULL" or
    ''' an exception message, based on the affected-row count.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los seriales de PROFIT con el POS")>
    Public Function UpdateFacturaDespachadaERP(ByVal NumFactura As String,
                                            ByVal CodCaja As String,
                                            ByVal CodApertura As String) As String

        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        ' The connection is opened before the Try, so a failure to connect escapes as a SOAP fault
        ' instead of being returned as text.
        command.Connection.Open()
        Try
            command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            command.CommandText = "NORVALOR_UPDATE_FACTURA_DESPACHADA_ERP"
            command.CommandType = CommandType.StoredProcedure
            command.ExecuteNonQuery()

            If command.ExecuteNonQuery() > 0 Then
                command.Connection.Close()
                command.Connection.Dispose()

                Return "SUCCESSFULL"
            Else
                command.Connection.Close()
                command.Connection.Dispose()

                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' On a failed execution the connection is released here, because this method has no
            ' Finally block.
            command.Connection.Close()
            command.Connection.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Expects table 0 to carry the columns NumFactura, CodCaja, CodApertura and NumLineas, and
    ''' issues one update per row over a single open connection. With no tables or no rows it
    ''' touches nothing and still returns "SUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actualiza un registro en factura line para indicar que ya ha sido despachado en el ERP")>
    Public Function UpdateArticulosDespachadoERP(ByVal Datos As DataSet) As String

        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                command.Connection = connection
                command.Connection.Open()
                ' Rows are not wrapped in a transaction. If row 2 of 3 fails, row 1 stays updated,
                ' the method returns row 2's error and row 3 is never attempted. Callers can
                ' therefore resend only the rows not yet applied.
                For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    Try
                        ' The same command object is reused across rows, so its parameters are
                        ' cleared first. Otherwise the second row would add a second set with the
                        ' same names.
                        command.Parameters.Clear()
                        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("NumFactura")
                        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CodCaja")
                        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("CodApertura")
                        ' NumLineas is sent as Int. A value that cannot convert fails on execution
                        ' and lands in the Catch below.
                        command.Parameters.Add("@NumLineas", SqlDbType.Int).Value = Datos.Tables(0).Rows(i)("NumLineas")

                        command.CommandText = "NORVALOR_UPDATE_ARTICULO_DESPACHADO_ERP"
                        command.CommandType = CommandType.StoredProcedure
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        connection.Close()
                        connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If
        ' Closing a connection that was never opened, which happens when the input is empty, does
        ' nothing.
        connection.Close()
        connection.Dispose()

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Lists invoices with dispatch still pending in the ERP, with no filter. Tables keep their
    ''' default names.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas cuyo despacho no han sido totalmente entregados")>
    Public Function GetFacturasPorEnviarDespachoERP() As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "NORVALOR_GET_FacturasPorDespacharERP"
        command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Returns the pending dispatch lines for one invoice. Callers can feed these lines to
    ''' ProfitIntegrarDespacho and then report each line through UpdateArticulosDespachadoERP.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con las facturas cuyo despacho no han sido totalmente entregados")>
    Public Function GetArticulosPorEnviarDespachoERP(ByVal NumFactura As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet

        Dim connection As New SqlConnection
        Dim command As New SqlCommand
        Dim cmdDetalles As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dset As New DataSet

        connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        command.Connection = connection
        command.CommandText = "NORVALOR_GET_ArticulosPorDespacharERP"
        command.CommandType = CommandType.StoredProcedure
        command.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
        command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        adapter.SelectCommand = command
        adapter.Fill(dset)

        command.Connection.Close()
        command.Connection.Dispose()

        Return dset
    End Function

    ''' <summary>
    ''' Posts a dispatch note to the ERP API and returns its response body as raw text. On failure
    ''' it returns either the error body sent by the server or an exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo LogErrorIntegrador de la tabla nota de credito")>
    Public Function ProfitIntegrarDespacho(jsonDespacho As String) As String
        Dim webClient As New System.Net.WebClient()
        ' UTF-8 governs both how the request body is encoded and how the response bytes are
        ' decoded into the returned string.
        webClient.Encoding = Text.Encoding.UTF8
        Dim result As String
        Dim parameters As New System.Collections.Generic.Dictionary(Of String, Object)()

        Try
            Dim myString As String
            Dim UrlApi As String = Globales.UrlAPIProfit
            Dim myUrl As String = UrlApi & "/NotaDespachoVenta"
            webClient.Headers.Add("Content-Type", "application/json")

            ' UploadString sends a POST by default. The single JSON object is wrapped in brackets,
            ' so an input like {"a":1} goes out as [{"a":1}], because the endpoint receives an
            ' array.
            myString = webClient.UploadString(myUrl, String.Format("[{0}]", jsonDespacho))
            Return myString
        Catch ewebException As System.Net.WebException
            ' An HTTP error status (for example a 400 carrying validation details) still has a
            ' response, whose body is read and returned so the caller sees the server's own
            ' explanation. Network failures without a response fall back to the exception message.
            If Not IsNothing(ewebException.Response) Then
                Using reader = New IO.StreamReader(ewebException.Response.GetResponseStream())
                    result = reader.ReadToEnd()
                End Using
            Else
                result = ewebException.Message
            End If
            Return result
        Catch ex As Exception
            result = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Stores the integrator's error text on a credit note identified by number, cash register and
    ''' opening. The result follows the same affected-row rule as the other Update methods.
    ''' </summary>
    <WebMethod(Description:="Actualiza el campo LogErrorIntegrador de la tabla nota de credito")>
    Public Function UpdateLogErrorIntegradorNC(ByVal NumNota As String,
                                                ByVal CodCaja As String,
                                                ByVal CodApertura As String,
                                                ByVal LogErrorIntegrador As String) As String

        Dim connection As New SqlConnection
        Try
            Dim command As New SqlCommand
            Dim adapter As New SqlDataAdapter
            Dim dset As New DataSet

            connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.Connection.Open()
            command.CommandText = "NORVALOR_NC_LogIntegrador"
            command.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            command.Parameters.Add("@LogErrorIntegrador", SqlDbType.NVarChar).Value = LogErrorIntegrador
            command.CommandType = CommandType.StoredProcedure

            If command.ExecuteNonQuery() > 0 Then

                command.Connection.Close()
                command.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                command.Connection.Close()
                command.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch
            ' A Catch without a variable still fills the VB Err object, so Err.Description carries
            ' the exception's message.
            Return Err.Description
        Finally
            ' This runs even after the Close and Dispose in the Try branches. Closing an already
            ' closed connection has no effect.
            connection.Close()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Downloads every serial from the ERP API as a raw JSON string, with no parsing. Errors,
    ''' including HTTP error statuses, come back as the exception message alone, so callers must
    ''' detect them by content.
    ''' </summary>
    <WebMethod(Description:="Obtiene todos los seriales de ERP Profit")>
    Public Function ProfitGetSerialesAll() As String
        Dim webClient As New System.Net.WebClient()
        webClient.Encoding = Text.Encoding.UTF8
        Dim result As String
        Dim parameters As New System.Collections.Generic.Dictionary(Of String, Object)()
        Try
            Dim varjson As String
            Dim json As Newtonsoft.Json.Linq.JObject
            Dim UrlApi As String = Globales.UrlAPIProfit
            Dim myUrl As String = UrlApi & "/Seriales"
            varjson = webClient.DownloadString(myUrl)
            Return varjson
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Obtiene todos los seriales de un almacen de ERP Profit")>
    Public Function ProfitGetSerialesByAlmacen(CodigoAlmacen As String) As String
        Dim webClient As New System.Net.WebClient()
        webClient.Encoding = Text.Encoding.UTF8
        Dim result As String
        Dim parameters As New System.Collections.Generic.Dictionary(Of String, Object)()
        Try
            Dim varjson As String
            Dim json As Newtonsoft.Json.Linq.JObject
            Dim UrlApi As String = Globales.UrlAPIProfit
            ' The warehouse code is URL-escaped, so "ALM 01" is sent as almacen=ALM%2001. A
            ' Nothing code becomes an empty string, giving "/Seriales?almacen=".
            Dim myUrl As String = UrlApi & "/Seriales?almacen=" & Uri.EscapeDataString(If(CodigoAlmacen, String.Empty))
            varjson = webClient.DownloadString(myUrl)
            Return varjson
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Inserts each ERP serial row into the store database through NorvalorInsertSerialLine.
    ''' </summary>
    <WebMethod(Description:="Sincroniza los seriales de PROFIT con el POS")>
    Public Function ProfitSincronizarSeriales(ByVal Datos As DataSet) As String

        ' Reads the columns serial, co_alma and co_art from table 0. Each value is trimmed, so
        ' padded codes from the ERP are stored without trailing spaces. Empty input returns
        ' "SUCCESSFULL" without opening a connection, and the first failing row stops the loop
        ' with earlier rows already inserted.
        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        If Datos.Tables.Count > 0 Then
            If Datos.Tables(0).Rows.Count > 0 Then
                connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                command.Connection = connection
                command.Connection.Open()
                For i As Integer = 0 To Datos.Tables(0).Rows.Count - 1 Step 1
                    Try
                        command.Parameters.Clear()
                        ' Only serial, warehouse and article come from the ERP rows. Codigo, Imei,
                        ' NombreUbicacion, NombreArticulo and OldSerial are sent empty, and every
                        ' serial is flagged available, serialized and without IMEI.
                        command.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = ""
                        command.Parameters.Add("@Imei", SqlDbType.NVarChar).Value = ""
                        ' A DBNull cell turns into an empty string through ToString, so a missing
                        ' serial is inserted as empty text rather than raising an error.
                        command.Parameters.Add("@Serial", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("serial").ToString.Trim
                        command.Parameters.Add("@Disponible", SqlDbType.Bit).Value = True
                        command.Parameters.Add("@NombreUbicacion", SqlDbType.NVarChar).Value = ""
                        command.Parameters.Add("@AlmacenUbicacion", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_alma").ToString.Trim
                        command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar).Value = Datos.Tables(0).Rows(i)("co_art").ToString.Trim
                        command.Parameters.Add("@NombreArticulo", SqlDbType.NVarChar).Value = ""
                        command.Parameters.Add("@Serializado", SqlDbType.Bit).Value = True
                        command.Parameters.Add("@HasImei", SqlDbType.Bit).Value = False
                        command.Parameters.Add("@OldSerial", SqlDbType.NVarChar).Value = ""
                        command.CommandText = "NorvalorInsertSerialLine"
                        command.CommandType = CommandType.StoredProcedure
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        connection.Close()
                        connection.Dispose()
                        Return ex.Message
                    End Try
                Next
            End If
        End If
        connection.Close()
        connection.Dispose()

        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Downloads all articles from the ERP API as raw JSON, with the same error-as-text contract as
    ''' ProfitGetSerialesAll.
    ''' </summary>
    <WebMethod(Description:="Obtiene todos los articulos de ERP Profit")>
    Public Function ProfitGetArticulosAll() As String
        Dim webClient As New System.Net.WebClient()
        webClient.Encoding = Text.Encoding.UTF8
        Dim result As String
        Dim parameters As New System.Collections.Generic.Dictionary(Of String, Object)()
        Try
            Dim varjson As String
            Dim json As Newtonsoft.Json.Linq.JObject
            Dim UrlApi As String = Globales.UrlAPIProfit
            Dim myUrl As String = UrlApi & "/Articulos"
            varjson = webClient.DownloadString(myUrl)
            Return varjson
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

#End Region

End Class
