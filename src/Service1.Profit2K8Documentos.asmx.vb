Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Web.Script.Services
Imports System.Web
Imports System.Runtime.Serialization.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Writes one stock-audit entry for each row of the first table in DatosFactCompra, all inside
    ''' one transaction on the back-office database. It returns "SUCCESSFULL", or the text of the
    ''' exception that stopped it. Each row must carry fact_num, fec_emis, co_art, art_des,
    ''' total_art, co_alma and lin_des. A missing column throws, and the rollback then undoes every
    ''' row already written. An empty first table loops zero times, commits an empty transaction and
    ''' still reports success.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")> _
    Public Function CreateFacturaCompraProfit2K8(DatosFactCompra As System.Data.DataSet) As String


        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet
        ' Holds the parametrization tables from GetParametrizacionSelectAll. Every pass of the
        ' loop reads the branch code and name from row 0 of its "Sucursal" table, so that table
        ' must exist with at least one row, or the first pass throws and the whole batch rolls
        ' back.
        Dim ds As DataSet

        'Actualización
        ds = GetParametrizacionSelectAll()

        Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
        Command.Connection = Connection
        ' Open runs before the Try, so a failed connection leaves the method as an exception
        ' instead of a returned message, and neither the Catch nor the Finally runs for it.
        Command.Connection.Open()
        ' Starts as Nothing so the Catch can tell whether BeginTransaction was ever reached.
        Dim objTrans As SqlTransaction = Nothing
        Try
            objTrans = Connection.BeginTransaction
            ' Every ExecuteNonQuery in the loop reuses this one command, so attaching the
            ' transaction once covers all rows.
            Command.Transaction = objTrans

            Dim i As Integer
            For i = 0 To DatosFactCompra.Tables(0).Rows.Count - 1
                ' Parameters build up on a reused SqlCommand, so they are cleared on each pass;
                ' without this, the second row would send every parameter name twice.
                Command.Parameters.Clear()
                Command.CommandText = "NORVALOR_AUDITORIA_STOCK_InsertOrUpdate_Transaccion"
                Command.CommandType = CommandType.StoredProcedure

                ' The object type is fixed, and outgoing quantity and balance are zero, so each
                ' row is recorded only as incoming stock.
                Command.Parameters.Add("@ObjType", SqlDbType.NVarChar).Value = "20"
                Command.Parameters.Add("@DocNum", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("fact_num")
                ' fec_emis must convert to DateTime when the call executes, or the call throws and
                ' the batch rolls back.
                Command.Parameters.Add("@DocDate", SqlDbType.DateTime).Value = DatosFactCompra.Tables(0).Rows(i)("fec_emis")
                Command.Parameters.Add("@ItemCode", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("co_art")
                Command.Parameters.Add("@Dscription", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("art_des")
                ' A DBNull in any mapped column is passed through as a database NULL rather than
                ' rejected here.
                Command.Parameters.Add("@Inqty", SqlDbType.Decimal).Value = DatosFactCompra.Tables(0).Rows(i)("total_art")
                Command.Parameters.Add("@Ouqty", SqlDbType.Decimal).Value = 0
                Command.Parameters.Add("@Balance", SqlDbType.Decimal).Value = 0
                Command.Parameters.Add("@WhsCode", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("co_alma")
                ' The branch values are the same for every row, because they always come from the
                ' first Sucursal row.
                Command.Parameters.Add("@BplId", SqlDbType.NVarChar).Value = ds.Tables("Sucursal").Rows(0).Item("CodigoSucursal")
                Command.Parameters.Add("@BplName", SqlDbType.NVarChar).Value = ds.Tables("Sucursal").Rows(0).Item("NombreSucursal")
                Command.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("lin_des")
                ' The time is built as the hour followed by a two-digit minute and passed as text
                ' to an Int parameter. At 9:05 this gives "9" & "05" = "905", and at 14:30 it
                ' gives "1430", so the value ranges from 0 to 2359.
                Command.Parameters.Add("@Hora", SqlDbType.Int).Value = CStr(Date.Now.Hour) & IIf(Date.Now.Minute < 10, "0" & CStr(Date.Now.Minute), CStr(Date.Now.Minute))
                Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar).Value = ""
                Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar).Value = ""
                Command.Parameters.Add("@TipoDoc", SqlDbType.NVarChar).Value = "EMC" 'Entrada por Compra 
                Command.Parameters.Add("@LineNum", SqlDbType.Int).Value = i + 1
                Command.Parameters.Add("@Comments", SqlDbType.NVarChar).Value = ""
                ' Origin and destination are both the row's own warehouse, since a purchase entry
                ' does not move stock between warehouses.
                Command.Parameters.Add("@WhsCodeOrigen", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("co_alma")
                Command.Parameters.Add("@WhsCodeDestino", SqlDbType.NVarChar).Value = DatosFactCompra.Tables(0).Rows(i)("co_alma")
                Command.ExecuteNonQuery()

            Next i

            ' Commit runs only after every row has been written, so the batch is kept whole or not
            ' at all.
            objTrans.Commit()

            CreateFacturaCompraProfit2K8 = "SUCCESSFULL"


        Catch ex As Exception
            ' Skips the rollback when no transaction was started or when it has already completed.
            If Not IsNothing(objTrans) AndAlso Not IsNothing(objTrans.Connection) Then
                objTrans.Rollback()
            End If
            ' The caller gets the exception text in place of "SUCCESSFULL" and has to compare the
            ' string to tell the outcomes apart.
            CreateFacturaCompraProfit2K8 = ex.Message
        Finally
            ' Runs on success and failure alike, so the connection is closed after either a commit
            ' or a rollback.
            Command.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Runs NORVALOR_GET_TRASLADO_RENGLONES against the Profit database for one transfer number. It
    ''' returns every result set the procedure produces, one DataTable per set.
    ''' </summary>
    <WebMethod(Description:="Obtiene los renglones de los traslados de Profit 2K8")> _
Public Function ProfitGetTrasladoRenglones2K8(TrasNum As Integer) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        ' The connection is never opened here. SqlDataAdapter.Fill opens a closed connection
        ' itself and closes it again when done, so the Close below finds it already closed.
        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_TRASLADO_RENGLONES"
        Command.Parameters.Add("@tras_num", SqlDbType.Int).Value = TrasNum
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        ' Errors from Fill are not caught here, so a failed query reaches the web caller as a SOAP
        ' fault.
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Uses the same fill-and-return pattern as above. Both warehouse lists go to the procedure
    ''' unparsed, each as a single NVarChar value.
    ''' </summary>
    <WebMethod(Description:="Obtiene los traslados de Profit 2K8")> _
    Public Function ProfitGetTraslados2K8(ListaAlmacenesOrigen As String, ListaAlmacenesDestino As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_TRASLADOS"
        Command.Parameters.Add("@ListaAlmacenesOrigen", SqlDbType.NVarChar).Value = ListaAlmacenesOrigen
        Command.Parameters.Add("@ListaAlmacenesDestino", SqlDbType.NVarChar).Value = ListaAlmacenesDestino
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Reads supplier returns for the warehouses named in ListaAlmacenes, passed as one text value,
    ''' with the same fill-and-return pattern.
    ''' </summary>
    <WebMethod(Description:="Obtiene los traslados de Profit 2K8")> _
Public Function ProfitGetDevolucionesProveedor2K8(ListaAlmacenes As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_DEVOLUCIONES_PROVEEDOR"
        Command.Parameters.Add("@ListaAlmacenes", SqlDbType.NVarChar).Value = ListaAlmacenes
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Reads purchase invoices for the warehouses in ListaAlmacenes, with the same fill-and-return
    ''' pattern and the same uncaught errors.
    ''' </summary>
    <WebMethod(Description:="Obtiene los traslados de Profit 2K8")> _
    Public Function ProfitGetFacturasCompra2K8(ListaAlmacenes As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_FACTURAS_COMPRA"
        Command.Parameters.Add("@ListaAlmacenes", SqlDbType.NVarChar).Value = ListaAlmacenes
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function


    ''' <summary>
    ''' Returns True only for the codes CHEQ, EFEC and TARJ. For DEPO or any other text the result
    ''' is never assigned, so it keeps the Boolean default False. These are the "COBROS" codes from
    ''' ObtenerFormadePagoProfit2K8, and the comparison is case-sensitive.
    ''' </summary>
    Private Function GeneraMovimientoCajaProfit2K8(FormaPago As String) As Boolean
        '******************************************************************************
        '   Función        : GeneraMovimientoCajaProfit2K8
        '   Parámetros     : FormaPago
        '   Retorno        : True o false
        '   Descripción    : Indica si la forma de pago genera o no un movimiento en las cajas (puede ser por el tipo de pago o por la Forma de Pago)
        '******************************************************************************       

        If FormaPago = "CHEQ" Or FormaPago = "EFEC" Or FormaPago = "TARJ" Then
            GeneraMovimientoCajaProfit2K8 = True
        End If

    End Function

    ''' <summary>
    ''' Maps an ERP payment name to a Profit code from one of two sets: four-letter codes when
    ''' modulo is exactly "COBROS", and two-letter codes for any other module, such as the "CAJAS"
    ''' passed by ProfitIntegrarMovimientoCaja2K8. For example, ("Tarjeta", "CAJAS") upper-cases to
    ''' TARJETA and returns "TJ", while ("Tarjeta", "COBROS") returns "TARJ".
    ''' </summary>
    <WebMethod(Description:="Pruebas 2K8")> _
    Private Function ObtenerFormadePagoProfit2K8(FormaPagoERP As String, modulo As String) As String
        '******************************************************************************
        '   Función        : ObtenerFormadePagoProfit2K8
        '   Parámetros     : FormaPagoERP
        '   Retorno        : string
        '   Descripción    : convierte una forma de pago del ERP, al código que esta definido en la tabla de FormasPago de Profit 2K8
        '******************************************************************************

        Select Case FormaPagoERP.ToUpper
            ' Only FormaPagoERP is upper-cased, so its match ignores case, while modulo must equal
            ' "COBROS" exactly, including case.
            Case "EFECTIVO"
                'Aqui va el cod del efectivo en el ERP
                If modulo = "COBROS" Then
                    ObtenerFormadePagoProfit2K8 = "EFEC"
                Else
                    ObtenerFormadePagoProfit2K8 = "EF"
                End If

            Case "TARJETA"
                'Aqui va el cod de T.C. en el ERP
                If modulo = "COBROS" Then
                    ObtenerFormadePagoProfit2K8 = "TARJ"
                Else
                    ObtenerFormadePagoProfit2K8 = "TJ"
                End If

            Case "CHEQUE"
                'Aqui va el cod de cheque en el ERP
                If modulo = "COBROS" Then
                    ObtenerFormadePagoProfit2K8 = "CHEQ"
                Else
                    ObtenerFormadePagoProfit2K8 = "CH"
                End If

            Case "DEPOSITO"
                'Aqui va el cod de deposito en el ERP
                If modulo = "COBROS" Then
                    ObtenerFormadePagoProfit2K8 = "DEPO"
                Else
                    ObtenerFormadePagoProfit2K8 = "DP"
                End If
            ' An unrecognised payment name leaves the String result unassigned, so the function
            ' returns Nothing. A FormaPagoERP of Nothing throws at ToUpper before any case is
            ' tried.
            Case Else

        End Select

    End Function

    ''' <summary>
    ''' Sends FactNum and saldo to NORVALOR_UPDATE_SALDO_FACT on the caller's command, so it runs
    ''' inside whatever connection and transaction the caller attached. It overwrites the command's
    ''' text and type and leaves its parameter list empty on return.
    ''' </summary>
    Private Function ProfitActualizarSaldoFactura(ByRef Connexion As SqlConnection, ByRef Command As SqlCommand, FactNum As Integer, saldo As Decimal) As String

        ' Cleared first because the shared command may still hold the parameters of the caller's
        ' previous call.
        Command.Parameters.Clear()

        'agragar los parametros

        Command.Parameters.Add("@fact_num", SqlDbType.Int).Value = FactNum
        Command.Parameters.Add("@saldo", SqlDbType.Decimal).Value = saldo

        Command.CommandText = "NORVALOR_UPDATE_SALDO_FACT"

        Command.CommandType = CommandType.StoredProcedure

        Command.ExecuteNonQuery()

        Command.Parameters.Clear()

        ' Reached only when ExecuteNonQuery succeeds. Errors pass to the caller, whose transaction
        ' decides what is undone.
        Return "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Opens a back-office transaction and runs the insert-or-update for warehouse 999, then for
    ''' currency 999. It then hands the same command and transaction to ProfitPruebas2, which adds a
    ''' third currency call and rolls the transaction back. No Commit is issued, so none of the
    ''' three calls is kept, and the method returns "SUCCESSFULL" whenever nothing throws.
    ''' </summary>
    <WebMethod(Description:="Integra los movimientos bancarios de NORVALOR a Profit 2K8")> _
    Public Function ProfitPruebas2K8() As String

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        ' Declared without a value, so it is Nothing if Open or BeginTransaction throws, which the
        ' Catch checks before rolling back.
        Dim objTrans As SqlTransaction
        Try

            Connection.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            Command.Connection = Connection
            Command.Connection.Open()

            ''''''Insertar Almacen en la Base de datos del Backoffice sino existe

            objTrans = Connection.BeginTransaction
            ' All later calls, including the one inside ProfitPruebas2, run under this transaction
            ' through the shared command.
            Command.Transaction = objTrans


            ' usuario is not set in this method and is read from the Service1 instance. Both date
            ' parameters take today's date.
            Command.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar).Value = "999"
            Command.Parameters.Add("@NombreAlmacen", SqlDbType.NVarChar).Value = "PRUEBAS 999"
            Command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
            Command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
            Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario


            Command.CommandText = "NORVALOR_POS_InsertOrUpdateAlmacen"
            Command.CommandType = CommandType.StoredProcedure
            Command.ExecuteNonQuery()
            ' Cleared so that the currency call below starts with only its own five parameters.
            Command.Parameters.Clear()

            Command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = "999"
            Command.Parameters.Add("@DescripcionMoneda", SqlDbType.NVarChar).Value = "MONEDA 99"
            Command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
            Command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
            Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario


            Command.CommandText = "NORVALOR_POS_InsertOrUpdateMoneda"
            Command.CommandType = CommandType.StoredProcedure
            ' This call's parameters are still on the command when it is passed on, and
            ' ProfitPruebas2 clears them before adding its own.
            Command.ExecuteNonQuery()

            ' Passes the open transaction by reference. ProfitPruebas2 ends it with a rollback, so
            ' after this line the command holds a finished transaction.
            Call ProfitPruebas2(Command, objTrans)
        Catch ex As Exception
            ' Rolls back only when a transaction was started, because an exception before
            ' BeginTransaction leaves objTrans as Nothing.
            If Not IsNothing(objTrans) Then
                objTrans.Rollback()
            End If
            ' The connection is closed here only if it actually opened, since Open is inside the
            ' Try and may be the call that failed.
            If Connection.State = ConnectionState.Open Then
                Command.Connection.Close()
                Command.Connection.Dispose()
            End If

            ProfitPruebas2K8 = ex.Message
            ' Leaves before the close and the success result below, which belong to the path
            ' without errors.
            Exit Function
        End Try
        Command.Connection.Close()
        Command.Connection.Dispose()

        ProfitPruebas2K8 = "SUCCESSFULL"

    End Function

    ''' <summary>
    ''' Adds currency code 99909 through the caller's command and then rolls back trans. This undoes
    ''' everything run on that transaction, including the caller's earlier warehouse and currency
    ''' calls. Its Boolean result is never assigned, so it returns False whenever it returns.
    ''' </summary>
    Public Function ProfitPruebas2(ByRef Command As SqlCommand, ByRef trans As SqlTransaction) As Boolean

        Command.Parameters.Clear()

        Command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar).Value = "99909"
        Command.Parameters.Add("@DescripcionMoneda", SqlDbType.NVarChar).Value = "MONEDA 9909"
        Command.Parameters.Add("@FechaCreacion", SqlDbType.Date).Value = Date.Today
        Command.Parameters.Add("@FechaModificacion", SqlDbType.Date).Value = Date.Today
        Command.Parameters.Add("@Usuario", SqlDbType.NVarChar).Value = usuario

        Command.CommandText = "NORVALOR_POS_InsertOrUpdateMoneda"
        Command.CommandType = CommandType.StoredProcedure
        Command.ExecuteNonQuery()


        ' After this rollback the transaction is finished and can no longer be committed or rolled
        ' back.
        trans.Rollback()

    End Function

    ''' <summary>
    ''' Returns column 0 of row 0 from NORVALOR_GET_CONS_MOV_BANCO as an Integer. It reads through
    ''' its own Profit connection, outside any caller's transaction. An empty result makes Rows(0)
    ''' throw, and a non-numeric value fails the conversion.
    ''' </summary>
    Private Function ObtenerCorrelativoProfitMovimientoBanco() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_MOV_BANCO"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' The same single-value read as the bank counter, from NORVALOR_GET_CONS_MOV_CAJA. Only row 0,
    ''' column 0 is used, even if the procedure returns more.
    ''' </summary>
    Private Function ObtenerCorrelativoProfitMovimientoCaja() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_MOV_CAJA"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' A public web method doing the same single-value read, for the invoice counter from
    ''' NORVALOR_GET_CONS_FACTURA.
    ''' </summary>
    <WebMethod(Description:="Obtiene el correlativo actual de las facturas en profit")> _
    Public Function ObtenerCorrelativoProfitFactura() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_FACTURA"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Reads the current collection counter. As with the other counters, an empty result raises an
    ''' exception to the caller rather than returning 0.
    ''' </summary>
    <WebMethod(Description:="Obtiene el correlativo actual de los cobros en profit")> _
    Public Function ObtenerCorrelativoProfitCobro() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_COBRO"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Reads the credit-note counter from NORVALOR_GET_CONS_NOTA_CREDITO, using the same row 0,
    ''' column 0 rule.
    ''' </summary>
    <WebMethod(Description:="Obtiene el correlativo actual de las notas de credito en profit")> _
    Public Function ObtenerCorrelativoProfitNotaCredito() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_NOTA_CREDITO"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function
    ''' <summary>
    ''' Has no WebMethod attribute, so it is not exposed by the service. It reads the debit-note
    ''' counter the same way as the others.
    ''' </summary>
    Function ObtenerCorrelativoProfitNotaDebito() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_NOTA_DEBITO"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Reads a second credit-note counter, from NORVALOR_GET_CONS_NOTA_CREDITO_DOCUMCC, kept apart
    ''' from the one read by ObtenerCorrelativoProfitNotaCredito.
    ''' </summary>
    Function ObtenerCorrelativoProfitNotaCreditoDocumCC() As Integer

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_CONS_NOTA_CREDITO_DOCUMCC"
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros.Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Returns Profit's data for one cash register. The code is sent as a Char parameter, and the
    ''' DataSet holds one table for each result set of NORVALOR_GET_DATOS_CAJA.
    ''' </summary>
    <WebMethod(Description:="Obtiene los datos de una caja en especifico en Profit")> _
    Public Function ProfitGetDatosCaja2K8(CodCaja As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_DATOS_CAJA"
        Command.Parameters.Add("@cod_caja", SqlDbType.Char).Value = CodCaja
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Returns Profit's data for one card code, sent as a Char parameter, with the same
    ''' fill-and-return pattern.
    ''' </summary>
    <WebMethod(Description:="Obtiene los datos de una tarjeta en especifico en Profit")> _
    Public Function ProfitGetDatosTarjeta2K8(CodTarjeta As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_DATOS_TARJETA"
        Command.Parameters.Add("@co_tar", SqlDbType.Char).Value = CodTarjeta
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Returns Profit's data for one bank code, with the same fill-and-return pattern and no error
    ''' handling.
    ''' </summary>
    <WebMethod(Description:="Obtiene los datos de un BANCO en especifico en Profit")> _
    Public Function ProfitGetDatosBanco2K8(CodBanco As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_DATOS_BANCO"
        Command.Parameters.Add("@co_ban", SqlDbType.Char).Value = CodBanco
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function

    ''' <summary>
    ''' Returns Profit's data for one bank account code, sent as a Char parameter to
    ''' NORVALOR_GET_DATOS_CUENTA_BANCARIA.
    ''' </summary>
    <WebMethod(Description:="Obtiene los datos de una cuenta bancaria en especifico en Profit")> _
    Public Function ProfitGetDatosCuentaBancaria2K8(CodCuenta As String) As DataSet

        Dim Connection As New SqlConnection
        Dim Command As New SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim registros As New DataSet

        Connection.ConnectionString = KLKPOS_ConnectionString_PROFIT
        Command.Connection = Connection

        Command.CommandText = "NORVALOR_GET_DATOS_CUENTA_BANCARIA"
        Command.Parameters.Add("@cod_cta", SqlDbType.Char).Value = CodCuenta
        Command.CommandType = CommandType.StoredProcedure
        adapter.SelectCommand = Command
        adapter.Fill(registros)
        Command.Connection.Close()
        Command.Connection.Dispose()
        Return registros
    End Function


    ''' <summary>
    ''' Sends an article, a warehouse and a quantity to NORVALOR_UPDATE_EXISTENCIA on the caller's
    ''' command and transaction. It follows the same clear, call, clear order as
    ''' ProfitActualizarSaldoFactura. Whether Cantidad is added to or replaces the stock is decided
    ''' by the procedure, not here.
    ''' </summary>
    Function ProfitActualizarExistencia(ByRef Connexion As SqlConnection, ByRef Command As SqlCommand, CodArticulo As String, CodigoAlmacen As String, Cantidad As Decimal) As String

        ' Cleared first because the shared command may still carry another call's parameters.
        Command.Parameters.Clear()

        'agragar los parametros

        Command.Parameters.Add("@co_art", SqlDbType.Char).Value = CodArticulo
        Command.Parameters.Add("@co_alma", SqlDbType.Char).Value = CodigoAlmacen
        Command.Parameters.Add("@cantidad", SqlDbType.Decimal).Value = Cantidad

        Command.CommandText = "NORVALOR_UPDATE_EXISTENCIA"

        Command.CommandType = CommandType.StoredProcedure

        Command.ExecuteNonQuery()

        ' Cleared on exit as well, so the next user of the shared command starts from an empty
        ' list.
        Command.Parameters.Clear()

        ' Returned only after the update runs without an exception, so this string is the method's
        ' only result.
        Return "SUCCESSFULL"

    End Function

End Class
