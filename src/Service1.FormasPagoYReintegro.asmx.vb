Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.EnterpriseServices
Imports System.Web

Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Imports WSPOS.Cadena
Imports WSPOS.Conexion
Imports WSPOS.Correo
Imports WSPOS.CryptorEngine
Imports WSPOS.clsHTML
Imports WSPOS.NumberConvert
Imports System.Web.Script.Serialization.JavaScriptSerializer
Imports Newtonsoft.Json.Formatting
Imports System.Xml.Serialization
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.SqlClient.SqlException
Imports System.Data.SqlClient.SqlParameterCollection

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Procedimientos Almacenados Maestro de Formas de Pago"

    '************************************************************************************************************
    ' NORVALOR_UpdateFacturaCobrada: Actualiza status de la factura.
    '************************************************************************************************************
    <WebMethod(Description:="Actualiza stautus de la factura a credito")>
    Public Function UpdateFacturaCobrada(ByVal Caja As String, ByVal Cliente As String, ByVal Cobro As String, ByVal Factura As String, ByVal Monto As Decimal, ByVal Cobrada As Boolean, ByVal FechaPago As Date, ByVal MontoUSD As Decimal) As String

        ' Each call builds its own connection and command, so no connection state is shared
        ' between web method invocations; the connection string comes from the shared
        ' NORVALOR_BACKOFICE_ConnectionString member of Service1.
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Try


            ' Opening happens only after all parameters are bound; any failure from here on,
            ' including connection or procedure errors, is caught and returned as text instead of
            ' raising a SOAP fault.
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_UpdateFacturaCobrada"
            cmd.CommandType = CommandType.StoredProcedure
            ' String parameters are declared NVarChar without a size, so ADO.NET infers the length
            ' from each value; the names must match the stored procedure's parameter names
            ' exactly.
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = Factura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = Cliente
            cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = Cobro
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
            cmd.Parameters.Add("@Cobrada", SqlDbType.Bit).Value = Cobrada
            ' The modification date is always the server's current date, with no time part because
            ' the parameter is typed Date.
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
            cmd.Parameters.Add("@MontoUSD", SqlDbType.Decimal).Value = MontoUSD
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the affected row count, so "SUCCESSFULL" means at least one
            ' row changed; if the procedure suppresses row counts ADO.NET reports -1 and the
            ' result is "UNSUCCESSFULL" even when the update ran.
            Dim i As Integer = cmd.ExecuteNonQuery
            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Callers get one of three outcomes in the same string: "SUCCESSFULL",
            ' "UNSUCCESSFULL", or the exception message, so they must compare against the exact
            ' success literal rather than test for non-empty text.
            Return ex.Message
        Finally
            ' Disposing in Finally closes the connection on every path, including the early
            ' returns inside Try.
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the next code for the payment-method master as a string; the procedure must return
    ''' at least one row, because the first cell is read directly and there is no Try block, so an
    ''' empty result surfaces to the caller as an exception.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de formas de pago")>
    Public Function GetNextFormasPagoNumber() As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim adpt As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POSGetNextFormaPagoNumber"
        cmd.CommandType = CommandType.StoredProcedure

        adpt.SelectCommand = cmd
        adpt.Fill(ds)


        ' A NULL first cell from the procedure starts the sequence at the fixed six-digit
        ' "000001".
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            GetNextFormasPagoNumber = "000001"
        Else
            ' Otherwise the existing value is passed to IncDecFunc with the "SUMA" mode and that
            ' function's result becomes the returned code.
            GetNextFormasPagoNumber = IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
        End If
        Return GetNextFormasPagoNumber
    End Function

    ''' <summary>
    ''' Creates or updates a payment method in one call, delegating the insert-or-update decision to
    ''' the stored procedure; the ERP-related fields (bank, card, bank account, ERP cash register
    ''' and ERP payment method) exist only here, not in the refund variant.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una Forma de pago")>
    Public Function CreateUpdateCondicionPago(ByVal CodFPago As String, ByVal Descripcion As String, ByVal TipoFPago As String, ByVal CuentaSAP As String, ByVal PorcRetISLR As Decimal, ByVal PorcDebBanc As Decimal, ByVal Activo As Boolean, ByVal CodCtaSAP As String, ByVal TarjetaCredito As String, ByVal IdFPagoSAP As String, ByVal CodigoBanco As String, ByVal CodigoTarjeta As String, ByVal CodigoCuentaBancaria As String, ByVal CodigoCajaERP As String, ByVal FormaPagoERP As String) As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' Every argument is forwarded unchanged, so any validation of codes, percentages or
            ' the active flag happens inside the procedure.
            cmd.CommandText = "sp_NORVALOR_FORMAPAGO_InsertOrUpdateFormaPago"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cmd.Parameters.Add("@TipoFPago", SqlDbType.NVarChar).Value = TipoFPago
            cmd.Parameters.Add("@CuentaSAP", SqlDbType.NVarChar).Value = CuentaSAP
            cmd.Parameters.Add("@PorcRetISLR", SqlDbType.Decimal).Value = PorcRetISLR
            cmd.Parameters.Add("@PorcDebBanc", SqlDbType.Decimal).Value = PorcDebBanc
            cmd.Parameters.Add("@Activo", SqlDbType.Bit).Value = Activo
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar).Value = CodCtaSAP
            cmd.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = TarjetaCredito
            cmd.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = IdFPagoSAP
            cmd.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar).Value = CodigoBanco
            cmd.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar).Value = CodigoTarjeta
            cmd.Parameters.Add("@CodigoCuentaBancaria", SqlDbType.NVarChar).Value = CodigoCuentaBancaria
            cmd.Parameters.Add("@CodigoCajaERP", SqlDbType.NVarChar).Value = CodigoCajaERP
            cmd.Parameters.Add("@FormaPagoERP", SqlDbType.NVarChar).Value = FormaPagoERP

            cmd.Connection.Open()

            ' Success again depends on a positive affected row count, so an upsert that changes
            ' nothing reports "UNSUCCESSFULL".
            Dim i As Integer = cmd.ExecuteNonQuery
            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes a payment method by its code and reports the outcome with the same three-way string
    ''' convention as the update methods.
    ''' </summary>
    <WebMethod(Description:="Elimina una forma de pago")>
    Public Function DeleteFormaPago(ByVal CodFPago As String) As String
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "sp_NORVALOR_FORMAPAGO_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago
            cmd.Connection.Open()

            ' A zero count means no row matched the given code; both branches clear parameters and
            ' close the connection before returning, and the Finally block disposes it again,
            ' which SqlConnection permits.
            Dim i As Integer = cmd.ExecuteNonQuery
            If i > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Failures such as a constraint preventing deletion come back as the exception message
            ' rather than "UNSUCCESSFULL".
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function
#End Region

