Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.EnterpriseServices
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Microsoft.SqlServer
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WSPOS.Funciones
Imports System.Web.Script.Services
Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Sends one cash-register X closing to sp_NORVALOR_CIERRE_X_Insert, copying values from the
    ''' first row of the "CIERRE" table into named parameters. Returns "SUCCESSFULL" when the
    ''' procedure reports affected rows, "UNSUCCESSFULL" when it reports none or there was nothing
    ''' to send, and the error description on any exception.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function NORVALORCierreDeCaja_X(ByVal Datos As DataSet) As String
        ' Set on every path before the Finally block, so the single Return at the end always has a
        ' value.
        Dim respuesta As String
        Dim conexion As New System.Data.SqlClient.SqlConnection
        Dim comando As New System.Data.SqlClient.SqlCommand
        Try
            ' A DataSet with no tables skips all setup and leaves the command without a
            ' connection. The check after the If blocks then reports "UNSUCCESSFULL" without
            ' touching the database.
            If Datos.Tables.Count > 0 Then
                ' If tables exist but none is named "CIERRE", Tables("CIERRE") gives Nothing and
                ' reading Rows throws, so the Catch returns that error text instead.
                If Datos.Tables("CIERRE").Rows.Count > 0 Then

                    ' The connection is attached only here, inside both checks. This assignment is
                    ' what later tells the code there is data to send.
                    conexion.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
                    comando.Connection = conexion
                    comando.CommandText = "sp_NORVALOR_CIERRE_X_Insert"
                    ' Each parameter below is added by name, so the order of the Add calls does
                    ' not matter to the procedure. Each name must still match one the procedure
                    ' declares.
                    comando.CommandType = CommandType.StoredProcedure
                    comando.Parameters.Clear()

                    ' Only Rows(0) is read, and any further rows in "CIERRE" are ignored. A
                    ' missing column makes Item throw and the error text is returned, while a
                    ' DBNull cell is passed on as a database null.
                    comando.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = Datos.Tables("CIERRE").Rows(0).Item("FechaCierre")
                    comando.Parameters.Add("@Facturas", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("Facturas")
                    comando.Parameters.Add("@Notas", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("Notas")
                    ' Each payment amount is sent as Decimal exactly as received. Nothing here
                    ' checks that the amounts add up to Total.
                    comando.Parameters.Add("@Efectivo", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Efectivo")
                    comando.Parameters.Add("@Cheque", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Cheque")
                    comando.Parameters.Add("@Debito", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Debito")
                    comando.Parameters.Add("@Credito", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Credito")
                    comando.Parameters.Add("@TALim", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TALim")
                    comando.Parameters.Add("@TiAlim", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TiAlim")
                    comando.Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Transferencia")
                    ' The dollar, euro and peso amounts each come with transferencia and tarjeta
                    ' variants. The row's column names differ in capitalisation from the parameter
                    ' names; only the column names must match the DataTable.
                    comando.Parameters.Add("@dolares", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Dolares")
                    comando.Parameters.Add("@transferenciaUSD", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaUSD")
                    comando.Parameters.Add("@tarjetaUSD", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaUSD")
                    comando.Parameters.Add("@euros", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Euros")
                    comando.Parameters.Add("@transferenciaEuros", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaEuros")
                    comando.Parameters.Add("@tarjetaEuros", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaEuros")
                    comando.Parameters.Add("@Pesos", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Pesos")
                    comando.Parameters.Add("@transferenciaPesos", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaPesos")
                    comando.Parameters.Add("@tarjetaPesos", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaPesos")
                    comando.Parameters.Add("@NC", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("NC")
                    comando.Parameters.Add("@Egresos", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Egresos")
                    comando.Parameters.Add("@Retenciones", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Retenciones")
                    ' Total is taken from the row as given; this method does not compute it from
                    ' the amounts above.
                    comando.Parameters.Add("@Total", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Total")

                    ' The same set of fields repeats with suffix 1 and again with suffix 2. The
                    ' row must therefore hold the full column set for each of the three groups,
                    ' with names carrying the right suffix.
                    comando.Parameters.Add("@Efectivo1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Efectivo1")
                    comando.Parameters.Add("@Cheque1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Cheque1")
                    comando.Parameters.Add("@Debito1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Debito1")
                    comando.Parameters.Add("@Credito1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Credito1")
                    comando.Parameters.Add("@TALim1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TALim1")
                    comando.Parameters.Add("@TiAlim1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TiAlim1")
                    comando.Parameters.Add("@Transferencia1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Transferencia1")
                    comando.Parameters.Add("@dolares1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Dolares1")
                    comando.Parameters.Add("@transferenciaUSD1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaUSD1")
                    comando.Parameters.Add("@tarjetaUSD1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaUSD1")
                    comando.Parameters.Add("@euros1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Euros1")
                    comando.Parameters.Add("@transferenciaEuros1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaEuros1")
                    comando.Parameters.Add("@tarjetaEuros1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaEuros1")
                    comando.Parameters.Add("@Pesos1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Pesos1")
                    comando.Parameters.Add("@transferenciaPesos1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaPesos1")
                    comando.Parameters.Add("@tarjetaPesos1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaPesos1")
                    comando.Parameters.Add("@NC1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("NC1")
                    comando.Parameters.Add("@Egresos1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Egresos1")
                    comando.Parameters.Add("@Retenciones1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Retenciones1")
                    comando.Parameters.Add("@Total1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Total1")

                    ' Third group, suffix 2. A new payment type needs a column and a parameter in
                    ' each of the three groups, plus matching parameters in the procedure.
                    comando.Parameters.Add("@Efectivo2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Efectivo2")
                    comando.Parameters.Add("@Cheque2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Cheque2")
                    comando.Parameters.Add("@Debito2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Debito2")
                    comando.Parameters.Add("@Credito2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Credito2")
                    comando.Parameters.Add("@TALim2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TALim2")
                    comando.Parameters.Add("@TiAlim2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TiAlim2")
                    comando.Parameters.Add("@Transferencia2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Transferencia2")
                    comando.Parameters.Add("@dolares2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Dolares2")
                    comando.Parameters.Add("@transferenciaUSD2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaUSD2")
                    comando.Parameters.Add("@tarjetaUSD2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaUSD2")
                    comando.Parameters.Add("@euros2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Euros2")
                    comando.Parameters.Add("@transferenciaEuros2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaEuros2")
                    comando.Parameters.Add("@tarjetaEuros2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaEuros2")
                    comando.Parameters.Add("@Pesos2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Pesos2")
                    comando.Parameters.Add("@transferenciaPesos2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TransferenciaPesos2")
                    comando.Parameters.Add("@tarjetaPesos2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TarjetaPesos2")
                    comando.Parameters.Add("@NC2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("NC2")
                    comando.Parameters.Add("@Egresos2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Egresos2")
                    comando.Parameters.Add("@Retenciones2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Retenciones2")
                    comando.Parameters.Add("@Total2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Total2")

                    ' TotalCierre is its own column and is not summed here from Total, Total1 and
                    ' Total2.
                    comando.Parameters.Add("@TotalCierre", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalCierre")
                    ' These text values are sent as NVarChar without a size, so SqlClient sizes
                    ' each parameter from the value it carries.
                    comando.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("Comentario")
                    comando.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("CodCaja")
                    ' The value comes from the row's NCorteZ column and is sent as @NcorteX, so
                    ' renaming either side breaks this mapping.
                    comando.Parameters.Add("@NcorteX", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("NCorteZ")
                    comando.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("CodApertura")
                    comando.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = Datos.Tables("CIERRE").Rows(0).Item("CodVendedorPOS")
                    ' From here most fields come in triples (no suffix, 1, 2) matching the three
                    ' groups above. A few, such as IGTF, FondoDeCaja and TasaDeCambio, are sent
                    ' once.
                    comando.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoNotaCredito")
                    comando.Parameters.Add("@TotalPagoNotaCredito1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoNotaCredito1")
                    comando.Parameters.Add("@TotalPagoNotaCredito2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoNotaCredito2")
                    ' The change (vuelto) amounts come as four families (plain, USD, EUR, COP),
                    ' each with suffixes 1 and 2, for twelve parameters in all.
                    comando.Parameters.Add("@VueltoEfectivo", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivo")
                    comando.Parameters.Add("@VueltoEfectivo1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivo1")
                    comando.Parameters.Add("@VueltoEfectivo2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivo2")
                    comando.Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoUSD")
                    comando.Parameters.Add("@VueltoEfectivoUSD1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoUSD1")
                    comando.Parameters.Add("@VueltoEfectivoUSD2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoUSD2")
                    comando.Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoEUR")
                    comando.Parameters.Add("@VueltoEfectivoEUR1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoEUR1")
                    comando.Parameters.Add("@VueltoEfectivoEUR2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoEUR2")
                    comando.Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoCOP")
                    comando.Parameters.Add("@VueltoEfectivoCOP1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoCOP1")
                    comando.Parameters.Add("@VueltoEfectivoCOP2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoEfectivoCOP2")
                    comando.Parameters.Add("@VueltoOFP", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoOFP")
                    ' The column is written as vueltoOFP1. DataColumnCollection looks up names
                    ' without regard to case, so it still finds VueltoOFP1 unless the table holds
                    ' two columns differing only in case.
                    comando.Parameters.Add("@VueltoOFP1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("vueltoOFP1")
                    comando.Parameters.Add("@VueltoOFP2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoOFP2")
                    ' Sobrante and PaseaBoveda follow the same three-way suffix pattern as the
                    ' groups above.
                    comando.Parameters.Add("@Sobrante", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Sobrante")
                    comando.Parameters.Add("@Sobrante1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Sobrante1")
                    comando.Parameters.Add("@Sobrante2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("Sobrante2")
                    comando.Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("PaseaBoveda")
                    comando.Parameters.Add("@PaseaBoveda1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("PaseaBoveda1")
                    comando.Parameters.Add("@PaseaBoveda2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("PaseaBoveda2")
                    comando.Parameters.Add("@IGTF", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("IGTF")
                    ' The totals from here through TotalAnticipos2 also come in triples. Their
                    ' columns must exist in the row even when the amount is zero, or Item throws.
                    comando.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMerchant")
                    comando.Parameters.Add("@TotalMerchant1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMerchant1")
                    comando.Parameters.Add("@TotalMerchant2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMerchant2")
                    comando.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMegaSoft")
                    comando.Parameters.Add("@TotalMegaSoft1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMegaSoft1")
                    comando.Parameters.Add("@TotalMegaSoft2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalMegaSoft2")
                    comando.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoMovil")
                    comando.Parameters.Add("@TotalPagoMovil1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoMovil1")
                    comando.Parameters.Add("@TotalPagoMovil2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalPagoMovil2")
                    comando.Parameters.Add("@TotalAnticipos", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalAnticipos")
                    comando.Parameters.Add("@TotalAnticipos1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalAnticipos1")
                    comando.Parameters.Add("@TotalAnticipos2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalAnticipos2")
                    ' The change amounts for mobile payment, transfer and the OM transfer are
                    ' single values, with no suffixed variants.
                    comando.Parameters.Add("@VueltoPagoMovil", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoPagoMovil")
                    comando.Parameters.Add("@VueltoTransferencia", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoTransferencia")
                    comando.Parameters.Add("@VueltoTransferenciaOM", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoTransferenciaOM")
                    ' FondoDeCaja is sent once for the whole closing rather than once per group.
                    comando.Parameters.Add("@FondoDeCaja", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("FondoDeCaja")
                    comando.Parameters.Add("@TotalFacturaCredito", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalFacturaCredito")
                    comando.Parameters.Add("@TotalFacturaCredito1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalFacturaCredito1")
                    comando.Parameters.Add("@TotalFacturaCredito2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalFacturaCredito2")
                    ' The reintegro totals repeat the triple pattern; FacturasCredito,
                    ' TotalFacturaContado and VueltoMerchant that follow are single values.
                    comando.Parameters.Add("@TotalReintegros", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalReintegros")
                    comando.Parameters.Add("@TotalReintegros1", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalReintegros1")
                    comando.Parameters.Add("@TotalReintegros2", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalReintegros2")
                    ' FacturasCredito is declared Decimal, whereas Facturas and Notas above are
                    ' sent as NVarChar.
                    comando.Parameters.Add("@FacturasCredito", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("FacturasCredito")
                    comando.Parameters.Add("@TotalFacturaContado", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TotalFacturaContado")
                    comando.Parameters.Add("@VueltoMerchant", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("VueltoMerchant")
                    ' TasaDeCambio is passed through as given; this method performs no currency
                    ' conversion.
                    comando.Parameters.Add("@TasaDeCambio", SqlDbType.Decimal).Value = Datos.Tables("CIERRE").Rows(0).Item("TasaDeCambio")

                End If
            End If

            ' The connection is Nothing only when the checks above found no data. Otherwise it is
            ' opened here, and a failure to open goes to the Catch.
            If comando.Connection IsNot Nothing Then comando.Connection.Open()
            ' AndAlso keeps ExecuteNonQuery from running when there is no connection. A count of
            ' zero or below, including -1 when the procedure uses NOCOUNT ON, yields
            ' "UNSUCCESSFULL".
            If comando.Connection IsNot Nothing AndAlso comando.ExecuteNonQuery() > 0 Then
                respuesta = "SUCCESSFULL"
            Else
                respuesta = "UNSUCCESSFULL"
            End If


        Catch ex As Exception
            ' Err.Description carries the caught exception's message, so the caller gets error
            ' text in place of a status word and must test for the two literal strings.
            respuesta = Err.Description
        Finally
            ' Runs on every path. Disposing the connection also closes it if Open succeeded, and
            ' disposing a connection that was never opened does no harm.
            comando.Dispose()
            conexion.Dispose()
        End Try

        Return respuesta
    End Function
End Class
