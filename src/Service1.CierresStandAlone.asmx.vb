' Web methods that sync cash-register closings from standalone points of sale with the backoffice
' SQL Server database. The closing method first calls the existence check with the closing number,
' register code and opening code, and runs the insert procedure only when no match is found. It
' returns "SUCCESSFULL" whether the closing already existed or was just inserted, so resending the
' same closing does not insert it twice. All three methods connect through
' NORVALOR_BACKOFICE_ConnectionString, which is declared elsewhere in the partial Service1 class,
' and each opens and releases its own connection per call.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports SAPbobsCOM
Imports System.Web.Script.Services
Imports System.Web.Services.WebService

Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Metodos y Funciones SINCRONIZADOR STAND ALONE"


    ''' <summary>
    ''' Takes no parameters and returns whatever result sets the select procedure produces, one
    ''' DataTable per result set. If the procedure returns none, the DataSet has zero tables. There
    ''' is no Try block, so any database error reaches the client as a SOAP fault instead of an
    ''' error string.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetCierreStandAlone() As DataSet

        Dim SQLConn As New SqlConnection
        Dim Sqlcmd As New SqlCommand
        Dim Sqlcmd1 As New SqlCommand
        Dim SqlObj As New SqlDataAdapter
        Dim DataObj As New DataSet

        SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString    'Conexion a la BBDD Backoffice
        Sqlcmd.Connection = SQLConn
        Sqlcmd.CommandText = "sp_NORVALOR_CIERRE_SelectRow_StandAlone"                    'Llamada al procedimiento almacenado
        Sqlcmd.CommandType = CommandType.StoredProcedure                 'Tipo de comando que indica que es un procedimiento almacenado
        SqlObj.SelectCommand = Sqlcmd
        ' Fill opens the still-closed connection itself and closes it again when it finishes, so
        ' no explicit Open is needed. The Close and Dispose that follow release the connection
        ' object, but they are skipped if Fill throws.
        SqlObj.Fill(DataObj)                                             'Se llena el DataSet
        Sqlcmd.Connection.Close()
        Sqlcmd.Connection.Dispose()

        Return DataObj                                                   'Retornar DataSet

    End Function


    ''' <summary>
    ''' Called by NORVALORCierreDeCajaStandAlone before every insert, and also exposed directly to
    ''' clients. It only counts the rows the procedure returns, so the columns of the result do not
    ''' matter.
    ''' </summary>
    <WebMethod(Description:="Devuelve booleano indicando si existe el registro del documento")>
    Public Function GetCierreExisteStandAlone(ByVal NroCierre As String, ByVal Caja As String, ByVal CodApertura As String) As Boolean

        Dim SQLConn As New SqlConnection
        Dim Sqlcmd As New SqlCommand
        Dim SqlObj As New SqlDataAdapter
        Dim DataObj As New DataSet

        SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString    'Conexion a la BBDD Backoffice
        Sqlcmd.Connection = SQLConn
        Sqlcmd.CommandText = "sp_NORVALOR_CIERRE_Existe_StandAlone"                    'Llamada al procedimiento almacenado
        Sqlcmd.CommandType = CommandType.StoredProcedure                 'Tipo de comando que indica que es un procedimiento almacenado
        ' All three keys are sent as NVarChar with no length, and the values are passed exactly as
        ' the caller supplied them. The match rules for a closing are decided by the stored
        ' procedure, not here.
        Sqlcmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = NroCierre
        Sqlcmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        Sqlcmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        SqlObj.SelectCommand = Sqlcmd
        SqlObj.Fill(DataObj)                                             'Se llena el DataSet
        Sqlcmd.Connection.Close()
        Sqlcmd.Connection.Dispose()

        ' Both checks are needed. A procedure that returns no result set leaves Tables empty, and
        ' indexing Tables(0) would throw. For example, an empty result set gives Tables.Count 1
        ' and Rows.Count 0, which returns False, while one matching row returns True.
        If DataObj.Tables.Count > 0 Then
            If DataObj.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Cierre de Caja
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function NORVALORCierreDeCajaStandAlone(ByVal DatosCierre As DataSet) As String

        ' Only row 0 of table 0 of the incoming DataSet is ever read, and extra rows are ignored.
        ' The three key cells are Objects that are implicitly converted to String for the call.
        ' This line sits outside the Try, so a DataSet with no tables or no rows makes the method
        ' throw instead of returning an error message. An existing closing is not updated: the
        ' resent values are discarded and success is reported.
        If GetCierreExisteStandAlone(DatosCierre.Tables(0).Rows(0).Item("NroCierre"), DatosCierre.Tables(0).Rows(0).Item("CodCaja"), DatosCierre.Tables(0).Rows(0).Item("CodApertura")) = True Then
            Return "SUCCESSFULL"
        Else
            ' The connection is created here but only opened just before execution, and the
            ' Finally block releases it on every path.
            Dim SQLConn As New SqlConnection                                                                                    'Conexion a la DB
            Dim SqlCmd As New SqlCommand
            Try
                SQLConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                SqlCmd.Connection = SQLConn
                SqlCmd.CommandText = "sp_NORVALOR_CIERRE_Insert_StandAlone"                             'Llamado al SP
                SqlCmd.CommandType = CommandType.StoredProcedure
                ' Each parameter is filled from a column of the same name in row 0. A missing
                ' column raises an exception before the database is touched, and the Catch returns
                ' that exception's message. Parameter names must match the insert procedure's
                ' declared parameters exactly.
                SqlCmd.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("NroCierre")
                ' Because the parameter is typed as Date, any time-of-day part of FechaCierre is
                ' not kept by SQL Server.
                SqlCmd.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = DatosCierre.Tables(0).Rows(0).Item("FechaCierre")
                SqlCmd.Parameters.Add("@Facturas", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Facturas")
                SqlCmd.Parameters.Add("@Notas", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Notas")
                ' The Decimal parameters declare no precision or scale, and the raw cell object is
                ' assigned as is. Any value that cannot be converted fails when ExecuteNonQuery
                ' runs, and the message is returned through the Catch.
                SqlCmd.Parameters.Add("@Efectivo", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo")
                SqlCmd.Parameters.Add("@Cheque", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque")
                SqlCmd.Parameters.Add("@Debito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito")
                SqlCmd.Parameters.Add("@Credito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito")
                SqlCmd.Parameters.Add("@TALim", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TAlim")
                SqlCmd.Parameters.Add("@TiAlim", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim")
                SqlCmd.Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia")
                SqlCmd.Parameters.Add("@NC", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC")
                SqlCmd.Parameters.Add("@Egresos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos")
                SqlCmd.Parameters.Add("@Retenciones", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones")
                SqlCmd.Parameters.Add("@Total", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total")

                ' Every amount in the block above is repeated with suffix 1 and again with suffix
                ' 2, built from column names of the same form. Adding a new payment type therefore
                ' means adding all three columns and all three procedure parameters.
                SqlCmd.Parameters.Add("@Efectivo1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo1")
                SqlCmd.Parameters.Add("@Cheque1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque1")
                SqlCmd.Parameters.Add("@Debito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito1")
                SqlCmd.Parameters.Add("@Credito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito1")
                SqlCmd.Parameters.Add("@TALim1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TALim1")
                SqlCmd.Parameters.Add("@TiAlim1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim1")
                SqlCmd.Parameters.Add("@Transferencia1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia1")
                SqlCmd.Parameters.Add("@NC1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC1")
                SqlCmd.Parameters.Add("@Egresos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos1")
                SqlCmd.Parameters.Add("@Retenciones1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones1")
                SqlCmd.Parameters.Add("@Total1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total1")

                SqlCmd.Parameters.Add("@Efectivo2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo2")
                SqlCmd.Parameters.Add("@Cheque2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque2")
                SqlCmd.Parameters.Add("@Debito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito2")
                SqlCmd.Parameters.Add("@Credito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito2")
                SqlCmd.Parameters.Add("@TALim2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TALim2")
                SqlCmd.Parameters.Add("@TiAlim2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim2")
                SqlCmd.Parameters.Add("@Transferencia2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia2")
                SqlCmd.Parameters.Add("@NC2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC2")
                SqlCmd.Parameters.Add("@Egresos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos2")
                SqlCmd.Parameters.Add("@Retenciones2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones2")
                SqlCmd.Parameters.Add("@Total2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total2")

                ' These header fields are not triplicated. CodCaja and CodApertura here must be
                ' the same cells used in the existence check, or the duplicate test and the
                ' inserted row will disagree.
                SqlCmd.Parameters.Add("@TotalCierre", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalCierre")
                SqlCmd.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Comentario")
                SqlCmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodCaja")
                SqlCmd.Parameters.Add("@NcorteZ", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("NcorteZ")
                SqlCmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodApertura")
                SqlCmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodVendedorPOS")
                ' The credit-note payment, cash change and other-payment change amounts each come
                ' in the same base, 1 and 2 variants as the totals above.
                SqlCmd.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito")
                SqlCmd.Parameters.Add("@TotalPagoNotaCredito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito1")
                SqlCmd.Parameters.Add("@TotalPagoNotaCredito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito2")
                SqlCmd.Parameters.Add("@VueltoEfectivo", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo")
                SqlCmd.Parameters.Add("@VueltoEfectivo1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo1")
                SqlCmd.Parameters.Add("@VueltoEfectivo2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo2")
                SqlCmd.Parameters.Add("@VueltoOFP", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP")
                SqlCmd.Parameters.Add("@VueltoOFP1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP1")
                SqlCmd.Parameters.Add("@VueltoOFP2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP2")

                ' Sobrante follows the same three-variant pattern.
                SqlCmd.Parameters.Add("@Sobrante", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante")
                SqlCmd.Parameters.Add("@Sobrante1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante1")
                SqlCmd.Parameters.Add("@Sobrante2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante2")

                ' For each of USD, euros and pesos there is a cash, transfer and card amount. This
                ' nine-value block is repeated below with suffixes 1 and 2.
                SqlCmd.Parameters.Add("@Dolares", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares")
                SqlCmd.Parameters.Add("@TransferenciaUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD")
                SqlCmd.Parameters.Add("@TarjetaUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD")
                SqlCmd.Parameters.Add("@Euros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros")
                SqlCmd.Parameters.Add("@TransferenciaEuros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros")
                SqlCmd.Parameters.Add("@TarjetaEuros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros")
                SqlCmd.Parameters.Add("@Pesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos")
                SqlCmd.Parameters.Add("@TransferenciaPesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos")
                SqlCmd.Parameters.Add("@TarjetaPesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos")

                SqlCmd.Parameters.Add("@Dolares1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares1")
                SqlCmd.Parameters.Add("@TransferenciaUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD1")
                SqlCmd.Parameters.Add("@TarjetaUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD1")
                SqlCmd.Parameters.Add("@Euros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros1")
                SqlCmd.Parameters.Add("@TransferenciaEuros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros1")
                SqlCmd.Parameters.Add("@TarjetaEuros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros1")
                SqlCmd.Parameters.Add("@Pesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos1")
                SqlCmd.Parameters.Add("@TransferenciaPesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos1")
                SqlCmd.Parameters.Add("@TarjetaPesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos1")

                SqlCmd.Parameters.Add("@Dolares2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares2")
                SqlCmd.Parameters.Add("@TransferenciaUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD2")
                SqlCmd.Parameters.Add("@TarjetaUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD2")
                SqlCmd.Parameters.Add("@Euros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros2")
                SqlCmd.Parameters.Add("@TransferenciaEuros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros2")
                SqlCmd.Parameters.Add("@TarjetaEuros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros2")
                SqlCmd.Parameters.Add("@Pesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos2")
                SqlCmd.Parameters.Add("@TransferenciaPesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos2")
                SqlCmd.Parameters.Add("@TarjetaPesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos2")

                ' Change given in cash is split by currency code, with one value per variant
                ' suffix.
                SqlCmd.Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD")
                SqlCmd.Parameters.Add("@VueltoEfectivoUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD1")
                SqlCmd.Parameters.Add("@VueltoEfectivoUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD2")
                SqlCmd.Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR")
                SqlCmd.Parameters.Add("@VueltoEfectivoEUR1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR1")
                SqlCmd.Parameters.Add("@VueltoEfectivoEUR2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR2")
                SqlCmd.Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP")
                SqlCmd.Parameters.Add("@VueltoEfectivoCOP1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP1")
                SqlCmd.Parameters.Add("@VueltoEfectivoCOP2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP2")

                ' PaseaBoveda follows the same three-variant pattern.
                SqlCmd.Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda")
                SqlCmd.Parameters.Add("@PaseaBoveda1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda1")
                SqlCmd.Parameters.Add("@PaseaBoveda2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda2")

                ' IGTF is the only amount sent as a single value, with no 1 or 2 variants.
                SqlCmd.Parameters.Add("@IGTF", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("IGTF")

                ' Channel totals for Merchant, MegaSoft and PagoMovil are each sent in the same
                ' three variants.
                SqlCmd.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant")
                SqlCmd.Parameters.Add("@TotalMerchant1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant1")
                SqlCmd.Parameters.Add("@TotalMerchant2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant2")

                SqlCmd.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft")
                SqlCmd.Parameters.Add("@TotalMegaSoft1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft1")
                SqlCmd.Parameters.Add("@TotalMegaSoft2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft2")

                SqlCmd.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil")
                SqlCmd.Parameters.Add("@TotalPagoMovil1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil1")
                SqlCmd.Parameters.Add("@TotalPagoMovil2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil2")


                ' The connection opens only after every parameter has been built, so a malformed
                ' row fails without any round trip to the database.
                SqlCmd.Connection.Open()
                ' The affected-row count is not checked. Any completion without an exception
                ' counts as success, even if the procedure inserted nothing.
                SqlCmd.ExecuteNonQuery()

                ' This string is the same literal returned for an already-existing closing, so the
                ' caller cannot tell an insert from a skipped duplicate.
                Return "SUCCESSFULL"

            Catch ex As Exception
                ' Inside the Catch, the VB Err object holds the caught exception, so this returns
                ' its message text. Callers detect failure by checking whether the result differs
                ' from "SUCCESSFULL".
                Return Err.Description
            Finally
                ' Finally runs after the Return in either Try or Catch, so the connection is
                ' released on success and on failure. Close is harmless if the connection never
                ' opened, for example when building a parameter failed.
                SQLConn.Close()
                SQLConn.Dispose()
            End Try
        End If

    End Function

#End Region

End Class
