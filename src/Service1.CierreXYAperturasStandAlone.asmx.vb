' Sends cash-register closings ("cierre X") and reads register openings against a backoffice SQL
' Server database through stored procedures, as web methods on the partial Service1 class.
' NORVALORCierreDeCajaXStandAlone takes a closing as a DataSet, first asks
' GetCierreXExisteStandAlone whether the closing keyed by NcorteX, CodCaja and CodApertura is
' already there, and only otherwise runs the insert procedure.
' UpdateCierreDeCajaXEnviadoStandAlone runs an update procedure keyed on the same three values and
' reports success from the affected-row count. GetAperturaStandAlone returns whatever rows the
' opening-select procedure yields. All three use NORVALOR_BACKOFICE_ConnectionString, and the
' first two report outcomes as strings, where "SUCCESSFULL" is the only success value.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.OracleClient
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.Odbc


Imports System.Data.SqlClient
Imports System.Management
Imports System.Math
Imports SAPbobsCOM
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Web.Script.Services
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Only row 0 of table 0 is read, so a DataSet with several closings sends just the first, and
    ''' an empty table makes Rows(0) throw. The existence check on the next line runs outside the
    ''' Try, so an exception there (a missing key column, a null DataSet, or an error inside
    ''' GetCierreXExisteStandAlone) reaches the caller as a SOAP fault instead of a string. Every
    ''' column named below must exist in the row, or Item throws ArgumentException, which the Catch
    ''' turns into a returned message and no insert happens.
    ''' </summary>
    <WebMethod(Description:="Envia Los CirresX al servidor central")> _
    Public Function NORVALORCierreDeCajaXStandAlone(ByVal DatosCierre As DataSet) As String
        'Validar si el ya cierre X no fue insertado en backoffice

        '----------------------------------VALIDAR QUE NO EXISTA CIERRE X---------------------------
        If GetCierreXExisteStandAlone(CType(DatosCierre.Tables(0).Rows(0).Item("NcorteX"), String), CType(DatosCierre.Tables(0).Rows(0).Item("CodCaja"), String), CType(DatosCierre.Tables(0).Rows(0).Item("CodApertura"), String)) = True Then
            ' When the check reports the closing as present, the same success string as a real
            ' insert is returned, so a client that resends after a lost reply still sees
            ' "SUCCESSFULL" and does not insert a second row.
            Return "SUCCESSFULL"
        End If
        ' Connection and command are created before the Try so the Finally block can dispose the
        ' connection on every exit path.
        Dim connection As New SqlConnection
        Dim command As New SqlCommand


        Try

            ' Same backoffice connection string as the other two methods, so all of them write to
            ' and read from one database.
            connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.CommandText = "sp_NORVALOR_CIERRE_X_Insert_StandAlone"
            command.CommandType = CommandType.StoredProcedure


            ' SqlDbType.Date sends only the date part, so any time of day in FechaCierre is not
            ' stored through this parameter. Values go in as Object straight from the row; a
            ' DBNull in a column reaches the procedure as SQL NULL.
            command.Parameters.Add("@FechaCierre", SqlDbType.Date).Value = DatosCierre.Tables(0).Rows(0).Item("FechaCierre")
            command.Parameters.Add("@Facturas", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Facturas")
            command.Parameters.Add("@Notas", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Notas")
            ' The amounts come in three parallel groups: a base name, then the same name with
            ' suffix 1 and with suffix 2, each read from its own column. A new field has to be
            ' added to the row, here and in the stored procedure under the same parameter name, or
            ' the call fails.
            command.Parameters.Add("@Efectivo", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo")
            command.Parameters.Add("@Cheque", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque")
            command.Parameters.Add("@Debito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito")
            command.Parameters.Add("@Credito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito")
            command.Parameters.Add("@TALim", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TAlim")
            command.Parameters.Add("@TiAlim", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim")
            command.Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia")
            command.Parameters.Add("@NC", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC")
            command.Parameters.Add("@Egresos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos")
            command.Parameters.Add("@Retenciones", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones")
            command.Parameters.Add("@Total", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total")
            command.Parameters.Add("@Efectivo1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo1")
            command.Parameters.Add("@Cheque1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque1")
            command.Parameters.Add("@Debito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito1")
            command.Parameters.Add("@Credito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito1")
            command.Parameters.Add("@TALim1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TALim1")
            command.Parameters.Add("@TiAlim1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim1")
            command.Parameters.Add("@Transferencia1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia1")
            command.Parameters.Add("@NC1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC1")
            command.Parameters.Add("@Egresos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos1")
            command.Parameters.Add("@Retenciones1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones1")
            command.Parameters.Add("@Total1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total1")
            command.Parameters.Add("@Efectivo2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Efectivo2")
            command.Parameters.Add("@Cheque2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Cheque2")
            command.Parameters.Add("@Debito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Debito2")
            command.Parameters.Add("@Credito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Credito2")
            command.Parameters.Add("@TALim2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TALim2")
            command.Parameters.Add("@TiAlim2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TiAlim2")
            command.Parameters.Add("@Transferencia2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Transferencia2")
            command.Parameters.Add("@NC2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("NC2")
            command.Parameters.Add("@Egresos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Egresos2")
            command.Parameters.Add("@Retenciones2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Retenciones2")
            command.Parameters.Add("@Total2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Total2")
            command.Parameters.Add("@TotalCierre", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalCierre")
            command.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("Comentario")
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodCaja")
            command.Parameters.Add("@NcorteX", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("NcorteX")
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodApertura")
            'NUEVOS CAMPOS 28082020
            command.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0).Item("CodVendedorPOS")
            ' Parameters are bound by name for a stored procedure, so the order of these Add calls
            ' does not have to match the procedure's parameter order.
            command.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito")
            command.Parameters.Add("@TotalPagoNotaCredito1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito1")
            command.Parameters.Add("@TotalPagoNotaCredito2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoNotaCredito2")
            command.Parameters.Add("@VueltoEfectivo", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo")
            command.Parameters.Add("@VueltoEfectivo1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo1")
            command.Parameters.Add("@VueltoEfectivo2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivo2")
            command.Parameters.Add("@VueltoOFP", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP")
            command.Parameters.Add("@VueltoOFP1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP1")
            command.Parameters.Add("@VueltoOFP2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoOFP2")
            command.Parameters.Add("@Sobrante", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante")
            command.Parameters.Add("@Sobrante1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante1")
            command.Parameters.Add("@Sobrante2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Sobrante2")
            command.Parameters.Add("@Dolares", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares")
            command.Parameters.Add("@TransferenciaUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD")
            command.Parameters.Add("@TarjetaUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD")
            command.Parameters.Add("@Euros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros")
            command.Parameters.Add("@TransferenciaEuros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros")
            command.Parameters.Add("@TarjetaEuros", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros")
            command.Parameters.Add("@Pesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos")
            command.Parameters.Add("@TransferenciaPesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos")
            command.Parameters.Add("@TarjetaPesos", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos")
            command.Parameters.Add("@Dolares1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares1")
            command.Parameters.Add("@TransferenciaUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD1")
            command.Parameters.Add("@TarjetaUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD1")
            command.Parameters.Add("@Euros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros1")
            command.Parameters.Add("@TransferenciaEuros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros1")
            command.Parameters.Add("@TarjetaEuros1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros1")
            command.Parameters.Add("@Pesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos1")
            command.Parameters.Add("@TransferenciaPesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos1")
            command.Parameters.Add("@TarjetaPesos1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos1")
            command.Parameters.Add("@Dolares2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Dolares2")
            command.Parameters.Add("@TransferenciaUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaUSD2")
            command.Parameters.Add("@TarjetaUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaUSD2")
            command.Parameters.Add("@Euros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Euros2")
            command.Parameters.Add("@TransferenciaEuros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaEuros2")
            command.Parameters.Add("@TarjetaEuros2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaEuros2")
            command.Parameters.Add("@Pesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("Pesos2")
            command.Parameters.Add("@TransferenciaPesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TransferenciaPesos2")
            command.Parameters.Add("@TarjetaPesos2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TarjetaPesos2")
            command.Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD")
            command.Parameters.Add("@VueltoEfectivoUSD1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD1")
            command.Parameters.Add("@VueltoEfectivoUSD2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoUSD2")
            command.Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR")
            command.Parameters.Add("@VueltoEfectivoEUR1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR1")
            command.Parameters.Add("@VueltoEfectivoEUR2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoEUR2")
            command.Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP")
            command.Parameters.Add("@VueltoEfectivoCOP1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP1")
            command.Parameters.Add("@VueltoEfectivoCOP2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("VueltoEfectivoCOP2")
            command.Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda")
            command.Parameters.Add("@PaseaBoveda1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda1")
            command.Parameters.Add("@PaseaBoveda2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("PaseaBoveda2")
            'NUEVOS CAMPOS 06012021
            command.Parameters.Add("@IGTF", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("IGTF")
            ' Merchant and MegaSoft totals follow the same three-suffix pattern as the earlier
            ' amounts, while IGTF above is sent once, with no 1 or 2 variant.
            command.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant")
            command.Parameters.Add("@TotalMerchant1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant1")
            command.Parameters.Add("@TotalMerchant2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMerchant2")
            command.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft")
            command.Parameters.Add("@TotalMegaSoft1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft1")
            command.Parameters.Add("@TotalMegaSoft2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalMegaSoft2")
            'NUEVO CAMPO 10062021
            command.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil")
            ' The last parameter group; the parameter list must stay in step with
            ' sp_NORVALOR_CIERRE_X_Insert_StandAlone, since an extra name the procedure lacks
            ' makes SQL Server reject the call.
            command.Parameters.Add("@TotalPagoMovil1", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil1")
            command.Parameters.Add("@TotalPagoMovil2", SqlDbType.Decimal).Value = DatosCierre.Tables(0).Rows(0).Item("TotalPagoMovil2")


            ' The connection opens only after all parameters are built, so it is held only for the
            ' single execution; open failures land in the Catch below.
            command.Connection.Open()
            ' The affected-row count is not read here, unlike in
            ' UpdateCierreDeCajaXEnviadoStandAlone, so success depends only on the procedure not
            ' raising an error.
            command.ExecuteNonQuery()

            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Inside a Catch, Err.Description holds the caught exception's message, so the caller
            ' gets the SQL or conversion error text and must compare the result with "SUCCESSFULL"
            ' to tell failure apart.
            Return Err.Description
        Finally
            ' Dispose closes the connection even after the Return inside the Try, because Finally
            ' runs before the method actually returns.
            connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Marks a closing, identified by the same three keys used for the existence check in
    ''' NORVALORCierreDeCajaXStandAlone, through NORVALOR_UpdateCierreDeCajaXEnviadoStandAlone. It
    ''' returns "SUCCESSFULL" when at least one row changed, "UNSUCCESSFULL" when none did, and the
    ''' exception message on error.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")> _
     Public Function UpdateCierreDeCajaXEnviadoStandAlone(ByVal NCorteX As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim connection As New SqlConnection
        Dim command As New SqlCommand

        Try

            ' Uses the same backoffice database that the insert method writes to, so the row being
            ' updated is the one inserted there.
            connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            command.Connection = connection
            command.CommandText = "NORVALOR_UpdateCierreDeCajaXEnviadoStandAlone"
            command.CommandType = CommandType.StoredProcedure


            ' All three keys are sent as NVarChar; passing Nothing for one leaves that parameter
            ' without a value, and SqlClient then reports it as not supplied, which lands in the
            ' Catch.
            command.Parameters.Add("@NCorteX", SqlDbType.NVarChar).Value = NCorteX
            command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura

            command.Connection.Open()

            ' The count comes from the procedure's own statements. For example, keys that match
            ' one closing give 1 and "SUCCESSFULL"; keys that match nothing give 0 and
            ' "UNSUCCESSFULL". If the procedure sets NOCOUNT ON, ExecuteNonQuery returns -1 and
            ' this reports "UNSUCCESSFULL" even when a row changed.
            If command.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If


        Catch ex As Exception
            ' ex.Message carries the same text the insert method gets through Err.Description, so
            ' both methods report errors in the same form.
            Return ex.Message
        Finally
            ' Runs after either Return in the Try, so the connection is released whatever the
            ' outcome.
            connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes no input, so the rows returned are whatever
    ''' sp_NORVALOR_APERTURACAJA_SelectRow_StandAlone selects. There is no Try here, so a connection
    ''' or procedure error propagates to the caller as a SOAP fault rather than a status string.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetAperturaStandAlone() As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim Command2 As New SqlCommand
        Dim Adapter As New SqlDataAdapter
        Dim Ds As New DataSet

        ' The read comes from the same backoffice database the closing methods use.
        Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = Connection
        Command.CommandText = "sp_NORVALOR_APERTURACAJA_SelectRow_StandAlone"
        Command.CommandType = CommandType.StoredProcedure

        ' Only SelectCommand is set, so the adapter serves purely to read rows into the DataSet.
        Adapter.SelectCommand = Command
        ' Fill opens the closed connection itself and closes it again when done. With
        ' Fill(DataSet) the first result set becomes a table named "Table", and any further result
        ' sets from the procedure become "Table1", "Table2" and so on.
        Adapter.Fill(Ds)

        Command.Connection.Close()
        Command.Connection.Dispose()

        ' The DataSet is serialized to the SOAP client together with its schema, so clients read
        ' columns by the names the procedure returns.
        Return Ds


    End Function


End Class
