' Exposes web methods for the cash-register closing flow: reading partial (X) cut reports and
' Z-closing movements, checking that partial cuts are complete, recording a cash count, and
' closing an opening. Every method builds its own SqlConnection from
' NORVALOR_BACKOFICE_ConnectionString, runs exactly one stored procedure with named parameters,
' and returns either a DataSet or a status string. The methods share no state beyond that
' connection string and do not call one another, so the sequence of closing steps is left to the
' caller. Write methods report success with the literal "SUCCESSFULL" and failure with other text,
' so callers must compare exact strings.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Net.WebClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Variables globales"


#End Region


    ''' <summary>
    ''' There is no Try block, so a database error or a bad parameter propagates out of the method
    ''' and reaches the client as a SOAP fault instead of a status string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet datos reporte x una caja")>
    Public Function GetCierre_X_Reporte(NCierre As String, CodApertura As String, CodCaja As String, CodigoVendedorPOS As String) As DataSet
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New System.Data.DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comm.Connection = conn
        comm.CommandText = "sp_NORVALOR_GetCierre_X_Reporte"
        comm.CommandType = CommandType.StoredProcedure
        comm.Parameters.Add("@NCierre", SqlDbType.NVarChar).Value = NCierre
        comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        comm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        da.SelectCommand = comm
        ' Fill opens the closed connection itself and returns it to the closed state. The single
        ' result set is stored under the fixed name "tabla1", so clients look it up by that name.
        da.Fill(ds, "tabla1")
        comm.Connection.Close()
        comm.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns "SUCCESSFULL" only when the procedure reports at least one affected row and
    ''' "UNSUCCESSFULL" when it reports none. If an exception occurs, it returns the raw exception
    ''' message, so neither fixed token appears.
    ''' </summary>
    <WebMethod(Description:="Actualiza el corte x en klkfacturahdr")>
    Public Function NORVALOR_FACTURAHDR_Update_X(CodCaja As String, CodApertura As String,
                                               NCorteX As String, FechaFactura As Date) As String
        Dim conne As New SqlConnection
        Dim comme As New SqlCommand
        Try
            conne.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comme.Connection = conne
            comme.CommandText = "sp_NORVALOR_FACTURAHDR_Update_X"
            comme.CommandType = CommandType.StoredProcedure
            comme.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            comme.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            comme.Parameters.Add("@NCorteX", SqlDbType.NVarChar).Value = NCorteX
            ' SqlDbType.Date keeps only the calendar part of FechaFactura, and any time of day the
            ' caller sends is discarded.
            comme.Parameters.Add("@FechaFactura", SqlDbType.Date).Value = FechaFactura
            comme.Connection.Open()
            ' ExecuteNonQuery returns the affected-row count reported by the procedure. If the
            ' procedure suppresses row counts, the result is -1, and the method reports
            ' UNSUCCESSFULL even when rows changed.
            If comme.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Disposing the connection here closes it on every exit path, including the early
            ' returns inside Try and the Catch branch.
            conne.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves a new correlative for the X cut of one register and reports success whenever no
    ''' exception occurs.
    ''' </summary>
    <WebMethod(Description:="Actualiza corelativo del Cierre X ")>
    Public Function UpdateCorrelativoCorteX(Numero As String, CodCaja As String) As String
        Dim conne As New SqlConnection
        Dim comme As New SqlCommand
        Try
            conne.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comme.Connection = conne
            comme.CommandText = "sp_NORVALOR_CAJA_Update_CorrelativoCorteX"
            comme.CommandType = CommandType.StoredProcedure
            ' The stored value is the result of IncDecFunc on Numero with the "SUMA" mode, not
            ' Numero as received, so callers pass the current correlative rather than the next
            ' one.
            comme.Parameters.Add("@Numero", SqlDbType.NVarChar).Value = IncDecFunc(Numero, "SUMA")
            comme.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            comme.Connection.Open()
            ' The affected-row count is ignored here, so an update that matches no register still
            ' returns SUCCESSFULL.
            comme.ExecuteNonQuery()
            ' The connection is closed and disposed here and again in Finally. A second Dispose on
            ' a SqlConnection has no effect, so the repeat is harmless.
            comme.Connection.Close()
            comme.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return ex.Message
        Finally
            conne.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The result sets are assigned names purely by position, so the procedure must return at least
    ''' nine of them in this exact order. If it returns fewer, Tables(n) throws, and because there
    ''' is no Try, the error reaches the client as a SOAP fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con datos del Cierre X de una caja")>
    Public Function GetCierre_Z_MovimientosCaja(CodApertura As String, CodigoVendedorPOS As String, Orden As Integer) As DataSet
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New System.Data.DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comm.Connection = conn
        comm.CommandText = "NORVALOR_Get_ARQUEOCAJA_Z_CantidaMovimientostotalescaja"
        comm.CommandType = CommandType.StoredProcedure
        comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        comm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = CodigoVendedorPOS
        comm.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
        ' This repeats the CommandType already set above and changes nothing.
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        ' Without a table name, Fill names the result sets Table, Table1, Table2 and so on. The
        ' lines below replace those with names that clients use as keys.
        da.Fill(ds)
        ' For example, the first SELECT in the procedure becomes "Montos" and the ninth becomes
        ' "Reintegros". Reordering the procedure's SELECTs silently mislabels the tables.
        ds.Tables(0).TableName = "Montos"
        ds.Tables(1).TableName = "Contadores"
        ds.Tables(2).TableName = "Egresos"
        ds.Tables(3).TableName = "NCreditos"
        ds.Tables(4).TableName = "Vueltos"
        ds.Tables(5).TableName = "Boveda"
        ds.Tables(6).TableName = "Anticipos"
        ds.Tables(7).TableName = "FondoDeCaja"
        ds.Tables(8).TableName = "Reintegros"
        Return ds
    End Function

    ''' <summary>
    ''' Returns the raw result sets of the partial-count check without interpreting them. The
    ''' Boolean verdict comes from NORVALOR_CIERRE_Z_VerificaCantCierresX.
    ''' </summary>
    <WebMethod(Description:="Verifica la cantidad de corteX sean iguales a la cantidad de aperturasX")>
    Public Function NORVALOR_CIERRE_Z_ArqueosX(CodApertura As String, CodCaja As String) As DataSet
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New System.Data.DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comm.Connection = conn
        comm.CommandText = "NORVALOR_Get_ARQUEOCAJA_Z_ArqueosX"
        comm.CommandType = CommandType.StoredProcedure
        ' Parameters are matched by name, so the order in which they are added does not have to
        ' follow the procedure's declaration.
        comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = comm
        ' The DataSet is returned with the default table names Table, Table1 and so on, and
        ' nothing in it is inspected here.
        da.Fill(ds)
        Return ds
    End Function

    ''' <summary>
    ''' Turns the procedure's first result row into a yes/no answer about whether the partial cuts
    ''' are complete.
    ''' </summary>
    <WebMethod(Description:="Verifica la cantidad de corteX sean iguales a la cantidad de aperturasX")>
    Public Function NORVALOR_CIERRE_Z_VerificaCantCierresX(CodApertura As String, CodCaja As String) As Boolean
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New System.Data.DataSet
        conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        comm.Connection = conn
        comm.CommandText = "NORVALOR_CIERRE_ValidaCantCierresX"
        comm.CommandType = CommandType.StoredProcedure
        comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        da.SelectCommand = comm
        da.Fill(ds)
        ' A missing result set and an empty one both return False, so "no data" is treated the
        ' same as "not ready".
        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read. For example, FacturasSinArquear = 0 gives True and
                ' FacturasSinArquear = 3 gives False. If the column is absent, DataRow.Item
                ' throws, and with no Try the error reaches the client as a SOAP fault.
                If ds.Tables(0).Rows(0).Item("FacturasSinArquear") = 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Records one cash count for an opening, taking every amount from row 0 of Datos plus the
    ''' Orden argument. Any further rows in Datos are ignored.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")>
    Public Function CreateArqueoCaja(Datos As DataTable, Orden As Integer) As String
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Try
            ' When Datos has no rows, the procedure is never called, yet the method still reaches
            ' Return "SUCCESSFULL" below.
            If Datos.Rows.Count > 0 Then
                conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
                comm.Connection = conn
                comm.CommandText = "NORVALOR_Arqueodecaja"
                comm.CommandType = CommandType.StoredProcedure
                ' Each column name read from Datos must exist. A missing column throws, and the
                ' Catch turns it into "UNSUCCESSFULL " followed by the message.
                comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Rows(0)("CodApertura")
                comm.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar).Value = Datos.Rows(0)("CodVendedorPOS")
                comm.Parameters.Add("@Orden", SqlDbType.Int).Value = Orden
                comm.Parameters.Add("@TotalEfectivo", SqlDbType.Decimal).Value = Datos.Rows(0)("Efectivo")
                comm.Parameters.Add("@TotalCheque", SqlDbType.Decimal).Value = Datos.Rows(0)("Cheque")
                comm.Parameters.Add("@TotalTDebito", SqlDbType.Decimal).Value = Datos.Rows(0)("Debito")
                comm.Parameters.Add("@TotalTCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("Credito")
                comm.Parameters.Add("@TotalTAlimentacion", SqlDbType.Decimal).Value = Datos.Rows(0)("TiAlim")
                comm.Parameters.Add("@TotalNCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("NC")
                ' The single "Egresos" column is sent twice, as both @TotalVales and the next
                ' parameter, @TotalRetiros.
                comm.Parameters.Add("@TotalVales", SqlDbType.Decimal).Value = Datos.Rows(0)("Egresos")
                comm.Parameters.Add("@TotalRetiros", SqlDbType.Decimal).Value = Datos.Rows(0)("Egresos")
                comm.Parameters.Add("@TotalEfectivoContabilizado", SqlDbType.Decimal).Value = Datos.Rows(0)("Total")
                comm.Parameters.Add("@TotalTrans", SqlDbType.Decimal).Value = Datos.Rows(0)("Transferencia")
                comm.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Datos.Rows(0)("Comentario")
                ' Date.Today carries midnight, so the stored timestamp has no time of day even
                ' though the parameter is DateTime.
                comm.Parameters.Add("@FechaHoraArqueo", SqlDbType.DateTime).Value = Date.Today
                ' Every count written through this method is marked as accounted for.
                comm.Parameters.Add("@Contabilizado", SqlDbType.Bit).Value = True
                comm.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalPagoNotaCredito")
                comm.Parameters.Add("@TotalDolares", SqlDbType.Decimal).Value = Datos.Rows(0)("Dolares")
                comm.Parameters.Add("@TotalTransferenciaUSD", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaUSD")
                comm.Parameters.Add("@TotalTarjetaUSD", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaUSD")
                comm.Parameters.Add("@TotalEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("Euros")
                comm.Parameters.Add("@TotalTransferenciaEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaEuros")
                comm.Parameters.Add("@TotalTarjetaEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaEuros")
                comm.Parameters.Add("@TotalPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("Pesos")
                comm.Parameters.Add("@TotalTransferenciaPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaPesos")
                comm.Parameters.Add("@TotalTarjetaPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaPesos")
                comm.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalMerchant")
                comm.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalMegaSoft")
                comm.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalPagoMovil")
                comm.Connection.Open()
                comm.ExecuteNonQuery()
            End If
            ' On the empty-Datos path, the connection was never opened. Close on an unopened
            ' connection does nothing, so execution reaches the success return.
            comm.Parameters.Clear()
            comm.Connection.Close()
            comm.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Failures start with "UNSUCCESSFULL " followed by the message, so callers can test
            ' the prefix rather than the exact text.
            Return "UNSUCCESSFULL " & ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the register closing from row 0 of Datos. Unlike CreateArqueoCaja, it does not check
    ''' for rows first.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function CreateCierreCaja(Datos As DataTable, NombreVendedorPos As String) As String
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comm.Connection = conn
            comm.CommandText = "NORVALOR_Cierredecaja"
            comm.CommandType = CommandType.StoredProcedure
            ' With an empty Datos, Rows(0) throws at this line, and the Catch returns only the
            ' error text.
            comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = Datos.Rows(0)("CodApertura")
            comm.Parameters.Add("@TotalEfectivo", SqlDbType.Decimal).Value = Datos.Rows(0)("Efectivo")
            comm.Parameters.Add("@TotalCheque", SqlDbType.Decimal).Value = Datos.Rows(0)("Cheque")
            comm.Parameters.Add("@TotalTDebito", SqlDbType.Decimal).Value = Datos.Rows(0)("Debito")
            comm.Parameters.Add("@TotalTCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("Credito")
            comm.Parameters.Add("@TotalTAlimentacion", SqlDbType.Decimal).Value = Datos.Rows(0)("TiAlim")
            comm.Parameters.Add("@TotalNCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("NC")
            comm.Parameters.Add("@TotalVales", SqlDbType.Decimal).Value = Datos.Rows(0)("Egresos")
            comm.Parameters.Add("@TotalRetiros", SqlDbType.Decimal).Value = Datos.Rows(0)("Egresos")
            comm.Parameters.Add("@TotalEfectivoContabilizado", SqlDbType.Decimal).Value = Datos.Rows(0)("Total")
            comm.Parameters.Add("@TotalTrans", SqlDbType.Decimal).Value = Datos.Rows(0)("Transferencia")
            comm.Parameters.Add("@Comentario", SqlDbType.NVarChar).Value = Datos.Rows(0)("Comentario")
            ' The vendor code comes from the CodVendedorPOS column, while the vendor name comes
            ' from the NombreVendedorPos argument, so both sources must describe the same person.
            comm.Parameters.Add("@CodigoVendedor", SqlDbType.NVarChar).Value = Datos.Rows(0)("CodVendedorPOS")
            comm.Parameters.Add("@NombreVendedor", SqlDbType.NVarChar).Value = NombreVendedorPos
            ' The closing number is read from the NCorteZ column of Datos, not passed as a
            ' separate argument.
            comm.Parameters.Add("@NCierre", SqlDbType.NVarChar).Value = Datos.Rows(0)("NCorteZ")
            comm.Parameters.Add("@TotalPagoNotaCredito", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalPagoNotaCredito")
            comm.Parameters.Add("@TotalDolares", SqlDbType.Decimal).Value = Datos.Rows(0)("Dolares")
            comm.Parameters.Add("@TotalTransferenciaUSD", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaUSD")
            comm.Parameters.Add("@TotalTarjetaUSD", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaUSD")
            comm.Parameters.Add("@TotalEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("Euros")
            comm.Parameters.Add("@TotalTransferenciaEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaEuros")
            comm.Parameters.Add("@TotalTarjetaEuros", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaEuros")
            comm.Parameters.Add("@TotalPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("Pesos")
            comm.Parameters.Add("@TotalTransferenciaPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("TransferenciaPesos")
            comm.Parameters.Add("@TotalTarjetaPesos", SqlDbType.Decimal).Value = Datos.Rows(0)("TarjetaPesos")
            comm.Parameters.Add("@VueltoEfectivoUSD", SqlDbType.Decimal).Value = Datos.Rows(0)("VueltoEfectivoUSD")
            comm.Parameters.Add("@VueltoEfectivoEUR", SqlDbType.Decimal).Value = Datos.Rows(0)("VueltoEfectivoEUR")
            comm.Parameters.Add("@VueltoEfectivoCOP", SqlDbType.Decimal).Value = Datos.Rows(0)("VueltoEfectivoCOP")
            comm.Parameters.Add("@PaseaBoveda", SqlDbType.Decimal).Value = Datos.Rows(0)("PaseaBoveda")
            comm.Parameters.Add("@TotalMerchant", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalMerchant")
            comm.Parameters.Add("@TotalMegaSoft", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalMegaSoft")
            comm.Parameters.Add("@TotalPagoMovil", SqlDbType.Decimal).Value = Datos.Rows(0)("TotalPagoMovil")
            comm.Connection.Open()
            comm.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Inside this Catch, Err.Description holds the message of the caught exception.
            ' Failures return bare text with no prefix, so only an exact "SUCCESSFULL" means
            ' success.
            Return Err.Description
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Marks one opening as closed. The affected-row count is ignored, so an unknown CodApertura
    ''' still returns SUCCESSFULL.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function UpdateAperturaCajaCerrar(CodApertura As String) As String
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Try
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comm.Connection = conn
            comm.CommandText = "NORVALOR_UpdateAperturaCajaCerrar"
            comm.CommandType = CommandType.StoredProcedure
            comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            comm.Connection.Open()
            comm.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return Err.Description
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts a closing-summary row for an opening, combining the caller's identifiers with branch
    ''' data read from the parameterization DataSet.
    ''' </summary>
    <WebMethod(Description:="Se realiza cierre de la caja")>
    Public Function CreateNORVALOR_RESUMENCIERRECAJA(CodApertura As String, CodCaja As String) As String
        Dim conn As New SqlConnection
        Dim comm As New SqlCommand
        Dim DtResponse As New DataSet
        Try
            ' The branch fields below require this DataSet to contain a table named "Sucursal"
            ' with at least one row, and only that first row is used.
            DtResponse = GetParametrizacionSelectAll()
            conn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            comm.Connection = conn
            comm.CommandText = "NORVALOR_INSERTAR_NORVALOR_RESUMENCIERRECAJA"
            comm.CommandType = CommandType.StoredProcedure
            ' The opening code is sent as both the closing number and the opening code, so the two
            ' fields always hold the same value for rows written here.
            comm.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = CodApertura
            comm.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            comm.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            ' DateTime.Now keeps the server's local time of day, unlike the midnight-only value
            ' used by CreateArqueoCaja.
            comm.Parameters.Add("@FechaCierre", SqlDbType.DateTime).Value = DateTime.Now
            ' If the "Sucursal" table is missing, the name lookup returns Nothing and the next
            ' access throws. If the table exists but has no rows, Rows(0) throws. In both cases,
            ' the Catch returns the error text instead of SUCCESSFULL.
            comm.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = DtResponse.Tables("Sucursal").Rows(0)("CodigoSucursal")
            comm.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = DtResponse.Tables("Sucursal").Rows(0)("NombreSucursal")
            comm.Connection.Open()
            comm.ExecuteNonQuery()
            Return "SUCCESSFULL"
        Catch ex As Exception
            Return Err.Description
        Finally
            conn.Dispose()
        End Try
    End Function

End Class
