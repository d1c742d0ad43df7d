Imports System.Math
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Services.WebService
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization
Imports System.Data.OracleClient
Imports System.Data
Imports System.Xml.Schema
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Web.UI

Partial Public Class Service1
    Inherits System.Web.Services.WebService

#Region "Clases Factura"
#Region "Funciones ClassCobroCxC"

    ''' <summary>
    ''' Web method that saves a quotation from a DataSet in one SQL Server transaction.
    ''' Tables(0).Rows(0) is the header and goes to NORVALOR_INSERTAR_COTIZACIONHDR. Each
    ''' non-deleted row of Tables(1) is one line and goes to NORVALOR_INSERTAR_COTIZACIONLINE. On
    ''' success it commits and returns "SUCCESSFULL". On any failure inside the Try it rolls back
    ''' and throws an exception whose message names the stage that failed.
    ''' </summary>
    <WebMethod(Description:="Envia factura en espera al POS")>
    Public Function CreateUpdateCotizacion(Factura As DataSet, TasaUsd As Decimal) As String
        ' Names the stage being written, COTIZACIONHDR or COTIZACIONLINE. The Catch adds it to the
        ' error message so the caller can tell whether the header or a line failed.
        Dim Tabla As String = ""
        ' One connection and one command are reused for the header and every line. All of them
        ' must share the same connection and transaction to commit or roll back together.
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        ' The connection string comes from the shared Globales setting, so every call to this
        ' method writes to that same back-office database.
        cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
        cmd.Connection = cn
        ' A freshly created SqlConnection starts Closed, so in practice this always opens. Opening
        ' happens outside the Try, so a failure here reaches the caller without the stage name
        ' added.
        If cn.State <> ConnectionState.Open Then
            cmd.Connection.Open()
        End If
        ' The transaction also starts outside the Try, so tr is already set when the Catch runs
        ' and can be rolled back there.
        Dim tr As SqlTransaction = cn.BeginTransaction()
        ' SqlCommand refuses to execute on a connection with a pending local transaction unless
        ' the command is enlisted in it. Without this line the first ExecuteNonQuery would throw
        ' InvalidOperationException.
        cmd.Transaction = tr
        Try

            ' From here until the line stage starts, any exception is reported with the suffix
            ' COTIZACIONHDR.
            Tabla = "COTIZACIONHDR"
            ' Header parameters are declared first, with types but no sizes, and filled
            ' afterwards. With CommandType.StoredProcedure they bind to the procedure's parameters
            ' by name, so each name here must match a parameter of
            ' NORVALOR_INSERTAR_COTIZACIONHDR.
            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            ' SqlDbType.Date holds only the calendar date, so any time part of a value sent
            ' through this parameter is dropped.
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
            cmd.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            ' The money and percentage fields are Decimal parameters. The values are taken
            ' straight from the DataSet with no rounding or conversion here.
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
            ' Cobrada, EnEspera and EnviadoASAP are bit flags. Their values come from the header
            ' row as the caller set them.
            cmd.Parameters.Add("@Cobrada", SqlDbType.Bit)
            cmd.Parameters.Add("@EnEspera", SqlDbType.Bit)
            cmd.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            cmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            ' Orden, NumDocConsPOS, DocEntry and CantDiasCredito are sent as Int, so the DataSet
            ' values must convert to 32-bit integers.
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
            cmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            ' Hora is a Time parameter. It receives a TimeSpan, which SqlDbType.Time accepts
            ' directly.
            cmd.Parameters.Add("@Hora", SqlDbType.Time)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            cmd.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            cmd.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            cmd.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Anulado", SqlDbType.Bit)
            cmd.Parameters.Add("@Procesado", SqlDbType.Bit)
            cmd.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)

            ' Every header value is read from row 0 of table 0, and any further header rows are
            ' ignored. If table 0 has no rows, Rows(0) throws IndexOutOfRangeException. If a named
            ' column is missing, Item throws ArgumentException. Either way the Catch rolls back
            ' and reports COTIZACIONHDR. A DBNull cell is sent as SQL NULL.
            cmd.Parameters("@NumFactura").Value = Factura.Tables(0).Rows(0).Item("NumFactura")
            cmd.Parameters("@NumTicketFiscal").Value = Factura.Tables(0).Rows(0).Item("NumTicketFiscal")
            ' The invoice date is always the server's current date, not a value from the DataSet.
            cmd.Parameters("@FechaFactura").Value = Date.Today
            cmd.Parameters("@CodCliente").Value = Factura.Tables(0).Rows(0).Item("CodCliente")
            cmd.Parameters("@NomCliente").Value = Factura.Tables(0).Rows(0).Item("NomCliente")
            cmd.Parameters("@Direccion").Value = Factura.Tables(0).Rows(0).Item("Direccion")
            cmd.Parameters("@CodigoVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorSAP")
            cmd.Parameters("@NombreVendedorSAP").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorSAP")
            cmd.Parameters("@CodigoVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("CodigoVendedorPOS")
            cmd.Parameters("@NombreVendedorPOS").Value = Factura.Tables(0).Rows(0).Item("NombreVendedorPOS")

            ' SubTotal, discount, tax, exempt and total amounts are copied as supplied. No totals
            ' are recomputed or checked against the lines here.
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
            ' Boolean cells map onto the bit parameters. DBNull becomes NULL rather than False.
            cmd.Parameters("@Cobrada").Value = Factura.Tables(0).Rows(0).Item("Cobrada")
            cmd.Parameters("@EnEspera").Value = Factura.Tables(0).Rows(0).Item("EnEspera")
            cmd.Parameters("@EnviadoASAP").Value = Factura.Tables(0).Rows(0).Item("EnviadoASAP")
            cmd.Parameters("@NumNotaCredito").Value = Factura.Tables(0).Rows(0).Item("NumNotaCredito")
            cmd.Parameters("@Almacen").Value = Factura.Tables(0).Rows(0).Item("Almacen")
            cmd.Parameters("@CodApertura").Value = Factura.Tables(0).Rows(0).Item("CodApertura")
            cmd.Parameters("@Orden").Value = Factura.Tables(0).Rows(0).Item("Orden")
            cmd.Parameters("@NumDocConsPOS").Value = Factura.Tables(0).Rows(0).Item("NumDocConsPOS")
            cmd.Parameters("@DocEntry").Value = Factura.Tables(0).Rows(0).Item("DocEntry")
            cmd.Parameters("@CodClienteContado").Value = Factura.Tables(0).Rows(0).Item("CodClienteContado")
            cmd.Parameters("@Error").Value = Factura.Tables(0).Rows(0).Item("Error")
            cmd.Parameters("@CodigoMoneda").Value = Factura.Tables(0).Rows(0).Item("CodigoMoneda")
            ' Creation and modification dates come from the caller, unlike FechaFactura and Hora,
            ' which the server stamps. Because the parameters are typed Date, only their date part
            ' is stored.
            cmd.Parameters("@FechaCreacion").Value = Factura.Tables(0).Rows(0).Item("FechaCreacion")
            cmd.Parameters("@FechaModificacion").Value = Factura.Tables(0).Rows(0).Item("FechaModificacion")
            cmd.Parameters("@Usuario").Value = Factura.Tables(0).Rows(0).Item("Usuario")
            cmd.Parameters("@Retencion").Value = Factura.Tables(0).Rows(0).Item("Retencion")
            cmd.Parameters("@Comprobante").Value = Factura.Tables(0).Rows(0).Item("Comprobante")
            cmd.Parameters("@Tasa").Value = Factura.Tables(0).Rows(0).Item("Tasa")
            cmd.Parameters("@CantDiasCredito").Value = Factura.Tables(0).Rows(0).Item("CantDiasCredito")
            cmd.Parameters("@FechaVencimiento").Value = Factura.Tables(0).Rows(0).Item("FechaVencimiento")
            cmd.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0).Item("TipoFacturacion")
            ' The time of day is taken from the server clock when this line runs. For example,
            ' 14:05:30.25 is stored as that TimeSpan.
            cmd.Parameters("@Hora").Value = System.DateTime.Now.TimeOfDay
            ' The header's USD, EUR and COP rates come from the header row's own columns.
            cmd.Parameters("@TasaUSD").Value = Factura.Tables(0).Rows(0).Item("TasaUSD")
            cmd.Parameters("@TasaEUR").Value = Factura.Tables(0).Rows(0).Item("TasaEUR")
            cmd.Parameters("@TasaCOP").Value = Factura.Tables(0).Rows(0).Item("TasaCOP")
            cmd.Parameters("@MontoIGTF").Value = Factura.Tables(0).Rows(0).Item("MontoIGTF")
            cmd.Parameters("@BaseIGTF").Value = Factura.Tables(0).Rows(0).Item("BaseIGTF")
            cmd.Parameters("@MontoSinAplicarUSD").Value = Factura.Tables(0).Rows(0).Item("MontoSinAplicarUSD")
            cmd.Parameters("@FacturaACredito").Value = Factura.Tables(0).Rows(0).Item("FacturaACredito")
            cmd.Parameters("@RefFactCredito").Value = Factura.Tables(0).Rows(0).Item("RefFactCredito")
            ' Anulado and Procesado are forced to False whatever the DataSet holds, so every saved
            ' quotation starts as not voided and not processed.
            cmd.Parameters("@Anulado").Value = False
            cmd.Parameters("@Procesado").Value = False
            cmd.Parameters("@DocumentoBase").Value = Factura.Tables(0).Rows(0).Item("DocumentoBase")
            cmd.Parameters("@NCotizacion").Value = Factura.Tables(0).Rows(0).Item("NCotizacion")
            cmd.Parameters("@TipoDescuento").Value = Factura.Tables(0).Rows(0).Item("TipoDescuento")
            ' Setting the type and name last is enough, because the parameters are only sent when
            ' ExecuteNonQuery runs.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_COTIZACIONHDR"
            ' Inserts the single header row inside the transaction. It is not permanent until the
            ' Commit after all lines succeed.
            cmd.ExecuteNonQuery()
            ' Clearing is required because the line procedure reuses names such as @NumFactura,
            ' @PorcDescuento and @FechaFactura, some with different types (@FechaFactura is
            ' DateTime below). Adding them again without clearing would create duplicate
            ' parameters on the command.
            cmd.Parameters.Clear()

            ' Line parameters are declared once and reused for every row. Each parameter added
            ' below is assigned on every iteration, so no value from one line carries over to the
            ' next.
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
            cmd.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Orden", SqlDbType.Int)
            cmd.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            cmd.Parameters.Add("@Devolucion", SqlDbType.Bit)
            cmd.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            ' Here FechaFactura is typed DateTime. It receives Date.Today, whose time part is
            ' midnight.
            cmd.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            cmd.Parameters.Add("@CodTecnico", SqlDbType.Int)
            cmd.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@Serial", SqlDbType.NVarChar)
            cmd.Parameters.Add("@Imei", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            cmd.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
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
            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.NVarChar)
            cmd.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)
            cmd.Parameters.Add("@Precio_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUsd_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUnt_UM", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD_UM", SqlDbType.Decimal)

            ' From here on, any failure, including a missing column in a line row, is reported
            ' with the suffix COTIZACIONLINE.
            Tabla = "COTIZACIONLINE"
            ' CommandType is still StoredProcedure from the header step, so only the procedure
            ' name needs to change.
            cmd.CommandText = "NORVALOR_INSERTAR_COTIZACIONLINE"
            ' With zero line rows, only the header is written, and the transaction still commits.
            If Factura.Tables(1).Rows.Count > 0 Then
                For i As Integer = 0 To Factura.Tables(1).Rows.Count - 1
                    ' Reading Item on a row in Deleted state throws
                    ' DeletedRowInaccessibleException, so such rows are skipped. For example,
                    ' three rows with the second marked deleted produce two inserts, for rows 0
                    ' and 2. Added, Modified and Unchanged rows are all inserted.
                    If Factura.Tables(1).Rows(i).RowState <> DataRowState.Deleted Then
                        ' The line's NumFactura comes from the line row itself, not from the
                        ' header. The line joins its header only if the caller put the same value
                        ' in both tables.
                        cmd.Parameters("@NumFactura").Value = Factura.Tables(1).Rows(i).Item("NumFactura")
                        ' NumLineas is taken as given. No numbering is produced here, so duplicate
                        ' or missing numbers pass through to the procedure.
                        cmd.Parameters("@NumLineas").Value = Factura.Tables(1).Rows(i).Item("NumLineas")
                        cmd.Parameters("@CodArticulo").Value = Factura.Tables(1).Rows(i).Item("CodArticulo")
                        cmd.Parameters("@Descripcion").Value = Factura.Tables(1).Rows(i).Item("Descripcion")
                        cmd.Parameters("@Cantidad").Value = Factura.Tables(1).Rows(i).Item("Cantidad")
                        cmd.Parameters("@Precio").Value = Factura.Tables(1).Rows(i).Item("Precio")
                        cmd.Parameters("@PorcDescuento").Value = Factura.Tables(1).Rows(i).Item("PorcDescuento")
                        cmd.Parameters("@MontoDescuento").Value = Factura.Tables(1).Rows(i).Item("MontoDescuento")
                        cmd.Parameters("@TotalLinea").Value = Factura.Tables(1).Rows(i).Item("TotalLinea")
                        cmd.Parameters("@Exento").Value = Factura.Tables(1).Rows(i).Item("Exento")
                        cmd.Parameters("@CodigoAlmacen").Value = Factura.Tables(1).Rows(i).Item("CodigoAlmacen")
                        cmd.Parameters("@CodBarra").Value = Factura.Tables(1).Rows(i).Item("CodBarra")
                        cmd.Parameters("@MontoImpuesto").Value = Factura.Tables(1).Rows(i).Item("MontoImpuesto")
                        cmd.Parameters("@CodCaja").Value = Factura.Tables(1).Rows(i).Item("CodCaja")
                        cmd.Parameters("@CodImpuesto").Value = Factura.Tables(1).Rows(i).Item("CodImpuesto")
                        cmd.Parameters("@CodApertura").Value = Factura.Tables(1).Rows(i).Item("CodApertura")
                        cmd.Parameters("@Orden").Value = Factura.Tables(1).Rows(i).Item("Orden")
                        cmd.Parameters("@PorcImpuesto").Value = Factura.Tables(1).Rows(i).Item("PorcImpuesto")
                        cmd.Parameters("@Devolucion").Value = Factura.Tables(1).Rows(i).Item("Devolucion")
                        cmd.Parameters("@NumNotaCredito").Value = Factura.Tables(1).Rows(i).Item("NumNotaCredito")
                        ' Every line gets the server's date, so a header and its lines saved in
                        ' the same call carry the same date unless the call spans midnight.
                        cmd.Parameters("@FechaFactura").Value = Date.Today
                        cmd.Parameters("@CodTecnico").Value = Factura.Tables(1).Rows(i).Item("CodTecnico")
                        cmd.Parameters("@NomTecnico").Value = Factura.Tables(1).Rows(i).Item("NomTecnico")
                        ' TipoFacturacion is taken from the header row for every line, so all
                        ' lines share the header's billing type even if the line rows have their
                        ' own.
                        cmd.Parameters("@TipoFacturacion").Value = Factura.Tables(0).Rows(0).Item("TipoFacturacion")
                        cmd.Parameters("@PrecioUSD").Value = Factura.Tables(1).Rows(i).Item("PrecioUSD")
                        cmd.Parameters("@TotalLineaUSD").Value = Factura.Tables(1).Rows(i).Item("TotalLineaUSD")
                        cmd.Parameters("@IvaUSD").Value = Factura.Tables(1).Rows(i).Item("IvaUSD")
                        cmd.Parameters("@DescuentoUSD").Value = Factura.Tables(1).Rows(i).Item("DescuentoUSD")
                        cmd.Parameters("@Serial").Value = Factura.Tables(1).Rows(i).Item("Serial")
                        cmd.Parameters("@Imei").Value = Factura.Tables(1).Rows(i).Item("Imei")
                        ' Exchange rates are read per line, so a line may carry rates different
                        ' from the header's TasaUSD, TasaEUR and TasaCOP.
                        cmd.Parameters("@TasaUSD").Value = Factura.Tables(1).Rows(i).Item("TasaUSD")
                        cmd.Parameters("@TasaEUR").Value = Factura.Tables(1).Rows(i).Item("TasaEUR")
                        cmd.Parameters("@TasaCOP").Value = Factura.Tables(1).Rows(i).Item("TasaCOP")
                        cmd.Parameters("@TienePromocion").Value = Factura.Tables(1).Rows(i).Item("TienePromocion")
                        cmd.Parameters("@CodPromocion").Value = Factura.Tables(1).Rows(i).Item("CodPromocion")
                        cmd.Parameters("@ModPromocion").Value = Factura.Tables(1).Rows(i).Item("ModPromocion")
                        cmd.Parameters("@PorcDescPro").Value = Factura.Tables(1).Rows(i).Item("PorcDescPro")
                        cmd.Parameters("@CantidadLlevar").Value = Factura.Tables(1).Rows(i).Item("CantidadLlevar")
                        cmd.Parameters("@CantidadPagar").Value = Factura.Tables(1).Rows(i).Item("CantidadPagar")
                        cmd.Parameters("@CantidadMaximaExistencia").Value = Factura.Tables(1).Rows(i).Item("CantidadMaximaExistencia")
                        cmd.Parameters("@CostoBs").Value = Factura.Tables(1).Rows(i).Item("CostoBs")
                        cmd.Parameters("@CostoUsd").Value = Factura.Tables(1).Rows(i).Item("CostoUsd")
                        ' ArtSerializado, ArtIMEI and ArtMedible are bit flags per line. Serial
                        ' and Imei are sent as supplied, whatever the flags say.
                        cmd.Parameters("@ArtSerializado").Value = Factura.Tables(1).Rows(i).Item("ArtSerializado")
                        cmd.Parameters("@ArtIMEI").Value = Factura.Tables(1).Rows(i).Item("ArtIMEI")
                        cmd.Parameters("@CodCombo").Value = Factura.Tables(1).Rows(i).Item("CodCombo")
                        cmd.Parameters("@AutorizaDesc").Value = Factura.Tables(1).Rows(i).Item("AutorizaDesc")
                        cmd.Parameters("@AutorizaCambioPrecio").Value = Factura.Tables(1).Rows(i).Item("AutorizaCambioPrecio")
                        cmd.Parameters("@ArtMedible").Value = Factura.Tables(1).Rows(i).Item("ArtMedible")
                        cmd.Parameters("@ArtUMVenta").Value = Factura.Tables(1).Rows(i).Item("ArtUMVenta")
                        ' ArtFactorUM is the line's unit-of-measure factor. It is passed through
                        ' unchanged, with no conversion of quantities here.
                        cmd.Parameters("@ArtFactorUM").Value = Factura.Tables(1).Rows(i).Item("ArtFactorUM")
                        cmd.Parameters("@CodigoListaPrecio").Value = Factura.Tables(1).Rows(i).Item("CodigoListaPrecio")
                        cmd.Parameters("@CodVendedorPOS").Value = Factura.Tables(1).Rows(i).Item("CodVendedorPOS")
                        ' The fiscal number for each line is the header's NumTicketFiscal,
                        ' repeated on every line.
                        cmd.Parameters("@NumFactFiscal").Value = Factura.Tables(0).Rows(0).Item("NumTicketFiscal")
                        cmd.Parameters("@AplicoDescuentoEspecial").Value = Factura.Tables(1).Rows(i).Item("AplicoDescuentoEspecial")
                        cmd.Parameters("@PrecioUnt").Value = Factura.Tables(1).Rows(i).Item("PrecioUnt")
                        cmd.Parameters("@PrecioUntUSD").Value = Factura.Tables(1).Rows(i).Item("PrecioUntUSD")
                        cmd.Parameters("@CodListaArtAlt").Value = Factura.Tables(1).Rows(i).Item("CodListaArtAlt")
                        ' TotalCantidadXUndMed and the four _UM price fields that follow are
                        ' passed straight from the line row. No value is derived from the others
                        ' in this method.
                        cmd.Parameters("@TotalCantidadXUndMed").Value = Factura.Tables(1).Rows(i).Item("TotalCantidadXUndMed")
                        'Agregando Unidad Media para Balanza
                        cmd.Parameters("@Precio_UM").Value = Factura.Tables(1).Rows(i).Item("Precio_UM")
                        ' The USD unit-of-measure price is read from the row as is; it is not
                        ' computed from PrecioUsd or any exchange rate.
                        cmd.Parameters("@PrecioUsd_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUsd_UM")
                        cmd.Parameters("@PrecioUnt_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUnt_UM")
                        cmd.Parameters("@PrecioUntUSD_UM").Value = Factura.Tables(1).Rows(i).Item("PrecioUntUSD_UM")

                        ' One stored procedure call per non-deleted line. If any call throws, the
                        ' remaining lines are not sent, and the rollback also removes the header
                        ' inserted above.
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End If

            ' Commit happens only after the header and all lines succeed, so the quotation is
            ' stored whole or not at all.
            tr.Commit()
            ' Releases the committed transaction before the connection is closed.
            tr.Dispose()


            ' The connection is open at this point. It is closed and disposed before returning so
            ' it goes back to the connection pool.
            If cn.State = ConnectionState.Open Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End If
            ' The caller gets this fixed string on success. Failures are reported only through the
            ' exception thrown below, never through the return value.
            Return "SUCCESSFULL"
        Catch ex As Exception
            ' tr was assigned before the Try, so the check passes here. Rollback discards the
            ' header and any lines written before the failure.
            If Not IsNothing(tr) Then tr.Rollback()
            ' The connection is closed on the failure path as well, before the new exception is
            ' thrown.
            If cn.State = ConnectionState.Open Then
                cmd.Connection.Close()
                cmd.Connection.Dispose()
            End If
            ' In a VB Catch block, Err.Description holds the caught exception's message. If a line
            ' insert fails with message M, the caller receives an exception whose message is M
            ' followed by a space and COTIZACIONLINE. As a web method, that exception reaches the
            ' client as a SOAP fault.
            Throw New Exception(Err.Description & " " & Tabla)
        End Try
    End Function

#End Region
#End Region

End Class
