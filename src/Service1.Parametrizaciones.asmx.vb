Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Parameter
Imports System.Web.Mail
Imports System.Web.Services.Description
Imports System.Math
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Global"
    ''' <summary>
    ''' Saves the whole configuration in one transaction. It upserts the single settings record
    ''' taken from table "Principal", then rebuilds the warehouse links from table "Almacen". The
    ''' upsert, the delete and every warehouse insert share one connection and one transaction.
    ''' Either all of them become visible at the commit or none do. The method returns
    ''' "SUCCESSFULL", or the exception text followed by the last stage reached.
    ''' </summary>
    <WebMethod(Description:="Crea o Actualiza un Registro en el Maestro Parametrizaciones")>
    Public Function CreateUpdateParametrizaciones(ByVal Usuario As String, ByVal DatosParametrizacion As DataSet) As String
        ' One connection and one command serve all three statements in sequence. The command's
        ' parameters and CommandText are reset between steps instead of creating new commands.
        Dim sqlConn As New SqlClient.SqlConnection
        Dim sqlComm As New SqlClient.SqlCommand
        Dim MSG As String
        Dim Etapa As String
        Try
            sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlComm.Connection = sqlConn
            ' The connection must be open before BeginTransaction can be called. Assigning the
            ' transaction to the command makes every later ExecuteNonQuery on it part of that
            ' transaction.
            sqlComm.Connection.Open()
            sqlComm.Transaction = sqlConn.BeginTransaction()

            ' This procedure receives every settings column. Whether it inserts or updates is
            ' decided inside the database, not in this method.
            sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateParametrizaciones"
            sqlComm.CommandType = CommandType.StoredProcedure

            ' Every value is read from Rows(0) of the table named "Principal", so any extra rows
            ' are ignored. A missing table, an empty table or a missing column throws here, and
            ' the catch turns that into an error string before anything is committed.
            sqlComm.Parameters.Add("@Numero", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("Numero")
            sqlComm.Parameters.Add("@CodMoneda", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CodMoneda")
            sqlComm.Parameters.Add("@Moneda", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("Moneda")
            sqlComm.Parameters.Add("@CodListaPrecio", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CodListaPrecio")
            sqlComm.Parameters.Add("@ListaPrecio", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ListaPrecio")
            sqlComm.Parameters.Add("@Interface", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("Interface")
            sqlComm.Parameters.Add("@ComunicacionSap", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ComunicacionSap")
            sqlComm.Parameters.Add("@TipoIntegracion", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TipoIntegracion")
            ' Both dates are set to the server's current date on every call. An update therefore
            ' also sends today as @FechaCreacion, and what is kept is up to the procedure.
            sqlComm.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
            sqlComm.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
            ' The user comes from the method argument, not from the DataSet, so the row needs no
            ' user column.
            sqlComm.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = Usuario
            ' Bit, Int and Decimal parameters take whatever object the row holds, and SqlClient
            ' converts it when the command executes. A DBNull in the row is sent as SQL NULL. A
            ' value that cannot convert, such as text in an Int column, fails at ExecuteNonQuery
            ' and aborts the whole save.
            sqlComm.Parameters.Add("@ImprimeRecibos", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ImprimeRecibos")
            sqlComm.Parameters.Add("@EnviaCorreo", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("EnviaCorreo")
            sqlComm.Parameters.Add("@CuentaCorreo", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CuentaCorreo")
            sqlComm.Parameters.Add("@PassCorreo", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PassCorreo")
            sqlComm.Parameters.Add("@SMTP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("SMTP")
            sqlComm.Parameters.Add("@Puerto", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("Puerto")
            sqlComm.Parameters.Add("@FacturarNegativo", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("FacturarNegativo")
            sqlComm.Parameters.Add("@AperturaCajaFront", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AperturaCajaFront")
            sqlComm.Parameters.Add("@VersionSQLSAP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("VersionSQLSAP")
            sqlComm.Parameters.Add("@ServidorSAP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ServidorSAP")
            sqlComm.Parameters.Add("@CompañiaSAP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CompañiaSAP")
            sqlComm.Parameters.Add("@UsuarioSAP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("UsuarioSAP")
            sqlComm.Parameters.Add("@PasswordSAP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PasswordSAP")
            sqlComm.Parameters.Add("@MaxFacturas", SqlDbType.Int).Value = DatosParametrizacion.Tables("Principal").Rows(0)("MaxFacturas")
            sqlComm.Parameters.Add("@ConsFacturas", SqlDbType.Int).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ConsFacturas")
            sqlComm.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CodClienteContado")
            sqlComm.Parameters.Add("@NombreClienteContado", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("NombreClienteContado")
            sqlComm.Parameters.Add("@Racionamiento", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("Racionamiento")
            sqlComm.Parameters.Add("@FiltrarCedula", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("FiltrarCedula")
            sqlComm.Parameters.Add("@BeneficioPagoE", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("BeneficioPagoE")
            sqlComm.Parameters.Add("@MontoMaxBeneficioPagoE", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("MontoMaxBeneficioPagoE")
            sqlComm.Parameters.Add("@CodigoImpuestoPagoE", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CodigoImpuestoPagoE")
            sqlComm.Parameters.Add("@NombreImpuestoPagoE", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("NombreImpuestoPagoE")
            sqlComm.Parameters.Add("@PorcImpuestoPagoE", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PorcImpuestoPagoE")
            sqlComm.Parameters.Add("@TipoConexion", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TipoConexion")
            sqlComm.Parameters.Add("@UrlERP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("UrlERP")
            sqlComm.Parameters.Add("@ImprimeOrdenDespacho", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ImprimeOrdenDespacho")
            sqlComm.Parameters.Add("@FacturarServicios", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("FacturarServicios")
            sqlComm.Parameters.Add("@VistaPreviaArticulos", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("VistaPreviaArticulos")
            sqlComm.Parameters.Add("@DirectorioVistaPrevia", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("DirectorioVistaPrevia")
            sqlComm.Parameters.Add("@CorreoDestinatario", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CorreoDestinatario")
            sqlComm.Parameters.Add("@CCDestinatario", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CCDestinatario")
            sqlComm.Parameters.Add("@ImpresoraEtiquetadora", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ImpresoraEtiquetadora")
            sqlComm.Parameters.Add("@AutFacturarNegativo", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AutFacturarNegativo")
            sqlComm.Parameters.Add("@AutVentasSuperiores", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AutVentasSuperiores")
            sqlComm.Parameters.Add("@CantLimiteSinAut", SqlDbType.Int).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CantLimiteSinAut")
            sqlComm.Parameters.Add("@AutBusquedaArticulos", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AutBusquedaArticulos")
            sqlComm.Parameters.Add("@AutConsultaPrecios", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AutConsultaPrecios")
            ' The vigencia values form a pair: a Bit flag here and the day count as Int on the
            ' next parameter. The client must supply both columns, even when the flag is off.
            sqlComm.Parameters.Add("@DiasvigenciaNotaCredito", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("DiasvigenciaNotaCredito")
            sqlComm.Parameters.Add("@CantdiasvigenciaNC", SqlDbType.Int).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CantdiasvigenciaNC")
            sqlComm.Parameters.Add("@ActivarSms", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSms")
            sqlComm.Parameters.Add("@ActivarSmsOtrasMonedas", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSmsOtrasMonedas")
            sqlComm.Parameters.Add("@ActivarSmsDescuento", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSmsDescuento")
            sqlComm.Parameters.Add("@ActivarSmsCambioPrecio", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSmsCambioPrecio")
            sqlComm.Parameters.Add("@ActivarSmsFacturarNegativo", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSmsFacturarNegativo")
            sqlComm.Parameters.Add("@ReporteConsolidado", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ReporteConsolidado")
            sqlComm.Parameters.Add("@TasaDolar", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TasaDolar")
            sqlComm.Parameters.Add("@TasaEuro", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TasaEuro")
            sqlComm.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TasaCOP")
            sqlComm.Parameters.Add("@COPVisible", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("COPVisible")
            ' The procedure parameter @TimeLock is filled from the DataSet column "LockedTimeBO".
            ' Renaming either side must keep this mapping.
            sqlComm.Parameters.Add("@TimeLock", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("LockedTimeBO")
            sqlComm.Parameters.Add("@ActivarSMSInicioSesionGerente", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSMSInicioSesionGerente")
            sqlComm.Parameters.Add("@PuertoLibreImpuesto", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PuertoLibreImpuesto")
            sqlComm.Parameters.Add("@EtiquetedoraZPL", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("EtiquetedoraZPL")
            sqlComm.Parameters.Add("@ActivarSmsMaxPorcDesc", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ActivarSmsMaxPorcDesc")
            sqlComm.Parameters.Add("@ManejaSaldoAfavor", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaSaldoAfavor")
            sqlComm.Parameters.Add("@VentArtc_Serializado", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("VentArtc_Serializado")
            sqlComm.Parameters.Add("@VentArtc_IMEI", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("VentArtc_IMEI")
            sqlComm.Parameters.Add("@ManejaDespacho", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaDespacho")
            sqlComm.Parameters.Add("@ModeloSerializacion", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ModeloSerializacion")
            sqlComm.Parameters.Add("@AgruparArtSerializados", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AgruparArtSerializados")
            sqlComm.Parameters.Add("@MaxPorcentajeDescNoAutorizado", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("MaxPorcentajeDescNoAutorizado")
            sqlComm.Parameters.Add("@TipoNotificacionClaveEspecial", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TipoNotificacionClaveEspecial")
            sqlComm.Parameters.Add("@UrlConsolidado", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("UrlConsolidado")
            sqlComm.Parameters.Add("@ManejaFacturacionACredito", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaFacturacionACredito")
            sqlComm.Parameters.Add("@ManejaCotizacion", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaCotizacion")
            sqlComm.Parameters.Add("@ReimprimeFactura", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ReimprimeFactura")
            sqlComm.Parameters.Add("@PorcDescuentoParametrizado", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PorcDescuentoParametrizado")
            sqlComm.Parameters.Add("@TipoERP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TipoERP")
            sqlComm.Parameters.Add("@SubTipoERP", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("SubTipoERP")
            sqlComm.Parameters.Add("@UrlMegasoft", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("UrlMegasoft")
            sqlComm.Parameters.Add("@IntervaloFechaSinc", SqlDbType.Int).Value = DatosParametrizacion.Tables("Principal").Rows(0)("IntervaloFechaSinc")
            sqlComm.Parameters.Add("@ManejaDocNoFiscal", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaDocNoFiscal")
            sqlComm.Parameters.Add("@ManejaComision", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaComision")
            sqlComm.Parameters.Add("@TasaVisible", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TasaVisible")
            sqlComm.Parameters.Add("@ManejaListasPrecio", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("ManejaListasPrecio")
            sqlComm.Parameters.Add("@CantidadMinimaExibicion", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CantidadMinimaExibicion")
            sqlComm.Parameters.Add("@CobrarIGTF", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CobrarIGTF")
            sqlComm.Parameters.Add("@CambiarMonedaVisulizacionFront", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CambiarMonedaVisulizacionFront")
            sqlComm.Parameters.Add("@CantidadMinimaStock", SqlDbType.Decimal).Value = DatosParametrizacion.Tables("Principal").Rows(0)("CantidadMinimaStock")
            sqlComm.Parameters.Add("@PreVisualizarAlCargarPorBuscador", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("PreVisualizarAlCargarPorBuscador")
            sqlComm.Parameters.Add("@TipoNotaEntrega", SqlDbType.NVarChar).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TipoNotaEntrega")
            sqlComm.Parameters.Add("@AgruparArtPesables", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("AgruparArtPesables")
            sqlComm.Parameters.Add("@TeoricoVisible", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("TeoricoVisible")
            sqlComm.Parameters.Add("@RFID", SqlDbType.Bit).Value = DatosParametrizacion.Tables("Principal").Rows(0)("RFID")
            ' Runs the settings upsert inside the open transaction. Other sessions do not see the
            ' change until the commit after the warehouse loop.
            sqlComm.ExecuteNonQuery()

            ' The settings parameters must be removed before the command is reused. Otherwise the
            ' warehouse insert procedure would receive dozens of arguments it does not declare and
            ' fail.
            sqlComm.Parameters.Clear()
            ' The DELETE has no WHERE clause, so it empties the whole warehouse link table, not
            ' only the links of this settings number. Afterwards the table holds exactly the rows
            ' inserted below. An empty "Almacen" table leaves it empty.
            sqlComm.CommandText = "DELETE NORVALOR_PARAMETRIZACION_ALMACENES"
            sqlComm.CommandType = CommandType.Text
            sqlComm.ExecuteNonQuery()

            ' Etapa records the last stage reached and is appended to the error message. For
            ' example, a failure while inserting a warehouse row ends with "almacen For", while a
            ' failure during the upsert leaves Etapa unset and adds only a space.
            Etapa = "almacen"
            sqlComm.CommandType = CommandType.StoredProcedure
            ' The three parameters are declared once without values and refilled for each row.
            ' Setting CommandText after adding them is fine, because nothing runs until
            ' ExecuteNonQuery.
            sqlComm.Parameters.Add("@IdParametrizacion", SqlDbType.NVarChar)
            sqlComm.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            sqlComm.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar)
            sqlComm.CommandText = "NORVALOR_INSERTAR_PARAMETRIZACION_ALMACEN"
            Etapa = "antes For"

            ' Rows marked Deleted are skipped because reading their current values throws. For
            ' example, with three rows where the second was deleted on the client, two inserts
            ' run.
            For i As Integer = 0 To DatosParametrizacion.Tables("Almacen").Rows.Count - 1
                If DatosParametrizacion.Tables("Almacen").Rows(i).RowState <> DataRowState.Deleted Then
                    Etapa = "dentro For"
                    ' The link key comes from each warehouse row rather than from the "Principal"
                    ' row's Numero. The client must therefore fill IdParametrizacion on every row
                    ' it sends.
                    sqlComm.Parameters("@IdParametrizacion").Value = DatosParametrizacion.Tables("Almacen").Rows(i)("IdParametrizacion")
                    sqlComm.Parameters("@CodigoAlmacen").Value = DatosParametrizacion.Tables("Almacen").Rows(i)("CodigoAlmacen")
                    sqlComm.Parameters("@NombreAlmacen").Value = DatosParametrizacion.Tables("Almacen").Rows(i)("NombreAlmacen")
                    Etapa = "almacen For"
                    ' A failing insert jumps straight to the catch. The remaining rows and the
                    ' commit are skipped, and everything done so far is still uncommitted.
                    sqlComm.ExecuteNonQuery()
                End If
            Next i

            sqlComm.Parameters.Clear()
            ' The commit makes the upsert, the delete and all inserts durable together. The
            ' connection is closed right after, because this method owns it.
            sqlComm.Transaction.Commit()
            sqlComm.Connection.Close()

            ' Callers test for this exact token, including its spelling. Any other return value is
            ' error text.
            MSG = "SUCCESSFULL"

        Catch ex As Exception
            ' Err.Description holds the message of the exception just caught. Closing the
            ' connection with its transaction still pending rolls that transaction back, so a
            ' failure leaves the previous configuration and warehouse links unchanged.
            MSG = Err.Description + " " + Etapa
            sqlConn.Close()
        End Try
        Return MSG
    End Function

    ''' <summary>
    ''' Updates only the three exchange rates of the settings record identified by Numero. It runs
    ''' one procedure call with no explicit transaction, and returns "SUCCESSFULL" or error text.
    ''' </summary>
    <WebMethod(Description:="Actualiza los valores de la tasa de cambio")>
    Public Function CreateUpdateParametrizacionesTasaCambio(ByVal Numero As String, ByVal TasaDolares As Decimal, ByVal TasaEuro As Decimal, ByVal TasaCOP As Decimal) As String
        Dim sqlConn As New SqlClient.SqlConnection
        Dim sqlComm As New SqlClient.SqlCommand
        Dim MSG As String
        Dim Etapa As String

        Try

            sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            sqlComm.Connection = sqlConn

            ' Parameters are attached before the connection opens. Only Open and ExecuteNonQuery
            ' need a live connection.
            sqlComm.CommandText = "NORVALOR_POS_InsertOrUpdateParametrizacionesTasaCambio"
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.Parameters.Add("@Numero", SqlDbType.NVarChar).Value = Numero
            ' The procedure parameter is @TasaDolar, while the argument is TasaDolares. The
            ' Decimal values are passed as received, without rounding.
            sqlComm.Parameters.Add("@TasaDolar", SqlDbType.Decimal).Value = TasaDolares
            sqlComm.Parameters.Add("@TasaEuro", SqlDbType.Decimal).Value = TasaEuro
            sqlComm.Parameters.Add("@TasaCOP", SqlDbType.Decimal).Value = TasaCOP

            sqlComm.Connection.Open()
            ' Success is reported whenever the call raises no exception. The affected-row count is
            ' not examined, so a Numero that matches nothing still returns "SUCCESSFULL".
            sqlComm.ExecuteNonQuery()

            MSG = "SUCCESSFULL"

        Catch ex As Exception
            ' Etapa is never assigned in this method, so the returned text is the exception
            ' description followed by a space.
            MSG = Err.Description + " " + Etapa
        Finally
            ' Finally closes the connection on both paths. Closing a connection that never opened
            ' does not throw.
            sqlConn.Close()
        End Try
        Return MSG
    End Function

    ''' <summary>
    ''' Returns the result sets of the line-select procedure for the given code. There is no try
    ''' block, so database errors reach the web service caller as a SOAP fault instead of an error
    ''' string.
    ''' </summary>
    <WebMethod(Description:="Devuelve DataSet con Estructura de la Tabla parametrizaciones line, Recibe como Parametro Id. del almacen")>
    Public Function GetParametrizacionesLineSelect(ByVal Codigo As String) As DataSet
        Dim sqlConn As New SqlClient.SqlConnection
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlDat As New SqlClient.SqlDataAdapter
        Dim dts As New DataSet
        sqlConn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        sqlComm.Connection = sqlConn

        sqlComm.CommandText = "sp_NORVALOR_PARAMETRIZACIONESLINE_SelectRow"
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlComm.Parameters.Add("@Codigo", SqlDbType.NVarChar).Value = Codigo
        sqlDat.SelectCommand = sqlComm
        ' Fill opens the closed connection itself and closes it again when done. Each result set
        ' becomes a table named Table, Table1 and so on.
        sqlDat.Fill(dts)

        ' By now the connection is already closed by Fill. Dispose releases the connection object
        ' before the DataSet is returned.
        sqlComm.Connection.Close()
        sqlComm.Connection.Dispose()
        Return dts
    End Function

#End Region

End Class
