' Web service methods that carry cash-register data from branch points of sale into a central
' back-office database through stored procedures, and read consolidated data back. A refund upload
' writes one header from the first table of the incoming DataSet and then one line per non-deleted
' row of the second table, stamping every call with the branch id and name passed by the caller. A
' register closing summary is inserted only after an existence check keyed on closing number,
' register, opening code and branch id, so a repeated call returns "SUCCESSFULL" without a second
' insert. Other methods return consolidated summaries and closings as DataSets, or mark a summary
' as sent. Each method builds its own connection from NORVALOR_BACKOFICE_ConnectionString rather
' than sharing one.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlDbType

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Reintegro"
    ''' <summary>
    ''' Header fields come only from Rows(0) of Tables(0) and line fields from Tables(1), so an
    ''' empty header table or a missing column raises an exception that is rethrown to the caller.
    ''' The header and line calls share no transaction: when a line insert fails, the header and any
    ''' earlier lines stay written. Success is signalled only by the return value "0"; every failure
    ''' surfaces as an exception.
    ''' </summary>
    <WebMethod(Description:="Crea la Recibo de Cobro en el servidor central de POS")>
    Public Function CreateUpdateReintegroTransConsolidado(ByVal Reintegro As DataSet, ByVal IDSucursal As String, ByVal Sucursal As String) As String
        ' Holds the name of the stage being written, "REINTEGROHDR" during the header call and
        ' "REINTEGROLINE" during the loop, so the rethrown message names where the failure
        ' happened.
        Dim strTable As String


        Dim oConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection
        Try
            Dim oSqlCommand As New System.Data.SqlClient.SqlCommand
            oConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            strTable = "REINTEGROHDR"
            oSqlCommand.Connection = oConnection
            ' The connection is opened once and reused for the header and every line call; only
            ' the Dispose in Finally closes it.
            oSqlCommand.Connection.Open()
            ' Stored procedure parameters are bound by name, so each name here must match one
            ' declared by the header procedure. No sizes are given, so string lengths follow the
            ' values assigned.
            oSqlCommand.Parameters.Add("@NroReInt", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Fecha", SqlDbType.DateTime)
            oSqlCommand.Parameters.Add("@Hora", SqlDbType.Time)
            oSqlCommand.Parameters.Add("@Rif", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Monto", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@MontoUsd", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@NumNC", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CorteX", SqlDbType.Bit)
            oSqlCommand.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodSerieCaja", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            oSqlCommand.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            oSqlCommand.Parameters.Add("@Orden", SqlDbType.Int)
            oSqlCommand.Parameters.Add("@Error", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@IdSucursal", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandText = "NORVALOR_INSERTAR_REINTEGROHDR_CONSOLIDADO"
            strTable = "REINTEGROHDR"
            ' Values are copied from the DataRow as objects; a DBNull in the row is sent as SQL
            ' NULL.
            oSqlCommand.Parameters("@NroReInt").Value = Reintegro.Tables(0).Rows(0)("NroReInt")
            oSqlCommand.Parameters("@Fecha").Value = Reintegro.Tables(0).Rows(0)("Fecha")
            oSqlCommand.Parameters("@Hora").Value = Reintegro.Tables(0).Rows(0)("Hora")
            oSqlCommand.Parameters("@Rif").Value = Reintegro.Tables(0).Rows(0)("Rif")
            oSqlCommand.Parameters("@NomCliente").Value = Reintegro.Tables(0).Rows(0)("NomCliente")
            oSqlCommand.Parameters("@Monto").Value = Reintegro.Tables(0).Rows(0)("Monto")
            oSqlCommand.Parameters("@MontoUsd").Value = Reintegro.Tables(0).Rows(0)("MontoUsd")
            oSqlCommand.Parameters("@NumNC").Value = Reintegro.Tables(0).Rows(0)("NumNC")
            oSqlCommand.Parameters("@NumNCFiscal").Value = Reintegro.Tables(0).Rows(0)("NumNCFiscal")
            oSqlCommand.Parameters("@CodCliente").Value = Reintegro.Tables(0).Rows(0)("CodCliente")
            oSqlCommand.Parameters("@NCorteZ").Value = Reintegro.Tables(0).Rows(0)("NCorteZ")
            oSqlCommand.Parameters("@CorteX").Value = Reintegro.Tables(0).Rows(0)("CorteX")
            oSqlCommand.Parameters("@NCorteX").Value = Reintegro.Tables(0).Rows(0)("NCorteX")
            oSqlCommand.Parameters("@CodCaja").Value = Reintegro.Tables(0).Rows(0)("CodCaja")
            oSqlCommand.Parameters("@NomCaja").Value = Reintegro.Tables(0).Rows(0)("NomCaja")
            oSqlCommand.Parameters("@CodApertura").Value = Reintegro.Tables(0).Rows(0)("CodApertura")
            oSqlCommand.Parameters("@CodSerieCaja").Value = Reintegro.Tables(0).Rows(0)("CodSerieCaja")
            oSqlCommand.Parameters("@CodigoVendedorPOS").Value = Reintegro.Tables(0).Rows(0)("CodigoVendedorPOS")
            oSqlCommand.Parameters("@Usuario").Value = Reintegro.Tables(0).Rows(0)("Usuario")
            oSqlCommand.Parameters("@TasaUSD").Value = Reintegro.Tables(0).Rows(0)("TasaUSD")
            oSqlCommand.Parameters("@TasaEUR").Value = Reintegro.Tables(0).Rows(0)("TasaEUR")
            oSqlCommand.Parameters("@TasaCOP").Value = Reintegro.Tables(0).Rows(0)("TasaCOP")
            oSqlCommand.Parameters("@FechaCreacion").Value = Reintegro.Tables(0).Rows(0)("FechaCreacion")
            oSqlCommand.Parameters("@FechaModificacion").Value = Reintegro.Tables(0).Rows(0)("FechaModificacion")
            oSqlCommand.Parameters("@Orden").Value = Reintegro.Tables(0).Rows(0)("Orden")
            ' @Error is always sent as an empty string with the default input direction, so
            ' anything the procedure writes to it is not read here.
            oSqlCommand.Parameters("@Error").Value = ""
            ' Branch identity comes from the method arguments rather than from the DataSet, so the
            ' same id and name are stamped on the header and every line.
            oSqlCommand.Parameters("@IdSucursal").Value = IDSucursal
            oSqlCommand.Parameters("@Sucursal").Value = Sucursal
            ' The affected-row count is ignored; the header is taken as written when no exception
            ' occurs.
            oSqlCommand.ExecuteNonQuery()

            ' Clearing is required because the line procedure takes a different parameter set;
            ' keeping the header parameters would send names the line procedure does not declare.
            ' The command and its open connection are reused.
            oSqlCommand.Parameters.Clear()
            oSqlCommand.Parameters.Add("@NroReInt", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NroLinea", SqlDbType.Int)
            oSqlCommand.Parameters.Add("@Fecha", SqlDbType.DateTime)
            oSqlCommand.Parameters.Add("@NumNC", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NumNCFiscal", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Monto", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NroLote", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CuentaSAP", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@MontoITF", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@MontoUsd", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@BancoTransferenciaOM", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NTransaccionOM", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@TipoMonedaOM", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            oSqlCommand.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CorteX", SqlDbType.Bit)
            oSqlCommand.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@IdSucursal", SqlDbType.NVarChar)
            oSqlCommand.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

            strTable = "REINTEGROLINE"
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandText = "NORVALOR_INSERTAR_REINTEGROLINE_CONSOLIDADO"
            ' An empty Tables(1) leaves only the header written. Deleted rows are skipped because
            ' reading a field of a deleted DataRow through the default version throws; for
            ' example, three rows with one deleted give two procedure calls.
            For i = 0 To Reintegro.Tables(1).Rows.Count - 1
                If Reintegro.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then

                    ' The refund number is taken from each line row, not from the header, so
                    ' nothing here forces lines to carry the header's number.
                    oSqlCommand.Parameters("@NroReInt").Value = Reintegro.Tables(1).Rows(i)("NroReInt")
                    oSqlCommand.Parameters("@NroLinea").Value = Reintegro.Tables(1).Rows(i)("NroLinea")
                    ' Unlike the header, the line date is not read from the row but set to the
                    ' server's current date with a midnight time.
                    oSqlCommand.Parameters("@Fecha").Value = Date.Today
                    oSqlCommand.Parameters("@NumNC").Value = Reintegro.Tables(1).Rows(i)("NumNC")
                    oSqlCommand.Parameters("@NumNCFiscal").Value = Reintegro.Tables(1).Rows(i)("NumNCFiscal")
                    oSqlCommand.Parameters("@Monto").Value = Reintegro.Tables(1).Rows(i)("Monto")
                    oSqlCommand.Parameters("@TipoCobro").Value = Reintegro.Tables(1).Rows(i)("TipoCobro")
                    oSqlCommand.Parameters("@FormadePago").Value = Reintegro.Tables(1).Rows(i)("FormadePago")
                    oSqlCommand.Parameters("@NTransaccion").Value = Reintegro.Tables(1).Rows(i)("NTransaccion")
                    oSqlCommand.Parameters("@NroLote").Value = Reintegro.Tables(1).Rows(i)("NroLote")
                    oSqlCommand.Parameters("@CodigoBanco").Value = Reintegro.Tables(1).Rows(i)("CodigoBanco")
                    oSqlCommand.Parameters("@NombreBanco").Value = Reintegro.Tables(1).Rows(i)("NombreBanco")
                    oSqlCommand.Parameters("@CuentaSAP").Value = Reintegro.Tables(1).Rows(i)("CuentaSAP")
                    oSqlCommand.Parameters("@CodFPago").Value = Reintegro.Tables(1).Rows(i)("CodFPago")
                    oSqlCommand.Parameters("@PorcISLR").Value = Reintegro.Tables(1).Rows(i)("PorcISLR")
                    oSqlCommand.Parameters("@MontoISLR").Value = Reintegro.Tables(1).Rows(i)("MontoISLR")
                    oSqlCommand.Parameters("@PorcITF").Value = Reintegro.Tables(1).Rows(i)("PorcITF")
                    oSqlCommand.Parameters("@MontoITF").Value = Reintegro.Tables(1).Rows(i)("MontoITF")
                    oSqlCommand.Parameters("@MontoUsd").Value = Reintegro.Tables(1).Rows(i)("MontoUsd")
                    oSqlCommand.Parameters("@BancoTransferenciaOM").Value = Reintegro.Tables(1).Rows(i)("BancoTransferenciaOM")
                    oSqlCommand.Parameters("@NTransaccionOM").Value = Reintegro.Tables(1).Rows(i)("NTransaccionOM")
                    oSqlCommand.Parameters("@TipoMonedaOM").Value = Reintegro.Tables(1).Rows(i)("TipoMonedaOM")
                    oSqlCommand.Parameters("@TasaUSD").Value = Reintegro.Tables(1).Rows(i)("TasaUSD")
                    oSqlCommand.Parameters("@TasaEUR").Value = Reintegro.Tables(1).Rows(i)("TasaEUR")
                    oSqlCommand.Parameters("@TasaCOP").Value = Reintegro.Tables(1).Rows(i)("TasaCOP")
                    oSqlCommand.Parameters("@NCorteZ").Value = Reintegro.Tables(1).Rows(i)("NCorteZ")
                    oSqlCommand.Parameters("@CorteX").Value = Reintegro.Tables(1).Rows(i)("CorteX")
                    oSqlCommand.Parameters("@NCorteX").Value = Reintegro.Tables(1).Rows(i)("NCorteX")
                    oSqlCommand.Parameters("@CodApertura").Value = Reintegro.Tables(1).Rows(i)("CodApertura")
                    oSqlCommand.Parameters("@CodCaja").Value = Reintegro.Tables(1).Rows(i)("CodCaja")
                    oSqlCommand.Parameters("@NomCaja").Value = Reintegro.Tables(1).Rows(i)("NomCaja")
                    oSqlCommand.Parameters("@CodigoVendedorPOS").Value = Reintegro.Tables(1).Rows(i)("CodigoVendedorPOS")
                    oSqlCommand.Parameters("@Usuario").Value = Reintegro.Tables(1).Rows(i)("Usuario")
                    oSqlCommand.Parameters("@IdFPagoSAP").Value = Reintegro.Tables(1).Rows(i)("IdFPagoSAP")
                    oSqlCommand.Parameters("@IdSucursal").Value = IDSucursal
                    oSqlCommand.Parameters("@Sucursal").Value = Sucursal
                    ' Each iteration overwrites every parameter value before executing, so no
                    ' value from a previous line leaks into the next.
                    oSqlCommand.ExecuteNonQuery()
                End If
            Next
            oSqlCommand.Parameters.Clear()
            ' "0" is the only value this method returns.
            Return "0"
        Catch ex As Exception
            ' Err.Description is the caught exception's message; the stage is appended, for
            ' example "<message> REINTEGROLINE". The new exception carries no inner exception, so
            ' only this text reaches the caller.
            Throw New Exception(Err.Description & " " & strTable)
        Finally
            ' Runs on both the success and failure paths, closing the connection opened above.
            oConnection.Dispose()
        End Try
    End Function

#End Region
#Region "ResumenCierreCaja"
    ' Endpoint Select all records. 

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetResumenCierreCaja() As DataSet
        ' Returns every result set the procedure produces, one DataTable each, named Table, Table1
        ' and so on by the adapter. There is no Try block, so a failure in Fill propagates to the
        ' caller without the connection being disposed here.
        Dim sqlConnection As SqlConnection
        Dim sqlSelect As SqlCommand
        Dim sqlInsert As SqlCommand
        Dim SqlDataAdapter1 As SqlDataAdapter
        Dim ds As DataSet

        ' Open connection.
        sqlConnection = New SqlConnection
        sqlSelect = New SqlCommand
        sqlInsert = New SqlCommand
        SqlDataAdapter1 = New SqlDataAdapter
        ds = New DataSet
        ' Setup ado.net objects.
        sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlSelect.Connection = sqlConnection
        ' No parameters are sent; which rows come back is decided entirely by the procedure.
        sqlSelect.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_Consolidado"
        sqlSelect.CommandType = CommandType.StoredProcedure
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed.
        SqlDataAdapter1.SelectCommand = sqlSelect

        ' Fill dataset with records.
        SqlDataAdapter1.Fill(ds)

        ' Return xml packet.
        sqlSelect.Connection.Close()
        sqlSelect.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' Returns "SUCCESSFULL" both when the summary is inserted and when it already exists, so
    ''' callers cannot tell the two apart. Insert errors are returned as the message text instead of
    ''' being thrown, unlike the refund upload. The existence check runs outside the Try, so its
    ''' failures, such as an empty Tables(0), propagate as exceptions.
    ''' </summary>
    <WebMethod(Description:="Envia Nota de credito al POS")>
    Public Function InsertConsolidadoResumenCierreDeCaja(ByVal DatosCierre As DataSet, ByVal IDSucursal As String, ByVal Sucursal As String) As String
        Dim strError As String
        Dim sqlConnection As SqlConnection
        Dim sqlInsert As SqlCommand
        ' The duplicate key is closing number, register code, opening code and branch id; the
        ' branch name plays no part. The check and the insert use separate connections and calls.
        If GetResumenCierreDeCajaExisteConsolidado(DatosCierre.Tables(0).Rows(0)("NroCierre"), DatosCierre.Tables(0).Rows(0)("CodCaja"), DatosCierre.Tables(0).Rows(0)("CodApertura"), IDSucursal) Then Return "SUCCESSFULL"
        ' Open connection.
        sqlConnection = New SqlConnection
        sqlInsert = New SqlCommand

        Try


            ' Setup ado.net objects.
            sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlInsert.Connection = sqlConnection
            sqlInsert.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_Insert_Consolidado"
            sqlInsert.CommandType = CommandType.StoredProcedure

            ' Specify parameters for the insert.
            sqlInsert.Parameters.Add("@NroCierre", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0)("NroCierre")
            sqlInsert.Parameters.Add("@FechaCierre", SqlDbType.DateTime).Value = DatosCierre.Tables(0).Rows(0)("FechaCierre")
            ' The six totals are passed through as integers as the caller supplied them; nothing
            ' here recounts or checks them.
            sqlInsert.Parameters.Add("@TotalFacturaHDR", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalFacturaHDR")
            sqlInsert.Parameters.Add("@TotalFacturaLINE", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalFacturaLINE")
            sqlInsert.Parameters.Add("@TotalCobroHDR", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalCobroHDR")
            sqlInsert.Parameters.Add("@TotalCobroLINE", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalCobroLINE")
            sqlInsert.Parameters.Add("@TotalNCreditoHDR", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalNCreditoHDR")
            sqlInsert.Parameters.Add("@TotalNCreditoLINE", SqlDbType.Int).Value = DatosCierre.Tables(0).Rows(0)("TotalNCreditoLINE")
            sqlInsert.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0)("CodCaja")
            sqlInsert.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = DatosCierre.Tables(0).Rows(0)("CodApertura")
            sqlInsert.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = IDSucursal
            sqlInsert.Parameters.Add("@Sucursal", SqlDbType.NVarChar).Value = Sucursal
            ' The connection is opened only after all parameters are set, just before the single
            ' execute.
            sqlInsert.Connection.Open()
            sqlInsert.ExecuteNonQuery()
            ' Only reached when ExecuteNonQuery returns without throwing; its row count is not
            ' checked.
            strError = "SUCCESSFULL"
        Catch ex As Exception
            ' The error message becomes the return value, so callers must compare against
            ' "SUCCESSFULL" to detect a failure.
            strError = Err.Description
        Finally
            sqlConnection.Dispose()
        End Try

        ' Returned after Finally has disposed the connection.
        Return strError
    End Function


    <WebMethod(Description:="Devuelve DataSet con todos los articulos")>
    Public Function GetResumenCierreDeCajaExisteConsolidado(ByVal NumCierre As String, ByVal Caja As String, ByVal CodApertura As String, ByVal Sucursal As String) As Boolean
        Dim sqlConnection As SqlConnection
        Dim sqlSelect As SqlCommand
        Dim SqlDataAdapter1 As SqlDataAdapter
        Dim ds As DataSet

        ' Open connection.
        sqlConnection = New SqlConnection
        sqlSelect = New SqlCommand
        SqlDataAdapter1 = New SqlDataAdapter
        ds = New DataSet
        ' Setup ado.net objects.
        sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlSelect.Connection = sqlConnection
        sqlSelect.CommandText = "sp_NORVALOR_RESUMENCIERRECAJA_Existe_Consolidado"
        sqlSelect.CommandType = CommandType.StoredProcedure
        ' All four keys are sent as strings, and the procedure does the matching.
        sqlSelect.Parameters.Add("@NumCierre", SqlDbType.NVarChar).Value = NumCierre
        sqlSelect.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        sqlSelect.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
        sqlSelect.Parameters.Add("@IDSucursal", SqlDbType.NVarChar).Value = Sucursal
        SqlDataAdapter1.SelectCommand = sqlSelect

        ' Fill dataset with records.
        SqlDataAdapter1.Fill(ds)

        ' Fill has already closed the connection; Close and Dispose here release it. There is no
        ' Try, so a failure in Fill propagates without reaching these lines.
        sqlSelect.Connection.Close()
        sqlSelect.Connection.Dispose()
        ' Existence means at least one row in the first result set; no result set or an empty one
        ' both give False. The row's contents are never examined.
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

    ''' <summary>
    ''' Only closing number, register code and opening code are sent, with no branch id, so the
    ''' procedure must identify the summary from these three keys alone.
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateResumenCierreDeCajaEnviadoASAPConsolidado(ByVal NumCierre As String, ByVal CodCaja As String, ByVal CodApertura As String) As String
        Dim sqlConnection As SqlConnection
        Dim sqlUpdate As SqlCommand


        ' Open connection.
        sqlConnection = New SqlConnection
        sqlUpdate = New SqlCommand

        Try
            sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlUpdate.Connection = sqlConnection
            ' Stored procedure named for the sent-to-SAP update; it receives only the three keys
            ' below.
            sqlUpdate.CommandText = "NORVALOR_UpdateRESUMENCIERRECAJAEnviadoASAPConsolidado"
            sqlUpdate.CommandType = CommandType.StoredProcedure


            sqlUpdate.Parameters.Add("@NumCierre", SqlDbType.NVarChar).Value = NumCierre
            sqlUpdate.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            sqlUpdate.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = CodApertura
            ' The connection is opened only after all three parameters are set.
            sqlUpdate.Connection.Open()
            ' "SUCCESSFULL" when at least one row was affected, "UNSUCCESSFULL" when none was, for
            ' example for an unknown closing. If the procedure suppresses row counts,
            ' ExecuteNonQuery returns -1 and the result reads "UNSUCCESSFULL" even when the update
            ' ran.
            If sqlUpdate.ExecuteNonQuery() > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Errors are returned as the message text, so callers must treat any value other than
            ' the two status strings as a failure.
            Return ex.Message
        Finally
            ' Runs after either Return, so the connection is disposed on every path through the
            ' Try.
            sqlConnection.Dispose()
        End Try
    End Function


