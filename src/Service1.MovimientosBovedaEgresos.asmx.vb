Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI
Imports System.Web
Imports System.Security.Cryptography
Imports Newtonsoft

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Apertura Caja Egreso"

    ''' <summary>
    ''' Passes each argument unchanged to one stored procedure call, which decides on its own
    ''' whether to insert or update, and turns the outcome into a string: "SUCCESSFULL" when at
    ''' least one row was reported affected, "UNSUCCESSFULL" otherwise, and the exception message
    ''' when anything throws. Callers must compare against these exact literals, because any other
    ''' text is an error message rather than a status.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en Transaccion de la Apertura de Caja Operativa")>
    Public Function CreateUpdateAperturaCajaEgreso(ByVal Codigo As String,
                                                   ByVal TipoCaja As String,
                                                   ByVal Fecha As String,
                                                   ByVal MontoApertura As Decimal,
                                                   ByVal SaldoAnterior As Decimal,
                                                   ByVal TotalApertura As Decimal,
                                                   ByVal Estatus As Boolean,
                                                   ByVal CodigoTipoCaja As String,
                                                   ByVal Fecha_Creacion As DateTime,
                                                   ByVal Fecha_Modificacion As DateTime,
                                                   ByVal Usuario As String,
                                                   ByVal SaldoTotal As Decimal,
                                                   ByVal Debitos As Decimal,
                                                   ByVal Estatus1 As Boolean,
                                                   ByVal Transferencia As Decimal,
                                                   ByVal Transferido As Decimal) As String
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Try
            ' The connection string comes from a member shared by the whole Service1 partial
            ' class, so every method in this file targets the same database.
            objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objcommand.Connection = objconection
            objcommand.CommandText = "sp_APERTURACAJA_InsertOrUpdateAperturaCajaEgresos"

            objcommand.CommandType = CommandType.StoredProcedure
            objcommand.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
            objcommand.Parameters.Add("@TipoCaja", SqlDbType.NVarChar).Value = TipoCaja
            ' Fecha goes to the procedure as text, exactly as the caller formatted it, unlike the
            ' two audit timestamps below, which are typed DateTime. Any interpretation of that
            ' text as a date happens on the database side.
            objcommand.Parameters.Add("@Fecha", SqlDbType.NVarChar).Value = Fecha
            objcommand.Parameters.Add("@MontoApertura", SqlDbType.Decimal).Value = MontoApertura
            objcommand.Parameters.Add("@SaldoAnterior", SqlDbType.Decimal).Value = SaldoAnterior
            objcommand.Parameters.Add("@TotalApertura", SqlDbType.Decimal).Value = TotalApertura
            ' Boolean arguments map to Bit, so True is sent as 1 and False as 0.
            objcommand.Parameters.Add("@Estatus", SqlDbType.Bit).Value = Estatus
            objcommand.Parameters.Add("@CodigoTipoCaja", SqlDbType.NVarChar).Value = CodigoTipoCaja
            objcommand.Parameters.Add("@Fecha_Creacion", SqlDbType.DateTime).Value = Fecha_Creacion
            objcommand.Parameters.Add("@Fecha_Modificacion", SqlDbType.DateTime).Value = Fecha_Modificacion
            objcommand.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            objcommand.Parameters.Add("@SaldoTotal", SqlDbType.Decimal).Value = SaldoTotal
            objcommand.Parameters.Add("@Debitos", SqlDbType.Decimal).Value = Debitos
            objcommand.Parameters.Add("@Estatus1", SqlDbType.Bit).Value = Estatus1
            objcommand.Parameters.Add("@Transferencia", SqlDbType.Decimal).Value = Transferencia
            objcommand.Parameters.Add("@Transferido", SqlDbType.Decimal).Value = Transferido
            ' ExecuteNonQuery needs an open connection, and unlike the data adapter methods below,
            ' nothing opens it implicitly here.
            objcommand.Connection.Open()

            ' ExecuteNonQuery returns the number of rows the procedure reports as affected. A
            ' procedure that suppresses row counts yields -1, which lands in the UNSUCCESSFULL
            ' branch even if data was written.
            If (objcommand.ExecuteNonQuery) > 0 Then
                objcommand.Parameters.Clear()
                objcommand.Connection.Close()
                objcommand.Connection.Dispose()
                Return "SUCCESSFULL"
            Else
                objcommand.Parameters.Clear()
                objcommand.Connection.Close()
                objcommand.Connection.Dispose()
                Return "UNSUCCESSFULL"
            End If

        Catch ex As Exception
            ' Only the connection is disposed on failure. Disposing it also closes it if Open had
            ' succeeded, so the error path needs no separate Close.
            objconection.Dispose()
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever result sets the procedure produces, under the DataSet's default table
    ''' names, since none are renamed here.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los tipos de egreso")>
    Public Function GetTipoEgresoAll() As DataSet
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "NORVALOR_TIPOEGRESO_SelectAll"

        objcommand.CommandType = CommandType.StoredProcedure
        '-----ejecuto procedimiento almacenado------
        objDataAdapter.SelectCommand = objcommand
        ' Fill opens the closed connection itself and closes it again when done, so no explicit
        ' Open is needed and the Close and Dispose that follow only release the object. There is
        ' no Try here, so an exception from Fill reaches the web service caller as a SOAP fault.
        objDataAdapter.Fill(dsDatos)
        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

#End Region

#Region "MOVIMIENTOS DE LA BOVEDA"

    ''' <summary>
    ''' Builds the next document number for vault movements from the single value the procedure
    ''' returns in the first cell of its first result set.
    ''' </summary>
    <WebMethod(Description:="Devuelve correlativo de Movimientos de boveda")>
    Public Function GetMovimientoBovedaCorrelativo() As String
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "NORVALOR_MOVIMIENTOSBOVEDA_CORRELATIVO"
        objcommand.CommandType = CommandType.StoredProcedure
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        ' A DBNull first cell means there is nothing to continue from, so numbering starts at the
        ' fixed eight-character "00000001". If the procedure returns no rows at all, Rows(0)
        ' throws, and with no Try here the caller receives a SOAP fault.
        If IsDBNull(dsDatos.Tables(0).Rows(0).Item(0)) Then
            Return "00000001"
        Else
            ' A non-null value is handed to IncDecFunc in "SUMA" mode, and whatever it returns
            ' becomes the correlative. The format of the resulting string is decided there, not
            ' here.
            Dim correlativo As String = IncDecFunc(dsDatos.Tables(0).Rows(0).Item(0), "SUMA")
            Return correlativo
        End If
    End Function

    ''' <summary>
    ''' Loads one movement as a header/detail pair for the given number and date. The procedure must
    ''' return at least two result sets, otherwise Tables(1) throws.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de las TABLAS MOVIMIENTOS_BOVEDAHDR Y MOVIMIENTOS_BOVEDALINE ")>
    Public Function GetMovimientosBovedaAll(ByVal Nrodoc As String, ByVal fecha As Date) As DataSet
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet

        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "sp_NORVALOR_MOVIMIENTOS_BOVEDA_SelectAll"
        objcommand.CommandType = CommandType.StoredProcedure
        objcommand.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = Nrodoc
        objcommand.Parameters.Add("@FechaTransaccion", SqlDbType.DateTime).Value = fecha
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        ' The names HDR and LINE match what CreateUpdate_MovimientoBoveda reads: header fields
        ' through Tables("HDR") and lines through Tables(1). A client can therefore edit the
        ' returned DataSet and send it back to be saved.
        dsDatos.Tables(0).TableName = "HDR"
        dsDatos.Tables(1).TableName = "LINE"

        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

    ''' <summary>
    ''' Takes no filter, and every row the procedure returns is passed on.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los movimientos de boveda")>
    Public Function GetbuscarMovimientosBovedaHDR() As DataSet
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "sp_Buscar_MovimientosBovedaHDR"
        ' With CommandType.Text the procedure name is sent as a plain SQL batch. SQL Server runs a
        ' procedure named as the first statement of a batch, so the procedure is still executed.
        objcommand.CommandType = CommandType.Text
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

    ''' <summary>
    ''' Saves one vault movement from a DataSet shaped like the one GetMovimientosBovedaAll returns:
    ''' one header row in HDR and any number of detail rows in the second table. The header insert
    ''' and all line inserts share one transaction, so either all are committed or, on any
    ''' exception, none are. The method then returns "SUCCESSFULL" or the exception text.
    ''' </summary>
    <WebMethod(Description:="Se realiza movimiento de la boveda")>
    Public Function CreateUpdate_MovimientoBoveda(ByVal datos As DataSet) As String
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Try
            Dim tablesTMP As String = "NORVALOR_MOVIMIENTOS_BOVEDAHDR"
            objcommand.Connection = objconection
            ' The connection must be open before BeginTransaction. Every command run on it
            ' afterward must carry that transaction, which is why the transaction is assigned to
            ' objcommand.
            objcommand.Connection.Open()
            objcommand.Transaction = objconection.BeginTransaction()
            ' Parameters are declared here with types only and filled afterward from the header
            ' row. Each cell value is sent as is, so a DBNull cell reaches the procedure as SQL
            ' NULL.
            objcommand.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@Motivo", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            objcommand.Parameters.Add("@Monto", SqlDbType.Decimal)
            objcommand.Parameters.Add("@RIF", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@NomReceptor", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@usuario", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@AprobadoPor", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            objcommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            objcommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            objcommand.Parameters.Add("@CodTenedorV", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@NomTenedorV", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@Anulado", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@NReferencia", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@HoraEmision", SqlDbType.Time)
            objcommand.Parameters.Add("@FechaAnulacion", SqlDbType.DateTime)
            ' Only row 0 of the header table is read, and any extra header rows are ignored.
            objcommand.Parameters("@NroTransaccion").Value = datos.Tables("HDR").Rows.Item(0).Item("NroTransaccion")
            objcommand.Parameters("@TipoTransaccion").Value = datos.Tables("HDR").Rows.Item(0).Item("TipoTransaccion")
            objcommand.Parameters("@Motivo").Value = datos.Tables("HDR").Rows.Item(0).Item("Motivo")
            ' The transaction date is the server's current date, not a value carried in the
            ' DataSet. A movement loaded one day and saved after midnight therefore gets the new
            ' day's date.
            objcommand.Parameters("@FechaTransaccion").Value = Date.Today
            objcommand.Parameters("@Monto").Value = datos.Tables("HDR").Rows.Item(0).Item("Monto")
            objcommand.Parameters("@RIF").Value = datos.Tables("HDR").Rows.Item(0).Item("RIF")
            objcommand.Parameters("@NomReceptor").Value = datos.Tables("HDR").Rows.Item(0).Item("NomReceptor")
            objcommand.Parameters("@Direccion").Value = datos.Tables("HDR").Rows.Item(0).Item("Direccion")
            objcommand.Parameters("@Telefono").Value = datos.Tables("HDR").Rows.Item(0).Item("Telefono")
            objcommand.Parameters("@Comentario").Value = datos.Tables("HDR").Rows.Item(0).Item("Comentario")
            objcommand.Parameters("@SucursalOrigen").Value = datos.Tables("HDR").Rows.Item(0).Item("SucursalOrigen")
            objcommand.Parameters("@CodSucursalOrigen").Value = datos.Tables("HDR").Rows.Item(0).Item("CodSucursalOrigen")
            objcommand.Parameters("@SucursalDestino").Value = datos.Tables("HDR").Rows.Item(0).Item("SucursalDestino")
            objcommand.Parameters("@CodSucursalDestino").Value = datos.Tables("HDR").Rows.Item(0).Item("CodSucursalDestino")
            objcommand.Parameters("@usuario").Value = datos.Tables("HDR").Rows.Item(0).Item("usuario")
            objcommand.Parameters("@AprobadoPor").Value = datos.Tables("HDR").Rows.Item(0).Item("AprobadoPor")
            objcommand.Parameters("@CodCtaSAP").Value = datos.Tables("HDR").Rows.Item(0).Item("CodCtaSAP")
            ' From here the header is addressed by index 0 instead of by the name HDR. The HDR
            ' table must therefore also be the first table in the DataSet, so that both halves
            ' read the same row.
            objcommand.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0).Item("TasaUSD")
            objcommand.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0).Item("TasaEUR")
            objcommand.Parameters("@TasaCOP").Value = datos.Tables(0).Rows(0).Item("TasaCOP")
            objcommand.Parameters("@CodTenedorV").Value = datos.Tables(0).Rows(0).Item("CodTenedorV")
            objcommand.Parameters("@NomTenedorV").Value = datos.Tables(0).Rows(0).Item("NomTenedorV")
            objcommand.Parameters("@Anulado").Value = datos.Tables(0).Rows(0).Item("Anulado")
            objcommand.Parameters("@NReferencia").Value = datos.Tables(0).Rows(0).Item("NReferencia")
            ' The emission time is likewise taken from the server clock at save time.
            objcommand.Parameters("@HoraEmision").Value = DateTime.Now.TimeOfDay
            objcommand.Parameters("@FechaAnulacion").Value = datos.Tables(0).Rows(0).Item("FechaAnulacion")
            objcommand.CommandType = CommandType.StoredProcedure
            objcommand.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAHDR"
            ' The header insert runs before any line, inside the transaction. If it throws,
            ' control jumps to the Catch and no line is attempted.
            objcommand.ExecuteNonQuery()
            ' Clearing removes the header parameters so the line procedure receives only the set
            ' declared next. The command object, connection and transaction are all reused.
            objcommand.Parameters.Clear()
            objcommand.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@NroLinea", SqlDbType.Int)
            objcommand.Parameters.Add("@Monto", SqlDbType.Decimal)
            objcommand.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@FechaTransaccion", SqlDbType.Date)
            objcommand.Parameters.Add("@CodSucursalDestino", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@SucursalDestino", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@CodSucursalOrigen", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@SucursalOrigen", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@CodCtaSAP", SqlDbType.NVarChar)
            objcommand.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            objcommand.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            objcommand.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            objcommand.Parameters.Add("@CodTipoMoneda", SqlDbType.NVarChar)
            tablesTMP = "NORVALOR_MOVIMIENTOS_BOVEDALINE"
            objcommand.CommandText = "NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDALINE"

            ' Lines are read by index from the second table, whatever its name. For example, with
            ' three rows where the middle one is marked Deleted, two line inserts run, for the
            ' first and third rows, after the single header insert.
            For Row As Integer = 0 To datos.Tables(1).Rows.Count - 1 Step 1
                ' Rows marked Deleted are skipped because reading their current values would
                ' throw. No delete call is issued for them, so a deleted row is simply not
                ' inserted.
                If Not (datos.Tables(1).Rows(Row).RowState = DataRowState.Deleted) Then
                    objcommand.Parameters("@NroTransaccion").Value = datos.Tables(1).Rows(Row).Item("NroTransaccion")
                    objcommand.Parameters("@NroLinea").Value = datos.Tables(1).Rows(Row).Item("NroLinea")
                    objcommand.Parameters("@Monto").Value = datos.Tables(1).Rows(Row).Item("Monto")
                    objcommand.Parameters("@TipoMoneda").Value = datos.Tables(1).Rows(Row).Item("TipoMoneda")
                    ' Each line gets the same server date as the header, so header and lines agree
                    ' on FechaTransaccion.
                    objcommand.Parameters("@FechaTransaccion").Value = Date.Today
                    objcommand.Parameters("@CodSucursalDestino").Value = datos.Tables(1).Rows(Row).Item("CodSucursalDestino")
                    objcommand.Parameters("@SucursalDestino").Value = datos.Tables(1).Rows(Row).Item("SucursalDestino")
                    objcommand.Parameters("@CodSucursalOrigen").Value = datos.Tables(1).Rows(Row).Item("CodSucursalOrigen")
                    objcommand.Parameters("@SucursalOrigen").Value = datos.Tables(1).Rows(Row).Item("SucursalOrigen")
                    objcommand.Parameters("@CodCtaSAP").Value = datos.Tables(1).Rows(Row).Item("CodCtaSAP")
                    ' The three exchange rates are never read from the line rows; every line
                    ' repeats the rates of the header row.
                    objcommand.Parameters("@TasaUSD").Value = datos.Tables(0).Rows(0).Item("TasaUSD")
                    objcommand.Parameters("@TasaEUR").Value = datos.Tables(0).Rows(0).Item("TasaEUR")
                    objcommand.Parameters("@CodTipoMoneda").Value = datos.Tables(1).Rows(Row).Item("CodTipoMoneda")
                    objcommand.Parameters("@TasaCOP").Value = datos.Tables(0).Rows(0).Item("TasaCOP")
                    objcommand.ExecuteNonQuery()
                End If
            Next

            ' The commit runs only after the header and every non-deleted line have been inserted
            ' without an exception.
            objcommand.Transaction.Commit()
            objcommand.Connection.Close()
            objcommand.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Disposing the connection while the transaction is still open rolls the transaction
            ' back. A failure in any line therefore also undoes the header insert.
            objconection.Dispose()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Marks an existing movement as voided, identified by its number and date, and records the
    ''' reference the caller supplies. Unlike the other writers in this file, it reports "0" when at
    ''' least one row was affected and "-1" when none was, and returns the exception message on
    ''' failure.
    ''' </summary>
    <WebMethod(Description:="Actualiza un Registro en la tabla de saldo")>
    Public Function UpdateMoviminetoBovedaEgresoAnulado(ByVal NroTransaccion As String, _
                                            ByVal FechaTransaccion As Date, _
                                            ByVal NReferencia As String) As String
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Try
            objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            objcommand.Connection = objconection
            objcommand.CommandText = "NORVALOR_MOVIMIENTOS_BOVEDAHDR_Update_TransaccionAnulada"

            objcommand.CommandType = CommandType.StoredProcedure
            objcommand.Parameters.Add("@NReferencia", SqlDbType.NVarChar).Value = NReferencia
            objcommand.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = NroTransaccion
            ' With SqlDbType.Date, only the date part of FechaTransaccion is sent, and any time of
            ' day is dropped.
            objcommand.Parameters.Add("@FechaTransaccion", SqlDbType.Date).Value = FechaTransaccion
            ' The void timestamp is the server's clock at the moment of the call, including the
            ' time of day.
            objcommand.Parameters.Add("@FechaAnulacion", SqlDbType.DateTime).Value = Date.Now()
            objcommand.Connection.Open()
            ' The same row-count rule applies as in the opening method: a procedure that
            ' suppresses counts makes ExecuteNonQuery return -1, so this method returns "-1".
            If (objcommand.ExecuteNonQuery) > 0 Then
                objcommand.Parameters.Clear()
                objcommand.Connection.Close()
                objcommand.Connection.Dispose()
                Return "0"
            Else
                objcommand.Parameters.Clear()
                objcommand.Connection.Close()
                objcommand.Connection.Dispose()
                Return "-1"
            End If
        Catch ex As Exception
            objconection.Dispose()
            Return ex.Message
        End Try
    End Function

    '-------------INGRESOS----------------
    <WebMethod(Description:="Devuelve DataSet con los tipos de ingreso")>
    Public Function GetTipoIngresoAll() As DataSet
        ' Follows the same pattern as GetTipoEgresoAll, for income types: Fill manages the
        ' connection, and errors are not caught.
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "NORVALOR_TIPOINGRESO_SelectAll"

        objcommand.CommandType = CommandType.StoredProcedure
        '-----ejecuto procedimiento almacenado------
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

    ''' <summary>
    ''' Works like GetMovimientoBovedaCorrelativo but reads a separate procedure, so income and
    ''' egress numbering come from independent sources. The DBNull and IncDecFunc handling is the
    ''' same.
    ''' </summary>
    <WebMethod(Description:="Devuelve correlativo de Movimientos de boveda")>
    Public Function GetMovimientoBovedaCorrelativoIngresos() As String
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "NORVALOR_MOVIMIENTOSBOVEDA_INGRESOS_CORRELATIVO"
        objcommand.CommandType = CommandType.StoredProcedure
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        ' The starting value here is also "00000001", so the first income movement and the first
        ' egress movement can carry the same number.
        If IsDBNull(dsDatos.Tables(0).Rows(0).Item(0)) Then
            Return "00000001"
        Else
            Dim correlativo As String = IncDecFunc(dsDatos.Tables(0).Rows(0).Item(0), "SUMA")
            Return correlativo
        End If
    End Function

    ''' <summary>
    ''' Works like GetMovimientosBovedaAll for income movements. Renaming the tables to HDR and LINE
    ''' gives the same DataSet shape that CreateUpdate_MovimientoBoveda reads.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con estructura de las TABLAS MOVIMIENTOS_BOVEDAHDR Y MOVIMIENTOS_BOVEDALINE ")>
    Public Function GetMovimientosBovedaIngresosAll(ByVal Nrodoc As String, ByVal fecha As Date) As DataSet
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet

        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "sp_NORVALOR_MOVIMIENTOS_BOVEDA_INGRESOS_SelectAll"
        objcommand.CommandType = CommandType.StoredProcedure
        objcommand.Parameters.Add("@NroTransaccion", SqlDbType.NVarChar).Value = Nrodoc
        objcommand.Parameters.Add("@FechaTransaccion", SqlDbType.DateTime).Value = fecha
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        dsDatos.Tables(0).TableName = "HDR"
        dsDatos.Tables(1).TableName = "LINE"

        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

    ''' <summary>
    ''' Works like GetbuscarMovimientosBovedaHDR for income movements, and also sends the procedure
    ''' name as a text batch with no parameters.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con los movimientos de boveda")>
    Public Function GetbuscarMovimientosBovedaHDR_Ingresos() As DataSet
        Dim objconection As New SqlConnection
        Dim objcommand As New SqlCommand
        Dim objDataAdapter As New SqlDataAdapter
        Dim dsDatos As New DataSet
        objconection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        objcommand.Connection = objconection
        objcommand.CommandText = "sp_Buscar_MovimientosBovedaHDR_Ingresos"
        objcommand.CommandType = CommandType.Text
        objDataAdapter.SelectCommand = objcommand
        objDataAdapter.Fill(dsDatos)
        objcommand.Connection.Close()
        objcommand.Connection.Dispose()
        Return dsDatos
    End Function

#End Region
End Class
