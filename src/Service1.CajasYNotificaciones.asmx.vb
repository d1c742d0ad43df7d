Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Web
Imports Newtonsoft.Json
Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Reads and maintains cash registers (cajas), their linked warehouses, payment forms and
    ''' refund forms, and the email and SMS notification recipient lists, always by calling stored
    ''' procedures on the back-office connection string. Each read builds a fresh connection and
    ''' command, lets a SqlDataAdapter fill a new DataSet, and returns that DataSet unchanged. Each
    ''' write opens its connection itself and reports its outcome as a string, "SUCCESSFULL" or the
    ''' exception message, so callers must compare the returned text instead of catching a fault.
    ''' CreateUpdateCaja runs its upsert and the delete-then-reinsert of the three child lists
    ''' inside one transaction, while DeleteCaja and the notification update commit each statement
    ''' on its own. The email update first calls GetCorreoNotificacionAll to find stored addresses
    ''' that are missing from the submitted set.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra caja")>
    Public Function GetCajaSelectAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' No Open call is needed, because Fill opens a closed connection itself and closes it
        ' again when it is done.
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_CAJA_SelectAll"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        ' Errors from the procedure or the connection are not caught here, so they reach the web
        ' service caller as a SOAP fault instead of a message string.
        da.Fill(ds)
        ' Fill has already closed the connection it opened, so this Close finds it closed, and
        ' Dispose then releases the connection object.
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con almacenes aignados a una caja")>
    Public Function GetCaja_Almacen(ByVal CodCaja As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_CAJA_ALMACENSelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        ' The NVarChar parameter has no declared size, so its length is taken from the value
        ' passed in.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Crea o Actualiza una caja")>
    Public Function CreateUpdateCaja(ByVal CodCaja As String, ByVal NomCaja As String, ByVal Departamento As String, ByVal FechaCreacion As DateTime, ByVal FechaModificacion As DateTime, ByVal Usuario As String, ByVal SerieSAP As String, ByVal NTicketFiscal As String, ByVal ModeloImpresora As String, ByVal NumInicialFact As String, ByVal NumActualFact As String, ByVal NumFinalFact As String, ByVal NumInicialNC As String, ByVal NumActualNC As String, ByVal NumFinalNC As String, ByVal PuertoImpresora As String, ByVal SerialImpresora As String, ByVal FacturaCredito As String, ByVal ValidarFecha As String, ByVal SolicitarVendedor As String, ByVal CierreX As String, ByVal IGTF As Boolean, ByVal CodCajaERP As String, ByVal ImpresoraVoucher As String, ByVal Merchant As Boolean, ByVal CodSeriePOS As String, ByVal NumSerieFactPOS As String, ByVal NumFactPOS As String, ByVal NumActualFactPOS As String, ByVal NumSerieNCPOS As String, ByVal NumNCPOS As String, ByVal NumActualNCPOS As String, ByVal SubModeloImpresora As String, ByVal TipoProceso As String, ByVal RutaTickera As String, ByVal ImpresoraReportes As String, ByVal BalanzaConectada As Boolean, ByVal PuertoBalanza As String, ByVal RFID As Boolean, ByVal DatosAlmacenes As DataSet, ByVal DatosFormaPago As DataSet, ByVal DatosFormaReintegro As DataSet) As String
        ' One connection and one command carry every statement below, so that all of them can run
        ' under the single transaction started before the first execute.
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateCajas"
            cmd.CommandType = CommandType.StoredProcedure
            ' Both dates come from the caller and are passed on unchanged, and nothing in this
            ' method stamps the current time.
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar).Value = NomCaja
            cmd.Parameters.Add("@Departamento", SqlDbType.NVarChar).Value = Departamento
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.DateTime).Value = FechaCreacion
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime).Value = FechaModificacion
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario

            ' Several procedure parameter names differ from the argument names, such as @SerieSap
            ' and @ValidarFechaN, so a rename must follow the procedure's names, not the
            ' argument's. The invoice and credit-note counters travel as text, not numbers.
            cmd.Parameters.Add("@SerieSap", SqlDbType.NVarChar).Value = SerieSAP
            cmd.Parameters.Add("@NTicketFiscal", SqlDbType.NVarChar).Value = NTicketFiscal
            cmd.Parameters.Add("@ModeloImpresora", SqlDbType.NVarChar).Value = ModeloImpresora
            cmd.Parameters.Add("@NumInicialFact", SqlDbType.NVarChar).Value = NumInicialFact
            cmd.Parameters.Add("@NumActualFact", SqlDbType.NVarChar).Value = NumActualFact
            cmd.Parameters.Add("@NumFinalFact", SqlDbType.NVarChar).Value = NumFinalFact
            cmd.Parameters.Add("@NumInicialNC", SqlDbType.NVarChar).Value = NumInicialNC
            cmd.Parameters.Add("@NumActualNC", SqlDbType.NVarChar).Value = NumActualNC
            cmd.Parameters.Add("@NumFinalNC", SqlDbType.NVarChar).Value = NumFinalNC
            cmd.Parameters.Add("@PuertoImpresora", SqlDbType.NVarChar).Value = PuertoImpresora
            cmd.Parameters.Add("@SerialImpresora", SqlDbType.NVarChar).Value = SerialImpresora
            cmd.Parameters.Add("@FacturaCredito", SqlDbType.NVarChar).Value = FacturaCredito
            cmd.Parameters.Add("@ValidarFechaN", SqlDbType.NVarChar).Value = ValidarFecha
            cmd.Parameters.Add("@SolicitarVendedor", SqlDbType.NVarChar).Value = SolicitarVendedor
            cmd.Parameters.Add("@CierreX", SqlDbType.NVarChar).Value = CierreX
            ' The Boolean arguments (IGTF, Merchant, BalanzaConectada, RFID) are sent as Bit, and
            ' every other value is sent as NVarChar or DateTime.
            cmd.Parameters.Add("@IGTF", SqlDbType.Bit).Value = IGTF

            cmd.Parameters.Add("@CodCajaERP", SqlDbType.NVarChar).Value = CodCajaERP
            cmd.Parameters.Add("@ImpresoraVoucher", SqlDbType.NVarChar).Value = ImpresoraVoucher
            cmd.Parameters.Add("@Merchant", SqlDbType.Bit).Value = Merchant
            cmd.Parameters.Add("@CodSeriePOS", SqlDbType.NVarChar).Value = CodSeriePOS
            cmd.Parameters.Add("@NumSerieFactPOS", SqlDbType.NVarChar).Value = NumSerieFactPOS
            cmd.Parameters.Add("@NumFactPOS", SqlDbType.NVarChar).Value = NumFactPOS
            cmd.Parameters.Add("@NumActualFactPOS", SqlDbType.NVarChar).Value = NumActualFactPOS
            cmd.Parameters.Add("@NumSerieNCPOS", SqlDbType.NVarChar).Value = NumSerieNCPOS
            cmd.Parameters.Add("@NumNCPOS", SqlDbType.NVarChar).Value = NumNCPOS
            cmd.Parameters.Add("@NumActualNCPOS", SqlDbType.NVarChar).Value = NumActualNCPOS
            cmd.Parameters.Add("@SubModeloImpresora", SqlDbType.NVarChar).Value = SubModeloImpresora
            cmd.Parameters.Add("@TipoProceso", SqlDbType.NVarChar).Value = TipoProceso
            cmd.Parameters.Add("@RutaTickera", SqlDbType.NVarChar).Value = RutaTickera
            cmd.Parameters.Add("@ImpresoraReportes", SqlDbType.NVarChar).Value = ImpresoraReportes
            cmd.Parameters.Add("@BalanzaConectada", SqlDbType.Bit).Value = BalanzaConectada
            cmd.Parameters.Add("@PuertoBalanza", SqlDbType.NVarChar).Value = PuertoBalanza
            cmd.Parameters.Add("@RFID", SqlDbType.Bit).Value = RFID
            ' BeginTransaction needs an open connection, so Open must come first. The command's
            ' Transaction property is set once and kept, so every later ExecuteNonQuery on this
            ' command runs inside it.
            cmd.Connection.Open()
            cmd.Transaction = cn.BeginTransaction()
            cmd.ExecuteNonQuery()

            ' This removes all 39 header parameters, so the delete procedure receives only
            ' @CodCaja.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters("@CodCaja").Value = CodCaja
            ' All warehouse links of the caja are deleted and then reinserted from the submitted
            ' rows, so the submitted set replaces the stored one. For example, stored A,B and
            ' submitted B,C leave exactly B,C.
            cmd.CommandText = "NORVALOR_DeleteCajasAlmacen"
            cmd.ExecuteNonQuery()
            ' These two parameters are added only after the delete has run, because that procedure
            ' takes just @CodCaja.
            cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AlmacenPredeterminado", SqlDbType.Bit)
            cmd.CommandText = "NORVALOR_InsertOrUpdateCajasAlmacen"
            ' Only Tables(0) is read. An empty table leaves the caja with no warehouses, and a
            ' null DataSet throws, which sends control to the Catch before the commit.
            For inRow = 0 To DatosAlmacenes.Tables(0).Rows.Count - 1
                ' Rows marked Deleted are skipped because reading their current values throws, and
                ' skipping them also drops them from the final set.
                If DatosAlmacenes.Tables(0).Rows(inRow).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@CodCaja").Value = CodCaja
                    cmd.Parameters("@CodigoAlmacen").Value = DatosAlmacenes.Tables(0).Rows(inRow).Item("CodigoAlmacen")
                    ' Each row sets its own default flag, and nothing here checks how many rows
                    ' are marked as the default.
                    cmd.Parameters("@AlmacenPredeterminado").Value = DatosAlmacenes.Tables(0).Rows(inRow).Item("AlmacenPredeterminado")
                    cmd.ExecuteNonQuery()
                End If
            Next

            ' Payment forms follow the same clear, delete-all, reinsert pattern, with each row
            ' read from its CodFPago column.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters("@CodCaja").Value = CodCaja
            cmd.CommandText = "NORVALOR_DeleteCajasFormaPago"
            cmd.ExecuteNonQuery()
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            cmd.CommandText = "NORVALOR_InsertOrUpdateCajasFormaPago"
            For inRow = 0 To DatosFormaPago.Tables(0).Rows.Count - 1
                If DatosFormaPago.Tables(0).Rows(inRow).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@CodCaja").Value = CodCaja
                    cmd.Parameters("@CodFPago").Value = DatosFormaPago.Tables(0).Rows(inRow).Item("CodFPago")
                    cmd.ExecuteNonQuery()
                End If
            Next

            ' Refund forms also reuse the @CodFPago name and the CodFPago column, so both child
            ' tables must expose a column with that name.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters("@CodCaja").Value = CodCaja
            cmd.CommandText = "NORVALOR_DeleteCajasFormaReintegro"
            cmd.ExecuteNonQuery()
            cmd.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
            cmd.CommandText = "NORVALOR_InsertOrUpdateCajasFormaReintegro"
            For inRow = 0 To DatosFormaReintegro.Tables(0).Rows.Count - 1
                If DatosFormaReintegro.Tables(0).Rows(inRow).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@CodCaja").Value = CodCaja
                    cmd.Parameters("@CodFPago").Value = DatosFormaReintegro.Tables(0).Rows(inRow).Item("CodFPago")
                    cmd.ExecuteNonQuery()
                End If
            Next

            ' The commit comes only after the header and all three child lists have been written,
            ' so a failure anywhere earlier leaves none of these changes committed.
            cmd.Transaction.Commit()
            cmd.Connection.Close()
            cmd.Connection.Dispose()
            ' Callers test for this exact literal, spelling included, so changing it breaks their
            ' success check.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Disposing the connection while the transaction is still uncommitted ends that
            ' transaction without committing it. The error then comes back as a plain message
            ' string.
            cn.Dispose()
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Elimina un Elemento del Maestro de caja")>
    Public Function DeleteCaja(ByVal CodCaja As String) As String
        ' No transaction is used here, so each delete commits as soon as it runs. If a later
        ' delete fails, the header row is already gone while some child rows may remain.
        Dim cn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            cmd.CommandText = "sp_NORVALOR_CAJA_DeleteRow"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            ' Unlike the reads, this method opens the connection explicitly, because
            ' ExecuteNonQuery does not open it the way Fill does.
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()

            ' Every child delete procedure takes only @CodCaja, so the parameter list is rebuilt
            ' with that one value before each call.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.CommandText = "NORVALOR_DeleteCajasAlmacen"
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.CommandText = "NORVALOR_DeleteCajasFormaPago"
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
            cmd.CommandText = "NORVALOR_DeleteCajasFormaReintegro"
            cmd.ExecuteNonQuery()

            cmd.Connection.Close()
            cmd.Connection.Dispose()
            ' The same literal success text as CreateUpdateCaja, which callers compare against.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Any failure is reported as the exception text, and deletes that have already run are
            ' not undone.
            cn.Dispose()
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra cajas, Recibe como Parametro Id. de la caja")>
    Public Function GetCajaSelect(ByVal CodCaja As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_CAJA_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        ' The code is passed through unchanged. Whether one row, several rows or none come back
        ' depends only on the procedure.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con formas de pago aignados a una caja")>
    Public Function GetCaja_FormaPago(ByVal CodCaja As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_CAJA_FORMAPAGOSelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        ' The result is the set of payment forms linked to the caja, which CreateUpdateCaja
        ' rewrites as a whole on each save.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con formas de reintegro aignados a una caja")>
    Public Function GetCaja_FormaReintegro(ByVal CodCaja As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_CAJA_FORMAREINTEGRO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        ' The result is the set of refund forms linked to the caja, which the refund section of
        ' CreateUpdateCaja also rewrites as a whole.
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con las formas de pago")>
    Public Function GetFormaPagoAll_MultiSelector() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        ' No parameters are sent, so the full list of payment forms comes back.
        cmd.CommandText = "sp_NORVALOR_FORMAPAGO_SelectAll_MultiSelector"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve DataSet con las formas de reintegro")>
    Public Function GetFormaReintegroAll_MultiSelector() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        ' No parameters are sent, so the full list of refund forms comes back.
        cmd.CommandText = "sp_NORVALOR_FORMAREINTEGRO_SelectAll_MultiSelector"
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con los correos a notificar")>
    Public Function GetCorreoNotificacion(ByVal Caso As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POS_GetListaCorreosNotificacion"
        cmd.CommandType = CommandType.StoredProcedure
        ' Caso is passed to the procedure unchanged, and the procedure alone decides which
        ' recipients match it.
        cmd.Parameters.Add("@Caso", SqlDbType.NVarChar).Value = Caso

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con todos los correos registrados")>
    Public Function GetCorreoNotificacionAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        ' CreateUpdateParametrizacionNotificacionesEmail calls this method to learn every stored
        ' address before it deletes the ones that are no longer wanted.
        cmd.CommandText = "NORVALOR_POS_GetListaCorreosNotificacionAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    ''' <summary>
    ''' The submitted DataSet becomes the full recipient list. Stored addresses that are absent from
    ''' it are deleted first, and then every row that is not marked Deleted is inserted or updated.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro de Parametrizaciones para envio de notificaciones Email")>
    Public Function CreateUpdateParametrizacionNotificacionesEmail(ByVal DatosNotificacion As DataSet, ByVal IdUsuario As String) As String
        Dim cn As New SqlConnection
        Try
            Dim cmd As New SqlCommand
            Dim ds As New DataSet
            Dim Filas As DataRow()
            cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' This connection serves only this method's own deletes and upserts, because
            ' GetCorreoNotificacionAll opens a connection of its own.
            cmd.Connection.Open()
            Try
                ds = GetCorreoNotificacionAll()
                ' An empty stored list skips the delete pass and goes straight to the upsert loop.
                If ds.Tables(0).Rows.Count > 0 Then
                    For i = 0 To ds.Tables(0).Rows.Count - 1
                        ' Single quotes are doubled so that an address containing an apostrophe is
                        ' matched literally, so O'Neil becomes the filter Email = 'O''Neil'.
                        ' DataTable.Select follows the table's CaseSensitive setting, which is
                        ' false unless the caller changed it.
                        Filas = DatosNotificacion.Tables(0).Select("Email = '" & Convert.ToString(ds.Tables(0).Rows(i).Item("Email")).Replace("'", "''") & "'")
                        ' Zero matches means the stored address was not submitted, so it is
                        ' deleted. Rows marked Deleted in the submitted table may still match here
                        ' but are skipped in the upsert loop.
                        If Filas.Count <= 0 Then
                            cmd.CommandText = "NORVALOR_NOTIFICACIONES_EMAIL_DeleteEmail"
                            cmd.CommandType = CommandType.StoredProcedure
                            ' The parameter is added and cleared on each pass, so @Email is never
                            ' added twice to the same command.
                            cmd.Parameters.Add("@Email", SqlDbType.NVarChar)
                            cmd.Parameters("@Email").Value = ds.Tables(0).Rows(i).Item("Email")
                            cmd.ExecuteNonQuery()
                            cmd.Parameters.Clear()
                        End If
                    Next
                    cmd.Parameters.Clear()
                End If
            Catch ex As Exception
                ' The parameters are cleared before the rethrow. The outer Catch then returns the
                ' message, and deletes already run stay committed because there is no transaction.
                cmd.Parameters.Clear()
                Throw
            End Try
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_POS_InsertOrUpdateNOTIFICACIONES_EMAIL"
            cmd.Parameters.Add("@Nombre", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Email", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ClaveDescuentoMayorParametrizado", SqlDbType.Bit)
            cmd.Parameters.Add("@SolicitudReposicionStock", SqlDbType.Bit)
            cmd.Parameters.Add("@SolicitudTransferenciaStock", SqlDbType.Bit)
            cmd.Parameters.Add("@ModificacionsdeTasaCambio", SqlDbType.Bit)
            ' FechaCreacion is declared as Date, so it carries only today's day, while
            ' FechaModificacion carries the full current time.
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.DateTime)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            ' Deleted rows are skipped because their values cannot be read. Every other row is
            ' sent, whether or not it changed.
            For inRow = 0 To DatosNotificacion.Tables(0).Rows.Count - 1
                If DatosNotificacion.Tables(0).Rows(inRow).RowState <> DataRowState.Deleted Then
                    cmd.Parameters("@Nombre").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("Nombre")
                    cmd.Parameters("@Email").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("Email")
                    cmd.Parameters("@ClaveDescuentoMayorParametrizado").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("ClaveDescuentoMayorParametrizado")
                    cmd.Parameters("@SolicitudReposicionStock").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("SolicitudReposicionStock")
                    cmd.Parameters("@SolicitudTransferenciaStock").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("SolicitudTransferenciaStock")
                    cmd.Parameters("@ModificacionsdeTasaCambio").Value = DatosNotificacion.Tables(0).Rows(inRow).Item("ModificacionsdeTasaCambio")
                    ' Both dates are stamped on the server at the time of the call and do not come
                    ' from the submitted rows.
                    cmd.Parameters("@FechaCreacion").Value = DateTime.Today
                    cmd.Parameters("@FechaModificacion").Value = DateTime.Now
                    ' Every row written in this call is recorded under the same IdUsuario.
                    cmd.Parameters("@Usuario").Value = IdUsuario

                    cmd.ExecuteNonQuery()
                End If
            Next
            cmd.Parameters.Clear()
            cmd.Connection.Close()
            ' This returns the same success literal as the caja methods.
            Return "SUCCESSFULL"
        Catch ex As Exception
            cn.Dispose()
            Return ex.Message
        End Try
    End Function

    <WebMethod(Description:="Devuelve Dataset con los telefonos a notificar")>
    Public Function GetNumerosNotificacionSMS(ByVal Caso As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "NORVALOR_POS_GetListaNumerosNotificacionSMS"
        cmd.CommandType = CommandType.StoredProcedure
        ' Caso is passed to the procedure unchanged, and the procedure chooses which phone numbers
        ' are returned.
        cmd.Parameters.Add("@Caso", SqlDbType.NVarChar).Value = Caso

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

    <WebMethod(Description:="Devuelve Dataset con todos los telefonos registrados")>
    Public Function GetNumerosNotificacionSMSAll() As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        ' No parameters are sent, so every registered phone number comes back.
        cmd.CommandText = "NORVALOR_POS_GetListaNumerosNotificacionSMSAll"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)
        cmd.Connection.Close()
        cmd.Connection.Dispose()
        Return ds
    End Function

End Class
