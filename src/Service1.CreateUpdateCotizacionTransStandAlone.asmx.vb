Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OracleClient
Imports System.Web.Script.Services
Imports System.Web.Services.WebService


Imports System.Drawing
Imports System.Drawing.Printing 'Libreria necesaria para la impresion
Imports System.IO.Ports
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits System.Web.Services.WebService


#Region "Cotizaciones"

    ''' <summary>
    ''' Stores one quotation sent as a DataSet. Row 0 of Tables(0) is the header and every row of
    ''' Tables(1) is a line. If a quotation with the same NumFactura, CodCaja and CodApertura
    ''' already exists, the delete helper runs first. Then the header and all lines are written
    ''' through two stored procedures, on one connection and inside one transaction that is
    ''' committed only after the last line succeeds. It returns the literal "SUCCESSFULL"; on any
    ''' failure it throws instead.
    ''' </summary>
    <WebMethod(Description:="Crea la Cotizacion en el servidor central de POS")>
    Public Function CreateUpdateCotizacionTransStandAlone(Cotizacion As DataSet) As String
        ' Holds the stage in progress, "COTIZACIONHDR" or "COTIZACIONLINE", and the Catch block
        ' appends it to the error message so the caller can tell whether the header or a line
        ' failed. It stays Nothing until connection setup starts, so a failure in the existence
        ' check or the delete gives a message that ends in a bare space.
        Dim strOper As String
        ' Declared outside the Try and set to Nothing so the Finally block can test and dispose
        ' them even when an exception happens before they are created.
        Dim oCnn As SqlConnection = Nothing
        Dim oCmdHdr As SqlCommand = Nothing
        Try
            Dim ret As String
            ' The three key fields are read from header row 0. If Tables(0) has no rows, Rows(0)
            ' throws and the method fails before any connection is opened. An existing quotation
            ' with this key is cleared first, so a resend replaces the stored one instead of
            ' adding to it.
            If GetCotizacionesExisteStandAlone(Cotizacion.Tables(0).Rows(0)("NumFactura"), Cotizacion.Tables(0).Rows(0)("CodCaja"), Cotizacion.Tables(0).Rows(0)("CodApertura")) Then
                ' Runs before this method opens its own connection and is not handed oCnn or its
                ' transaction, so whatever it removes is not undone here if the header or a line
                ' insert later fails.
                ret = DeleteCotizacionesLineStandAlone(Cotizacion.Tables(0).Rows(0)("NumFactura"), Cotizacion.Tables(0).Rows(0)("CodCaja"), Cotizacion.Tables(0).Rows(0)("CodApertura"))
            End If
            ' A fresh connection and a single command are created for each call. The command is
            ' reused for both the header insert and every line insert.
            oCnn = New SqlConnection()
            oCmdHdr = New SqlCommand()
            ' Points the connection at the back-office database named in Globales; every write in
            ' this method goes to that one database.
            oCnn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            strOper = "COTIZACIONHDR"
            oCmdHdr.Connection = oCnn
            ' Opens through the command's Connection property, which is the same object as oCnn,
            ' so disposing oCnn later closes it.
            oCmdHdr.Connection.Open()
            ' A SqlCommand on a connection with a pending local transaction must have its
            ' Transaction set, or ExecuteNonQuery throws. Assigning it once here and reusing the
            ' command for the lines keeps the header and all lines in one unit of work.
            oCmdHdr.Transaction = oCnn.BeginTransaction()

            ' Names must match the header procedure's parameters. No size, precision or scale is
            ' given, so SqlClient infers them from each value when the command runs.
            oCmdHdr.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@FechaFactura", SqlDbType.Date)
            oCmdHdr.Parameters.Add("@CodCliente", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NomCliente", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Direccion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodigoVendedorSAP", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NombreVendedorSAP", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodigoVendedorPOS", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NombreVendedorPOS", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@SubTotal", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Exento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Total", SqlDbType.Decimal)
            'Modifacion en SP 30-11-2018
            oCmdHdr.Parameters.Add("@MontoSinAplicar", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@NCobro", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Comentario", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NomCaja", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NCorteZ", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@SerieSAP", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Rif", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Telefono", SqlDbType.NVarChar)
            ' Bit parameters take whatever the DataRow holds. A value that cannot convert fails
            ' only at ExecuteNonQuery and is reported as a COTIZACIONHDR error.
            oCmdHdr.Parameters.Add("@Cobrada", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@EnEspera", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@EnviadoASAP", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Almacen", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Orden", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@CodigoMoneda", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NumDocConsPOS", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@DocEntry", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@CodClienteContado", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Error", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@FechaCreacion", SqlDbType.Date)
            oCmdHdr.Parameters.Add("@FechaModificacion", SqlDbType.Date)
            oCmdHdr.Parameters.Add("@Usuario", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Retencion", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Comprobante", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Tasa", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CantDiasCredito", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@FechaVencimiento", SqlDbType.Date)
            oCmdHdr.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Hora", SqlDbType.Time)
            oCmdHdr.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@MontoIGTF", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@BaseIGTF", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Entregado", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@CorteX", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@MontoSinAplicarUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@FacturaACredito", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@Anulado", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@RefFactCredito", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Procesado", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@DocumentoBase", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NCotizacion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@TipoDescuento", SqlDbType.NVarChar)


            ' Each header value is copied straight from row 0 of Tables(0); any further rows in
            ' that table are ignored. A DBNull in a column is sent as SQL NULL. A column missing
            ' from the DataTable makes the DataRow indexer throw before anything is written.
            oCmdHdr.Parameters("@NumFactura").Value = Cotizacion.Tables(0).Rows(0)("NumFactura")
            oCmdHdr.Parameters("@NumTicketFiscal").Value = Cotizacion.Tables(0).Rows(0)("NumTicketFiscal")
            ' The header's @FechaFactura is typed Date, so only the calendar part of this value is
            ' sent. The lines send the same value as DateTime.
            oCmdHdr.Parameters("@FechaFactura").Value = Cotizacion.Tables(0).Rows(0)("FechaFactura")
            oCmdHdr.Parameters("@CodCliente").Value = Cotizacion.Tables(0).Rows(0)("CodCliente")
            oCmdHdr.Parameters("@NomCliente").Value = Cotizacion.Tables(0).Rows(0)("NomCliente")
            oCmdHdr.Parameters("@Direccion").Value = Cotizacion.Tables(0).Rows(0)("Direccion")
            oCmdHdr.Parameters("@CodigoVendedorSAP").Value = Cotizacion.Tables(0).Rows(0)("CodigoVendedorSAP")
            oCmdHdr.Parameters("@NombreVendedorSAP").Value = Cotizacion.Tables(0).Rows(0)("NombreVendedorSAP")
            oCmdHdr.Parameters("@CodigoVendedorPOS").Value = Cotizacion.Tables(0).Rows(0)("CodigoVendedorPOS")
            oCmdHdr.Parameters("@NombreVendedorPOS").Value = Cotizacion.Tables(0).Rows(0)("NombreVendedorPOS")
            oCmdHdr.Parameters("@SubTotal").Value = Cotizacion.Tables(0).Rows(0)("SubTotal")
            oCmdHdr.Parameters("@PorcDescuento").Value = Cotizacion.Tables(0).Rows(0)("PorcDescuento")
            oCmdHdr.Parameters("@MontoDescuento").Value = Cotizacion.Tables(0).Rows(0)("MontoDescuento")
            oCmdHdr.Parameters("@MontoImpuesto").Value = Cotizacion.Tables(0).Rows(0)("MontoImpuesto")
            oCmdHdr.Parameters("@Exento").Value = Cotizacion.Tables(0).Rows(0)("Exento")
            oCmdHdr.Parameters("@Total").Value = Cotizacion.Tables(0).Rows(0)("Total")
            'Modifacion en SP 30-11-2018
            oCmdHdr.Parameters("@MontoSinAplicar").Value = Cotizacion.Tables(0).Rows(0)("MontoSinAplicar")
            oCmdHdr.Parameters("@NCobro").Value = Cotizacion.Tables(0).Rows(0)("NCobro")
            oCmdHdr.Parameters("@Comentario").Value = Cotizacion.Tables(0).Rows(0)("Comentario")
            oCmdHdr.Parameters("@CodCaja").Value = Cotizacion.Tables(0).Rows(0)("CodCaja")
            oCmdHdr.Parameters("@NomCaja").Value = Cotizacion.Tables(0).Rows(0)("NomCaja")
            oCmdHdr.Parameters("@NCorteZ").Value = Cotizacion.Tables(0).Rows(0)("NCorteZ")
            oCmdHdr.Parameters("@SerieSAP").Value = Cotizacion.Tables(0).Rows(0)("SerieSAP")
            oCmdHdr.Parameters("@Rif").Value = Cotizacion.Tables(0).Rows(0)("Rif")
            oCmdHdr.Parameters("@Telefono").Value = Cotizacion.Tables(0).Rows(0)("Telefono")
            oCmdHdr.Parameters("@Cobrada").Value = Cotizacion.Tables(0).Rows(0)("Cobrada")
            oCmdHdr.Parameters("@EnEspera").Value = Cotizacion.Tables(0).Rows(0)("EnEspera")
            oCmdHdr.Parameters("@EnviadoASAP").Value = Cotizacion.Tables(0).Rows(0)("EnviadoASAP")
            oCmdHdr.Parameters("@NumNotaCredito").Value = Cotizacion.Tables(0).Rows(0)("NumNotaCredito")
            oCmdHdr.Parameters("@Almacen").Value = Cotizacion.Tables(0).Rows(0)("Almacen")
            ' Together with NumFactura and CodCaja, this is the same key used above to detect and
            ' clear an existing quotation.
            oCmdHdr.Parameters("@CodApertura").Value = Cotizacion.Tables(0).Rows(0)("CodApertura")
            oCmdHdr.Parameters("@Orden").Value = Cotizacion.Tables(0).Rows(0)("Orden")
            oCmdHdr.Parameters("@CodigoMoneda").Value = Cotizacion.Tables(0).Rows(0)("CodigoMoneda")
            oCmdHdr.Parameters("@NumDocConsPOS").Value = Cotizacion.Tables(0).Rows(0)("NumDocConsPOS")
            oCmdHdr.Parameters("@DocEntry").Value = Cotizacion.Tables(0).Rows(0)("DocEntry")
            oCmdHdr.Parameters("@CodClienteContado").Value = Cotizacion.Tables(0).Rows(0)("CodClienteContado")
            oCmdHdr.Parameters("@Error").Value = Cotizacion.Tables(0).Rows(0)("Error")
            oCmdHdr.Parameters("@FechaCreacion").Value = Cotizacion.Tables(0).Rows(0)("FechaCreacion")
            oCmdHdr.Parameters("@FechaModificacion").Value = Cotizacion.Tables(0).Rows(0)("FechaModificacion")
            oCmdHdr.Parameters("@Usuario").Value = Cotizacion.Tables(0).Rows(0)("Usuario")
            oCmdHdr.Parameters("@Retencion").Value = Cotizacion.Tables(0).Rows(0)("Retencion")
            oCmdHdr.Parameters("@Comprobante").Value = Cotizacion.Tables(0).Rows(0)("Comprobante")
            oCmdHdr.Parameters("@Tasa").Value = Cotizacion.Tables(0).Rows(0)("Tasa")
            oCmdHdr.Parameters("@CantDiasCredito").Value = Cotizacion.Tables(0).Rows(0)("CantDiasCredito")
            oCmdHdr.Parameters("@FechaVencimiento").Value = Cotizacion.Tables(0).Rows(0)("FechaVencimiento")
            oCmdHdr.Parameters("@TipoFacturacion").Value = Cotizacion.Tables(0).Rows(0)("TipoFacturacion")
            oCmdHdr.Parameters("@Hora").Value = Cotizacion.Tables(0).Rows(0)("Hora")
            oCmdHdr.Parameters("@TasaUSD").Value = Cotizacion.Tables(0).Rows(0)("TasaUSD")
            oCmdHdr.Parameters("@TasaEUR").Value = Cotizacion.Tables(0).Rows(0)("TasaEUR")
            oCmdHdr.Parameters("@TasaCOP").Value = Cotizacion.Tables(0).Rows(0)("TasaCOP")
            oCmdHdr.Parameters("@MontoIGTF").Value = Cotizacion.Tables(0).Rows(0)("MontoIGTF")
            oCmdHdr.Parameters("@BaseIGTF").Value = Cotizacion.Tables(0).Rows(0)("BaseIGTF")
            oCmdHdr.Parameters("@Entregado").Value = Cotizacion.Tables(0).Rows(0)("Entregado")
            oCmdHdr.Parameters("@CorteX").Value = Cotizacion.Tables(0).Rows(0)("CorteX")
            oCmdHdr.Parameters("@NCorteX").Value = Cotizacion.Tables(0).Rows(0)("NCorteX")
            oCmdHdr.Parameters("@MontoSinAplicarUSD").Value = Cotizacion.Tables(0).Rows(0)("MontoSinAplicarUSD")
            oCmdHdr.Parameters("@FacturaACredito").Value = Cotizacion.Tables(0).Rows(0)("FacturaACredito")
            oCmdHdr.Parameters("@Anulado").Value = Cotizacion.Tables(0).Rows(0)("Anulado")
            oCmdHdr.Parameters("@RefFactCredito").Value = Cotizacion.Tables(0).Rows(0)("RefFactCredito")
            oCmdHdr.Parameters("@Procesado").Value = Cotizacion.Tables(0).Rows(0)("Procesado")
            oCmdHdr.Parameters("@DocumentoBase").Value = Cotizacion.Tables(0).Rows(0)("DocumentoBase")
            oCmdHdr.Parameters("@NCotizacion").Value = Cotizacion.Tables(0).Rows(0)("NCotizacion")
            oCmdHdr.Parameters("@TipoDescuento").Value = Cotizacion.Tables(0).Rows(0)("TipoDescuento")
            ' Set once and never changed, so it also applies to the line inserts that reuse this
            ' command; only CommandText changes later.
            oCmdHdr.CommandType = CommandType.StoredProcedure
            oCmdHdr.CommandText = "NORVALOR_INSERTAR_COTIZACIONHDR_STANDALONE"
            ' Writes the header inside the transaction. It becomes permanent only at the Commit
            ' after the line loop.
            oCmdHdr.ExecuteNonQuery()
            ' Removes the header parameters so the line procedure receives only its own set.
            ' Without this, every line call would also carry all the header parameters.
            oCmdHdr.Parameters.Clear()

            'Insertamos las Lineas

            oCmdHdr.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            ' Several names repeat from the header set, such as @PorcDescuento, @MontoImpuesto,
            ' @CodCaja and @TasaUSD. After the Clear these are new parameter objects bound to line
            ' values.
            oCmdHdr.Parameters.Add("@NumLineas", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@CodArticulo", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Descripcion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Cantidad", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Precio", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@PorcDescuento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@MontoDescuento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TotalLinea", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Exento", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CodigoAlmacen", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodBarra", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@MontoImpuesto", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CodCaja", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodImpuesto", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodApertura", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Orden", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@PorcImpuesto", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Devolucion", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@NumNotaCredito", SqlDbType.NVarChar)
            ' Typed DateTime here, unlike the header's Date parameter of the same name, so any
            ' time part of the value reaches the line procedure.
            oCmdHdr.Parameters.Add("@FechaFactura", SqlDbType.DateTime)
            oCmdHdr.Parameters.Add("@CodTecnico", SqlDbType.Int)
            oCmdHdr.Parameters.Add("@NomTecnico", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@Despachado", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@CantidadPiezasDevueltas", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CorteX", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@NCorteX", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@PrecioUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TasaUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TasaEUR", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TasaCOP", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@TotalLineaUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@IvaUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@DescuentoUSD", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@Serial", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@IMEI", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@TienePromocion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@CodPromocion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@ModPromocion", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@PorcDescPro", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CantidadLlevar", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CantidadPagar", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CantidadMaximaExistencia", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CostoBs", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CostoUsd", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@ArtSerializado", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@ArtIMEI", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@CodCombo", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@AutorizaDesc", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@AutorizaCambioPrecio", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@ArtMedible", SqlDbType.Bit)
            oCmdHdr.Parameters.Add("@ArtUMVenta", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@ArtFactorUM", SqlDbType.Decimal)
            oCmdHdr.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            oCmdHdr.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)

            ' From here on, any failure is reported with COTIZACIONLINE.
            strOper = "COTIZACIONLINE"
            ' Only the procedure name changes. The connection, the transaction and the
            ' StoredProcedure command type carry over from the header insert.
            oCmdHdr.CommandText = "NORVALOR_INSERTAR_COTIZACIONLINE_STANDALONE"

            ' Makes one stored-procedure call per row of Tables(1). With 3 rows, i runs 0, 1, 2
            ' and the procedure executes three times. With 0 rows the range 0 To -1 is empty, so
            ' only the header is committed.
            For i As Integer = 0 To Cotizacion.Tables(1).Rows.Count - 1
                ' Most line fields, including NumFactura, come from the line row itself rather
                ' than from the header, so the line table's values are written exactly as sent.
                oCmdHdr.Parameters("@NumFactura").Value = Cotizacion.Tables(1).Rows(i)("NumFactura")
                oCmdHdr.Parameters("@NumLineas").Value = Cotizacion.Tables(1).Rows(i)("NumLineas")
                oCmdHdr.Parameters("@CodArticulo").Value = Cotizacion.Tables(1).Rows(i)("CodArticulo")
                oCmdHdr.Parameters("@Descripcion").Value = Cotizacion.Tables(1).Rows(i)("Descripcion")
                oCmdHdr.Parameters("@Cantidad").Value = Cotizacion.Tables(1).Rows(i)("Cantidad")
                oCmdHdr.Parameters("@Precio").Value = Cotizacion.Tables(1).Rows(i)("Precio")
                oCmdHdr.Parameters("@PorcDescuento").Value = Cotizacion.Tables(1).Rows(i)("PorcDescuento")
                oCmdHdr.Parameters("@MontoDescuento").Value = Cotizacion.Tables(1).Rows(i)("MontoDescuento")
                oCmdHdr.Parameters("@TotalLinea").Value = Cotizacion.Tables(1).Rows(i)("TotalLinea")
                oCmdHdr.Parameters("@Exento").Value = Cotizacion.Tables(1).Rows(i)("Exento")
                oCmdHdr.Parameters("@CodigoAlmacen").Value = Cotizacion.Tables(1).Rows(i)("CodigoAlmacen")
                oCmdHdr.Parameters("@CodBarra").Value = Cotizacion.Tables(1).Rows(i)("CodBarra")
                oCmdHdr.Parameters("@MontoImpuesto").Value = Cotizacion.Tables(1).Rows(i)("MontoImpuesto")
                oCmdHdr.Parameters("@CodCaja").Value = Cotizacion.Tables(1).Rows(i)("CodCaja")
                oCmdHdr.Parameters("@CodImpuesto").Value = Cotizacion.Tables(1).Rows(i)("CodImpuesto")
                oCmdHdr.Parameters("@CodApertura").Value = Cotizacion.Tables(1).Rows(i)("CodApertura")
                oCmdHdr.Parameters("@Orden").Value = Cotizacion.Tables(1).Rows(i)("Orden")
                oCmdHdr.Parameters("@PorcImpuesto").Value = Cotizacion.Tables(1).Rows(i)("PorcImpuesto")
                oCmdHdr.Parameters("@Devolucion").Value = Cotizacion.Tables(1).Rows(i)("Devolucion")
                oCmdHdr.Parameters("@NumNotaCredito").Value = Cotizacion.Tables(1).Rows(i)("NumNotaCredito")
                ' Unlike the other line fields, this comes from header row 0, so every line gets
                ' the header's FechaFactura whatever the line row holds.
                oCmdHdr.Parameters("@FechaFactura").Value = Cotizacion.Tables(0).Rows(0)("FechaFactura")
                oCmdHdr.Parameters("@CodTecnico").Value = Cotizacion.Tables(1).Rows(i)("CodTecnico")
                oCmdHdr.Parameters("@NomTecnico").Value = Cotizacion.Tables(1).Rows(i)("NomTecnico")
                oCmdHdr.Parameters("@TipoFacturacion").Value = Cotizacion.Tables(1).Rows(i)("TipoFacturacion")
                oCmdHdr.Parameters("@Despachado").Value = Cotizacion.Tables(1).Rows(i)("Despachado")
                oCmdHdr.Parameters("@CantidadPiezasDevueltas").Value = Cotizacion.Tables(1).Rows(i)("CantidadPiezasDevueltas")
                oCmdHdr.Parameters("@CorteX").Value = Cotizacion.Tables(1).Rows(i)("CorteX")
                oCmdHdr.Parameters("@NCorteX").Value = Cotizacion.Tables(1).Rows(i)("NCorteX")
                oCmdHdr.Parameters("@PrecioUSD").Value = Cotizacion.Tables(1).Rows(i)("PrecioUSD")
                oCmdHdr.Parameters("@TasaUSD").Value = Cotizacion.Tables(1).Rows(i)("TasaUSD")
                oCmdHdr.Parameters("@TasaEUR").Value = Cotizacion.Tables(1).Rows(i)("TasaEUR")
                oCmdHdr.Parameters("@TasaCOP").Value = Cotizacion.Tables(1).Rows(i)("TasaCOP")
                oCmdHdr.Parameters("@TotalLineaUSD").Value = Cotizacion.Tables(1).Rows(i)("TotalLineaUSD")
                oCmdHdr.Parameters("@IvaUSD").Value = Cotizacion.Tables(1).Rows(i)("IvaUSD")
                oCmdHdr.Parameters("@DescuentoUSD").Value = Cotizacion.Tables(1).Rows(i)("DescuentoUSD")
                oCmdHdr.Parameters("@Serial").Value = Cotizacion.Tables(1).Rows(i)("Serial")
                oCmdHdr.Parameters("@IMEI").Value = Cotizacion.Tables(1).Rows(i)("IMEI")
                oCmdHdr.Parameters("@CodVendedorPOS").Value = Cotizacion.Tables(1).Rows(i)("CodVendedorPOS")
                oCmdHdr.Parameters("@TienePromocion").Value = Cotizacion.Tables(1).Rows(i)("TienePromocion")
                oCmdHdr.Parameters("@CodPromocion").Value = Cotizacion.Tables(1).Rows(i)("CodPromocion")
                oCmdHdr.Parameters("@ModPromocion").Value = Cotizacion.Tables(1).Rows(i)("ModPromocion")
                oCmdHdr.Parameters("@PorcDescPro").Value = Cotizacion.Tables(1).Rows(i)("PorcDescPro")
                oCmdHdr.Parameters("@CantidadLlevar").Value = Cotizacion.Tables(1).Rows(i)("CantidadLlevar")
                oCmdHdr.Parameters("@CantidadPagar").Value = Cotizacion.Tables(1).Rows(i)("CantidadPagar")
                oCmdHdr.Parameters("@CantidadMaximaExistencia").Value = Cotizacion.Tables(1).Rows(i)("CantidadMaximaExistencia")
                oCmdHdr.Parameters("@CostoBs").Value = Cotizacion.Tables(1).Rows(i)("CostoBs")
                oCmdHdr.Parameters("@CostoUsd").Value = Cotizacion.Tables(1).Rows(i)("CostoUsd")
                oCmdHdr.Parameters("@ArtSerializado").Value = Cotizacion.Tables(1).Rows(i)("ArtSerializado")
                oCmdHdr.Parameters("@ArtIMEI").Value = Cotizacion.Tables(1).Rows(i)("ArtIMEI")
                oCmdHdr.Parameters("@CodCombo").Value = Cotizacion.Tables(1).Rows(i)("CodCombo")
                oCmdHdr.Parameters("@AutorizaDesc").Value = Cotizacion.Tables(1).Rows(i)("AutorizaDesc")
                oCmdHdr.Parameters("@AutorizaCambioPrecio").Value = Cotizacion.Tables(1).Rows(i)("AutorizaCambioPrecio")
                oCmdHdr.Parameters("@ArtMedible").Value = Cotizacion.Tables(1).Rows(i)("ArtMedible")
                oCmdHdr.Parameters("@ArtUMVenta").Value = Cotizacion.Tables(1).Rows(i)("ArtUMVenta")
                oCmdHdr.Parameters("@ArtFactorUM").Value = Cotizacion.Tables(1).Rows(i)("ArtFactorUM")
                oCmdHdr.Parameters("@CodigoListaPrecio").Value = Cotizacion.Tables(1).Rows(i)("CodigoListaPrecio")
                ' The same parameter objects are overwritten on each pass, so every one must be
                ' assigned in every iteration. A parameter left out of this block would carry the
                ' previous line's value.
                oCmdHdr.Parameters("@NumFactFiscal").Value = Cotizacion.Tables(1).Rows(i)("NumFactFiscal")

                ' If any line call throws, control jumps to Catch before the Commit. The header
                ' and earlier lines then stay uncommitted and are rolled back when the connection
                ' is disposed in Finally.
                oCmdHdr.ExecuteNonQuery()
            Next
            ' Clears the line parameters after the loop; the command itself is disposed in
            ' Finally.
            oCmdHdr.Parameters.Clear()
            ' Commits the header and all lines together. This is the only point at which this
            ' method's writes become permanent.
            oCmdHdr.Transaction.Commit()

            ' Callers get this fixed text on success. A failure never returns a value and always
            ' surfaces as an exception.
            Return "SUCCESSFULL"

        Catch ex As Exception
            ' The new message is Err.Description, which VB fills from the caught exception,
            ' followed by a space and the stage. For example, a line failure described as "X"
            ' arrives as "X COTIZACIONLINE". The caught exception is not attached as
            ' InnerException, so its type and stack trace do not reach the caller.
            Throw New Exception(Err.Description + " " + strOper)
        Finally
            ' Disposed before the connection. The null check covers failures raised before the
            ' command was created, such as in the existence check.
            If oCmdHdr IsNot Nothing Then oCmdHdr.Dispose()
            ' Disposing an open connection closes it, and a transaction begun but not committed is
            ' rolled back. This is what undoes a partial header-and-lines write after a failure.
            If oCnn IsNot Nothing Then oCnn.Dispose()
        End Try
    End Function

#End Region

End Class
