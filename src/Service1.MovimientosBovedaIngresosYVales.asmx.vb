Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports Newtonsoft.Json
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService
   

    ''' <summary>
    ''' Reads the header from row 0 of table "HDR" and the detail from table "LINE", then inserts
    ''' the header and each live line through one command on one connection and transaction. It
    ''' returns "SUCCESSFULL" on success or the exception text on failure, so callers must compare
    ''' the returned string rather than catch an exception. The DataSet must hold a "HDR" table with
    ''' at least one row and a "LINE" table. Missing tables, rows or columns throw inside the Try,
    ''' and the exception's message is returned.
    ''' </summary>
    <WebMethod(Description:="Se realiza movimiento de ingresos de la boveda")> _
    Public Function CreateUpdate_MovimientoBovedaIngresos(ByVal datos As DataSet) As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Try
            Dim strSQL As String = "NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR"
            cmd.Connection = cn
            ''open sql connection
            cmd.Connection.Open()
            ' Everything after this runs inside this transaction, so the header and all lines are
            ' committed together at the Commit call. If any insert throws, Commit is skipped and
            ' the catch block disposes the connection. With SqlClient, disposing the connection
            ' rolls back the uncommitted header and lines, so a partial movement is not kept.
            cmd.Transaction = cn.BeginTransaction()


            ' Parameters are declared here with types only and filled below. Their names must
            ' match the header insert procedure's parameters exactly, or the call fails at
            ' ExecuteNonQuery.
            cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            cmd.Parameters.Add("@RIF", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@usuario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NReferencia", SqlDbType.NVarChar)


            cmd.Parameters.Add("@HoraEmision", SqlDbType.Time)
            cmd.Parameters.Add("@FechaAnulacion", SqlDbType.DateTime)
            cmd.Parameters("@NroTransaccion").Value = datos.Tables("HDR").Rows(0)("NroTransaccion")
            cmd.Parameters("@TipoTransaccion").Value = datos.Tables("HDR").Rows(0)("TipoTransaccion")
            cmd.Parameters("@Motivo").Value = datos.Tables("HDR").Rows(0)("Motivo")
            ' The transaction date comes from the server clock (Date.Today), not from the DataSet,
            ' so any date the client put in the header row is ignored.
            cmd.Parameters("@FechaTransaccion").Value = Date.Today
            cmd.Parameters("@Monto").Value = datos.Tables("HDR").Rows(0)("Monto")
            cmd.Parameters("@RIF").Value = datos.Tables("HDR").Rows(0)("RIF")
            cmd.Parameters("@NomReceptor").Value = datos.Tables("HDR").Rows(0)("NomReceptor")
            cmd.Parameters("@Direccion").Value = datos.Tables("HDR").Rows(0)("Direccion")
            cmd.Parameters("@Telefono").Value = datos.Tables("HDR").Rows(0)("Telefono")
            cmd.Parameters("@Comentario").Value = datos.Tables("HDR").Rows(0)("Comentario")
            cmd.Parameters("@SucursalOrigen").Value = datos.Tables("HDR").Rows(0)("SucursalOrigen")
            cmd.Parameters("@CodSucursalOrigen").Value = datos.Tables("HDR").Rows(0)("CodSucursalOrigen")
            cmd.Parameters("@SucursalDestino").Value = datos.Tables("HDR").Rows(0)("SucursalDestino")
            cmd.Parameters("@CodSucursalDestino").Value = datos.Tables("HDR").Rows(0)("CodSucursalDestino")
            cmd.Parameters("@usuario").Value = datos.Tables("HDR").Rows(0)("usuario")
            cmd.Parameters("@AprobadoPor").Value = datos.Tables("HDR").Rows(0)("AprobadoPor")
            cmd.Parameters("@CodCtaSAP").Value = datos.Tables("HDR").Rows(0)("CodCtaSAP")
            ' From here the rates and remaining fields are read by index, from Tables(0) rather
            ' than Tables("HDR"). The values match the header row only when "HDR" is the first
            ' table in the DataSet.
            cmd.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0)("TasaUSD")
            cmd.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0)("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = datos.Tables(0).Rows(0)("TasaCOP")
            cmd.Parameters("@CodTenedorV").Value = datos.Tables(0).Rows(0)("CodTenedorV")
            cmd.Parameters("@NomTenedorV").Value = datos.Tables(0).Rows(0)("NomTenedorV")
            cmd.Parameters("@Anulado").Value = datos.Tables(0).Rows(0)("Anulado")
            cmd.Parameters("@NReferencia").Value = datos.Tables(0).Rows(0)("NReferencia")

            ' The issue time is the server's current time of day, as a TimeSpan. That type fits
            ' the SqlDbType.Time parameter.
            cmd.Parameters("@HoraEmision").Value = DateTime.Now.TimeOfDay
            ' The value is passed as read from the row. A DBNull in the DataSet reaches the
            ' procedure as SQL NULL, which is how a movement that was never voided carries no void
            ' date.
            cmd.Parameters("@FechaAnulacion").Value = datos.Tables(0).Rows(0)("FechaAnulacion")

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSHDR"
            cmd.ExecuteNonQuery()

            ' The same command object is reused for the lines so that it keeps its connection and
            ' open transaction. Clearing and re-adding is needed because the line procedure takes
            ' a different parameter set. CommandType stays StoredProcedure from the header step.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NroLinea", SqlDbType.Int)
            cmd.Parameters.Add("@Monto", SqlDbType.Decimal)
            cmd.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            cmd.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)

            strSQL = "NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE"
            cmd.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSLINE"

            ' Walks every row index of "LINE". For example, with 3 rows where row 1 is marked
            ' Deleted, only rows 0 and 2 are inserted. Reading fields of a deleted row would throw
            ' DeletedRowInaccessibleException, so the state check must come first.
            For i As Integer = 0 To datos.Tables("LINE").Rows.Count - 1

                If datos.Tables("LINE").Rows(i).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@NroTransaccion").Value = datos.Tables("LINE").Rows(i)("NroTransaccion")
                    cmd.Parameters("@NroLinea").Value = datos.Tables("LINE").Rows(i)("NroLinea")
                    cmd.Parameters("@FechaTransaccion").Value = Date.Today
                    cmd.Parameters("@Monto").Value = datos.Tables("LINE").Rows(i)("Monto")
                    cmd.Parameters("@TipoMoneda").Value = datos.Tables("LINE").Rows(i)("TipoMoneda")
                    cmd.Parameters("@SucursalOrigen").Value = datos.Tables("LINE").Rows(i)("SucursalOrigen")
                    cmd.Parameters("@CodSucursalDestino").Value = datos.Tables("LINE").Rows(i)("CodSucursalDestino")
                    cmd.Parameters("@SucursalDestino").Value = datos.Tables("LINE").Rows(i)("SucursalDestino")
                    cmd.Parameters("@CodSucursalOrigen").Value = datos.Tables("LINE").Rows(i)("CodSucursalOrigen")
                    cmd.Parameters("@CodCtaSAP").Value = datos.Tables("LINE").Rows(i)("CodCtaSAP")
                    ' Every line gets the exchange rates of header row 0. All lines of one
                    ' movement therefore share the header's USD, EUR and COP rates, whatever the
                    ' line rows contain.
                    cmd.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0)("TasaUSD")
                    cmd.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0)("TasaEUR")
                    ' The currency code is read from Tables(1) at the same index i as the "LINE"
                    ' row. This assumes "LINE" is the second table, or that Tables(1) has rows in
                    ' the same order and at least as many of them.
                    cmd.Parameters("@CodTipoMoneda").Value = datos.Tables(1).Rows(i)("CodTipoMoneda")
                    cmd.Parameters("@TasaCOP").Value = datos.Tables(0).Rows(0)("TasaCOP")

                    cmd.ExecuteNonQuery()
                End If
            Next

            ' The commit happens only after every line insert has returned. The connection is then
            ' closed and disposed before the success string is returned.
            cmd.Transaction.Commit()
            cmd.Connection.Close()

            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            ' On failure the connection is disposed, which also ends the open transaction, and the
            ' message is returned as the method's result instead of a fault.
            cn.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Calls the void-update procedure for one ingress movement, identified by number and
    ''' transaction date, and stores the reference and the current server timestamp as the void
    ''' date. It returns "0" when the procedure reports at least one affected row, "-1" when it
    ''' reports none, and the exception message on any failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza un Registro en la tabla de saldo")> _
    Public Function UpdateMoviminetoBovedaIngresoAnulado(ByVal NroTransaccion As String, ByVal FechaTransaccion As DateTime, ByVal NReferencia As String) As String
        Dim estado As String
        Dim cn As New SqlClient.SqlConnection
        Try
            Dim cmd As New SqlClient.SqlCommand

            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_Update_TransaccionAnulada"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NReferencia", SqlDbType.NVarChar).Value = NReferencia
            cmd.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
            cmd.Parameters.Add("@FechaTransaccion", SqlDbType.Date).Value = FechaTransaccion
            cmd.Parameters.Add("@FechaAnulacion", SqlDbType.DateTime).Value = DateTime.Now

            cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected-row count. If the procedure runs with SET
            ' NOCOUNT ON, it returns -1 and this method answers "-1" even when the update took
            ' place.
            If cmd.ExecuteNonQuery() > 0 Then
                cmd.Parameters.Clear()

                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "0"
            Else
                cmd.Parameters.Clear()

                cmd.Connection.Close()
                cmd.Connection.Dispose()
                Return "-1"
            End If


        Catch ex As Exception
            estado = ex.Message
            cn.Dispose()
        End Try
        ' estado is assigned only in the catch block. Both success branches return earlier, so
        ' reaching this line means an exception occurred.
        Return estado
    End Function

    '________________''''''''''''''''''''Tabla Maestra VALES ''''''''''''''''''''''''''''''''____________________________
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Vales")> _
 Public Function GetValesSelectAll() As DataSet
        ' Fills a DataSet from the select-all procedure for the voucher master, with no
        ' parameters. SqlDataAdapter.Fill opens the closed connection itself and closes it again
        ' afterwards. Result tables keep the default names "Table", "Table1" and so on, so callers
        ' must read them by index.
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_VALES_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Same pattern as GetValesSelectAll, but for the voucher line procedure, filtered by the
    ''' voucher number passed as NVarChar. An unknown number yields an empty table rather than an
    ''' error.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra vales LINE, Recibe como Parametro Nro.vale")> _
Public Function GetValesLineSelect(ByVal NroVale As String) As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_VALESLINE_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Header counterpart of GetValesLineSelect: same flow, a different procedure, and the same
    ''' NVarChar voucher-number parameter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra vales HDR, Recibe como Parametro Nro.vale")> _
    Public Function GetValesHDRSelect(ByVal NroVale As String) As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_VALESHDR_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroVale", SqlDbType.NVarChar).Value = NroVale
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Returns a voucher's header and lines as tables renamed "HDR" and "LINE". Nrodoc is a string
    ''' bound to an Int parameter, so its conversion happens when the command runs. Text such as
    ''' "A12" makes Fill throw, and there is no Try here, so the caller receives a fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de las TABLAS NORVALOR_VALESHDR y NORVALOR_VALESLINE ")> _
    Public Function GetValesAll(ByVal Nrodoc As String, ByVal fecha As DateTime) As DataSet
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_VALES_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NroVale", SqlDbType.Int).Value = Nrodoc
        cmd.Parameters.Add("@FechaTransaccion", SqlDbType.Date).Value = fecha
        da.SelectCommand = cmd
        da.Fill(ds)
        ' The renaming requires the procedure to return at least two result sets. With fewer,
        ' Tables(1) throws IndexOutOfRangeException after the data has already been read.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function


    ''' <summary>
    ''' Proposes the next voucher number without storing it. The procedure's single value is read
    ''' from row 0, column 0. DBNull, meaning no voucher exists yet, gives "000001". Any other value
    ''' is converted to text and passed to IncDecFunc with "SUMA". If the procedure returns no rows,
    ''' Rows(0) throws, and because there is no Try the caller gets a fault.
    ''' </summary>
    <WebMethod(Description:="Devuelve correlativo de los vales")> _
    Public Function GetValesCorrelativo() As String
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim Correlativo As String
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_VALES_CORRELATIVO"

        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
            Correlativo = "000001"
        Else
            Correlativo = IncDecFunc(CStr(ds.Tables(0).Rows(0)(0)), "SUMA")
        End If
        Return Correlativo
    End Function


End Class
