Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Security.Cryptography
Imports System.Data.OracleClient


Partial Public Class Service1
    Inherits System.Web.Services.WebService


    ''' <summary>
    ''' Exposed as a SOAP operation: the caller sends a DataSet with the header in its first table
    ''' (only the first row is read), the invoice lines in its second table and audit rows in its
    ''' third, all matched by column name, so renaming a column on either side breaks the call.
    ''' </summary>
    <WebMethod(Description:="Crea la factura en el servidor central de POS")>
    Public Function CreateUpdateFacturaTransStandAlone(Factura As DataSet) As String
        ' Holds the name of the stage being written; the Catch appends it to the error text so the
        ' caller can tell whether the header stage or a later stage failed.
        Dim Tabla As String
        Try
            ' Only the connection sits in the Using block. Leaving the block, by Return or by
            ' exception, disposes and closes the connection, and closing it rolls back any
            ' transaction that was not committed.
            Using MSSQLConexion As New SqlConnection
            ' One command object serves the header, line and audit procedures. Its connection,
            ' transaction and command type are set once, and only parameters and CommandText
            ' change between stages.
            Dim MSSQLComando As New SqlCommand
            ' If building the connection fails here, Tabla is still Nothing, and Nothing
            ' concatenates as an empty string in the Catch message.
            MSSQLConexion.ConnectionString = NORVALOR_BACKOFICE_ConnectionString

            ' Set before the connection is opened, so a failure to open or to begin the
            ' transaction is also reported as FACTURAHDR.
            Tabla = "FACTURAHDR"
            MSSQLComando.Connection = MSSQLConexion

            ' Opened through the command's Connection property, which is the same object as
            ' MSSQLConexion.
            MSSQLComando.Connection.Open()
            ' SqlClient refuses to run a command on a connection with a pending local transaction
            ' unless the command's Transaction is that transaction. This assignment must therefore
            ' stay before any ExecuteNonQuery, and every later stage runs inside this one
            ' transaction.
            MSSQLComando.Transaction = MSSQLConexion.BeginTransaction()
            ' Header parameters are declared without size, precision or scale, so SqlClient
            ' derives them from each assigned value. The names must match the stored procedure's
            ' parameter names exactly.
            MSSQLComando.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            ' SqlDbType.Date sends only the calendar date, so any time part in FechaFactura is
            ' dropped; the time of day travels separately in @Hora.
            MSSQLComando.Parameters.Add("@FechaFactura", SqlDbType.Date)
            MSSQLComando.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Exento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Total", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Rif", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            ' The Bit parameters take the Boolean flags of the header row.
            MSSQLComando.Parameters.Add("@Cobrada", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@EnEspera", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            ' Orden, NumDocConsPOS and DocEntry are sent as Int, so those column values must fit a
            ' 32-bit integer.
            MSSQLComando.Parameters.Add("@Orden", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@DocEntry", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            ' @Error is an ordinary input parameter that forwards the text of the header's Error
            ' column as received.
            MSSQLComando.Parameters.Add("@Error", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            MSSQLComando.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            MSSQLComando.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Retencion", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Tasa", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@FechaVencimiento", SqlDbType.Date)
            MSSQLComando.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            ' @Hora is typed Time, so the Hora column must hold a value SqlClient can convert to a
            ' time of day.
            MSSQLComando.Parameters.Add("@Hora", SqlDbType.Time)
            ' The three exchange rates are stored on the header and again, from each line's own
            ' columns, on every line further down.
            MSSQLComando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Entregado", SqlDbType.Bit)
            ' CorteX is a flag and NCorteX a text value, each filled from its own column; the same
            ' pair is repeated per line below.
            MSSQLComando.Parameters.Add("@CorteX", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@Anulado", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Procesado", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NoFiscal", SqlDbType.Bit)

            ' Every value is read from Rows(0) of the first table, so an empty header table throws
            ' and extra rows are ignored. A missing column throws ArgumentException, and a DBNull
            ' value is sent as SQL NULL.
            MSSQLComando.Parameters("@NumFactura").Value = Factura.Tables(0).Rows(0)("NumFactura")
            MSSQLComando.Parameters("@NumTicketFiscal").Value = Factura.Tables(0).Rows(0)("NumTicketFiscal")
            MSSQLComando.Parameters("@FechaFactura").Value = Factura.Tables(0).Rows(0)("FechaFactura")
            MSSQLComando.Parameters("@CodCliente").Value = Factura.Tables(0).Rows(0)("CodCliente")
            MSSQLComando.Parameters("@NomCliente").Value = Factura.Tables(0).Rows(0)("NomCliente")
            MSSQLComando.Parameters("@Direccion").Value = Factura.Tables(0).Rows(0)("Direccion")
            MSSQLComando.Parameters("@CodigoVendedorSAP").Value = Factura.Tables(0).Rows(0)("CodigoVendedorSAP")
            MSSQLComando.Parameters("@NombreVendedorSAP").Value = Factura.Tables(0).Rows(0)("NombreVendedorSAP")
            MSSQLComando.Parameters("@CodigoVendedorPOS").Value = Factura.Tables(0).Rows(0)("CodigoVendedorPOS")
            MSSQLComando.Parameters("@NombreVendedorPOS").Value = Factura.Tables(0).Rows(0)("NombreVendedorPOS")
            MSSQLComando.Parameters("@SubTotal").Value = Factura.Tables(0).Rows(0)("SubTotal")
            MSSQLComando.Parameters("@PorcDescuento").Value = Factura.Tables(0).Rows(0)("PorcDescuento")
            MSSQLComando.Parameters("@MontoDescuento").Value = Factura.Tables(0).Rows(0)("MontoDescuento")
            MSSQLComando.Parameters("@MontoImpuesto").Value = Factura.Tables(0).Rows(0)("MontoImpuesto")
            MSSQLComando.Parameters("@Exento").Value = Factura.Tables(0).Rows(0)("Exento")
            MSSQLComando.Parameters("@Total").Value = Factura.Tables(0).Rows(0)("Total")
            MSSQLComando.Parameters("@MontoSinAplicar").Value = Factura.Tables(0).Rows(0)("MontoSinAplicar")
            MSSQLComando.Parameters("@NCobro").Value = Factura.Tables(0).Rows(0)("NCobro")
            MSSQLComando.Parameters("@Comentario").Value = Factura.Tables(0).Rows(0)("Comentario")
            MSSQLComando.Parameters("@CodCaja").Value = Factura.Tables(0).Rows(0)("CodCaja")
            MSSQLComando.Parameters("@NomCaja").Value = Factura.Tables(0).Rows(0)("NomCaja")
            MSSQLComando.Parameters("@NCorteZ").Value = Factura.Tables(0).Rows(0)("NCorteZ")
            MSSQLComando.Parameters("@SerieSAP").Value = Factura.Tables(0).Rows(0)("SerieSAP")
            MSSQLComando.Parameters("@Rif").Value = Factura.Tables(0).Rows(0)("Rif")
            MSSQLComando.Parameters("@Telefono").Value = Factura.Tables(0).Rows(0)("Telefono")
            MSSQLComando.Parameters("@Cobrada").Value = Factura.Tables(0).Rows(0)("Cobrada")
            MSSQLComando.Parameters("@EnEspera").Value = Factura.Tables(0).Rows(0)("EnEspera")
            MSSQLComando.Parameters("@EnviadoASAP").Value = Factura.Tables(0).Rows(0)("EnviadoASAP")
            MSSQLComando.Parameters("@NumNotaCredito").Value = Factura.Tables(0).Rows(0)("NumNotaCredito")
            MSSQLComando.Parameters("@Almacen").Value = Factura.Tables(0).Rows(0)("Almacen")
            MSSQLComando.Parameters("@CodApertura").Value = Factura.Tables(0).Rows(0)("CodApertura")
            MSSQLComando.Parameters("@Orden").Value = Factura.Tables(0).Rows(0)("Orden")
            MSSQLComando.Parameters("@CodigoMoneda").Value = Factura.Tables(0).Rows(0)("CodigoMoneda")
            MSSQLComando.Parameters("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0)("NumDocConsPOS")
            MSSQLComando.Parameters("@DocEntry").Value = Factura.Tables(0).Rows(0)("DocEntry")
            MSSQLComando.Parameters("@CodClienteContado").Value = Factura.Tables(0).Rows(0)("CodClienteContado")
            MSSQLComando.Parameters("@Error").Value = Factura.Tables(0).Rows(0)("Error")
            ' FechaCreacion and FechaModificacion are both filled from the FechaFactura column, so
            ' all three dates sent match the invoice date.
            MSSQLComando.Parameters("@FechaCreacion").Value = Factura.Tables(0).Rows(0)("FechaFactura")
            MSSQLComando.Parameters("@FechaModificacion").Value = Factura.Tables(0).Rows(0)("FechaFactura")
            MSSQLComando.Parameters("@Usuario").Value = Factura.Tables(0).Rows(0)("Usuario")
            MSSQLComando.Parameters("@Retencion").Value = Factura.Tables(0).Rows(0)("Retencion")
            MSSQLComando.Parameters("@Comprobante").Value = Factura.Tables(0).Rows(0)("Comprobante")
            MSSQLComando.Parameters("@Tasa").Value = Factura.Tables(0).Rows(0)("Tasa")
            MSSQLComando.Parameters("@CantDiasCredito").Value = Factura.Tables(0).Rows(0)("CantDiasCredito")
            MSSQLComando.Parameters("@FechaVencimiento").Value = Factura.Tables(0).Rows(0)("FechaVencimiento")
            MSSQLComando.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0)("TipoFacturacion")
            MSSQLComando.Parameters("@Hora").Value = Factura.Tables(0).Rows(0)("Hora")
            MSSQLComando.Parameters("@TasaUSD").Value = Factura.Tables(0).Rows(0)("TasaUSD")
            MSSQLComando.Parameters("@TasaEUR").Value = Factura.Tables(0).Rows(0)("TasaEUR")
            MSSQLComando.Parameters("@TasaCOP").Value = Factura.Tables(0).Rows(0)("TasaCOP")
            MSSQLComando.Parameters("@MontoIGTF").Value = Factura.Tables(0).Rows(0)("MontoIGTF")
            MSSQLComando.Parameters("@BaseIGTF").Value = Factura.Tables(0).Rows(0)("BaseIGTF")
            MSSQLComando.Parameters("@Entregado").Value = Factura.Tables(0).Rows(0)("Entregado")
            MSSQLComando.Parameters("@CorteX").Value = Factura.Tables(0).Rows(0)("CorteX")
            MSSQLComando.Parameters("@NCorteX").Value = Factura.Tables(0).Rows(0)("NCorteX")
            MSSQLComando.Parameters("@MontoSinAplicarUSD").Value = Factura.Tables(0).Rows(0)("MontoSinAplicarUSD")
            MSSQLComando.Parameters("@FacturaACredito").Value = Factura.Tables(0).Rows(0)("FacturaACredito")
            MSSQLComando.Parameters("@Anulado").Value = Factura.Tables(0).Rows(0)("Anulado")
            MSSQLComando.Parameters("@RefFactCredito").Value = Factura.Tables(0).Rows(0)("RefFactCredito")
            MSSQLComando.Parameters("@Procesado").Value = Factura.Tables(0).Rows(0)("Procesado")
            MSSQLComando.Parameters("@DocumentoBase").Value = Factura.Tables(0).Rows(0)("DocumentoBase")
            MSSQLComando.Parameters("@NCotizacion").Value = Factura.Tables(0).Rows(0)("NCotizacion")
            MSSQLComando.Parameters("@TipoDescuento").Value = Factura.Tables(0).Rows(0)("TipoDescuento")
            ' All 64 header parameters declared above get a value before the call. A declared
            ' parameter left with a null Value is not sent, so the procedure would use its default
            ' or fail.
            MSSQLComando.Parameters("@NoFiscal").Value = Factura.Tables(0).Rows(0)("NoFiscal")

            'Ejecuto SP de Insercion de Cabecera de Factura
            MSSQLComando.CommandType = CommandType.StoredProcedure
            ' CommandType was set to StoredProcedure just above and stays that way for the line
            ' and audit procedures, which only swap CommandText.
            MSSQLComando.CommandText = "NORVALOR_INSERTAR_FACTURAHDR_STANDALONE"
            ' The affected-row count is discarded. An error raised by the procedure surfaces as a
            ' SqlException and jumps to the Catch, skipping the line and audit stages and the
            ' commit.
            MSSQLComando.ExecuteNonQuery()

            ' Inserccion de Factura detalle

            MSSQLComando.Parameters.Clear()
            ' The collection was cleared first because names such as @NumFactura, @PorcDescuento,
            ' @CodCaja and @TasaUSD recur here. Any header parameter left over would reach the
            ' line procedure as an extra argument.
            MSSQLComando.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            ' NumLineas carries each line's number exactly as the caller sent it; nothing here
            ' generates or checks it.
            MSSQLComando.Parameters.Add("@NumLineas", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Precio", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Exento", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Orden", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Devolucion", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            ' Unlike the header's Date parameter, this one is DateTime, so any time part of
            ' FechaFactura is kept on the lines.
            MSSQLComando.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            ' CodTecnico is an Int while most codes are NVarChar, so that column must hold a
            ' numeric value.
            MSSQLComando.Parameters.Add("@CodTecnico", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Despachado", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@CantidadPiezasDevueltas", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CorteX", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Serial", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@IMEI", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            'Promociones
            MSSQLComando.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            ' Together with @TienePromocion above, these describe the promotion on the line; all
            ' are copied as received, with no check that they agree.
            MSSQLComando.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)

            MSSQLComando.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            ' CantidadLlevar and CantidadPagar are passed as plain decimals; no promotion
            ' arithmetic is done on them here.
            MSSQLComando.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            'Campo nuevo para tener la cantidad maxima de productos a facturar por promocion
            MSSQLComando.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            'Campo nuevo para tener el costo del producto segun la fecha del mismo
            MSSQLComando.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            ' Costs arrive in both currencies from the caller; no conversion between CostoBs and
            ' CostoUsd is done here.
            MSSQLComando.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            'Campos nuevos para almacenar el estado actual del producto para saber si es serializado
            'o de tipo IMEI
            MSSQLComando.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@ArtIMEI", SqlDbType.Bit)

            MSSQLComando.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)

            MSSQLComando.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
            'Campo para el manejo de medida en ventas
            MSSQLComando.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            ' The unit of measure and its factor accompany the ArtMedible flag and are passed
            ' through; Cantidad is not converted with them here.
            MSSQLComando.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            ' NoFiscal exists on both the header and each line, and each is taken from its own
            ' table, so the two can differ.
            MSSQLComando.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            MSSQLComando.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            ' Tabla is not changed again, so any later failure, including one in the audit stage,
            ' is reported with FACTURALINE.
            Tabla = "FACTURALINE"

            ' Set once outside the loop; only parameter values change from row to row.
            MSSQLComando.CommandText = "NORVALOR_INSERTAR_FACTURALINE_STANDALONE"
            ' An empty line table runs no iterations, so the header and audit rows can still be
            ' committed without lines. Unlike the audit loop, this loop does not check for Deleted
            ' rows, and reading a deleted row's field throws.
            For i As Integer = 0 To Factura.Tables(1).Rows.Count - 1
                ' Every parameter is reassigned on each pass. A parameter skipped in one iteration
                ' would silently keep the previous row's value, so any new line parameter needs an
                ' assignment in this loop as well.
                MSSQLComando.Parameters("@NumFactura").Value = Factura.Tables(1).Rows(i)("NumFactura")
                MSSQLComando.Parameters("@NumLineas").Value = Factura.Tables(1).Rows(i)("NumLineas")
                MSSQLComando.Parameters("@CodArticulo").Value = Factura.Tables(1).Rows(i)("CodArticulo")
                MSSQLComando.Parameters("@Descripcion").Value = Factura.Tables(1).Rows(i)("Descripcion")
                MSSQLComando.Parameters("@Cantidad").Value = Factura.Tables(1).Rows(i)("Cantidad")
                MSSQLComando.Parameters("@Precio").Value = Factura.Tables(1).Rows(i)("Precio")
                MSSQLComando.Parameters("@PorcDescuento").Value = Factura.Tables(1).Rows(i)("PorcDescuento")
                MSSQLComando.Parameters("@MontoDescuento").Value = Factura.Tables(1).Rows(i)("MontoDescuento")
                MSSQLComando.Parameters("@TotalLinea").Value = Factura.Tables(1).Rows(i)("TotalLinea")
                MSSQLComando.Parameters("@Exento").Value = Factura.Tables(1).Rows(i)("Exento")
                MSSQLComando.Parameters("@CodigoAlmacen").Value = Factura.Tables(1).Rows(i)("CodigoAlmacen")
                MSSQLComando.Parameters("@CodBarra").Value = Factura.Tables(1).Rows(i)("CodBarra")
                MSSQLComando.Parameters("@MontoImpuesto").Value = Factura.Tables(1).Rows(i)("MontoImpuesto")
                MSSQLComando.Parameters("@CodCaja").Value = Factura.Tables(1).Rows(i)("CodCaja")
                MSSQLComando.Parameters("@CodImpuesto").Value = Factura.Tables(1).Rows(i)("CodImpuesto")
                MSSQLComando.Parameters("@CodApertura").Value = Factura.Tables(1).Rows(i)("CodApertura")
                MSSQLComando.Parameters("@Orden").Value = Factura.Tables(1).Rows(i)("Orden")
                MSSQLComando.Parameters("@PorcImpuesto").Value = Factura.Tables(1).Rows(i)("PorcImpuesto")
                MSSQLComando.Parameters("@Devolucion").Value = Factura.Tables(1).Rows(i)("Devolucion")
                MSSQLComando.Parameters("@NumNotaCredito").Value = Factura.Tables(1).Rows(i)("NumNotaCredito")
                ' The date comes from the header row, not from the line table, so every line of
                ' one call gets the same date.
                MSSQLComando.Parameters("@FechaFactura").Value = Factura.Tables(0).Rows(0)("FechaFactura")
                MSSQLComando.Parameters("@CodTecnico").Value = Factura.Tables(1).Rows(i)("CodTecnico")
                MSSQLComando.Parameters("@NomTecnico").Value = Factura.Tables(1).Rows(i)("NomTecnico")
                MSSQLComando.Parameters("@TipoFacturacion").Value = Factura.Tables(1).Rows(i)("TipoFacturacion")
                MSSQLComando.Parameters("@Despachado").Value = Factura.Tables(1).Rows(i)("Despachado")
                MSSQLComando.Parameters("@CantidadPiezasDevueltas").Value = Factura.Tables(1).Rows(i)("CantidadPiezasDevueltas")
                MSSQLComando.Parameters("@CorteX").Value = Factura.Tables(1).Rows(i)("CorteX")
                MSSQLComando.Parameters("@NCorteX").Value = Factura.Tables(1).Rows(i)("NCorteX")
                MSSQLComando.Parameters("@PrecioUSD").Value = Factura.Tables(1).Rows(i)("PrecioUSD")
                MSSQLComando.Parameters("@TasaUSD").Value = Factura.Tables(1).Rows(i)("TasaUSD")
                MSSQLComando.Parameters("@TasaEUR").Value = Factura.Tables(1).Rows(i)("TasaEUR")
                MSSQLComando.Parameters("@TasaCOP").Value = Factura.Tables(1).Rows(i)("TasaCOP")
                MSSQLComando.Parameters("@TotalLineaUSD").Value = Factura.Tables(1).Rows(i)("TotalLineaUSD")
                MSSQLComando.Parameters("@IvaUSD").Value = Factura.Tables(1).Rows(i)("IvaUSD")
                MSSQLComando.Parameters("@DescuentoUSD").Value = Factura.Tables(1).Rows(i)("DescuentoUSD")
                MSSQLComando.Parameters("@Serial").Value = Factura.Tables(1).Rows(i)("Serial")
                MSSQLComando.Parameters("@IMEI").Value = Factura.Tables(1).Rows(i)("IMEI")
                ' The seller code is read per line, so a line's seller can differ from the
                ' header's CodigoVendedorPOS.
                MSSQLComando.Parameters("@CodVendedorPOS").Value = Factura.Tables(1).Rows(i)("CodVendedorPOS")
                'Promociones
                MSSQLComando.Parameters("@TienePromocion").Value = Factura.Tables(1).Rows(i)("TienePromocion")
                MSSQLComando.Parameters("@CodPromocion").Value = Factura.Tables(1).Rows(i)("CodPromocion")
                MSSQLComando.Parameters("@ModPromocion").Value = Factura.Tables(1).Rows(i)("ModPromocion")
                MSSQLComando.Parameters("@PorcDescPro").Value = Factura.Tables(1).Rows(i)("PorcDescPro")
                MSSQLComando.Parameters("@CantidadLlevar").Value = Factura.Tables(1).Rows(i)("CantidadLlevar")
                MSSQLComando.Parameters("@CantidadPagar").Value = Factura.Tables(1).Rows(i)("CantidadPagar")
                'Campo nuevo para la cantidad maxima de productos a facturar por promocion
                MSSQLComando.Parameters("@CantidadMaximaExistencia").Value = Factura.Tables(1).Rows(i)("CantidadMaximaExistencia")
                'Campo nuevo para tener el costo del producto segun la fecha del mismo
                MSSQLComando.Parameters("@CostoBs").Value = Factura.Tables(1).Rows(i)("CostoBs")
                MSSQLComando.Parameters("@CostoUsd").Value = Factura.Tables(1).Rows(i)("CostoUsd")
                'Campos nuevos para almacenar el estado actual del producto para saber si es serializado
                'o de tipo IMEI
                MSSQLComando.Parameters("@ArtSerializado").Value = Factura.Tables(1).Rows(i)("ArtSerializado")
                MSSQLComando.Parameters("@ArtIMEI").Value = Factura.Tables(1).Rows(i)("ArtIMEI")

                MSSQLComando.Parameters("@CodCombo").Value = Factura.Tables(1).Rows(i)("CodCombo")
                MSSQLComando.Parameters("@AutorizaDesc").Value = Factura.Tables(1).Rows(i)("AutorizaDesc")
                MSSQLComando.Parameters("@AutorizaCambioPrecio").Value = Factura.Tables(1).Rows(i)("AutorizaCambioPrecio")
                'Campo para el manejo de medida en ventas
                MSSQLComando.Parameters("@ArtMedible").Value = Factura.Tables(1).Rows(i)("ArtMedible")
                MSSQLComando.Parameters("@ArtUMVenta").Value = Factura.Tables(1).Rows(i)("ArtUMVenta")
                MSSQLComando.Parameters("@ArtFactorUM").Value = Factura.Tables(1).Rows(i)("ArtFactorUM")

                MSSQLComando.Parameters("@NumFactFiscal").Value = Factura.Tables(1).Rows(i)("NumFactFiscal")
                MSSQLComando.Parameters("@CodigoListaPrecio").Value = Factura.Tables(1).Rows(i)("CodigoListaPrecio")
                MSSQLComando.Parameters("@NoFiscal").Value = Factura.Tables(1).Rows(i)("NoFiscal")
                MSSQLComando.Parameters("@AplicoDescuentoEspecial").Value = Factura.Tables(1).Rows(i)("AplicoDescuentoEspecial")
                MSSQLComando.Parameters("@PrecioUnt").Value = Factura.Tables(1).Rows(i)("PrecioUnt")
                MSSQLComando.Parameters("@PrecioUntUSD").Value = Factura.Tables(1).Rows(i)("PrecioUntUSD")
                MSSQLComando.Parameters("@CodListaArtAlt").Value = Factura.Tables(1).Rows(i)("CodListaArtAlt")


                ' Runs one procedure call per line inside the shared transaction. For three lines
                ' it runs three times, and a failure on the third leaves nothing committed because
                ' the commit is never reached.
                MSSQLComando.ExecuteNonQuery()
            Next

            ' Dropping the line parameters keeps them from being sent to the audit procedure,
            ' which shares names such as @CodCaja, @CodApertura and @Hora.
            MSSQLComando.Parameters.Clear()

            '--------Guardar Auditoria-------------

            MSSQLComando.Parameters.Clear()
            ' Audit rows come from the third table and are written in the same transaction as the
            ' invoice, so they are stored only if the whole invoice is.
            MSSQLComando.CommandText = "NORVALOR_INSERTAR_AUDITORIA_STANDALONE"
            MSSQLComando.Parameters.Add("@ObjType", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@DocNum", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@DocDate", SqlDbType.DateTime)
            MSSQLComando.Parameters.Add("@ItemCode", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Dscription", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Inqty", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Ouqty", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@Balance", SqlDbType.Decimal)
            MSSQLComando.Parameters.Add("@WhsCode", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@Bplid", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@BplName", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@ItmsGrpNam", SqlDbType.NVarChar)
            ' This @Hora is an Int, unlike the header's Time parameter of the same name, so the
            ' audit table's Hora column must hold an integer.
            MSSQLComando.Parameters.Add("@Hora", SqlDbType.Int)
            MSSQLComando.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@TipoDoc", SqlDbType.NVarChar)
            ' NumLine is sent as text here, while the line stage sends NumLineas as an Int.
            MSSQLComando.Parameters.Add("@NumLine", SqlDbType.NVarChar)
            MSSQLComando.Parameters.Add("@NumDocFiscal", SqlDbType.NVarChar)

            ' For example, with four audit rows of which one is marked Deleted, the procedure is
            ' called three times.
            For j As Integer = 0 To Factura.Tables(2).Rows.Count - 1
                ' Reading the fields of a row in the Deleted state throws
                ' DeletedRowInaccessibleException, so such rows are skipped; Added, Modified and
                ' Unchanged rows are all written.
                If Not Factura.Tables(2).Rows(j).RowState = DataRowState.Deleted Then
                    MSSQLComando.Parameters("@ObjType").Value = Factura.Tables(2).Rows(j)("ObjType")
                    MSSQLComando.Parameters("@DocNum").Value = Factura.Tables(2).Rows(j)("DocNum")
                    MSSQLComando.Parameters("@DocDate").Value = Factura.Tables(2).Rows(j)("DocDate")
                    MSSQLComando.Parameters("@ItemCode").Value = Factura.Tables(2).Rows(j)("ItemCode")
                    MSSQLComando.Parameters("@Dscription").Value = Factura.Tables(2).Rows(j)("Dscription")
                    ' Inqty, Ouqty and Balance are forwarded as received; no balance is computed
                    ' from the quantities here.
                    MSSQLComando.Parameters("@Inqty").Value = Factura.Tables(2).Rows(j)("Inqty")
                    MSSQLComando.Parameters("@Ouqty").Value = Factura.Tables(2).Rows(j)("Ouqty")
                    MSSQLComando.Parameters("@Balance").Value = Factura.Tables(2).Rows(j)("Balance")
                    MSSQLComando.Parameters("@WhsCode").Value = Factura.Tables(2).Rows(j)("WhsCode")
                    MSSQLComando.Parameters("@Bplid").Value = Factura.Tables(2).Rows(j)("Bplid")
                    MSSQLComando.Parameters("@BplName").Value = Factura.Tables(2).Rows(j)("BplName")
                    MSSQLComando.Parameters("@ItmsGrpNam").Value = Factura.Tables(2).Rows(j)("ItmsGrpNam")
                    MSSQLComando.Parameters("@Hora").Value = Factura.Tables(2).Rows(j)("Hora")
                    MSSQLComando.Parameters("@CodCaja").Value = Factura.Tables(2).Rows(j)("CodCaja")
                    MSSQLComando.Parameters("@CodApertura").Value = Factura.Tables(2).Rows(j)("CodApertura")
                    MSSQLComando.Parameters("@TipoDoc").Value = Factura.Tables(2).Rows(j)("TipoDoc")
                    MSSQLComando.Parameters("@NumLine").Value = Factura.Tables(2).Rows(j)("NumLine")
                    MSSQLComando.Parameters("@NumDocFiscal").Value = Factura.Tables(2).Rows(j)("NumDocFiscal")

                    ' As in the line loop, an error here aborts before the commit, so no part of
                    ' the invoice is stored.
                    MSSQLComando.ExecuteNonQuery()
                End If
            Next

            MSSQLComando.Parameters.Clear()

            ' Reached only after the header, every line and every non-deleted audit row have
            ' succeeded. This single commit makes the whole invoice visible at once; an exception
            ' anywhere earlier leaves the transaction uncommitted, and it is rolled back when the
            ' Using block closes the connection.
            MSSQLComando.Transaction.Commit()
            ' This is the only value the method returns; every failure is signalled by an
            ' exception, so callers compare against this exact text, spelling included.
            Return "SUCCESSFULL"
            End Using

        Catch ex As Exception
            ' In a VB Catch block the Err object is filled from the caught exception, so
            ' Err.Description is its message, and the stage name is appended. For example, a key
            ' violation on a line yields "<message> FACTURALINE". The caller receives a plain
            ' Exception carrying only this text, not the original exception type.
            Throw New Exception(Err.Description & " " & Tabla)
        End Try
    End Function

End Class