#Region "Procedimientos Formas de Pago Retorno"
    ''' <summary>
    ''' Returns every payment method as a DataSet; SqlDataAdapter.Fill opens the closed connection
    ''' itself and closes it afterwards, which is why no explicit Open appears.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago")>
    Public Function GetFormaPagoAll() As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_FORMAPAGO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure


        da.SelectCommand = cmd
        ' Whatever result sets the procedure returns become tables in the DataSet under default
        ' names, and no exception handling wraps this call.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Looks up a single payment method by code; an unknown code yields a table with no rows rather
    ''' than an error, as long as the procedure still returns its result set.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Forma de pago, Recibe como Parametro Id. de forma pago")>
    Public Function GetFormaPagoSelect(ByVal CodFPago As String) As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_FORMAPAGO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago

        da.SelectCommand = cmd
        ' Fill opens and closes the connection around the query; the explicit Close and Dispose
        ' below release it afterwards.
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the payment methods tied to one cash register code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago por caja")>
    Public Function GetFormaPagoPorCaja(ByVal CodCaja As String) As DataSet

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' The parameter can be bound before the connection and command text are set, because the
        ' parameter collection belongs to the command and is only sent at execution.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_FORMAPAGO_PorCaja"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function
#End Region

#Region "Procedimientos Almacenados Maestro de Formas de Reintegro"
    ''' <summary>
    ''' Computes the next code for the refund-method master in the same way as
    ''' GetNextFormasPagoNumber, but from its own procedure, so the two sequences are independent.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero del maestro de formas de pago")>
    Public Function GetNextFormasReintegroNumber() As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim adpt As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POSGetNextFormaReintegroNumber"
        cmd.CommandType = CommandType.StoredProcedure

        adpt.SelectCommand = cmd
        adpt.Fill(ds)


        ' A NULL first cell starts the refund sequence at "000001"; an empty row set raises an
        ' exception because Rows(0) is read directly.
        If IsDBNull(ds.Tables(0).Rows(0).Item(0)) Then
            GetNextFormasReintegroNumber = "000001"
        Else
            ' A non-null value goes through IncDecFunc with "SUMA" and that result is what the
            ' caller receives.
            GetNextFormasReintegroNumber = IncDecFunc(ds.Tables(0).Rows(0).Item(0), "SUMA")
        End If
        Return GetNextFormasReintegroNumber
    End Function

    ''' <summary>
    ''' Creates or updates a refund method; it takes the first ten fields of the payment-method
    ''' upsert and has no ERP or bank fields.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza una Forma de pago")>
    Public Function CreateUpdateFormaReintegro(ByVal CodFPago As String, ByVal Descripcion As String, ByVal TipoFPago As String, ByVal CuentaSAP As String, ByVal PorcRetISLR As Decimal, ByVal PorcDebBanc As Decimal, ByVal Activo As Boolean, ByVal CodCtaSAP As String, ByVal TarjetaCredito As String, ByVal IdFPagoSAP As String) As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' The upsert logic lives in this procedure; the result string depends only on whether
            ' it reports affected rows.
            cmd.CommandText = "sp_NORVALOR_FORMAREINTEGRO_InsertOrUpdateFormaReintegro"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar).Value = Descripcion
            cmd.Parameters.Add("@TipoFPago", SqlDbType.NVarChar).Value = TipoFPago
            cmd.Parameters.Add("@CuentaSAP", SqlDbType.NVarChar).Value = CuentaSAP
            cmd.Parameters.Add("@PorcRetISLR", SqlDbType.Decimal).Value = PorcRetISLR
            cmd.Parameters.Add("@PorcDebBanc", SqlDbType.Decimal).Value = PorcDebBanc
            cmd.Parameters.Add("@Activo", SqlDbType.Bit).Value = Activo
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar).Value = CodCtaSAP
            cmd.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar).Value = TarjetaCredito
            cmd.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar).Value = IdFPagoSAP
            cmd.Connection.Open()

            Dim i As Integer = cmd.ExecuteNonQuery
            If i > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes a refund method by its code, following the same result convention as
    ''' DeleteFormaPago.
    ''' </summary>
    <WebMethod(Description:="Elimina una forma de pago")>
    Public Function DeleteFormaReintegro(ByVal CodFPago As String) As String
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Try

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "sp_NORVALOR_FORMAREINTEGRO_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago
            cmd.Connection.Open()

            ' On both branches the connection is closed and disposed before returning, and Finally
            ' disposes it once more.
            Dim i As Integer = cmd.ExecuteNonQuery
            If i > 0 Then
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                cmd.Parameters.Clear()
                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try
    End Function
