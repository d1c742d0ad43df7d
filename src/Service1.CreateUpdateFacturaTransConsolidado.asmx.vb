Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data.OracleClient

Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Copies one invoice from a DataSet into the back-office SQL Server database, taking the
    ''' header from row 0 of table 0 and the detail lines from table 1. If
    ''' GetFacturaExisteConsolidado already finds the invoice for the same number, cash register,
    ''' opening code and branch, nothing is inserted and SUCCESSFULL is still returned. Otherwise a
    ''' single SqlCommand and one transaction carry the header procedure call and then one line
    ''' procedure call per detail row, and all of them are committed together. Only after the commit
    ''' is stock adjusted line by line through UpdateExistenciaConsolidado, outside the transaction.
    ''' Failures before that point are rethrown, tagged with the table being written.
    ''' </summary>
    <WebMethod(Description:="Envia factura al POS")>
    Public Function CreateUpdateFacturaTransConsolidado(ByVal Factura As DataSet, IDSucursal As String, Sucursal As String) As String
        ' Holds the name of the table being written and is used only to tag the rethrown error
        ' message. It stays Nothing until the header insert begins. An error in the existence
        ' check, or a missing header row, is therefore rethrown as the message followed by just a
        ' space, because VB string concatenation treats Nothing as an empty string.
        Dim Tabla As String
        ' Declared outside the Try so the Finally block can dispose it on every exit path,
        ' including the early duplicate return, where it was never opened.
        Dim cnn As New SqlConnection
        ' Everything from the existence check to the commit is inside this Try, so any failure
        ' there is rethrown by the outer Catch with the table tag. Only the stock updates have
        ' their own, separate handler.
        Try
            ' The duplicate guard is keyed on the header's NumFactura, CodCaja and CodApertura
            ' plus the IDSucursal argument. Reading Rows(0) here also means an empty header table
            ' fails at once with an index error, which the outer Catch rethrows with an empty
            ' table tag.
            If GetFacturaExisteConsolidado(Factura.Tables(0).Rows(0).Item("NumFactura"), Factura.Tables(0).Rows(0).Item("CodCaja"), Factura.Tables(0).Rows(0).Item("CodApertura"), IDSucursal) Then
                ' The caller gets the same result for an invoice that is already stored as for a
                ' newly inserted one, so the two cases cannot be told apart from the return value.
                Return ("SUCCESSFULL")
            End If

            ' The same command object is reused for the header procedure and for every line call.
            ' Its parameter collection, command text and transaction therefore have to be managed
            ' across both phases.
            Dim cmd As New SqlCommand

            cnn.ConnectionString = NORVALOR_BACKOFICE_ConnectionString
            ' From here on, any failure is reported with FACTURAHDR appended to the message, until
            ' the switch to FACTURALINE before the detail loop.
            Tabla = "FACTURAHDR"
            cmd.Connection = cnn
            cmd.Connection.Open()
            ' The command must carry the transaction explicitly, because SqlClient refuses to
            ' execute a command on a connection with a pending local transaction unless its
            ' Transaction property is set. Since the header and all lines share this transaction,
            ' none of them is stored until the Commit after the loop.
            cmd.Transaction = cnn.BeginTransaction()

            ' Parameters are declared first and filled afterwards. Their names must match the
            ' stored procedure's parameter names, because a StoredProcedure command binds by name.
            ' NVarChar and Decimal entries get no explicit size or precision, so SqlClient infers
            ' them from each assigned value.
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            ' SqlDbType.Date carries only the calendar day, so the header's FechaFactura,
            ' FechaCreacion and FechaModificacion are sent without a time. The time of day travels
            ' separately in @Hora as a Time value, while the line procedure receives FechaFactura
            ' as DateTime with its time intact.
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)

            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)

            cmd.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            cmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@Exento", SqlDbType.Decimal)

            cmd.Parameters.Add("@Total", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            cmd.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)

            cmd.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            cmd.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Rif", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Telefono", SqlDbType.NVarChar)

            cmd.Parameters.Add("@Cobrada", SqlDbType.Bit)
            cmd.Parameters.Add("@EnEspera", SqlDbType.Bit)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar)

            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Orden", SqlDbType.Int)
            cmd.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            cmd.Parameters.Add("@DocEntry", SqlDbType.Int)

            cmd.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Error", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            cmd.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            cmd.Parameters.Add("@Usuario", SqlDbType.NVarChar)

            cmd.Parameters.Add("@Retencion", SqlDbType.Decimal)
            cmd.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Tasa", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            cmd.Parameters.Add("@FechaVencimiento", SqlDbType.Date)

            cmd.Parameters.Add("@FechaCompRet", SqlDbType.Date)
            cmd.Parameters.Add("@FechaRegistroComp", SqlDbType.Date)
            cmd.Parameters.Add("@LogErrorIntegrador", SqlDbType.NVarChar)
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar)

            cmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Entregado", SqlDbType.Bit)
            cmd.Parameters.Add("@Hora", SqlDbType.Time)
            cmd.Parameters.Add("@CorteX", SqlDbType.Bit)
            cmd.Parameters.Add("@NCorteX", SqlDbType.NVarChar)

            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            cmd.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)

            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Procesado", SqlDbType.Bit)

            cmd.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)

            ' Every header value comes from row 0 of table 0; any further rows in that table are
            ' ignored. A DBNull in a column is passed through as SQL NULL. A column absent from
            ' the table throws and aborts the whole invoice before anything is committed.
            cmd.Parameters("@NumFactura").Value = Factura.Tables(0).Rows(0).Item("NumFactura")
            cmd.Parameters("@NumTicketFiscal").Value = Factura.Tables(0).Rows(0).Item("NumTicketFiscal")
            cmd.Parameters("@FechaFactura").Value = Factura.Tables(0).Rows(0).Item("FechaFactura")
            cmd.Parameters("@CodCliente").Value = Factura.Tables(0).Rows(0).Item("CodCliente")
            cmd.Parameters("@NomCliente").Value = Factura.Tables(0).Rows(0).Item("NomCliente")

            cmd.Parameters("@Direccion").Value = Factura.Tables(0).Rows(0).Item("Direccion")
            cmd.Parameters("@CodigoVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorSAP")
            cmd.Parameters("@NombreVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorSAP")
            cmd.Parameters("@CodigoVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmd.Parameters("@NombreVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorPOS")

            cmd.Parameters("@SubTotal").Value = Factura.Tables(0).Rows(0).Item("SubTotal")
            cmd.Parameters("@PorcDescuento").Value = Factura.Tables(0).Rows(0).Item("PorcDescuento")
            cmd.Parameters("@MontoDescuento").Value = Factura.Tables(0).Rows(0).Item("MontoDescuento")
            cmd.Parameters("@MontoImpuesto").Value = Factura.Tables(0).Rows(0).Item("MontoImpuesto")
            cmd.Parameters("@Exento").Value = Factura.Tables(0).Rows(0).Item("Exento")

            cmd.Parameters("@Total").Value = Factura.Tables(0).Rows(0).Item("Total")
            cmd.Parameters("@MontoSinAplicar").Value = Factura.Tables(0).Rows(0).Item("MontoSinAplicar")
            cmd.Parameters("@NCobro").Value = Factura.Tables(0).Rows(0).Item("NCobro")
            cmd.Parameters("@Comentario").Value = Factura.Tables(0).Rows(0).Item("Comentario")
            cmd.Parameters("@CodCaja").Value = Factura.Tables(0).Rows(0).Item("CodCaja")

            cmd.Parameters("@NomCaja").Value = Factura.Tables(0).Rows(0).Item("NomCaja")
            cmd.Parameters("@NCorteZ").Value = Factura.Tables(0).Rows(0).Item("NCorteZ")
            cmd.Parameters("@SerieSAP").Value = Factura.Tables(0).Rows(0).Item("SerieSAP")
            cmd.Parameters("@Rif").Value = Factura.Tables(0).Rows(0).Item("Rif")
            cmd.Parameters("@Telefono").Value = Factura.Tables(0).Rows(0).Item("Telefono")

            cmd.Parameters("@Cobrada").Value = Factura.Tables(0).Rows(0).Item("Cobrada")
            cmd.Parameters("@EnEspera").Value = Factura.Tables(0).Rows(0).Item("EnEspera")
            cmd.Parameters("@EnviadoASAP").Value = Factura.Tables(0).Rows(0).Item("EnviadoASAP")
            cmd.Parameters("@NumNotaCredito").Value = Factura.Tables(0).Rows(0).Item("NumNotaCredito")
            cmd.Parameters("@Almacen").Value = Factura.Tables(0).Rows(0).Item("Almacen")

            cmd.Parameters("@CodApertura").Value = Factura.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@Orden").Value = Factura.Tables(0).Rows(0).Item("Orden")
            cmd.Parameters("@CodigoMoneda").Value = Factura.Tables(0).Rows(0).Item("CodigoMoneda")
            cmd.Parameters("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0).Item("NumDocConsPOS")
            cmd.Parameters("@DocEntry").Value = Factura.Tables(0).Rows(0).Item("DocEntry")

            cmd.Parameters("@CodClienteContado").Value = Factura.Tables(0).Rows(0).Item("CodClienteContado")
            cmd.Parameters("@Error").Value = Factura.Tables(0).Rows(0).Item("Error")
            ' The creation and modification dates are both taken from the invoice date rather than
            ' the current clock, so both equal FechaFactura's day regardless of when the invoice
            ' arrives here.
            cmd.Parameters("@FechaCreacion").Value = Factura.Tables(0).Rows(0).Item("FechaFactura")
            cmd.Parameters("@FechaModificacion").Value = Factura.Tables(0).Rows(0).Item("FechaFactura")
            cmd.Parameters("@Usuario").Value = Factura.Tables(0).Rows(0).Item("Usuario")

            cmd.Parameters("@Retencion").Value = Factura.Tables(0).Rows(0).Item("Retencion")
            cmd.Parameters("@Comprobante").Value = Factura.Tables(0).Rows(0).Item("Comprobante")
            cmd.Parameters("@Tasa").Value = Factura.Tables(0).Rows(0).Item("Tasa")
            cmd.Parameters("@CantDiasCredito").Value = Factura.Tables(0).Rows(0).Item("CantDiasCredito")
            cmd.Parameters("@FechaVencimiento").Value = Factura.Tables(0).Rows(0).Item("FechaVencimiento")

            cmd.Parameters("@FechaCompRet").Value = Factura.Tables(0).Rows(0).Item("FechaCompRet")
            cmd.Parameters("@FechaRegistroComp").Value = Factura.Tables(0).Rows(0).Item("FechaRegistroComp")
            cmd.Parameters("@LogErrorIntegrador").Value = Factura.Tables(0).Rows(0).Item("LogErrorIntegrador")
            ' Branch identity comes from the method arguments, not from the DataSet. IDSucursal is
            ' the same value used in the duplicate check above, and both arguments are written
            ' again on every line below.
            cmd.Parameters("@IDSucursal").Value = IDSucursal
            cmd.Parameters("@Sucursal").Value = Sucursal

            cmd.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0).Item("TipoFacturacion")
            cmd.Parameters("@Entregado").Value = Factura.Tables(0).Rows(0).Item("Entregado")
            cmd.Parameters("@Hora").Value = Factura.Tables(0).Rows(0).Item("Hora")
            cmd.Parameters("@CorteX").Value = Factura.Tables(0).Rows(0).Item("CorteX")
            cmd.Parameters("@NCorteX").Value = Factura.Tables(0).Rows(0).Item("NCorteX")

            cmd.Parameters("@TasaUSD").Value = Factura.Tables(0).Rows(0).Item("TasaUSD")
            cmd.Parameters("@TasaEUR").Value = Factura.Tables(0).Rows(0).Item("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = Factura.Tables(0).Rows(0).Item("TasaCOP")
            cmd.Parameters("@MontoIGTF").Value = Factura.Tables(0).Rows(0).Item("MontoIGTF")
            cmd.Parameters("@BaseIGTF").Value = Factura.Tables(0).Rows(0).Item("BaseIGTF")

            cmd.Parameters("@MontoSinAplicarUSD").Value = Factura.Tables(0).Rows(0).Item("MontoSinAplicarUSD")
            cmd.Parameters("@FacturaACredito").Value = Factura.Tables(0).Rows(0).Item("FacturaACredito")
            cmd.Parameters("@Anulado").Value = Factura.Tables(0).Rows(0).Item("Anulado")
            cmd.Parameters("@RefFactCredito").Value = Factura.Tables(0).Rows(0).Item("RefFactCredito")
            cmd.Parameters("@Procesado").Value = Factura.Tables(0).Rows(0).Item("Procesado")

            cmd.Parameters("@DocumentoBase").Value = Factura.Tables(0).Rows(0).Item("DocumentoBase")
            cmd.Parameters("@NCotizacion").Value = Factura.Tables(0).Rows(0).Item("NCotizacion")
            cmd.Parameters("@TipoDescuento").Value = Factura.Tables(0).Rows(0).Item("TipoDescuento")
            cmd.Parameters("@NoFiscal").Value = Factura.Tables(0).Rows(0).Item("NoFiscal")

            ' The command type is set only once. It remains StoredProcedure for the line calls,
            ' because afterwards only the parameters and CommandText change.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_FACTURAHDR_CONSOLIDADO"
            ' This runs inside the transaction. If it fails, nothing is committed and the rethrown
            ' message ends with FACTURAHDR.
            cmd.ExecuteNonQuery()
            ' Clearing is required because the line procedure has a different parameter list.
            ' Without it, the header's parameters would also be sent to the line procedure, and
            ' names shared by both lists, such as @NumFactura or @CodCaja, would appear twice.
            cmd.Parameters.Clear()

            ' The line parameter set is built once and reused for every detail row. Each loop
            ' iteration assigns every one of these parameters, so no value carries over from the
            ' previous row.
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumLineas", SqlDbType.Int)
            cmd.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Cantidad", SqlDbType.Decimal)

            cmd.Parameters.Add("@Precio", SqlDbType.Decimal)
            cmd.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            cmd.Parameters.Add("@Exento", SqlDbType.Decimal)

            cmd.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            cmd.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)

            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Orden", SqlDbType.Int)
            cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@Devolucion", SqlDbType.Bit)
            cmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            cmd.Parameters.Add("@CodTecnico", SqlDbType.Int)

            cmd.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@IDSucursal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Sucursal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Despachado", SqlDbType.Bit)
            cmd.Parameters.Add("@CantidadPiezasDevueltas", SqlDbType.Decimal)
            cmd.Parameters.Add("@CorteX", SqlDbType.Bit)
            cmd.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Serial", SqlDbType.NVarChar)
            cmd.Parameters.Add("@IMEI", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            cmd.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            cmd.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            cmd.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            cmd.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            cmd.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            cmd.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            cmd.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            cmd.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            cmd.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            cmd.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            cmd.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)

            ' From here on, including the Commit, failures are tagged FACTURALINE.
            Tabla = "FACTURALINE"

            ' Only CommandText changes; the open connection and the pending transaction carry over
            ' from the header call.
            cmd.CommandText = "NORVALOR_INSERTAR_FACTURALINE_CONSOLIDADO"

            ' With zero detail rows the loop body never runs and the header is committed alone.
            ' Each row sends its own NumFactura, so the lines are not forced to carry the header's
            ' number.
            For n = 0 To Factura.Tables(1).Rows.Count - 1
                cmd.Parameters("@NumFactura").Value = Factura.Tables(1).Rows(n).Item("NumFactura")
                cmd.Parameters("@NumLineas").Value = Factura.Tables(1).Rows(n).Item("NumLineas")
                cmd.Parameters("@CodArticulo").Value = Factura.Tables(1).Rows(n).Item("CodArticulo")
                cmd.Parameters("@Descripcion").Value = Factura.Tables(1).Rows(n).Item("Descripcion")
                cmd.Parameters("@Cantidad").Value = Factura.Tables(1).Rows(n).Item("Cantidad")

                cmd.Parameters("@Precio").Value = Factura.Tables(1).Rows(n).Item("Precio")
                cmd.Parameters("@PorcDescuento").Value = Factura.Tables(1).Rows(n).Item("PorcDescuento")
                cmd.Parameters("@MontoDescuento").Value = Factura.Tables(1).Rows(n).Item("MontoDescuento")
                cmd.Parameters("@TotalLinea").Value = Factura.Tables(1).Rows(n).Item("TotalLinea")
                cmd.Parameters("@Exento").Value = Factura.Tables(1).Rows(n).Item("Exento")

                cmd.Parameters("@CodigoAlmacen").Value = Factura.Tables(1).Rows(n).Item("CodigoAlmacen")
                cmd.Parameters("@CodBarra").Value = Factura.Tables(1).Rows(n).Item("CodBarra")
                cmd.Parameters("@MontoImpuesto").Value = Factura.Tables(1).Rows(n).Item("MontoImpuesto")
                cmd.Parameters("@CodImpuesto").Value = Factura.Tables(1).Rows(n).Item("CodImpuesto")
                cmd.Parameters("@CodCaja").Value = Factura.Tables(1).Rows(n).Item("CodCaja")

                cmd.Parameters("@CodApertura").Value = Factura.Tables(1).Rows(n).Item("CodApertura")
                cmd.Parameters("@Orden").Value = Factura.Tables(1).Rows(n).Item("Orden")
                cmd.Parameters("@PorcImpuesto").Value = Factura.Tables(1).Rows(n).Item("PorcImpuesto")
                cmd.Parameters("@Devolucion").Value = Factura.Tables(1).Rows(n).Item("Devolucion")
                cmd.Parameters("@NumNotaCredito").Value = Factura.Tables(1).Rows(n).Item("NumNotaCredito")
                ' Unlike the other line values, the date comes from the header row, so every line
                ' gets the same FechaFactura. As a DateTime parameter it keeps the time that the
                ' header's Date parameter drops.
                cmd.Parameters("@FechaFactura").Value = Factura.Tables(0).Rows(0).Item("FechaFactura")
                cmd.Parameters("@CodTecnico").Value = Factura.Tables(1).Rows(n).Item("CodTecnico")

                cmd.Parameters("@NomTecnico").Value = Factura.Tables(1).Rows(n).Item("NomTecnico")
                cmd.Parameters("@TipoFacturacion").Value = Factura.Tables(1).Rows(n).Item("TipoFacturacion")
                ' These are the same branch arguments used for the header, so the header and all
                ' lines of one invoice share IDSucursal and Sucursal.
                cmd.Parameters("@IDSucursal").Value = IDSucursal
                cmd.Parameters("@Sucursal").Value = Sucursal
                cmd.Parameters("@Despachado").Value = Factura.Tables(1).Rows(n).Item("Despachado")
                cmd.Parameters("@CantidadPiezasDevueltas").Value = Factura.Tables(1).Rows(n).Item("CantidadPiezasDevueltas")
                cmd.Parameters("@CorteX").Value = Factura.Tables(1).Rows(n).Item("CorteX")
                cmd.Parameters("@NCorteX").Value = Factura.Tables(1).Rows(n).Item("NCorteX")
                cmd.Parameters("@PrecioUSD").Value = Factura.Tables(1).Rows(n).Item("PrecioUSD")
                cmd.Parameters("@TasaUSD").Value = Factura.Tables(1).Rows(n).Item("TasaUSD")
                cmd.Parameters("@TasaEUR").Value = Factura.Tables(1).Rows(n).Item("TasaEUR")
                cmd.Parameters("@TasaCOP").Value = Factura.Tables(1).Rows(n).Item("TasaCOP")
                cmd.Parameters("@TotalLineaUSD").Value = Factura.Tables(1).Rows(n).Item("TotalLineaUSD")
                cmd.Parameters("@IvaUSD").Value = Factura.Tables(1).Rows(n).Item("IvaUSD")
                cmd.Parameters("@DescuentoUSD").Value = Factura.Tables(1).Rows(n).Item("DescuentoUSD")
                cmd.Parameters("@Serial").Value = Factura.Tables(1).Rows(n).Item("Serial")
                cmd.Parameters("@IMEI").Value = Factura.Tables(1).Rows(n).Item("IMEI")
                cmd.Parameters("@CodVendedorPOS").Value = Factura.Tables(1).Rows(n).Item("CodVendedorPOS")
                cmd.Parameters("@TienePromocion").Value = Factura.Tables(1).Rows(n).Item("TienePromocion")
                cmd.Parameters("@CodPromocion").Value = Factura.Tables(1).Rows(n).Item("CodPromocion")
                cmd.Parameters("@ModPromocion").Value = Factura.Tables(1).Rows(n).Item("ModPromocion")
                cmd.Parameters("@PorcDescPro").Value = Factura.Tables(1).Rows(n).Item("PorcDescPro")
                cmd.Parameters("@CantidadLlevar").Value = Factura.Tables(1).Rows(n).Item("CantidadLlevar")
                cmd.Parameters("@CantidadPagar").Value = Factura.Tables(1).Rows(n).Item("CantidadPagar")
                cmd.Parameters("@CantidadMaximaExistencia").Value = Factura.Tables(1).Rows(n).Item("CantidadMaximaExistencia")
                cmd.Parameters("@CostoBs").Value = Factura.Tables(1).Rows(n).Item("CostoBs")
                cmd.Parameters("@CostoUsd").Value = Factura.Tables(1).Rows(n).Item("CostoUsd")
                cmd.Parameters("@ArtSerializado").Value = Factura.Tables(1).Rows(n).Item("ArtSerializado")
                cmd.Parameters("@ArtIMEI").Value = Factura.Tables(1).Rows(n).Item("ArtIMEI")
                cmd.Parameters("@CodCombo").Value = Factura.Tables(1).Rows(n).Item("CodCombo")
                cmd.Parameters("@AutorizaDesc").Value = Factura.Tables(1).Rows(n).Item("AutorizaDesc")
                cmd.Parameters("@AutorizaCambioPrecio").Value = Factura.Tables(1).Rows(n).Item("AutorizaCambioPrecio")
                cmd.Parameters("@ArtMedible").Value = Factura.Tables(1).Rows(n).Item("ArtMedible")
                cmd.Parameters("@ArtUMVenta").Value = Factura.Tables(1).Rows(n).Item("ArtUMVenta")
                cmd.Parameters("@ArtFactorUM").Value = Factura.Tables(1).Rows(n).Item("ArtFactorUM")
                cmd.Parameters("@NumFactFiscal").Value = Factura.Tables(1).Rows(n).Item("NumFactFiscal")
                cmd.Parameters("@CodigoListaPrecio").Value = Factura.Tables(1).Rows(n).Item("CodigoListaPrecio")
                cmd.Parameters("@NoFiscal").Value = Factura.Tables(1).Rows(n).Item("NoFiscal")
                cmd.Parameters("@AplicoDescuentoEspecial").Value = Factura.Tables(1).Rows(n).Item("AplicoDescuentoEspecial")
                cmd.Parameters("@PrecioUnt").Value = Factura.Tables(1).Rows(n).Item("PrecioUnt")
                cmd.Parameters("@PrecioUntUSD").Value = Factura.Tables(1).Rows(n).Item("PrecioUntUSD")
                cmd.Parameters("@CodListaArtAlt").Value = Factura.Tables(1).Rows(n).Item("CodListaArtAlt")
                cmd.Parameters("@TotalCantidadXUndMed").Value = Factura.Tables(1).Rows(n).Item("TotalCantidadXUndMed")
                cmd.Parameters("@Precio_UM").Value = Factura.Tables(1).Rows(n).Item("Precio_UM")
                cmd.Parameters("@PrecioUsd_UM").Value = Factura.Tables(1).Rows(n).Item("PrecioUsd_UM")
                cmd.Parameters("@PrecioUnt_UM").Value = Factura.Tables(1).Rows(n).Item("PrecioUnt_UM")
                cmd.Parameters("@PrecioUntUSD_UM").Value = Factura.Tables(1).Rows(n).Item("PrecioUntUSD_UM")
                ' Each row is one procedure call inside the shared transaction. If row 3 of 5
                ' fails, neither the header nor rows 1 and 2 are committed, and the error ends
                ' with FACTURALINE.
                cmd.ExecuteNonQuery()
            Next
            ' The commit happens only after the header and every line call succeeded; before this
            ' point a failure leaves nothing stored.
            cmd.Transaction.Commit()
            ' Stock updates run after the commit and outside the transaction, and any exception
            ' from them is swallowed. A failure ends this loop, so rows after the failing one get
            ' no update, yet the method still returns SUCCESSFULL with the invoice stored.
            Try
                Dim msg As String

                For x = 0 To Factura.Tables(1).Rows.Count - 1
                    ' Each line's quantity is negated before the call, so a line with Cantidad 2.5
                    ' passes -2.5 for its article and warehouse. The returned text lands in msg
                    ' and is overwritten by the next row without being inspected. A DBNull article
                    ' or warehouse code makes CStr throw, which ends up in the empty Catch.
                    msg = UpdateExistenciaConsolidado(CStr(Factura.Tables(1).Rows(x)("CodArticulo")), CStr(Factura.Tables(1).Rows(x)("CodigoAlmacen")), CDec(Factura.Tables(1).Rows(x)("Cantidad") * -1), IDSucursal)
                Next
            Catch ex As Exception

            End Try

            ' This is also reached when the stock updates failed, so here the result confirms only
            ' the committed insert.
            Return ("SUCCESSFULL")

        Catch ex As Exception
            ' Err.Description holds the caught exception's message, so the rethrown text is that
            ' message followed by the table name. For example, a database error on a detail line
            ' yields the message followed by " FACTURALINE". Only this text is carried; the
            ' original exception object is not attached.
            Throw New Exception(Err.Description + " " + Tabla)
        Finally
            ' Disposing closes the connection on every path. A transaction still uncommitted at
            ' that point is rolled back when the connection closes.
            cnn.Dispose()
        End Try
    End Function


End Class
