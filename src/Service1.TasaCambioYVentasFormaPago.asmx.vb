Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Arqueo"

    ''' <summary>
    ''' Writes one audit row per non-deleted row of the first table in datos, reusing a single open
    ''' connection. When the parametrization marks this site as principal, each rate is also pushed
    ''' to the POS transaction master. The method returns "SUCCESSFULL" on completion or the
    ''' exception message on failure, so callers must compare the returned string rather than catch
    ''' errors.
    ''' </summary>
    <WebMethod(Description:="Se realiza arqueo de caja")> _
    Public Function CreateUpdate_Auditori_TasaCambio(ByVal datos As DataSet) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim ds As New DataSet
        Dim IsPrincipal As Boolean = False
        Dim DatosTasa As String
        Try
            ' The principal flag comes from the first row of the fourth table (index 3) returned
            ' by GetParametrizacionSelectAll. An empty or shorter result throws here, before any
            ' audit row is written.
            ds = GetParametrizacionSelectAll()
            IsPrincipal = ds.Tables(3).Rows(0)("Principal")

            conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_INSERTAR_AUDITORIA_TASACAMBIO"
            cmd.CommandType = CommandType.StoredProcedure
            ' The connection is opened once before the loop, and every ExecuteNonQuery below runs
            ' on it. There is no transaction, so rows written before a failing row stay in the
            ' database even though the method returns an error message.
            cmd.Connection.Open()
            For i As Integer = 0 To datos.Tables(0).Rows.Count - 1
                ' Rows marked Deleted are skipped because their current values cannot be read, and
                ' they are not meant to be audited. Added, Modified and Unchanged rows are all
                ' inserted.
                If Not datos.Tables(0).Rows(i).RowState = DataRowState.Deleted Then
                    ' Parameters are cleared on each pass because the same command object is
                    ' reused. Adding them again without clearing would fail on duplicate parameter
                    ' names.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@TipoTasaCambio", SqlDbType.NVarChar).Value = datos.Tables(0).Rows(i)("TipoTasaCambio")
                    cmd.Parameters.Add("@Fecha", SqlDbType.Date).Value = datos.Tables(0).Rows(i)("Fecha")
                    ' Creation and modification dates are both set to the server's current date,
                    ' not taken from the row. The @Fecha value does come from the row.
                    cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = DateTime.Today()
                    cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = DateTime.Today()
                    cmd.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = datos.Tables(0).Rows(i)("Tasa")
                    cmd.Parameters.Add("@TasaAnterior", SqlDbType.Decimal).Value = datos.Tables(0).Rows(i)("TasaAnterior")
                    cmd.Parameters.Add("@ID_Usuario", SqlDbType.NVarChar).Value = datos.Tables(0).Rows(i)("ID_Usuario")
                    cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = datos.Tables(0).Rows(i)("Usuario")
                    cmd.Parameters.Add("@Hora", SqlDbType.Time).Value = datos.Tables(0).Rows(i)("Hora")
                    cmd.ExecuteNonQuery()

                    If IsPrincipal Then 'cuando sea la principal guardamos en maestro
                        ' Rate and time are joined with no separator. For example, Tasa 36.5 and
                        ' Hora 10:30:00 give "36.510:30:00", with the decimal shown in the
                        ' server's current culture format.
                        DatosTasa = String.Format("{0}{1}", datos.Tables(0).Rows(i)("Tasa"), datos.Tables(0).Rows(i)("Hora"))
                        ' This runs only on the principal site and once per inserted audit row.
                        ' Several rows of the same TipoTasaCambio therefore each issue an update
                        ' for that key.
                        InsertOrUpdateTransaccionPOS("6006", "U", 1, CStr(datos.Tables(0).Rows(i)("TipoTasaCambio")), DatosTasa)
                    End If
                End If
            Next

            cmd.Connection.Close()
            cmd.Connection.Dispose()
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' Only Close is called on the error path, and the message is returned to the caller
            ' instead of being rethrown.
            conn.Close()
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns audit rows filtered by date range and rate type, using the date-only SqlDbType.Date.
    ''' No connection is opened here because SqlDataAdapter.Fill opens a closed connection itself
    ''' and closes it again when it is done.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function Get_Auditoria_TasaCambio(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal TipoTasa As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_AUDITORIA_TASACAMBIO_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@FechaInicio", SqlDbType.Date).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin", SqlDbType.Date).Value = FechaFin
        cmd.Parameters.Add("@TipoTasa", SqlDbType.NVarChar).Value = TipoTasa

        da.SelectCommand = cmd
        ' Fill places every result set the procedure returns into ds, as Table, Table1 and so on.
        ' Exceptions are not caught and reach the web service caller as a SOAP fault.
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Lists the rates that the given branch still has to send to the consolidated database. It is
    ''' the read side of the send cycle completed by InsertOrUpdateTasasCons and
    ''' UpdateEnviadoTasaCambioCons.
    ''' </summary>
    <WebMethod(Description:="Obtiene las tasa por enviar desde la sucursal principal hacia el consolidado")>
    Public Function GetTasaPorEnviarConsolidado(ByVal CodSucursal As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_TASACAMBIO_GET_TASAPORENVIAR_CONS"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@CodSucursal", SqlDbType.NVarChar).Value = CodSucursal

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Inserts each row of the first table into the consolidated rate transaction table on one
    ''' connection opened before the Try. Every row is stored with Enviado "N" and TipoAccion "A"
    ''' regardless of the incoming data.
    ''' </summary>
    <WebMethod(Description:="Obtiene la tabla auditoria tasa la sucursal principal hacia el consolidado")>
    Public Function InsertOrUpdateTasasCons(ByVal datostasa As DataSet) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_TASACAMBIO_TRASNSACTION_INSERTCONS"
        cmd.CommandType = CommandType.StoredProcedure

        ' The connection is opened outside the Try, so a failure to open escapes directly, and the
        ' Finally below never runs for it.
        cmd.Connection.Open()

        Try
        ' Unlike CreateUpdate_Auditori_TasaCambio, RowState is not checked here. Each row must
        ' carry TipoTasaCambio, Tasa, Hora, BPLID and FechaCreacion columns, or the lookup throws.
        For i As Integer = 0 To datostasa.Tables(0).Rows.Count - 1
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@TipoTasaCambio", SqlDbType.NVarChar).Value = datostasa.Tables(0).Rows(i)("TipoTasaCambio")
            cmd.Parameters.Add("@Tasa", SqlDbType.Decimal).Value = datostasa.Tables(0).Rows(i)("Tasa")
            cmd.Parameters.Add("@Hora", SqlDbType.Time).Value = datostasa.Tables(0).Rows(i)("Hora")
            cmd.Parameters.Add("@BPLID", SqlDbType.NVarChar).Value = datostasa.Tables(0).Rows(i)("BPLID")
            cmd.Parameters.Add("@Enviado", SqlDbType.Char).Value = "N"
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = datostasa.Tables(0).Rows(i)("FechaCreacion")
            cmd.Parameters.Add("@TipoAccion", SqlDbType.Char).Value = "A"

            cmd.ExecuteNonQuery()
        Next
        Finally
            ' The Finally block closes the connection whether the loop ends normally or throws.
            ' With no Catch, the exception still propagates after this cleanup, and rows inserted
            ' before it remain.
            cmd.Connection.Close()
            cmd.Connection.Dispose()
        End Try

        Return "SUCCESSFULL"
    End Function
    ''' <summary>
    ''' Marks one rate record as sent, by id. The procedure is run through Fill rather than
    ''' ExecuteNonQuery, so any result set it returns is loaded into ds and then discarded. The
    ''' method returns "SUCCESSFULL" whenever no exception occurs, even when no row matched.
    ''' </summary>
    <WebMethod(Description:="Actualiza campo Enviado de la tabla @norvalor_tasacambio")>
    Public Function UpdateEnviadoTasaCambioCons(ByVal id As Integer) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_TASACAMBIO_UPDATE_ENVIADO"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Id", SqlDbType.Int).Value = id

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return "SUCCESSFULL"
    End Function

    ''' <summary>
    ''' Returns the rates that the consolidated database holds for the given branch to download. The
    ''' parameter is added before CommandText and CommandType are set, which is harmless because
    ''' they are only used when Fill executes the command.
    ''' </summary>
    <WebMethod(Description:="Devuelve las tasas Por bajar del consolidado")>
    Public Function GetTasasPorRecibirTienda(ByVal CodigoSucursal As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.Parameters.Add("@CodigoSucursal", SqlDbType.NVarChar).Value = CodigoSucursal
        cmd.CommandText = "sp_NORVALOR_Get_TasasPorRecibir_ByCodSucusalCONS"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Returns "SUCCESSFULL" only when the procedure reports at least one affected row.
    ''' ExecuteNonQuery returns -1 if the procedure runs with SET NOCOUNT ON, so a successful update
    ''' would then still yield "UNSUCCESSFULL".
    ''' </summary>
    <WebMethod(Description:="Actualiza existencia")>
    Public Function UpdateNCEnviadoASAPOLD(ByVal NumFactura As String, ByVal CodCaja As String) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UpdateNCEnviadoASAP"
            cmd.CommandType = CommandType.StoredProcedure

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

            cmd.Connection.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Return "SUCCESSFULL"
            Else
                Return "UNSUCCESSFULL"
            End If
        Catch ex As Exception
            ' Errors are reported as the returned message text. The Finally still disposes the
            ' connection, both after these returns and after the ones in the Try.
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sets the EnviadoASAP flag for each credit note in the first table, on one open connection.
    ''' It returns "SUCCESSFULL" or the exception message.
    ''' </summary>
    <WebMethod(Description:="Actualiza status EnviadoASAP de la nota de credito")>
    Public Function UpdateEnviadoASAP_Status_DataSet(ByVal Facturas As DataSet) As String
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Try
            conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "NORVALOR_UPDATE_NotaCreditoHDR_EnviadoASAP"
            cmd.CommandType = CommandType.StoredProcedure

            ' The three parameters are created once, and only their values are reassigned per row.
            ' This avoids the Clear-and-Add pattern used in the other loops, so parameter names
            ' must not change inside the loop.
            cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)

            cmd.Connection.Open()

            ' Every row is sent, including rows whose RowState is Deleted, which throw when their
            ' values are read. An empty table makes no calls and still returns "SUCCESSFULL". No
            ' transaction is used, so rows updated before an error stay updated.
            For i As Integer = 0 To Facturas.Tables(0).Rows.Count - 1
                cmd.Parameters("@NumNota").Value = Facturas.Tables(0).Rows(i)("NumNota")
                cmd.Parameters("@CodCaja").Value = Facturas.Tables(0).Rows(i)("CodCaja")
                cmd.Parameters("@EnviadoASAP").Value = Facturas.Tables(0).Rows(i)("EnviadoASAP")

                cmd.ExecuteNonQuery()
            Next

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            Return "SUCCESSFULL"

        Catch ex As Exception
            conn.Close()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads one credit note, identified by note number and cash register, as a DataSet with named
    ''' tables.
    ''' </summary>
    <WebMethod(Description:="Devuelve Dataset con la Estructura de todas Tablas de Facturas")> _
    Public Function GetTablasNotasCreditoByCodigo(ByVal NDocumento As String, ByVal CodCaja As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim cmdSearchIdentity As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "sp_NORVALOR_NotaCredito1_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@NumNota", SqlDbType.NVarChar).Value = NDocumento
        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = CodCaja

        da.SelectCommand = cmd
        da.Fill(ds)
        ' The procedure must return at least three result sets in header, line, tax order. Fewer
        ' sets make Tables(2) throw, and a different order would mislabel the tables callers look
        ' up by name.
        ds.Tables(0).TableName = "HDR"
        ds.Tables(1).TableName = "LINE"
        ds.Tables(2).TableName = "IMPUESTO"

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Obtiene todas las parametrizaciones del POS
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <WebMethod(Description:="Devuelve parametrizaciones del POS")>
    Public Function ConsultarParametrizaciones() As DataSet
        ' Loads the POS parametrizations prepared for sending. The connection is never opened or
        ' closed explicitly and relies on Fill to manage it.
        Try
            Dim conn As New SqlConnection
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet

            conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_GETPARAMETRIZACIONESPARAENVIAR"
            da.SelectCommand = cmd
            da.Fill(ds)

            Return ds
        Catch
        End Try
    End Function