#End Region

#Region "Procedimientos Formas de Pago Reintegro"
    ''' <summary>
    ''' Returns all refund methods; Fill manages opening and closing the connection.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago")>
    Public Function GetFormaReintegroAll() As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_FORMAREINTEGRO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure


        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns one refund method by code; a missing code produces an empty table rather than an
    ''' error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Forma de pago, Recibe como Parametro Id. de forma pago")>
    Public Function GetFormaReintegroSelect(ByVal CodFPago As String) As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_FORMAREINTEGRO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar).Value = CodFPago

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the refund methods assigned to one cash register code.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las formas de pago por caja")>
    Public Function GetFormaReintegroPorCaja(ByVal CodCaja As String) As DataSet

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Binding the parameter before the connection is assigned works because parameters are
        ' only sent when Fill executes the command.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_FORMAREINTEGRO_PorCaja"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()


        Return ds
    End Function
#End Region

#Region "Procedimientos Maestro Banco"
    ''' <summary>
    ''' Returns every bank in the bank master as a DataSet, with table names left as the defaults.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con las banco del POS")>
    Public Function GetBancoAll() As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_BANCO_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure


        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
#End Region

#Region "Sistema de Cobros y Recibos "

    ''' <summary>
    ''' Loads the dollar-denomination lines for one collection number.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la tabla cobros denominacion us")>
    Public Function GetTablasCobrosDenominacionUsByCodigo(ByVal NCobro As String) As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim cmdx As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_CobrosdenominacionUs_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NCobro", SqlDbType.NVarChar).Value = NCobro

        da.SelectCommand = cmd
        ' Fill runs the procedure and creates one DataTable per result set it returns.
        da.Fill(ds)

        ' Renaming the first table to "LINE" lets callers find it by name; the procedure must
        ' return at least one result set or this indexing throws.
        ds.Tables(0).TableName = "LINE"
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds

    End Function


    ''' <summary>
    ''' Loads a collection document by its number as a header table and a lines table.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas las Tabla de Facturas")>
    Public Function GetTablaCobrosByCodigo(ByVal NDocumento As String) As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim cmdx As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBRO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NroCobro", SqlDbType.NVarChar).Value = NDocumento

        da.SelectCommand = cmd
        ' The procedure is expected to return two result sets: the header first, then the lines.
        da.Fill(ds)

        ' The names "HDR" and "LINE" are what callers use to locate the tables; with fewer than
        ' two result sets Tables(1) throws and the exception reaches the caller uncaught.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the next collection number as text, computed here as one more than the value the
    ''' procedure reports.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los datos de la Serie SAP ")>
    Public Function GetNextNumCobro() As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim adpt As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_GetNextNumCobro"
        cmd.CommandType = CommandType.StoredProcedure
        adpt.SelectCommand = cmd
        adpt.Fill(ds)
        ' Each guard falls back to 1, so a missing result set, an empty table or a non-numeric
        ' value all start the numbering at 1.
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' IsNumeric returns False for DBNull, so a NULL maximum also lands on the fallback
                ' branch.
                If IsNumeric(ds.Tables(0).Rows(0).Item(0)) Then
                    ' The value is converted to Decimal, incremented, and implicitly converted
                    ' back to a string by the return type; for example a stored 41 returns "42".
                    Return CDec(ds.Tables(0).Rows(0).Item(0)) + 1
                Else
                    ' The Integer 1 is converted implicitly to the string "1", without the zero
                    ' padding used by the payment and refund codes.
                    Return 1
                End If
            Else
                Return 1
            End If
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Marks a credit note as applied for the given cash register and opening code.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateNCreditoAplicado(ByVal NumNota As String, ByVal CodCaja As String, ByVal CodApertura As String) As String

        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Try


            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_UPDATE_NCREDITOHDR_Aplicado"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NumNota
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura


            cmd.Connection.Open()

            ' The affected row count is ignored here, unlike the other update methods.
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            ' "SUCCESSFULL" is returned whenever the procedure runs without an exception, even if
            ' no credit note matched.
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads a collection receipt by receipt number and cash register code as a header table and a
    ''' lines table.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Recibo de Cobro")>
    Public Function GetTablasReciboCobroByCodigo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim cn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
        Dim cmdx As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand

        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_RECIBOCOBRO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@NumRecibo", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cmd
        ' The receipt is identified by the pair of receipt number and cash register, so the same
        ' number under another register is a different record.
        da.Fill(ds)

        ' The procedure must return two result sets, header then lines, so that both renames
        ' succeed; callers rely on the names "HDR" and "LINE".
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

#End Region

End Class