#End Region
#Region "Cierre"
    ' Endpoint Select all records. 

    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")>
    Public Function GetCierreConsolidado() As DataSet
        ' Same pattern as GetResumenCierreCaja: no parameters, every result set returned as a
        ' DataTable, and no Try, so a failure in Fill reaches the caller without the connection
        ' being disposed here.
        Dim sqlConnection As SqlConnection
        Dim sqlSelect As SqlCommand
        Dim sqlInsert As SqlCommand
        Dim SqlDataAdapter1 As SqlDataAdapter
        Dim ds As DataSet

        ' Open connection.
        sqlConnection = New SqlConnection
        sqlSelect = New SqlCommand
        sqlInsert = New SqlCommand
        SqlDataAdapter1 = New SqlDataAdapter
        ds = New DataSet
        ' Setup ado.net objects.
        sqlConnection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlSelect.Connection = sqlConnection
        ' Row selection is left entirely to the procedure, since no parameters are sent.
        sqlSelect.CommandText = "sp_NORVALOR_CIERRE_SelectRow_Consolidado"
        sqlSelect.CommandType = CommandType.StoredProcedure
        SqlDataAdapter1.SelectCommand = sqlSelect

        ' Fill dataset with records.
        SqlDataAdapter1.Fill(ds)

        ' Return xml packet.
        sqlSelect.Connection.Close()
        ' Fill has already closed the connection; Close and Dispose here release it before the
        ' DataSet is returned.
        sqlSelect.Connection.Dispose()
        Return ds
    End Function

#End Region


End Class
