Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.OracleClient

Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Saves one invoice and everything attached to it inside a single SQL transaction, in this
    ''' order: header, lines, stock audit rows, taxes, cash received, cash given as change, the
    ''' invoice–payment link, and, for cash or electronic sales, the payment header and lines. It
    ''' returns a fixed text on success and throws on any failure, after rolling everything back.
    ''' </summary>
    <WebMethod(Description:="Envia factura al POS")>
    Public Function CreateUpdateFacturaTrans(ByVal Factura As DataSet, ByVal Cobro As DataSet, ByVal Facturacobro As DataSet, ByVal TipoFactura As String, ByVal Efectivo2 As DataSet, ByVal EfectivoVueltosOM As DataSet) As String
        ' Proceso is updated at the start of each step, so a failure message names the step that
        ' was running when it happened.
        Dim Proceso As String
        ' Starting with an empty string keeps the Catch from ever joining an unassigned value into
        ' its message. The first statement inside the Try replaces it with the header step's name,
        ' and that assignment cannot throw.
        Proceso = ""
        ' A new connection and command are created for each call, and both are closed at the end
        ' of the call. Nothing is shared between requests.
        Dim Connection As New SqlConnection
        ' The command starts with no text and no type. Both are filled in at the header step.
        ' After that, CommandText is replaced at each step, and the one parameter collection is
        ' emptied and refilled between steps.
        Dim Command As New SqlCommand

        ' The connection string is read from the shared Globales value on every call. A change to
        ' that value affects the next call, but not one that is already running.
        Connection.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        ' From here on, Command.Connection and Connection are the same object. That is why later
        ' code can open and close through Command.Connection while testing Connection.State.
        Command.Connection = Connection

        ' A newly created SqlConnection is always Closed. At this point the test therefore always
        ' passes, and the open below always runs.
        If Not Connection.State = ConnectionState.Open Then
            ' Opening goes through Command.Connection, the object assigned just above. The
            ' transaction is begun on this connection, and every step executes on it.
            Command.Connection.Open()
        End If

        ' Opening the connection and starting the transaction happen before the Try. If either
        ' fails, the error reaches the caller directly, without a step name and without the
        ' cleanup in the Catch.
        Dim Transaccion As SqlTransaction = Connection.BeginTransaction
        ' SqlClient refuses to run a command on a connection with a pending local transaction
        ' unless the command is enlisted in it. One enlisted Command is reused for every step, so
        ' every insert belongs to this transaction.
        Command.Transaction = Transaccion

        ' Everything from here to the commit runs inside this one Try. A missing table, a missing
        ' column, a failed value conversion or a procedure error ends the Try at that statement
        ' and goes to the single Catch below.
        Try

            ' Parameter names must match the stored procedure's parameter names, because
            ' stored-procedure parameters bind by name, not by position.
            Proceso = "FACTURAHDR"
            ' No parameter in this method sets a size, precision or scale, so SqlClient infers
            ' them from each value when the command runs. Text is sent at its actual length, and
            ' decimals keep the precision and scale of the value passed.
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            Command.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            ' A Date parameter carries only the calendar day. FechaFactura, FechaCreacion and
            ' FechaModificacion on the header therefore store no time of day, and the time of sale
            ' goes separately into Hora.
            Command.Parameters.Add("@FechaFactura", SqlDbType.Date)
            Command.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            Command.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            Command.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            Command.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            Command.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            ' Decimal amounts reach the procedure exactly as the DataSet holds them. This method
            ' computes, rounds or converts none of them.
            Command.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            Command.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            Command.Parameters.Add("@Exento", SqlDbType.Decimal)
            Command.Parameters.Add("@Total", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            Command.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            Command.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            Command.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            Command.Parameters.Add("@Rif", SqlDbType.NVarChar)
            Command.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            Command.Parameters.Add("@Cobrada", SqlDbType.Bit)
            Command.Parameters.Add("@EnEspera", SqlDbType.Bit)
            Command.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            Command.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            Command.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Command.Parameters.Add("@Orden", SqlDbType.Int)
            Command.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            Command.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            Command.Parameters.Add("@DocEntry", SqlDbType.Int)
            Command.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            Command.Parameters.Add("@Error", SqlDbType.NVarChar)
            Command.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            Command.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            Command.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            Command.Parameters.Add("@Retencion", SqlDbType.Decimal)
            Command.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            Command.Parameters.Add("@Tasa", SqlDbType.Decimal)
            Command.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            Command.Parameters.Add("@FechaVencimiento", SqlDbType.Date)
            Command.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            Command.Parameters.Add("@Hora", SqlDbType.Time)
            Command.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Command.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            Command.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            Command.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            Command.Parameters.Add("@Anulado", SqlDbType.Bit)
            Command.Parameters.Add("@Procesado", SqlDbType.Bit)
            Command.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            Command.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            Command.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)
            Command.Parameters.Add("@NoFiscal", SqlDbType.Bit)

            ' Row 0 of table 0 is taken as the invoice header. If that table is empty, or a listed
            ' column is missing, an exception is raised and the whole save is rolled back. DBNull
            ' values are sent to the procedure as SQL NULL.
            Command.Parameters.Item("@NumFactura").Value = Factura.Tables(0).Rows(0)("NumFactura")
            ' The fiscal ticket number is read again from this same header row by the line, audit
            ' and cash steps. The payment header and payment lines read their fiscal number from
            ' Cobro instead.
            Command.Parameters.Item("@NumTicketFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
            ' Dates come from the server's clock, not from values sent by the client. The same
            ' applies to FechaCreacion, FechaModificacion and Hora below.
            Command.Parameters.Item("@FechaFactura").Value = Date.Today
            ' Customer code, name and address come straight from the header row. The
            ' invoice–payment link later takes its own CodCliente from Facturacobro, and nothing
            ' here checks that the two match.
            Command.Parameters.Item("@CodCliente").Value = Factura.Tables(0).Rows(0)("CodCliente")
            Command.Parameters.Item("@NomCliente").Value = Factura.Tables(0).Rows(0)("NomCliente")
            Command.Parameters.Item("@Direccion").Value = Factura.Tables(0).Rows(0)("Direccion")
            Command.Parameters.Item("@CodigoVendedorSAP").Value = Factura.Tables(0).Rows(0)("CodigoVendedorSAP")
            Command.Parameters.Item("@NombreVendedorSAP").Value = Factura.Tables(0).Rows(0)("NombreVendedorSAP")
            Command.Parameters.Item("@CodigoVendedorPOS").Value = Factura.Tables(0).Rows(0)("CodigoVendedorPOS")
            Command.Parameters.Item("@NombreVendedorPOS").Value = Factura.Tables(0).Rows(0)("NombreVendedorPOS")
            ' SubTotal, discount, tax, exempt amount and Total are passed through unchanged. For
            ' example, a header with SubTotal 100, MontoImpuesto 16 and Total 120 is sent as
            ' given, because no sum is checked here.
            Command.Parameters.Item("@SubTotal").Value = Factura.Tables(0).Rows(0)("SubTotal")
            Command.Parameters.Item("@PorcDescuento").Value = Factura.Tables(0).Rows(0)("PorcDescuento")
            Command.Parameters.Item("@MontoDescuento").Value = Factura.Tables(0).Rows(0)("MontoDescuento")
            Command.Parameters.Item("@MontoImpuesto").Value = Factura.Tables(0).Rows(0)("MontoImpuesto")
            Command.Parameters.Item("@Exento").Value = Factura.Tables(0).Rows(0)("Exento")
            Command.Parameters.Item("@Total").Value = Factura.Tables(0).Rows(0)("Total")
            Command.Parameters.Item("@MontoSinAplicar").Value = Factura.Tables(0).Rows(0)("MontoSinAplicar")
            ' The header's NCobro comes from Factura. The cash rows, the invoice–payment link and
            ' the payment header each read their own payment number from their own DataSet, and
            ' this method never compares them.
            Command.Parameters.Item("@NCobro").Value = Factura.Tables(0).Rows(0)("NCobro")
            Command.Parameters.Item("@Comentario").Value = Factura.Tables(0).Rows(0)("Comentario")
            Command.Parameters.Item("@CodCaja").Value = Factura.Tables(0).Rows(0)("CodCaja")
            Command.Parameters.Item("@NomCaja").Value = Factura.Tables(0).Rows(0)("NomCaja")
            Command.Parameters.Item("@NCorteZ").Value = Factura.Tables(0).Rows(0)("NCorteZ")
            Command.Parameters.Item("@SerieSAP").Value = Factura.Tables(0).Rows(0)("SerieSAP")
            Command.Parameters.Item("@Rif").Value = Factura.Tables(0).Rows(0)("Rif")
            Command.Parameters.Item("@Telefono").Value = Factura.Tables(0).Rows(0)("Telefono")
            ' Cobrada and EnEspera are taken from the input, unlike Anulado and Procesado further
            ' down, which get fixed values.
            Command.Parameters.Item("@Cobrada").Value = Factura.Tables(0).Rows(0)("Cobrada")
            Command.Parameters.Item("@EnEspera").Value = Factura.Tables(0).Rows(0)("EnEspera")
            Command.Parameters.Item("@EnviadoASAP").Value = Factura.Tables(0).Rows(0)("EnviadoASAP")
            Command.Parameters.Item("@NumNotaCredito").Value = Factura.Tables(0).Rows(0)("NumNotaCredito")
            Command.Parameters.Item("@Almacen").Value = Factura.Tables(0).Rows(0)("Almacen")
            Command.Parameters.Item("@CodApertura").Value = Factura.Tables(0).Rows(0)("CodApertura")
            ' Orden goes into an Int parameter. The column value is converted only when
            ' ExecuteNonQuery runs, so a value that cannot become an Int32 fails at that call and
            ' rolls back the whole save.
            Command.Parameters.Item("@Orden").Value = Factura.Tables(0).Rows(0)("Orden")
            Command.Parameters.Item("@CodigoMoneda").Value = Factura.Tables(0).Rows(0)("CodigoMoneda")
            Command.Parameters.Item("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0)("NumDocConsPOS")
            Command.Parameters.Item("@DocEntry").Value = Factura.Tables(0).Rows(0)("DocEntry")
            Command.Parameters.Item("@CodClienteContado").Value = Factura.Tables(0).Rows(0)("CodClienteContado")
            ' The Error column is copied from the client as well. This method never writes an
            ' error text of its own into the header.
            Command.Parameters.Item("@Error").Value = Factura.Tables(0).Rows(0)("Error")
            Command.Parameters.Item("@FechaCreacion").Value = Date.Today
            Command.Parameters.Item("@FechaModificacion").Value = Date.Today
            ' The user name comes from the header row sent by the client, not from the identity of
            ' the web request.
            Command.Parameters.Item("@Usuario").Value = Factura.Tables(0).Rows(0)("Usuario")
            Command.Parameters.Item("@Retencion").Value = Factura.Tables(0).Rows(0)("Retencion")
            Command.Parameters.Item("@Comprobante").Value = Factura.Tables(0).Rows(0)("Comprobante")
            ' Tasa, and the three currency rates further down, are stored with the invoice from
            ' the client's values. This method neither looks up nor applies any rate.
            Command.Parameters.Item("@Tasa").Value = Factura.Tables(0).Rows(0)("Tasa")
            Command.Parameters.Item("@CantDiasCredito").Value = Factura.Tables(0).Rows(0)("CantDiasCredito")
            ' The due date comes from the input, while FechaFactura is today's server date.
            ' CantDiasCredito is stored beside it but is not used here to derive the due date. If
            ' the client's date differs from the server's, the two stored dates need not be
            ' CantDiasCredito days apart.
            Command.Parameters.Item("@FechaVencimiento").Value = Factura.Tables(0).Rows(0)("FechaVencimiento")
            Command.Parameters.Item("@TipoFacturacion").Value = Factura.Tables(0).Rows(0)("TipoFacturacion")
            ' TimeOfDay returns a TimeSpan, which is what a Time parameter takes. Because it comes
            ' from a separate clock read, it can differ slightly from the date above when the call
            ' runs across midnight.
            Command.Parameters.Item("@Hora").Value = Date.Now.TimeOfDay
            Command.Parameters.Item("@TasaUSD").Value = Factura.Tables(0).Rows(0)("TasaUSD")
            Command.Parameters.Item("@TasaEUR").Value = Factura.Tables(0).Rows(0)("TasaEUR")
            Command.Parameters.Item("@TasaCOP").Value = Factura.Tables(0).Rows(0)("TasaCOP")
            Command.Parameters.Item("@MontoIGTF").Value = Factura.Tables(0).Rows(0)("MontoIGTF")
            Command.Parameters.Item("@BaseIGTF").Value = Factura.Tables(0).Rows(0)("BaseIGTF")
            Command.Parameters.Item("@MontoSinAplicarUSD").Value = Factura.Tables(0).Rows(0)("MontoSinAplicarUSD")
            ' FacturaACredito is only stored. Whether a payment header is written depends solely
            ' on the TipoFactura argument, and this method never reconciles the flag with that
            ' argument.
            Command.Parameters.Item("@FacturaACredito").Value = Factura.Tables(0).Rows(0)("FacturaACredito")
            Command.Parameters.Item("@RefFactCredito").Value = Factura.Tables(0).Rows(0)("RefFactCredito")
            ' The header is always stored as not voided and already processed, whatever the input
            ' says.
            Command.Parameters.Item("@Anulado").Value = False
            Command.Parameters.Item("@Procesado").Value = True
            Command.Parameters.Item("@DocumentoBase").Value = Factura.Tables(0).Rows(0)("DocumentoBase")
            ' DocumentoBase and NCotizacion are stored as given. Nothing here looks up or updates
            ' the documents they name.
            Command.Parameters.Item("@NCotizacion").Value = Factura.Tables(0).Rows(0)("NCotizacion")
            Command.Parameters.Item("@TipoDescuento").Value = Factura.Tables(0).Rows(0)("TipoDescuento")
            Command.Parameters.Item("@NoFiscal").Value = Factura.Tables(0).Rows(0)("NoFiscal")


            ' CommandType is set only once. Every later step reuses the same Command, so each one
            ' also runs as a stored procedure.
            Command.CommandType = CommandType.StoredProcedure
            ' A step chooses its procedure through CommandText alone, and the parameter list built
            ' for that step must match that procedure. CommandText may be set before or after the
            ' parameters, because nothing is sent until ExecuteNonQuery.
            Command.CommandText = "NORVALOR_INSERTAR_FACTURAHDR"
            ' The affected-row count from ExecuteNonQuery is discarded here and at every later
            ' step. Success means only that the procedure raised no error.
            Command.ExecuteNonQuery()

            'Linea

            Command.Parameters.Clear()
            ' The parameter list was cleared just above, so header parameters with the same names
            ' (such as @Total or @Orden) do not reach the line procedure. Every step below follows
            ' the same pattern.
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            ' NumLineas is an Int taken from the input, and lines are not renumbered. The cash
            ' rows further down, by contrast, are numbered by their position.
            Command.Parameters.Add("@NumLineas", SqlDbType.Int)
            Command.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            Command.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            Command.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            Command.Parameters.Add("@Precio", SqlDbType.Decimal)
            ' @PorcDescuento and @MontoDescuento reuse names from the header step, but here they
            ' receive per-line values from the second table.
            Command.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            Command.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            Command.Parameters.Add("@Exento", SqlDbType.Decimal)
            Command.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            Command.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Command.Parameters.Add("@Orden", SqlDbType.Int)
            Command.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            Command.Parameters.Add("@Devolucion", SqlDbType.Bit)
            Command.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            ' Here FechaFactura is declared DateTime, while the header declared it Date. Because
            ' the value is Date.Today, its time part is midnight in both cases.
            Command.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            Command.Parameters.Add("@CodTecnico", SqlDbType.Int)
            Command.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            Command.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            Command.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@Serial", SqlDbType.NVarChar)
            Command.Parameters.Add("@Imei", SqlDbType.NVarChar)
            ' The three currency rates are read from each line, so a line may carry rates that
            ' differ from the header's rates of the same name.
            Command.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            Command.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            ' TienePromocion is declared as text rather than Bit, so it is stored in whatever text
            ' form the row holds.
            Command.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            Command.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            Command.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            Command.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            Command.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            Command.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            Command.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            Command.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            Command.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            Command.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            Command.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            Command.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)
            Command.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
            Command.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            Command.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            Command.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            Command.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            Command.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            Command.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            Command.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            Command.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            Command.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            ' TotalCantidadXUndMed is also used below as the audit row's outgoing quantity. Any
            ' change to how the client fills this column changes both the line table and the audit
            ' rows.
            Command.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            Command.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            Command.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            Command.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            Command.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)


            ' Proceso is set only after the line parameters are built. An error raised while
            ' clearing or adding them would still be reported under the header step's name.
            Proceso = "FACTURALINE"
            ' Parameters are created once for the loop, and only their values are overwritten for
            ' each line. Each line therefore needs every one of these columns.
            Command.CommandText = "NORVALOR_INSERTAR_FACTURALINE"
            ' On an empty lines table the range 0 To -1 runs zero times, so an invoice with no
            ' lines is saved with only its header. A Factura with fewer than two tables throws
            ' here, which undoes the header.
            For Item As Integer = 0 To Factura.Tables(1).Rows.Count - 1 Step 1
                ' Reading fields of a row marked Deleted throws, so such rows are skipped. Rows in
                ' other states are sent whether or not they changed.
                If Not Factura.Tables(1).Rows(Item).RowState = DataRowState.Deleted Then
                    ' Each line supplies its own NumFactura, and nothing here compares it with the
                    ' header's number.
                    Command.Parameters.Item("@NumFactura").Value = Factura.Tables(1).Rows(Item)("NumFactura")
                    ' Each value is read by column name. A line table missing any of these columns
                    ' fails on its first non-deleted row, before that line's insert runs.
                    Command.Parameters.Item("@NumLineas").Value = Factura.Tables(1).Rows(Item)("NumLineas")
                    Command.Parameters.Item("@CodArticulo").Value = Factura.Tables(1).Rows(Item)("CodArticulo")
                    Command.Parameters.Item("@Descripcion").Value = Factura.Tables(1).Rows(Item)("Descripcion")
                    Command.Parameters.Item("@Cantidad").Value = Factura.Tables(1).Rows(Item)("Cantidad")
                    Command.Parameters.Item("@Precio").Value = Factura.Tables(1).Rows(Item)("Precio")
                    Command.Parameters.Item("@PorcDescuento").Value = Factura.Tables(1).Rows(Item)("PorcDescuento")
                    Command.Parameters.Item("@MontoDescuento").Value = Factura.Tables(1).Rows(Item)("MontoDescuento")
                    Command.Parameters.Item("@TotalLinea").Value = Factura.Tables(1).Rows(Item)("TotalLinea")
                    Command.Parameters.Item("@Exento").Value = Factura.Tables(1).Rows(Item)("Exento")
                    Command.Parameters.Item("@CodigoAlmacen").Value = Factura.Tables(1).Rows(Item)("CodigoAlmacen")
                    Command.Parameters.Item("@CodBarra").Value = Factura.Tables(1).Rows(Item)("CodBarra")
                    Command.Parameters.Item("@MontoImpuesto").Value = Factura.Tables(1).Rows(Item)("MontoImpuesto")
                    Command.Parameters.Item("@CodCaja").Value = Factura.Tables(1).Rows(Item)("CodCaja")
                    Command.Parameters.Item("@CodImpuesto").Value = Factura.Tables(1).Rows(Item)("CodImpuesto")
                    Command.Parameters.Item("@CodApertura").Value = Factura.Tables(1).Rows(Item)("CodApertura")
                    Command.Parameters.Item("@Orden").Value = Factura.Tables(1).Rows(Item)("Orden")
                    Command.Parameters.Item("@PorcImpuesto").Value = Factura.Tables(1).Rows(Item)("PorcImpuesto")
                    ' Devolucion is stored per line as sent. The audit loop below records every
                    ' line's quantity as outgoing, whatever this flag holds.
                    Command.Parameters.Item("@Devolucion").Value = Factura.Tables(1).Rows(Item)("Devolucion")
                    Command.Parameters.Item("@NumNotaCredito").Value = Factura.Tables(1).Rows(Item)("NumNotaCredito")
                    Command.Parameters.Item("@FechaFactura").Value = Date.Today
                    Command.Parameters.Item("@CodTecnico").Value = Factura.Tables(1).Rows(Item)("CodTecnico")
                    Command.Parameters.Item("@NomTecnico").Value = Factura.Tables(1).Rows(Item)("NomTecnico")
                    ' The billing type, fiscal ticket number and NoFiscal flag are taken from the
                    ' header, so every line carries the same values as its invoice.
                    Command.Parameters.Item("@TipoFacturacion").Value = Factura.Tables(0).Rows(0)("TipoFacturacion")
                    Command.Parameters.Item("@PrecioUSD").Value = Factura.Tables(1).Rows(Item)("PrecioUSD")
                    Command.Parameters.Item("@TotalLineaUSD").Value = Factura.Tables(1).Rows(Item)("TotalLineaUSD")
                    Command.Parameters.Item("@IvaUSD").Value = Factura.Tables(1).Rows(Item)("IvaUSD")
                    Command.Parameters.Item("@DescuentoUSD").Value = Factura.Tables(1).Rows(Item)("DescuentoUSD")
                    Command.Parameters.Item("@Serial").Value = Factura.Tables(1).Rows(Item)("Serial")
                    Command.Parameters.Item("@Imei").Value = Factura.Tables(1).Rows(Item)("IMEI")
                    Command.Parameters.Item("@TasaUSD").Value = Factura.Tables(1).Rows(Item)("TasaUSD")
                    Command.Parameters.Item("@TasaEUR").Value = Factura.Tables(1).Rows(Item)("TasaEUR")
                    Command.Parameters.Item("@TasaCOP").Value = Factura.Tables(1).Rows(Item)("TasaCOP")
                    Command.Parameters.Item("@TienePromocion").Value = Factura.Tables(1).Rows(Item)("TienePromocion")
                    Command.Parameters.Item("@CodPromocion").Value = Factura.Tables(1).Rows(Item)("CodPromocion")
                    Command.Parameters.Item("@ModPromocion").Value = Factura.Tables(1).Rows(Item)("ModPromocion")
                    Command.Parameters.Item("@PorcDescPro").Value = Factura.Tables(1).Rows(Item)("PorcDescPro")
                    Command.Parameters.Item("@CantidadLlevar").Value = Factura.Tables(1).Rows(Item)("CantidadLlevar")
                    Command.Parameters.Item("@CantidadPagar").Value = Factura.Tables(1).Rows(Item)("CantidadPagar")
                    Command.Parameters.Item("@CantidadMaximaExistencia").Value = Factura.Tables(1).Rows(Item)("CantidadMaximaExistencia")
                    ' CostoBs and CostoUsd are costs supplied by the client. This method does not
                    ' read any cost from the database.
                    Command.Parameters.Item("@CostoBs").Value = Factura.Tables(1).Rows(Item)("CostoBs")
                    Command.Parameters.Item("@CostoUsd").Value = Factura.Tables(1).Rows(Item)("CostoUsd")
                    ' ArtSerializado and ArtIMEI are only stored. Nothing here requires Serial or
                    ' IMEI to be filled in when either flag is set.
                    Command.Parameters.Item("@ArtSerializado").Value = Factura.Tables(1).Rows(Item)("ArtSerializado")
                    Command.Parameters.Item("@ArtIMEI").Value = Factura.Tables(1).Rows(Item)("ArtIMEI")
                    Command.Parameters.Item("@CodCombo").Value = Factura.Tables(1).Rows(Item)("CodCombo")
                    Command.Parameters.Item("@AutorizaDesc").Value = Factura.Tables(1).Rows(Item)("AutorizaDesc")
                    Command.Parameters.Item("@AutorizaCambioPrecio").Value = Factura.Tables(1).Rows(Item)("AutorizaCambioPrecio")
                    Command.Parameters.Item("@ArtMedible").Value = Factura.Tables(1).Rows(Item)("ArtMedible")
                    Command.Parameters.Item("@ArtUMVenta").Value = Factura.Tables(1).Rows(Item)("ArtUMVenta")
                    Command.Parameters.Item("@ArtFactorUM").Value = Factura.Tables(1).Rows(Item)("ArtFactorUM")
                    Command.Parameters.Item("@NumFactFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
                    Command.Parameters.Item("@CodigoListaPrecio").Value = Factura.Tables(1).Rows(Item)("CodigoListaPrecio")
                    Command.Parameters.Item("@CodVendedorPOS").Value = Factura.Tables(1).Rows(Item)("CodVendedorPOS")
                    Command.Parameters.Item("@NoFiscal").Value = Factura.Tables(0).Rows(0)("NoFiscal")
                    Command.Parameters.Item("@AplicoDescuentoEspecial").Value = Factura.Tables(1).Rows(Item)("AplicoDescuentoEspecial")
                    ' PrecioUnt and the _UM prices are stored beside Precio. None of them is
                    ' recomputed from another or from ArtFactorUM.
                    Command.Parameters.Item("@PrecioUnt").Value = Factura.Tables(1).Rows(Item)("PrecioUnt")
                    Command.Parameters.Item("@PrecioUntUSD").Value = Factura.Tables(1).Rows(Item)("PrecioUntUSD")
                    Command.Parameters.Item("@CodListaArtAlt").Value = Factura.Tables(1).Rows(Item)("CodListaArtAlt")
                    Command.Parameters.Item("@TotalCantidadXUndMed").Value = Factura.Tables(1).Rows(Item)("TotalCantidadXUndMed")
                    Command.Parameters.Item("@Precio_UM").Value = Factura.Tables(1).Rows(Item)("Precio_UM")
                    Command.Parameters.Item("@PrecioUsd_UM").Value = Factura.Tables(1).Rows(Item)("PrecioUsd_UM")
                    Command.Parameters.Item("@PrecioUnt_UM").Value = Factura.Tables(1).Rows(Item)("PrecioUnt_UM")
                    Command.Parameters.Item("@PrecioUntUSD_UM").Value = Factura.Tables(1).Rows(Item)("PrecioUntUSD_UM")
                    ' Each line costs one round trip to the server. If, for example, the third
                    ' line fails, the first two lines and the header are undone by the rollback in
                    ' the Catch.
                    Command.ExecuteNonQuery()

                End If
            Next


            'Auditoria
            Command.Parameters.Clear()
            ' Audit rows are written in a separate pass. When a line insert fails, no audit row
            ' has yet been written for any line.
            Proceso = "AUDITORIA"
            Command.CommandText = "NORVALOR_INSERTAR_AUDITORIA"
            Command.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            Command.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            Command.Parameters.Add("@DocDate", SqlDbType.DateTime)
            Command.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            Command.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            Command.Parameters.Add("@Inqty", SqlDbType.Decimal)
            Command.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            Command.Parameters.Add("@Balance", SqlDbType.Decimal)
            Command.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            Command.Parameters.Add("@Bplid", SqlDbType.NVarChar)
            Command.Parameters.Add("@BplName", SqlDbType.NVarChar)
            Command.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            ' The header and payment steps send Hora as a Time value, but the audit step declares
            ' it as an Int that holds the hour followed by the minutes.
            Command.Parameters.Add("@Hora", SqlDbType.Int)
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            Command.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            Command.Parameters.Add("@NumLine", SqlDbType.Int)
            Command.Parameters.Add("@NumDocFiscal", SqlDbType.NVarChar)
            Command.Parameters.Add("@WhsCodeHome", SqlDbType.NVarChar)
            Command.Parameters.Add("@WhsCodeDest", SqlDbType.NVarChar)
            Command.Parameters.Add("@Comments", SqlDbType.NVarChar)

            ' This loop goes over the same lines table a second time and writes one audit row for
            ' each line that is not deleted. The audit rows are written after all lines have been
            ' inserted.
            For item As Integer = 0 To Factura.Tables(1).Rows.Count - 1 Step 1
                ' Using the same Deleted filter as the line loop keeps the audit rows one-to-one
                ' with the lines that were inserted.
                If Not Factura.Tables(1).Rows(item).RowState = DataRowState.Deleted Then

                    ' The object type here, and the document type further down, are fixed
                    ' literals. Every audit row written by this method carries the same pair.
                    Command.Parameters.Item("@ObjType").Value = "13"
                    ' DocNum is the line's own NumFactura and NumLine is the line's NumLineas.
                    ' Together these two values let an audit row be matched to its invoice line.
                    Command.Parameters.Item("@DocNum").Value = Factura.Tables(1).Rows(item)("NumFactura")
                    Command.Parameters.Item("@DocDate").Value = Date.Today
                    Command.Parameters.Item("@ItemCode").Value = Factura.Tables(1).Rows(item)("CodArticulo")
                    Command.Parameters.Item("@Dscription").Value = Factura.Tables(1).Rows(item)("Descripcion")
                    Command.Parameters.Item("@Inqty").Value = 0
                    ' Stock leaving the warehouse uses TotalCantidadXUndMed, the quantity in the
                    ' unit-of-measure total, not Cantidad. The incoming quantity and the balance
                    ' are always 0.
                    Command.Parameters.Item("@Ouqty").Value = Factura.Tables(1).Rows(item)("TotalCantidadXUndMed")
                    Command.Parameters.Item("@Balance").Value = 0
                    ' The same warehouse code goes to both WhsCode and WhsCodeHome, while the
                    ' destination warehouse is sent as empty text.
                    Command.Parameters.Item("@WhsCode").Value = Factura.Tables(1).Rows(item)("CodigoAlmacen")
                    ' Bplid, BplName and ItmsGrpNam are sent as empty strings rather than DBNull,
                    ' so the procedure receives a value, not NULL.
                    Command.Parameters.Item("@Bplid").Value = ""
                    Command.Parameters.Item("@BplName").Value = ""
                    Command.Parameters.Item("@ItmsGrpNam").Value = ""
                    ' The hour is not zero-padded but the minute is, so the text sent is hour
                    ' followed by two minute digits and reaches the Int parameter as a number. For
                    ' example, 9:05 gives "905", 14:30 gives "1430" and 0:07 gives "007", which is
                    ' 7.
                    Command.Parameters.Item("@Hora").Value = CStr(Date.Now.Hour) & IIf(Date.Now.Minute < 10, "0" + CStr(Date.Now.Minute), CStr(Date.Now.Minute))
                    Command.Parameters.Item("@CodCaja").Value = Factura.Tables(1).Rows(item)("CodCaja")
                    Command.Parameters.Item("@CodApertura").Value = Factura.Tables(1).Rows(item)("CodApertura")
                    Command.Parameters.Item("@TipoDoc").Value = "FA"
                    Command.Parameters.Item("@NumLine").Value = Factura.Tables(1).Rows(item)("NumLineas")
                    ' The audit row is linked to the fiscal ticket number from the header and to
                    ' the header's comment, not to any per-line value.
                    Command.Parameters.Item("@NumDocFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
                    Command.Parameters.Item("@WhsCodeHome").Value = Factura.Tables(1).Rows(item)("CodigoAlmacen")
                    Command.Parameters.Item("@WhsCodeDest").Value = ""
                    Command.Parameters.Item("@Comments").Value = Factura.Tables(0).Rows(0)("Comentario")
                    ' When this insert fails, the error is reported under AUDITORIA, even though
                    ' every line insert before it succeeded.
                    Command.ExecuteNonQuery()


                End If
            Next

            'Impuestos
            Command.Parameters.Clear()
            ' The tax step rebuilds its parameter list from scratch. Some of its names match names
            ' from the line step, but the earlier values are gone after Clear.
            Proceso = "FACTURA IMPUESTO"
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            Command.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            Command.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)


            Command.CommandText = "NORVALOR_INSERTAR_FACTURAIMPUESTOS"

            ' Tax rows come from the third table of Factura. If that table is missing, an
            ' exception is raised and the save is rolled back. If it is present but empty, no tax
            ' rows are written.
            For Item As Integer = 0 To Factura.Tables(2).Rows.Count - 1 Step 1
                If Not Factura.Tables(2).Rows(Item).RowState = DataRowState.Deleted Then
                    ' Tax rows carry their own NumFactura and CodCaja, which are not compared with
                    ' the header. Nothing here ties the tax codes or amounts to the lines'
                    ' CodImpuesto or MontoImpuesto values.
                    Command.Parameters.Item("@NumFactura").Value = Factura.Tables(2).Rows(Item)("NumFactura")
                    Command.Parameters.Item("@CodCaja").Value = Factura.Tables(2).Rows(Item)("CodCaja")
                    Command.Parameters.Item("@CodImpuesto").Value = Factura.Tables(2).Rows(Item)("CodImpuesto")
                    Command.Parameters.Item("@PorcImpuesto").Value = Factura.Tables(2).Rows(Item)("PorcImpuesto")
                    Command.Parameters.Item("@MontoImpuesto").Value = Factura.Tables(2).Rows(Item)("MontoImpuesto")
                    Command.ExecuteNonQuery()
                End If
            Next


            'Cobros Efectivo USD
            If Efectivo2.Tables.Count > 0 Then
                ' When Efectivo2 has no tables, or its first table has no rows, this step is
                ' skipped and no received-cash rows are written.
                If Efectivo2.Tables(0).Rows.Count > 0 Then
                    ' Clear runs only inside the row check. When this step is skipped, the tax
                    ' parameters stay on the command until the next step clears them.
                    Command.Parameters.Clear()
                    Proceso = "DENOMINACIONES COBRO USD"

                    Command.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Fecha", SqlDbType.Date)
                    ' Denominacion is an Int. The value in each row must therefore convert to a
                    ' whole number when the command runs, or the save is rolled back.
                    Command.Parameters.Add("@Denominacion", SqlDbType.Int)
                    Command.Parameters.Add("@Serial", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                    Command.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                    Command.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NumLinea", SqlDbType.Int)
                    Command.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


                    Command.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUS"

                    ' Only the first table of Efectivo2 is read, and any further tables are
                    ' ignored.
                    For Item As Integer = 0 To Efectivo2.Tables(0).Rows.Count - 1 Step 1
                        If Not Efectivo2.Tables(0).Rows(Item).RowState = DataRowState.Deleted Then
                            ' NCobro and NFactura come from each cash row. The cash rows are
                            ' linked to the invoice only through the numbers the client put in
                            ' them.
                            Command.Parameters.Item("@NCobro").Value = Efectivo2.Tables(0).Rows(Item)("NCobro")
                            Command.Parameters.Item("@NFactura").Value = Efectivo2.Tables(0).Rows(Item)("NFactura")
                            Command.Parameters.Item("@Fecha").Value = Date.Today
                            ' Column names such as 'denominacion' and 'Codcaja' are written here
                            ' in a different case from the parameter names. DataTable column
                            ' lookup by name falls back to a case-insensitive match, so columns
                            ' cased another way are still found.
                            Command.Parameters.Item("@Denominacion").Value = Efectivo2.Tables(0).Rows(Item)("denominacion")
                            Command.Parameters.Item("@Serial").Value = Efectivo2.Tables(0).Rows(Item)("Serial")
                            ' '@Codcaja' differs only in case from the '@CodCaja' added above.
                            ' SqlParameterCollection looks names up without regard to case, so
                            ' this sets that same parameter.
                            Command.Parameters.Item("@Codcaja").Value = Efectivo2.Tables(0).Rows(Item)("Codcaja")
                            Command.Parameters.Item("@Comentario").Value = Efectivo2.Tables(0).Rows(Item)("Comentario")
                            Command.Parameters.Item("@MontoPago").Value = Efectivo2.Tables(0).Rows(Item)("MontoPago")
                            Command.Parameters.Item("@TipoMoneda").Value = Efectivo2.Tables(0).Rows(Item)("TipoMoneda")
                            Command.Parameters.Item("@TipoTransaccion").Value = Efectivo2.Tables(0).Rows(Item)("TipoTransaccion")
                            ' The opening code and the fiscal ticket number come from the invoice
                            ' header, not from the cash rows, so every cash row matches its
                            ' invoice.
                            Command.Parameters.Item("@CodApertura").Value = Factura.Tables(0).Rows(0)("CodApertura")
                            ' As a worked example, take a table whose rows 0, 1 and 2 are present
                            ' with row 1 marked Deleted. The rows written get NumLinea 1 and 3,
                            ' leaving a gap at 2.
                            Command.Parameters.Item("@NumLinea").Value = Item + 1
                            Command.Parameters.Item("@NumFactFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
                            Command.ExecuteNonQuery()
                        End If
                    Next
                End If
            End If

            ' If EfectivoVueltosOM is Nothing, reading Tables throws. The rollback message then
            ' names the last step that was set: the cash step if it ran, otherwise the tax step. A
            ' Nothing Efectivo2 fails in the same way one step earlier.
            If EfectivoVueltosOM.Tables.Count > 0 Then
                ' When EfectivoVueltosOM has no tables, or its first table has no rows, this step
                ' is skipped and no change rows are written.
                If EfectivoVueltosOM.Tables(0).Rows.Count > 0 Then
                    ' Clear is needed here because the cash step may have been skipped. In that
                    ' case the list would still hold the tax parameters.
                    Command.Parameters.Clear()
                    Proceso = "DENOMINACIONES VUELTOS USD"

                    Command.Parameters.Add("@NCobro", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Fecha", SqlDbType.Date)
                    Command.Parameters.Add("@Denominacion", SqlDbType.Int)
                    Command.Parameters.Add("@Serial", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Comentario", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoPago", SqlDbType.Decimal)
                    Command.Parameters.Add("@TipoMoneda", SqlDbType.NVarChar)
                    Command.Parameters.Add("@TipoTransaccion", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NumLinea", SqlDbType.Int)
                    Command.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)


                    ' Change given and cash received go to the same procedure with the same
                    ' parameters. Only the rows' own values, such as TipoTransaccion, tell them
                    ' apart.
                    Command.CommandText = "NORVALOR_INSERTAR_DENOMINACIONUS"

                    For Item As Integer = 0 To EfectivoVueltosOM.Tables(0).Rows.Count - 1 Step 1
                        If Not EfectivoVueltosOM.Tables(0).Rows(Item).RowState = DataRowState.Deleted Then
                            Command.Parameters.Item("@NCobro").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("NCobro")
                            Command.Parameters.Item("@NFactura").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("NFactura")
                            Command.Parameters.Item("@Fecha").Value = Date.Today
                            Command.Parameters.Item("@Denominacion").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("denominacion")
                            Command.Parameters.Item("@Serial").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("Serial")
                            Command.Parameters.Item("@Codcaja").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("Codcaja")
                            Command.Parameters.Item("@Comentario").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("Comentario")
                            Command.Parameters.Item("@MontoPago").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("MontoPago")
                            Command.Parameters.Item("@TipoMoneda").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("TipoMoneda")
                            Command.Parameters.Item("@TipoTransaccion").Value = EfectivoVueltosOM.Tables(0).Rows(Item)("TipoTransaccion")
                            Command.Parameters.Item("@CodApertura").Value = Factura.Tables(0).Rows(0)("CodApertura")
                            ' This uses the same numbering as the received-cash rows: position
                            ' plus one, counting deleted rows, and starting again at 1 for this
                            ' table.
                            Command.Parameters.Item("@NumLinea").Value = Item + 1
                            Command.Parameters.Item("@NumFactFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
                            Command.ExecuteNonQuery()
                        End If
                    Next
                End If
            End If

            'FacturaCobro
            Command.Parameters.Clear()
            ' Unlike the cash steps, this step has no row check. The invoice–payment link is
            ' therefore attempted on every call that gets this far.
            Proceso = "FACTURA COBRO"
            Command.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            Command.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            Command.Parameters.Add("@Orden", SqlDbType.Int)
            Command.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            Command.Parameters.Add("@DocEntry", SqlDbType.Int)
            Command.Parameters.Add("@Total", SqlDbType.Decimal)
            ' Row 0 of Facturacobro is read for every invoice type, including credit. If that
            ' table is empty, the exception rolls back the invoice already inserted.
            Command.Parameters.Item("@NumFactura").Value = Facturacobro.Tables(0).Rows(0)("NumFactura")
            ' Only row 0 is read, and any further rows in Facturacobro are ignored. Each call
            ' therefore links one invoice to one payment number.
            Command.Parameters.Item("@CodCaja").Value = Facturacobro.Tables(0).Rows(0)("CodCaja")
            Command.Parameters.Item("@CodCliente").Value = Facturacobro.Tables(0).Rows(0)("CodCliente")
            ' Orden, DocEntry and Total are read from Facturacobro, not copied from the invoice
            ' header. They can differ from the header's values of the same names.
            Command.Parameters.Item("@Orden").Value = Facturacobro.Tables(0).Rows(0)("Orden")
            Command.Parameters.Item("@NCobro").Value = Facturacobro.Tables(0).Rows(0)("NCobro")
            Command.Parameters.Item("@DocEntry").Value = Facturacobro.Tables(0).Rows(0)("DocEntry")
            Command.Parameters.Item("@Total").Value = Facturacobro.Tables(0).Rows(0)("Total")
            Command.CommandText = "NORVALOR_INSERTAR_FACTURACOBRO"
            ' Right after this insert, for the CONTADO, PAGOE or empty types, the code reads
            ' Cobro.Tables(0). A Cobro with no tables throws there, and because Proceso has not
            ' changed yet, the message names this step.
            Command.ExecuteNonQuery()

            ' The payment header and lines are written only for these invoice types. An empty type
            ' counts as a cash sale, and any other value skips this block, so the invoice is saved
            ' with only its invoice–payment link.
            If TipoFactura = "CONTADO" Or TipoFactura = "PAGOE" Or TipoFactura = "" Then
                'COBROSHDR
                If Cobro.Tables(0).Rows.Count > 0 Then
                    ' If the payment header table has no rows, neither the payment header nor the
                    ' payment lines are written, even for a cash sale.
                    Command.Parameters.Clear()
                    ' This block also runs when TipoFactura is Nothing, because Visual Basic
                    ' compares a Nothing string as equal to an empty string.
                    Proceso = "COBROSHDR"
                    Command.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Fecha", SqlDbType.Date)
                    Command.Parameters.Add("@Rif", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Cliente", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoCobro", SqlDbType.Decimal)
                    Command.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
                    Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Orden", SqlDbType.Int)
                    Command.Parameters.Add("@Contado", SqlDbType.Bit)
                    Command.Parameters.Add("@NumCobroConsPOS", SqlDbType.Int)
                    Command.Parameters.Add("@Error", SqlDbType.NVarChar)
                    Command.Parameters.Add("@FechaCreacion", SqlDbType.Date)
                    Command.Parameters.Add("@FechaModificacion", SqlDbType.Date)
                    Command.Parameters.Add("@Usuario", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Hora", SqlDbType.Time)
                    Command.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
                    Command.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
                    Command.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
                    Command.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

                    Command.CommandText = "NORVALOR_INSERTAR_COBROSHDR"
                    ' NroCobro, NFactura and NumFactFiscal come from the payment row. The payment
                    ' header is not forced to match the invoice header's numbers.
                    Command.Parameters.Item("@NroCobro").Value = Cobro.Tables(0).Rows(0)("NroCobro")
                    Command.Parameters.Item("@Fecha").Value = Date.Today
                    Command.Parameters.Item("@Rif").Value = Cobro.Tables(0).Rows(0)("Rif")
                    Command.Parameters.Item("@CodCliente").Value = Cobro.Tables(0).Rows(0)("CodCliente")
                    Command.Parameters.Item("@Cliente").Value = Cobro.Tables(0).Rows(0)("Cliente")
                    Command.Parameters.Item("@MontoCobro").Value = Cobro.Tables(0).Rows(0)("MontoCobro")
                    Command.Parameters.Item("@NFactura").Value = Cobro.Tables(0).Rows(0)("NFactura")
                    Command.Parameters.Item("@NCorteZ").Value = Cobro.Tables(0).Rows(0)("NCorteZ")
                    Command.Parameters.Item("@CodCaja").Value = Cobro.Tables(0).Rows(0)("CodCaja")
                    Command.Parameters.Item("@NomCaja").Value = Cobro.Tables(0).Rows(0)("NomCaja")
                    Command.Parameters.Item("@EnviadoASAP").Value = Cobro.Tables(0).Rows(0)("EnviadoASAP")
                    Command.Parameters.Item("@CodApertura").Value = Cobro.Tables(0).Rows(0)("CodApertura")
                    Command.Parameters.Item("@CodigoVendedorPOS").Value = Cobro.Tables(0).Rows(0)("CodigoVendedorPOS")
                    Command.Parameters.Item("@Orden").Value = Cobro.Tables(0).Rows(0)("Orden")
                    ' NumCobroConsPOS goes to an Int parameter and follows the same conversion
                    ' rule as Orden. A value that cannot become an Int32 fails at ExecuteNonQuery.
                    Command.Parameters.Item("@NumCobroConsPOS").Value = Cobro.Tables(0).Rows(0)("NumCobroConsPOS")
                    ' Contado is copied from the payment row, independently of the TipoFactura
                    ' argument that caused this block to run. A PAGOE call, for instance, stores
                    ' whatever the row holds.
                    Command.Parameters.Item("@Contado").Value = Cobro.Tables(0).Rows(0)("Contado")
                    Command.Parameters.Item("@Error").Value = Cobro.Tables(0).Rows(0)("Error")
                    ' Unlike the invoice header, the payment's creation and modification dates
                    ' come from the input, not from the server's clock.
                    Command.Parameters.Item("@FechaCreacion").Value = Cobro.Tables(0).Rows(0)("FechaCreacion")
                    Command.Parameters.Item("@FechaModificacion").Value = Cobro.Tables(0).Rows(0)("FechaModificacion")
                    Command.Parameters.Item("@Usuario").Value = Cobro.Tables(0).Rows(0)("Usuario")
                    ' The payment time is read from the server's clock again, so it can be
                    ' slightly later than the invoice's Hora.
                    Command.Parameters.Item("@Hora").Value = Date.Now.TimeOfDay
                    Command.Parameters.Item("@TasaUSD").Value = Cobro.Tables(0).Rows(0)("TasaUSD")
                    Command.Parameters.Item("@TasaEUR").Value = Cobro.Tables(0).Rows(0)("TasaEUR")
                    Command.Parameters.Item("@TasaCOP").Value = Cobro.Tables(0).Rows(0)("TasaCOP")
                    Command.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0)("NumFactFiscal")
                    ' The payment header must be inserted successfully before any payment line is
                    ' tried, because the lines come after it in this same block.
                    Command.ExecuteNonQuery()

                    'COBROSLINE
                    Command.Parameters.Clear()
                    Proceso = "COBROSLINE"
                    Command.Parameters.Add("@NroCobro", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NroLinea", SqlDbType.Int)
                    Command.Parameters.Add("@Fecha", SqlDbType.Date)
                    Command.Parameters.Add("@NFactura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Monto", SqlDbType.Decimal)
                    Command.Parameters.Add("@FormadePago", SqlDbType.NVarChar)
                    ' This is the only parameter declared VarChar rather than NVarChar. Its value
                    ' is sent as non-Unicode text.
                    Command.Parameters.Add("@CuentaSAP", SqlDbType.VarChar)
                    Command.Parameters.Add("@CodFPago", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
                    Command.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
                    Command.Parameters.Add("@TipoCobro", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NTransaccion", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoBanco", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NombreBanco", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
                    Command.Parameters.Add("@Orden", SqlDbType.Int)
                    Command.Parameters.Add("@Usuario", SqlDbType.NVarChar)
                    Command.Parameters.Add("@IdFPagoSAP", SqlDbType.NVarChar)
                    Command.Parameters.Add("@TarjetaCredito", SqlDbType.NVarChar)
                    ' The ISLR and ITF percentages are declared as text, while their amounts are
                    ' decimals. Each percentage is converted to text when the command runs.
                    Command.Parameters.Add("@PorcISLR", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoISLR", SqlDbType.Decimal)
                    Command.Parameters.Add("@PorcITF", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoITF", SqlDbType.Decimal)
                    Command.Parameters.Add("@Tasa", SqlDbType.Decimal)
                    Command.Parameters.Add("@MontoUSD", SqlDbType.Decimal)
                    Command.Parameters.Add("@BancotransferenciaUSD", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NTransaccionUSD", SqlDbType.NVarChar)
                    Command.Parameters.Add("@ComentarioUSD", SqlDbType.NVarChar)
                    Command.Parameters.Add("@MontoCambio", SqlDbType.Decimal)
                    Command.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
                    Command.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
                    Command.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
                    Command.Parameters.Add("@TipoCobroIGTF", SqlDbType.NVarChar)
                    Command.Parameters.Add("@FormadePagoIGTF", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CuentaSAPIGTF", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodFPagoIGTF", SqlDbType.NVarChar)
                    Command.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoCuentaBancaria", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoTarjeta", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoBancoFPago", SqlDbType.NVarChar)
                    Command.Parameters.Add("@CodigoCajaERP", SqlDbType.NVarChar)
                    Command.Parameters.Add("@FormaPagoERP", SqlDbType.NVarChar)


                    Command.CommandText = "NORVALOR_INSERTAR_COBROSLINE"
                    ' Payment lines are inserted only after their header, and in the same
                    ' transaction, so a failing line also undoes the header.
                    For item As Integer = 0 To Cobro.Tables(1).Rows.Count - 1

                        ' This loop needs a second table in Cobro. If Cobro has only one,
                        ' Tables(1) throws after the payment header insert, and everything is
                        ' rolled back, that header included.
                        If Not Cobro.Tables(1).Rows(item).RowState = DataRowState.Deleted Then
                            ' An empty second table gives the range 0 To -1, so no payment lines
                            ' are written and the payment header is saved alone.
                            Command.Parameters.Item("@NroCobro").Value = Cobro.Tables(1).Rows(item)("NroCobro")
                            ' NroLinea is taken from the row. It is not computed from the row's
                            ' position, as the cash rows' NumLinea is.
                            Command.Parameters.Item("@NroLinea").Value = Cobro.Tables(1).Rows(item)("NroLinea")
                            Command.Parameters.Item("@Fecha").Value = Date.Today
                            Command.Parameters.Item("@NFactura").Value = Cobro.Tables(1).Rows(item)("NFactura")
                            Command.Parameters.Item("@Monto").Value = Cobro.Tables(1).Rows(item)("Monto")
                            Command.Parameters.Item("@FormadePago").Value = Cobro.Tables(1).Rows(item)("FormadePago")
                            Command.Parameters.Item("@CuentaSAP").Value = Cobro.Tables(1).Rows(item)("CuentaSAP")
                            Command.Parameters.Item("@CodFPago").Value = Cobro.Tables(1).Rows(item)("CodFPago")
                            Command.Parameters.Item("@NCorteZ").Value = Cobro.Tables(1).Rows(item)("NCorteZ")
                            Command.Parameters.Item("@CodCaja").Value = Cobro.Tables(1).Rows(item)("CodCaja")
                            Command.Parameters.Item("@NomCaja").Value = Cobro.Tables(1).Rows(item)("NomCaja")
                            Command.Parameters.Item("@EnviadoASAP").Value = Cobro.Tables(1).Rows(item)("EnviadoASAP")
                            Command.Parameters.Item("@TipoCobro").Value = Cobro.Tables(1).Rows(item)("TipoCobro")
                            Command.Parameters.Item("@NTransaccion").Value = Cobro.Tables(1).Rows(item)("NTransaccion")
                            Command.Parameters.Item("@CodigoBanco").Value = Cobro.Tables(1).Rows(item)("CodigoBanco")
                            Command.Parameters.Item("@NombreBanco").Value = Cobro.Tables(1).Rows(item)("NombreBanco")
                            Command.Parameters.Item("@CodApertura").Value = Cobro.Tables(1).Rows(item)("CodApertura")
                            Command.Parameters.Item("@CodigoVendedorPOS").Value = Cobro.Tables(1).Rows(item)("CodigoVendedorPOS")
                            Command.Parameters.Item("@Orden").Value = Cobro.Tables(1).Rows(item)("Orden")
                            Command.Parameters.Item("@Usuario").Value = Cobro.Tables(1).Rows(item)("Usuario")
                            Command.Parameters.Item("@TarjetaCredito").Value = Cobro.Tables(1).Rows(item)("TarjetaCredito")
                            Command.Parameters.Item("@IdFPagoSAP").Value = Cobro.Tables(1).Rows(item)("IdFPagoSAP")
                            Command.Parameters.Item("@PorcISLR").Value = Cobro.Tables(1).Rows(item)("PorcISLR")
                            Command.Parameters.Item("@MontoISLR").Value = Cobro.Tables(1).Rows(item)("MontoISLR")
                            Command.Parameters.Item("@PorcITF").Value = Cobro.Tables(1).Rows(item)("PorcITF")
                            Command.Parameters.Item("@MontoITF").Value = Cobro.Tables(1).Rows(item)("MontoITF")
                            ' Each payment line carries its own Tasa and its own three currency
                            ' rates. These are independent of the rates on the payment header and
                            ' on the invoice header.
                            Command.Parameters.Item("@Tasa").Value = Cobro.Tables(1).Rows(item)("Tasa")
                            Command.Parameters.Item("@MontoUSD").Value = Cobro.Tables(1).Rows(item)("MontoUSD")
                            Command.Parameters.Item("@BancotransferenciaUSD").Value = Cobro.Tables(1).Rows(item)("BancotransferenciaUSD")
                            Command.Parameters.Item("@NTransaccionUSD").Value = Cobro.Tables(1).Rows(item)("NTransaccionUSD")
                            Command.Parameters.Item("@ComentarioUSD").Value = Cobro.Tables(1).Rows(item)("ComentarioUSD")
                            Command.Parameters.Item("@MontoCambio").Value = Cobro.Tables(1).Rows(item)("MontoCambio")
                            Command.Parameters.Item("@TasaUSD").Value = Cobro.Tables(1).Rows(item)("TasaUSD")
                            Command.Parameters.Item("@TasaEUR").Value = Cobro.Tables(1).Rows(item)("TasaEUR")
                            Command.Parameters.Item("@TasaCOP").Value = Cobro.Tables(1).Rows(item)("TasaCOP")
                            Command.Parameters.Item("@TipoCobroIGTF").Value = Cobro.Tables(1).Rows(item)("TipoCobroIGTF")
                            Command.Parameters.Item("@FormadePagoIGTF").Value = Cobro.Tables(1).Rows(item)("FormadePagoIGTF")
                            Command.Parameters.Item("@CuentaSAPIGTF").Value = Cobro.Tables(1).Rows(item)("CuentaSAPIGTF")
                            Command.Parameters.Item("@CodFPagoIGTF").Value = Cobro.Tables(1).Rows(item)("CodFPagoIGTF")
                            ' Every payment line takes its fiscal number from the payment header,
                            ' not from the line row.
                            Command.Parameters.Item("@NumFactFiscal").Value = Cobro.Tables(0).Rows(0)("NumFactFiscal")
                            Command.Parameters.Item("@CodigoCuentaBancaria").Value = Cobro.Tables(1).Rows(item)("CodigoCuentaBancaria")
                            Command.Parameters.Item("@CodigoTarjeta").Value = Cobro.Tables(1).Rows(item)("CodigoTarjeta")
                            Command.Parameters.Item("@CodigoBancoFPago").Value = Cobro.Tables(1).Rows(item)("CodigoBancoFPago")
                            Command.Parameters.Item("@CodigoCajaERP").Value = Cobro.Tables(1).Rows(item)("CodigoCajaERP")
                            Command.Parameters.Item("@FormaPagoERP").Value = Cobro.Tables(1).Rows(item)("FormaPagoERP")

                            Command.ExecuteNonQuery()
                        End If
                    Next

                End If
            End If

            ' The commit happens exactly once, after every step has succeeded. Any exception
            ' raised before this point undoes all inserts from every step.
            Transaccion.Commit()

            ' The connection is closed only after the commit. Closing it before committing would
            ' throw away the pending transaction.
            If Connection.State = ConnectionState.Open Then
                ' Close returns the connection to the pool, and Dispose after Close releases the
                ' connection object as well.
                Command.Connection.Close()
                Command.Connection.Dispose()
            End If

            ' On success the caller always receives this exact text. Failure is signalled only by
            ' an exception, never by a different return value.
            Return "SUCCESSFULL"
        Catch ex As Exception
            If Not IsNothing(Transaccion) Then
                ' The rollback undoes every insert made so far in this call, whichever step
                ' failed.
                Transaccion.Rollback()
            End If
            ' Cleanup follows the same order as the success path. The rollback runs first, while
            ' the connection is still open, and only then is the connection closed and disposed.
            If Connection.State = ConnectionState.Open Then
                Command.Connection.Close()
                Command.Connection.Dispose()
            End If
            ' The caller receives only the error text followed by the step name held in Proceso,
            ' for example "... COBROSLINE". By this point every insert made so far has already
            ' been rolled back.
            Throw New Exception(Err.Description & " " & Proceso)
        End Try
    End Function

End Class