#End Region

#Region "REPORTES"

    ''' <summary>
    ''' Sales by payment method for one cash register, date range and bank name. DateTime is used
    ''' here, so time components of FechaInicio and FechaFin are passed through, unlike the
    ''' date-only audit queries.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")> _
    Public Function GetListadoVentasXFormaPagoXCajaBanco(ByVal Caja As String, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal NombreBanco As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBROLINE_VentasXFormaPagoXCaja_Banco"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        cmd.Parameters.Add("@NombreBanco", SqlDbType.NVarChar).Value = NombreBanco

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Sales by payment method for all cash registers in a date range, with no register or bank
    ''' filter.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")> _
    Public Function GetListadoVentasXFormaPagoTodasCajas(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "PA_RPT_DETALLE_FORMA_PAGO_TODAS"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Sales by payment method for all cash registers, filtered by bank name over the date range.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")> _
    Public Function GetListadoVentasXFormaPagoTodasCajasBancos(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal NombreBanco As String) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBROLINE_VentasXFormaPagoTodasCajasBancos"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin
        cmd.Parameters.Add("@NombreBanco ", SqlDbType.NVarChar).Value = NombreBanco

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function
    ''' <summary>
    ''' Summarized payment detail across all cash registers for the date range. Only the procedure
    ''' differs from GetListadoVentasXFormaPagoTodasCajas.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")> _
    Public Function GetListadoDetallePagoResumidoTodasCajas(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBROLINE_DetallePagoResumidoTodasCajas"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Summarized payment detail for a single cash register over the date range, using the same
    ''' parameter shape as the per-register sales report.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla de Cobros para obtener formas de pago en el rango de fecha")> _
    Public Function GetListadoDetallePagoResumidoXCaja(ByVal Caja As String, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataSet
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        cmd.CommandText = "sp_NORVALOR_COBROLINE_DetallePagoResumidoXCaja"
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = Caja
        cmd.Parameters.Add("@FechaInicio", SqlDbType.DateTime).Value = FechaInicio
        cmd.Parameters.Add("@FechaFin ", SqlDbType.DateTime).Value = FechaFin


        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

#End Region


    ''' <summary>
    ''' Devuelve todos los grupos de articulos por cargo
    ''' </summary>
    ''' <param name="Id_Cargo">Id del Cargo</param>
    ''' <returns>Data Set</returns>
    ''' <remarks></remarks>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupo de Articulos por cargos, Recibe como Parametro el Id de Cargo")> _
    Public Function GetGrupoArticulosCargos(ByVal Id_Cargo As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_GRUPOARTICULOS_CARGOS_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Cargo", SqlDbType.NVarChar).Value = Id_Cargo

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Devuelve todos los grupos de articulos por usuario
    ''' </summary>
    ''' <param name="Id_Usuario">Id Del Usuario</param>
    ''' <returns>Data Set</returns>
    ''' <remarks></remarks>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla Maestra Grupo de Articulos por usuarios, Recibe como Parametro el Id de Usuario")> _
    Public Function GetGrupoArticulosUsuarios(ByVal Id_Usuario As String) As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_GRUPOARTICULOS_USUARIOS_SelectRow"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Add("@Id_Usuario", SqlDbType.NVarChar).Value = Id_Usuario

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Devuelve data set con el impuesto sap iva
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <WebMethod(Description:="Devuelve DataSet con la consulta con el valor del impuesto iva")>
    Public Function GetImpuestosSAPIVA() As DataSet
        Dim conn As New SqlConnection
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet

        conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = conn
        cmd.CommandText = "NORVALOR_IMPUESTOS_Select_IVA"
        cmd.CommandType = CommandType.StoredProcedure

        da.SelectCommand = cmd
        da.Fill(ds)

        cmd.Connection.Close()
        cmd.Connection.Dispose()

        Return ds
    End Function

    ''' <summary>
    ''' Reports whether an invoice is collected, reading the Cobrada column of the first returned
    ''' row. When the procedure returns no rows, neither Return runs, and the Boolean function ends
    ''' with its default value, False. That makes "not found" indistinguishable from "not
    ''' collected".
    ''' </summary>
    <WebMethod(Description:="Consulta el estatus de una factura")> _
    Public Function GetEstatusFactura(ByVal NumFactura As String) As Boolean
        Try
            Dim conn As New SqlConnection
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet

            conn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = conn
            cmd.CommandText = "sp_NORVALOR_ESTATUS_FACTURA"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar).Value = NumFactura
            da.SelectCommand = cmd
            da.Fill(ds)

            If ds.Tables(0).Rows.Count > 0 Then
                If ds.Tables(0).Rows(0)("Cobrada") = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact. Errors
            ' therefore reach the caller as a SOAP fault rather than as False.
            Throw
        End Try
    End Function
End Class
