Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.OracleClient
Imports System.Xml.Serialization
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Computes the new credit-note counter for a register and stores it. The caller passes the
    ''' current number, and the value saved is what IncDecFunc returns for it with "SUMA". That call
    ''' sits outside the Try, so if it throws, the exception reaches the caller as a fault rather
    ''' than as a returned message.
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo Notas de credito")>
    Public Function UpdateCorrelativoCajaNotaCredito(ByVal CodCaja As String, ByVal NumActualNC As String) As String
        Dim Result As String
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        NumActualNC = IncDecFunc(NumActualNC, "SUMA")

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateCorrelativoCajaNotaCredito"
            cm.CommandType = CommandType.StoredProcedure
            ' The register code is trimmed before binding. A Nothing CodCaja throws
            ' NullReferenceException here, inside the Try, so it comes back as the returned
            ' message.
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            cm.Parameters.Add("@NumActualNC", SqlDbType.NVarChar).Value = NumActualNC
            cm.Connection.Open()
            ' Success is decided only by the reported row count. Zero rows means no register
            ' matched the trimmed code, and the result is "UNSUCCESSFULL" rather than an error.
            If (cm.ExecuteNonQuery() > 0) Then
                Result = "SUCCESSFULL"
            Else
                Result = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Result = ex.Message
        Finally
            ' Finally runs on both the success and the failure path. Close is harmless when the
            ' connection never opened, for example when parameter setup threw.
            cn.Close()
            cn.Dispose()
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Advances two credit-note counters for a register in one procedure call. The fiscal number
    ''' goes through IncDecFunc outside any Try. The POS number is a dash-separated
    ''' "point-series-number" text. Its last part is passed through IncDecFunc, and when the result
    ''' exceeds 99999999 it restarts at "00000001" while the series part is passed through
    ''' IncDecFunc instead. The rebuilt text and its parts are then saved together with the manual
    ''' flag.
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo Notas de credito")>
    Public Function UpdateCorrelativoCajaNotaCreditoNew(ByVal CodCaja As String, ByVal NumActualNCPOS As String, ByVal NumActualNCFiscal As String, ByVal Manual As Boolean) As String
        Dim Result As String
        Dim NumSeriePos As String
        Dim NumNCpos As String

        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand

        'AUMENTA CORRELATIVO FISCAL NCREDITO
        NumActualNCFiscal = IncDecFunc(NumActualNCFiscal, "SUMA")
        'AUMENTA CORRELATIVO NCREDITO interno
        Try
            ' Split needs at least three dash-separated parts. Input such as "01-002" throws
            ' IndexOutOfRangeException, which is caught and returned as the message before any
            ' database work. Parts after the third are dropped when the text is rebuilt.
            Dim NumNCparts() As String = NumActualNCPOS.Split("-")
            Dim NumPTO = NumNCparts(0)
            NumSeriePos = NumNCparts(1)
            NumNCpos = NumNCparts(2) 'este es el correlativo de la nota de credito
            NumNCpos = IncDecFunc(NumNCpos, "SUMA")
            ' Worked case: for "01-002-99999999", if IncDecFunc yields a value above 99999999, the
            ' number becomes "00000001" and the series becomes IncDecFunc("002", "SUMA"). The "01"
            ' prefix is kept. CInt throws on non-numeric text, which the surrounding Try turns
            ' into the returned message.
            If CInt(NumNCpos) > 99999999 Then
                NumNCpos = "00000001"
                NumSeriePos = IncDecFunc(NumSeriePos, "SUMA")
            End If
            ' The rebuilt full number and its separate series and number parts are all sent below,
            ' so the procedure receives both forms consistently.
            NumActualNCPOS = NumPTO + "-" + NumSeriePos + "-" + NumNCpos
        Catch ex As Exception
            Return ex.Message
        End Try

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateCorrelativoCajaNotaCreditoNew"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            cm.Parameters.Add("@NumActualNCFiscal", SqlDbType.NVarChar).Value = NumActualNCFiscal
            cm.Parameters.Add("@NumSeriePos", SqlDbType.NVarChar).Value = NumSeriePos
            cm.Parameters.Add("@NumNCPos", SqlDbType.NVarChar).Value = NumNCpos
            cm.Parameters.Add("@NumActualNCPOS", SqlDbType.NVarChar).Value = NumActualNCPOS
            ' Manual is sent as a bit. Its effect on the stored row is decided by the procedure,
            ' not by this method.
            cm.Parameters.Add("@NCManual", SqlDbType.Bit).Value = Manual

            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                Result = "SUCCESSFULL"
            Else
                Result = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try
        Return Result

    End Function


    ''' <summary>
    ''' Same counter logic as UpdateCorrelativoCajaNotaCreditoNew, including the dash split and the
    ''' 99999999 rollover of the POS number. The second counter advanced is the non-fiscal
    ''' credit-note number, and the values go to the delivery-note-return procedure. The results are
    ''' the same: "SUCCESSFULL", "UNSUCCESSFULL", or the exception text.
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo factura")>
    Public Function UpdateCorrelativoCajaDevolucionNotaEntrega(ByVal CodCaja As String, ByVal NumActualNCPOS As String, ByVal NumNotaCreditoNF As String, ByVal Manual As Boolean) As String
        Dim Result As String
        Dim NumSeriePos As String
        Dim NumNCpos As String

        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand

        'AUMENTA CORRELATIVO FISCAL NCREDITO
        NumNotaCreditoNF = IncDecFunc(NumNotaCreditoNF, "SUMA")
        'AUMENTA CORRELATIVO NCREDITO interno
        Try
            ' Identical parsing rules to the fiscal variant: at least three dash-separated parts,
            ' a numeric third part, and extra parts discarded. A failure returns the message
            ' before the non-fiscal number is saved.
            Dim NumNCparts() As String = NumActualNCPOS.Split("-")
            Dim NumPTO = NumNCparts(0)
            NumSeriePos = NumNCparts(1)
            NumNCpos = NumNCparts(2) 'este es el correlativo de la nota de credito
            NumNCpos = IncDecFunc(NumNCpos, "SUMA")
            If CInt(NumNCpos) > 99999999 Then
                NumNCpos = "00000001"
                NumSeriePos = IncDecFunc(NumSeriePos, "SUMA")
            End If
            NumActualNCPOS = NumPTO + "-" + NumSeriePos + "-" + NumNCpos
        Catch ex As Exception
            Return ex.Message
        End Try


        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateCorrelativoCajaDevolucionNotaEntrega"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            cm.Parameters.Add("@NumNotaCreditoNF", SqlDbType.NVarChar).Value = NumNotaCreditoNF
            cm.Parameters.Add("@NumSeriePos", SqlDbType.NVarChar).Value = NumSeriePos
            cm.Parameters.Add("@NumNCPos", SqlDbType.NVarChar).Value = NumNCpos
            cm.Parameters.Add("@NumActualNCPOS", SqlDbType.NVarChar).Value = NumActualNCPOS
            cm.Parameters.Add("@NCManual", SqlDbType.Bit).Value = Manual

            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                Result = "SUCCESSFULL"
            Else
                Result = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Sends the invoice keys (number, opening, register, client) and the amount in local currency
    ''' and USD to the pending-amount update procedure for credit invoices. The amounts are passed
    ''' through unchanged, and how they alter the pending balance is decided by the procedure. The
    ''' result follows the row-count rule: "SUCCESSFULL" if any row was affected, "UNSUCCESSFULL"
    ''' otherwise, and the message on error.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function UpdateFacturaCreditoMontoPendiente(ByVal NumFactura As String, ByVal CodApertura As String, ByVal Caja As String, ByVal CodCliente As String, ByVal Monto As Decimal, ByVal MontoUSD As Decimal) As String
        Dim result As String

        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_FACTURAHDR_UPDATE_FACTURACREDITO_MONTOPENDIENTE_NC"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            cm.Parameters.Add("@Monto", SqlDbType.Decimal).Value = Monto
            cm.Parameters.Add("@MontoUSD", SqlDbType.Decimal).Value = MontoUSD


            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                result = "SUCCESSFULL"
            Else
                result = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Same shape as UpdateFacturaCreditoMontoPendiente, minus the amounts. It passes the four
    ''' invoice keys to the procedure that marks a credit invoice as voided and reports the outcome
    ''' through the same three-way string result.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function UpdateFacturaCreditoAnulada(ByVal NumFactura As String, ByVal CodApertura As String, ByVal Caja As String, ByVal CodCliente As String) As String
        Dim result As String
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_FACTURAHDR_UPDATE_FACTURACREDITO_ANULADA"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                result = "SUCCESSFULL"
            Else
                result = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try

        Return result

    End Function

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function Update_NCdevuelta(ByVal NumNota As String, ByVal CodApertura As String, ByVal Caja As String, ByVal CodCliente As String) As String
        Dim result As String
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet

        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "sp_NORVALOR_NCREDITOHDR_UPDATE_DEVUELTO"
            cm.CommandType = CommandType.StoredProcedure
            ' The parameter name must stay @NumFactura even though the value is a credit-note
            ' number.
            cm.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumNota
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
            cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                result = "SUCCESSFULL"
            Else
                result = "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Fills a DataSet with the credit notes a client can use as a payment method, through a single
    ''' parameterized procedure. Fill manages the connection. There is no Try, so database errors
    ''' reach the caller as a fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNCreditoFormaPago(ByVal CodCliente As String) As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "sp_NORVALOR_NOTACREDITO_FormaPago"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Parameterless read of the credit notes the procedure marks as pending to be sent. It follows
    ''' the same Fill pattern as GetNCreditoFormaPago and returns the procedure's result sets
    ''' unchanged.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetNotaCreditoparaEnviar() As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_NOTACREDITO_aenviar"
        cm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns the next advance-receipt number for a register exactly as the procedure gives it,
    ''' without passing it through IncDecFunc as the voucher correlative does. DBNull, meaning no
    ''' receipt yet, gives "AC-00000001". An empty result set makes Rows(0) throw, and there is no
    ''' Try.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Proximo Numero  de nota de entrega")>
    Public Function GetNextCorrelativoReciboAnticipoCliente(ByVal CodCaja As String) As String
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim dsAnticipo As DataSet = New DataSet
        Dim Correlativo As String

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_POSGetNextAnticipoCliente"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        da.SelectCommand = cm
        da.Fill(dsAnticipo)

        If IsDBNull(dsAnticipo.Tables(0).Rows(0).Item(0)) Then
            Correlativo = "AC-00000001"
        Else
            ' Item(0) is an Object assigned to a String, converted implicitly at run time. A
            ' numeric value from the procedure therefore arrives as its text form.
            Correlativo = dsAnticipo.Tables(0).Rows(0).Item(0)
        End If

        Return Correlativo

    End Function


    ''' <summary>
    ''' Stores the register's advance-receipt counter as the value IncDecFunc returns for the given
    ''' number with "SUMA". That transformation happens before the Try, so its exceptions become
    ''' faults. Database errors are returned as the message, and zero affected rows gives
    ''' "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actualiza correlativo de Anticipo Cliente por caja")>
    Public Function UpdateCorrelativoAnticipoCliente(ByVal Correlativo As String, ByVal CodCaja As String) As String
        Dim Result As String
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Correlativo = IncDecFunc(Correlativo, "SUMA")
        Try
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn
            cm.CommandText = "NORVALOR_UpdateCorrelativoCajaAnticipoCliente"
            cm.CommandType = CommandType.StoredProcedure
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja.Trim
            cm.Parameters.Add("@Correlativo", SqlDbType.NVarChar).Value = Correlativo
            cm.Connection.Open()
            If (cm.ExecuteNonQuery() > 0) Then
                Result = "SUCCESSFULL"
            Else
                Result = "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Result = ex.Message
        Finally
            cn.Close()
            cn.Dispose()
        End Try
        Return Result


    End Function

    ''' <summary>
    ''' Reads one advance receipt identified by document number, register and opening together. All
    ''' three must match what the procedure filters on, or the returned table is empty.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de la tabla NORVALOR_ANTICIPOCLIENTE")>
    Public Function GetAnticipoClienteRecibo(ByVal NumDoc As String, ByVal CodCaja As String, ByVal CodApertura As String) As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_ANTICIPOCLIENTE_SelectRow"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@NroDoc", SqlDbType.NVarChar).Value = NumDoc
        cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Lists a client's advance receipts through the per-client procedure, with the same
    ''' Fill-managed connection and no Try.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con recibos de anticipo de un cliente")>
    Public Function GetAnticipoClienteRecibo_PorCliente(ByVal CodCliente As String) As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_ANTICIPOCLIENTE_porCliente"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Parameterless variant that returns every client's advance receipts from the select-all
    ''' procedure.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con recibos de anticipo de un cliente")>
    Public Function GetAnticipoClienteRecibo_ALL() As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim cm2 As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_ANTICIPOCLIENTE_Select_AnticiposClienteALL"
        cm.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Inserts one advance receipt from row 0 of the first table in the DataSet. The connection is
    ''' opened before the parameters are built, and there is no transaction because only one insert
    ''' runs. Unlike the other update methods, failures are rethrown rather than returned, so a
    ''' caller sees either "SUCCESSFULL" or a fault.
    ''' </summary>
    <WebMethod(Description:="CREA REGISTRO EN TABLA NORVALOR_ANTICIPOCLIENTE")>
    Public Function CreateAnticipoCliente(ByVal datos As DataSet) As String
        Dim cn As SqlConnection = New SqlConnection
        Try
            Dim cm As SqlCommand = New SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cm.Connection = cn

            cm.Connection.Open()
            cm.Parameters.Add("@NumDoc", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cm.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cm.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            cm.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cm.Parameters.Add("@NomVendedorPOS", SqlDbType.NVarChar)
            cm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cm.Parameters.Add("@SaldoAnterior", SqlDbType.Decimal)
            cm.Parameters.Add("@SaldoAnteriorUSD", SqlDbType.Decimal)
            cm.Parameters.Add("@Monto", SqlDbType.Decimal)
            cm.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
            cm.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            cm.Parameters.Add("@Fecha", SqlDbType.Date)
            cm.Parameters.Add("@Hora", SqlDbType.Time)
            cm.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cm.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cm.Parameters.Add("@TasaCOP", SqlDbType.Decimal)

            ' DataSet column names differ from parameter names in places: "NroDoc" feeds @NumDoc
            ' and "NombreVendedorPOS" feeds @NomVendedorPOS. A client building the row must use
            ' the column names on the right-hand side.
            cm.Parameters("@NumDoc").Value = datos.Tables(0).Rows(0).Item("NroDoc")
            cm.Parameters("@CodCliente").Value = datos.Tables(0).Rows(0).Item("CodCliente")
            cm.Parameters("@NomCliente").Value = datos.Tables(0).Rows(0).Item("NomCliente")
            cm.Parameters("@Telefono").Value = datos.Tables(0).Rows(0).Item("Telefono")
            cm.Parameters("@Direccion").Value = datos.Tables(0).Rows(0).Item("Direccion")
            cm.Parameters("@CodApertura").Value = datos.Tables(0).Rows(0).Item("CodApertura")
            cm.Parameters("@CodCaja").Value = datos.Tables(0).Rows(0).Item("CodCaja")
            cm.Parameters("@NomVendedorPOS").Value = datos.Tables(0).Rows(0).Item("NombreVendedorPOS")
            cm.Parameters("@CodigoVendedorPOS").Value = datos.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cm.Parameters("@SaldoAnterior").Value = datos.Tables(0).Rows(0).Item("SaldoAnterior")
            cm.Parameters("@SaldoAnteriorUSD").Value = datos.Tables(0).Rows(0).Item("SaldoAnteriorUSD")
            cm.Parameters("@Monto").Value = datos.Tables(0).Rows(0).Item("Monto")
            cm.Parameters("@MontoUSD").Value = datos.Tables(0).Rows(0).Item("MontoUSD")
            cm.Parameters("@Comentario").Value = datos.Tables(0).Rows(0).Item("Comentario")
            ' The date and time are stamped from the server clock. Any date or time columns in the
            ' incoming row are not read.
            cm.Parameters("@Fecha").Value = DateTime.Today
            cm.Parameters("@Hora").Value = DateTime.Now.TimeOfDay
            cm.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0).Item("TasaUSD")
            cm.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0).Item("TasaEUR")
            cm.Parameters("@TasaCOP").Value = datos.Tables(0).Rows(0).Item("TasaCOP")
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "NORVALOR_INSERTAR_ANTICIPOCLIENTE"
            cm.ExecuteNonQuery()
            cm.Connection.Close()
            cm.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' The new exception carries only the text of Err.Description. Callers receive it as a
            ' SOAP fault, without the original exception type or stack trace.
            Throw New Exception(Err.Description)
        Finally
            ' Finally disposes the connection on both paths. On success it was already disposed
            ' above, and a second Dispose on a SqlConnection has no further effect.
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Despite the description, this only reads: it fills a DataSet with a client's credit balance
    ''' from one procedure and writes nothing. Errors surface as faults because there is no Try.
    ''' </summary>
    <WebMethod(Description:="Actualiza Saldo a favor del cliente")>
    Public Function GetSaldoAFavorCliente(ByVal CodCliente As String) As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "SelectSaldoAFavorCliente"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function

    ''' <summary>
    ''' Returns the movements behind a client's credit balance, using the same single-parameter Fill
    ''' pattern as GetSaldoAFavorCliente.
    ''' </summary>
    <WebMethod(Description:="Consulta los movimientos que afectaron el saldo a favor de un cliente")>
    Public Function GetSaldoAFavorCliente_EstadoCuenta(ByVal CodCliente As String) As DataSet
        Dim cn As SqlConnection = New SqlConnection
        Dim cm As SqlCommand = New SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet


        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cm.Connection = cn
        cm.CommandText = "NORVALOR_Select_EstadoCuenta_SaldoAFavorCliente"
        cm.CommandType = CommandType.StoredProcedure
        cm.Parameters.Add("@CodCliente", SqlDbType.NVarChar).Value = CodCliente

        da.SelectCommand = cm
        da.Fill(ds)
        cm.Connection.Close()
        cm.Connection.Dispose()
        Return ds

    End Function

End Class
