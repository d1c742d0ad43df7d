' Two web methods on the partial class Service1 each write closing data to the back-office
' database through one stored procedure. Each opens its own connection from
' Globales.NORVALOR_BACKOFICE_ConnectionString, fills a stored-procedure command with typed
' parameters, runs it once and reads no results. NORVALORCierreDeCaja copies every value from the
' first row of a caller-supplied DataTable into sp_NORVALOR_CIERRE_Insert.
' UpdateTransaccionesCorteZ passes six scalar arguments to NORVALOR_UpdateTransaccionesCorteZ.
' Neither method throws to the caller: each returns the literal "SUCCESSFULL" on success and an
' error message string otherwise, so clients must compare the returned text.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.Script.Services
Imports System.EnterpriseServices
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data
Imports Newtonsoft.Json.Linq

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Reads only Datos.Rows(0), and any further rows are ignored. If the table has no rows,
    ''' Rows(0) throws, and a column name absent from the table makes Item throw. Both cases land in
    ''' the Catch, so the exception text comes back as the return value and the procedure is never
    ''' called. Every column listed below must exist in the table the client sends.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function NORVALORCierreDeCaja(ByVal Datos As DataTable) As String

        ' Declared outside the Try so that the Finally block can still reach and close the
        ' connection when building parameters or executing fails.
        Dim conNORVALORBackOffice As New SqlConnection

        Dim CMDKLKBackOffice As New SqlCommand


        Try

            ' Only the connection string is set here. The physical connection is not opened until
            ' just before execution, so a bad column in Datos never opens a connection at all.
            conNORVALORBackOffice.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            CMDKLKBackOffice.Connection = conNORVALORBackOffice
            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so the order
            ' of these Add calls does not matter. Each name must match a parameter of
            ' sp_NORVALOR_CIERRE_Insert, and the procedure must accept every one added here.
            With CMDKLKBackOffice
                .CommandText = "sp_NORVALOR_CIERRE_Insert"
                .CommandType = Data.CommandType.StoredProcedure
                ' Values are assigned as raw cell objects, and conversion to the declared
                ' SqlDbType happens when the command executes. A cell that cannot convert to a
                ' date or decimal therefore fails at ExecuteNonQuery, not here, and a DBNull cell
                ' is sent as SQL NULL.
                .Parameters.Add("@FechaCierre", SqlDbType.Date).Value = Datos.Rows(0).Item("FechaCierre")
                ' @NroCierre is filled from the CodApertura column, the same column later sent as
                ' @CodApertura, so both procedure parameters receive an identical value.
                .Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("CodApertura")
                .Parameters.Add("@Facturas", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("Facturas")
                .Parameters.Add("@Notas", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("Notas")
                ' This first group runs from Efectivo to Total, and each parameter takes the
                ' column of the same name; the two groups below repeat it. Adding a payment field
                ' consistently means adding it to all three groups, as columns in Datos and as
                ' parameters of the procedure.
                .Parameters.Add("@Efectivo", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Efectivo")
                .Parameters.Add("@Cheque", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Cheque")
                .Parameters.Add("@Debito", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Debito")
                .Parameters.Add("@Credito", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Credito")
                .Parameters.Add("@TALim", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TALim")
                .Parameters.Add("@TiAlim", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TiAlim")
                .Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Transferencia")
                .Parameters.Add("@dolares", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Dolares")
                .Parameters.Add("@transferenciaUSD", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaUSD")
                .Parameters.Add("@tarjetaUSD", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaUSD")
                .Parameters.Add("@euros", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Euros")
                .Parameters.Add("@transferenciaEuros", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaEuros")
                .Parameters.Add("@tarjetaEuros", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaEuros")
                .Parameters.Add("@Pesos", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Pesos")
                .Parameters.Add("@transferenciaPesos", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaPesos")
                .Parameters.Add("@tarjetaPesos", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaPesos")
                .Parameters.Add("@NC", SqlDbType.Decimal).Value = Datos.Rows(0).Item("NC")
                .Parameters.Add("@Egresos", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Egresos")
                .Parameters.Add("@Retenciones", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Retenciones")
                .Parameters.Add("@Total", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Total")

                ' Same field list as the group above, with suffix 1 on both the parameter name and
                ' the source column. For example, @Cheque1 reads column Cheque1.
                .Parameters.Add("@Efectivo1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Efectivo1")
                .Parameters.Add("@Cheque1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Cheque1")
                .Parameters.Add("@Debito1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Debito1")
                .Parameters.Add("@Credito1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Credito1")
                .Parameters.Add("@TALim1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TALim1")
                .Parameters.Add("@TiAlim1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TiAlim1")
                .Parameters.Add("@Transferencia1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Transferencia1")
                .Parameters.Add("@dolares1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Dolares1")
                .Parameters.Add("@transferenciaUSD1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaUSD1")
                .Parameters.Add("@tarjetaUSD1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaUSD1")
                .Parameters.Add("@euros1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Euros1")
                .Parameters.Add("@transferenciaEuros1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaEuros1")
                .Parameters.Add("@tarjetaEuros1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaEuros1")
                .Parameters.Add("@Pesos1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Pesos1")
                .Parameters.Add("@transferenciaPesos1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaPesos1")
                .Parameters.Add("@tarjetaPesos1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaPesos1")
                .Parameters.Add("@NC1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("NC1")
                .Parameters.Add("@Egresos1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Egresos1")
                .Parameters.Add("@Retenciones1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Retenciones1")
                .Parameters.Add("@Total1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Total1")

                ' Third copy of the field list, with suffix 2. The Vuelto, Sobrante, PaseaBoveda,
                ' Merchant, MegaSoft, PagoMovil, Anticipos, FacturaCredito and Reintegros fields
                ' further down follow the same triple pattern.
                .Parameters.Add("@Efectivo2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Efectivo2")
                .Parameters.Add("@Cheque2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Cheque2")
                .Parameters.Add("@Debito2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Debito2")
                .Parameters.Add("@Credito2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Credito2")
                .Parameters.Add("@TALim2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TALim2")
                .Parameters.Add("@TiAlim2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TiAlim2")
                .Parameters.Add("@Transferencia2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Transferencia2")
                .Parameters.Add("@dolares2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Dolares2")
                .Parameters.Add("@transferenciaUSD2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaUSD2")
                .Parameters.Add("@tarjetaUSD2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaUSD2")
                .Parameters.Add("@euros2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Euros2")
                .Parameters.Add("@transferenciaEuros2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaEuros2")
                .Parameters.Add("@tarjetaEuros2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaEuros2")
                .Parameters.Add("@Pesos2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Pesos2")
                .Parameters.Add("@transferenciaPesos2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TransferenciaPesos2")
                .Parameters.Add("@tarjetaPesos2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TarjetaPesos2")
                .Parameters.Add("@NC2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("NC2")
                .Parameters.Add("@Egresos2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Egresos2")
                .Parameters.Add("@Retenciones2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Retenciones2")
                .Parameters.Add("@Total2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Total2")

                ' The remaining parameters mix single values with base, 1 and 2 triples. IGTF,
                ' FondoDeCaja, FacturasCredito, TotalFacturaContado, VueltoMerchant,
                ' VueltoPagoMovil, VueltoTransferencia, VueltoTransferenciaOM and TasaDeCambio
                ' occur only once.
                .Parameters.Add("@TotalCierre", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalCierre")
                ' Comentario, CodCaja, NCorteZ, CodApertura and CodVendedorPOS are sent as
                ' NVarChar without an explicit size, so the length is taken from the string value
                ' supplied.
                .Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("Comentario")
                .Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("CodCaja")
                .Parameters.Add("@NcorteZ", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("NCorteZ")
                .Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("CodApertura")
                .Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = Datos.Rows(0).Item("CodVendedorPOS")
                .Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoNotaCredito")
                .Parameters.Add("@TotalPagoNotaCredito1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoNotaCredito1")
                .Parameters.Add("@TotalPagoNotaCredito2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoNotaCredito2")
                .Parameters.Add("@VueltoEfectivo", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivo")
                .Parameters.Add("@VueltoEfectivo1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivo1")
                .Parameters.Add("@VueltoEfectivo2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivo2")
                .Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoUSD")
                .Parameters.Add("@VueltoEfectivoUSD1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoUSD1")
                .Parameters.Add("@VueltoEfectivoUSD2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoUSD2")
                .Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoEUR")
                .Parameters.Add("@VueltoEfectivoEUR1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoEUR1")
                .Parameters.Add("@VueltoEfectivoEUR2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoEUR2")
                .Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoCOP")
                .Parameters.Add("@VueltoEfectivoCOP1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoCOP1")
                .Parameters.Add("@VueltoEfectivoCOP2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoEfectivoCOP2")
                .Parameters.Add("@VueltoOFP", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoOFP")
                ' The column is looked up as "vueltoOFP1" in lower camel case. DataTable column
                ' lookup falls back to a case-insensitive match when no exact match exists, so a
                ' VueltoOFP1 column still resolves, unless the table also holds another column
                ' differing only in case.
                .Parameters.Add("@VueltoOFP1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("vueltoOFP1")
                .Parameters.Add("@VueltoOFP2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoOFP2")
                .Parameters.Add("@Sobrante", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Sobrante")
                .Parameters.Add("@Sobrante1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Sobrante1")
                .Parameters.Add("@Sobrante2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("Sobrante2")
                .Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = Datos.Rows(0).Item("PaseaBoveda")
                .Parameters.Add("@PaseaBoveda1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("PaseaBoveda1")
                .Parameters.Add("@PaseaBoveda2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("PaseaBoveda2")
                .Parameters.Add("@IGTF", SqlDbType.Decimal).Value = Datos.Rows(0).Item("IGTF")
                .Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMerchant")
                .Parameters.Add("@TotalMerchant1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMerchant1")
                .Parameters.Add("@TotalMerchant2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMerchant2")
                .Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMegaSoft")
                .Parameters.Add("@TotalMegaSoft1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMegaSoft1")
                .Parameters.Add("@TotalMegaSoft2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalMegaSoft2")
                .Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoMovil")
                .Parameters.Add("@TotalPagoMovil1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoMovil1")
                .Parameters.Add("@TotalPagoMovil2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalPagoMovil2")
                .Parameters.Add("@TotalAnticipos", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalAnticipos")
                .Parameters.Add("@TotalAnticipos1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalAnticipos1")
                .Parameters.Add("@TotalAnticipos2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalAnticipos2")
                .Parameters.Add("@VueltoPagoMovil", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoPagoMovil")
                .Parameters.Add("@VueltoTransferencia", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoTransferencia")
                .Parameters.Add("@VueltoTransferenciaOM", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoTransferenciaOM")
                .Parameters.Add("@FondoDeCaja", SqlDbType.Decimal).Value = Datos.Rows(0).Item("FondoDeCaja")
                .Parameters.Add("@TotalFacturaCredito", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalFacturaCredito")
                .Parameters.Add("@TotalFacturaCredito1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalFacturaCredito1")
                .Parameters.Add("@TotalFacturaCredito2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalFacturaCredito2")
                .Parameters.Add("@TotalReintegros", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalReintegros")
                .Parameters.Add("@TotalReintegros1", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalReintegros1")
                .Parameters.Add("@TotalReintegros2", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalReintegros2")
                ' FacturasCredito is typed Decimal while Facturas near the top is NVarChar. The
                ' FacturasCredito cell must therefore hold something convertible to a number, or
                ' execution fails.
                .Parameters.Add("@FacturasCredito", SqlDbType.Decimal).Value = Datos.Rows(0).Item("FacturasCredito")
                .Parameters.Add("@TotalFacturaContado", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TotalFacturaContado")
                .Parameters.Add("@VueltoMerchant", SqlDbType.Decimal).Value = Datos.Rows(0).Item("VueltoMerchant")
                .Parameters.Add("@TasaDeCambio", SqlDbType.Decimal).Value = Datos.Rows(0).Item("TasaDeCambio")
            End With

            ' The connection is opened only after every parameter is in place. The rows-affected
            ' count from ExecuteNonQuery is discarded, so success here means the procedure raised
            ' no error, not that a row was confirmed inserted.
            CMDKLKBackOffice.Connection.Open()
            CMDKLKBackOffice.ExecuteNonQuery()
            ' If ExecuteNonQuery throws, this Close is skipped and the Finally block closes the
            ' connection instead. On the normal path the Finally Close runs a second time, which
            ' SqlConnection treats as a no-op.
            CMDKLKBackOffice.Connection.Close()

            ' Callers detect success by comparing against this exact string, spelling included, so
            ' changing it breaks every client that checks for it.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Err.Description holds the message of the exception just caught, so database errors,
            ' missing columns and conversion failures all come back as ordinary return text rather
            ' than as a SOAP fault.
            Return Err.Description
        Finally
            ' Runs on both the success and the error path, so the pooled connection is released
            ' even when the Catch returns early.
            conNORVALORBackOffice.Close()
        End Try


    End Function

    ''' <summary>
    ''' Runs NORVALOR_UpdateTransaccionesCorteZ once with the six arguments mapped to parameters.
    ''' Numero is not sent as received: the procedure gets the result of IncDecFunc(Numero, "SUMA").
    ''' Like the closing method, it returns "SUCCESSFULL" on success or the exception message on
    ''' failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza status de la factura")>
    Public Function UpdateTransaccionesCorteZ(ByVal NCierre As String, ByVal CodApertura As String, ByVal CodVendedor As String, ByVal Orden As Integer, ByVal Numero As String, ByVal CodCaja As String) As String

        ' Both objects are created before the Try so the Finally can dispose the connection on any
        ' exit path.
        Dim connection As New SqlConnection
        Dim comando As New SqlCommand

        Try

            connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            comando.Connection = connection
            With comando
                .CommandText = "NORVALOR_UpdateTransaccionesCorteZ"
                .CommandType = CommandType.StoredProcedure
                ' Here the opening code is bound only to @CodApertura, and the NCierre argument
                ' supplies the closing number separately, unlike the insert above.
                .Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
                ' The parameter name here is @CodigoVendedorPOS, not @CodVendedorPOS as in the
                ' closing insert. Each name must match its own procedure's declaration.
                .Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodVendedor
                ' Orden is the only Int parameter, so the procedure receives it as an integer
                ' rather than as text.
                .Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
                .Parameters.Add("@NCierre", SqlDbType.NVarChar).Value = NCierre
                ' IncDecFunc is evaluated while the parameters are being built, before the
                ' connection opens. If it throws, the Catch returns its message and the procedure
                ' is never executed.
                .Parameters.Add("@Numero", SqlDbType.NVarChar).Value = IncDecFunc(Numero, "SUMA")
                .Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            End With


            ' Open, execute, close and dispose happen in sequence only when nothing throws. On an
            ' exception, the Finally block's Dispose is what releases the connection.
            comando.Connection.Open()
            comando.ExecuteNonQuery()
            comando.Connection.Close()
            ' The connection is disposed here and again in the Finally block. A second Dispose on
            ' a SqlConnection has no effect, so the normal path is unaffected.
            comando.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' Returns the exception message directly. Callers must treat any value other than
            ' "SUCCESSFULL" as a failure description.
            Return ex.Message
        Finally
            ' Always runs, so the connection is released whether the update succeeded, the
            ' procedure raised an error or building a parameter threw.
            connection.Dispose()
        End Try

    End Function

End Class
