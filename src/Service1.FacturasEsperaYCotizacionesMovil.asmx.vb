Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OracleClient
Imports Newtonsoft
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.Web.Services.WebService

    '############### FUNCIONES DE MOVIL - PRESUPUESTOS EN ESPERA ###################
    <WebMethod(Description:="Envia factura en espera al POS")>
    Public Function CreateUpdateFacturaenEsperaTransMovilLINE(NumFactura As String, Tipo As Integer, CodCliente As String, CodigoVendedorSAP As String, NombreVendedorSAP As String, CodigoVendedorPOS As String, NombreVendedorPOS As String, CodCaja As String, Articulo As String,
                                                              Nombre As String, Cantidad As Integer, Precio As Decimal, PrecioUSD As Decimal, Serial As String, indice As Integer, TasaUSD As Decimal,
                                                              TasaEUR As Decimal, TasaCOP As Decimal, PorcDescuento As Decimal, MontoDescuento As Decimal, MontoImpuesto As Decimal, CodImpuesto As String, PorcImpuesto As Decimal, TipoFacturacion As String, NoFiscal As Boolean, ListaPrecio As String) As String
        ' Inserts one line of a held invoice sent from a mobile client. It loads the article's
        ' data and picks a warehouse, fills every parameter of NORVALOR_INSERTAR_FACTURALINE, and
        ' writes the outcome straight into the HTTP response as a JSON string. The declared String
        ' return value is never assigned, so clients must read the JSON body rather than a normal
        ' web service result.
        Dim Resultado As String
        Dim ds3 As New DataSet
        Dim ds4 As New DataSet
        ds3 = GetParametrizacionSelectAll()
        Dim cn As New SqlConnection
        Try

            Dim cmd As New SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            cmd.Connection = cn
            ' The connection is opened first. All parameters are then declared, and values are
            ' assigned later by name; a name that was assigned but never added would throw and end
            ' in the Catch.
            cmd.Connection.Open()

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
            cmd.Parameters.Add("@FechaFactura", SqlDbType.Date)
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
            cmd.Parameters.Add("@NumFactFiscal", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodigoListaPrecio", SqlDbType.NVarChar)
            cmd.Parameters.Add("@CodVendedorPOS", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NoFiscal", SqlDbType.Bit)
            cmd.Parameters.Add("@AplicoDescuentoEspecial", SqlDbType.Bit)
            cmd.Parameters.Add("@PrecioUnt", SqlDbType.Decimal)
            cmd.Parameters.Add("@PrecioUntUSD", SqlDbType.Decimal)
            cmd.Parameters.Add("@CodListaArtAlt", SqlDbType.NVarChar)
            cmd.Parameters.Add("@TotalCantidadXUndMed", SqlDbType.Decimal)

            Resultado = "FACTURALINE"

            Dim dsCliente As New DataSet
            dsCliente = GetClienteSelectRif(CodCliente)

            Dim dsparam As New DataSet
            dsparam = GetParametrizacionSelectAll()

            Dim dsCaja As New DataSet
            dsCaja = GetCajaSelect(CodCaja)

            Dim dsArticulo As New DataSet
            ' Row 0 of Tables(0) supplies CodBarra, Serial, HasImei, Pesable, UMVenta and
            ' FactorUM. Row 0 of Tables(1) is the fallback warehouse. An article with no rows
            ' makes these reads throw, and the client then gets the exception text.
            dsArticulo = GetArticuloConsultaPrecio(Articulo)

            Dim CodigoAlmacen As String
            ' Warehouse choice: the first stock row's CodigoAlmacen when the stock lookup returns
            ' rows. Otherwise, or when that lookup throws, the article's own CodigoAlmacen is
            ' used. An error inside the fallback itself escapes to the outer Catch.
            Try
                Dim dsExistencia As New DataSet
                dsExistencia = GetExistenciaPOSArticulo(Articulo)
                If dsExistencia.Tables(0).Rows.Count > 0 Then
                    CodigoAlmacen = dsExistencia.Tables(0).Rows(0)("CodigoAlmacen")
                Else
                    CodigoAlmacen = dsArticulo.Tables(1).Rows(0)("CodigoAlmacen")
                End If
            Catch

                CodigoAlmacen = dsArticulo.Tables(1).Rows(0)("CodigoAlmacen")

            End Try


            cmd.Parameters("@NumFactura").Value = NumFactura
            cmd.Parameters("@NumLineas").Value = indice
            cmd.Parameters("@CodArticulo").Value = Articulo
            cmd.Parameters("@Descripcion").Value = Nombre
            ' Cantidad is an Integer, so its string form has no "." and the Replace changes
            ' nothing. For example, 3 becomes "3" and then 3D.
            cmd.Parameters("@Cantidad").Value = CType(Replace(Cantidad, ".", ","), Decimal)
            cmd.Parameters("@Precio").Value = Precio
            cmd.Parameters("@PorcDescuento").Value = PorcDescuento
            cmd.Parameters("@MontoDescuento").Value = MontoDescuento
            ' The line total is quantity times unit price before discount and tax, for example 3 ×
            ' 10.50 = 31.50. Discount and tax are stored in their own columns.
            cmd.Parameters("@TotalLinea").Value = Cantidad * Precio
            cmd.Parameters("@Exento").Value = 0
            cmd.Parameters("@CodigoAlmacen").Value = CodigoAlmacen
            cmd.Parameters("@CodBarra").Value = dsArticulo.Tables(0).Rows(0)("CodBarra")
            cmd.Parameters("@MontoImpuesto").Value = MontoImpuesto

            cmd.Parameters("@CodCaja").Value = CodCaja

            cmd.Parameters("@CodImpuesto").Value = CodImpuesto
            ' Every line gets the fixed opening code "000001" and Orden 1. The header method below
            ' uses the same opening literal and the same literal for its line deletion, so lines
            ' and header share these keys.
            cmd.Parameters("@CodApertura").Value = "000001"
            cmd.Parameters("@Orden").Value = 1
            cmd.Parameters("@PorcImpuesto").Value = PorcImpuesto
            cmd.Parameters("@Devolucion").Value = False
            cmd.Parameters("@NumNotaCredito").Value = ""
            cmd.Parameters("@FechaFactura").Value = Date.Today
            cmd.Parameters("@CodTecnico").Value = 0
            cmd.Parameters("@NomTecnico").Value = ""
            cmd.Parameters("@TipoFacturacion").Value = TipoFacturacion
            cmd.Parameters("@PrecioUSD").Value = PrecioUSD
            ' USD amounts are the bolivar amounts divided by TasaUSD, for example 31.50 / 35 =
            ' 0.90. A TasaUSD of 0 raises DivideByZeroException on Decimal division, so no line is
            ' inserted and the client receives that message.
            cmd.Parameters("@TotalLineaUSD").Value = (Cantidad * Precio) / TasaUSD
            cmd.Parameters("@IvaUSD").Value = MontoImpuesto / TasaUSD
            cmd.Parameters("@DescuentoUSD").Value = MontoDescuento / TasaUSD
            cmd.Parameters("@Serial").Value = Serial
            cmd.Parameters("@Imei").Value = ""
            cmd.Parameters("@TasaUSD").Value = TasaUSD
            cmd.Parameters("@TasaEUR").Value = TasaEUR
            cmd.Parameters("@TasaCOP").Value = TasaCOP
            cmd.Parameters("@TienePromocion").Value = ""
            cmd.Parameters("@ModPromocion").Value = "0"
            cmd.Parameters("@CodPromocion").Value = ""
            cmd.Parameters("@PorcDescPro").Value = 0
            cmd.Parameters("@CantidadLlevar").Value = 0
            cmd.Parameters("@CantidadPagar").Value = 0
            cmd.Parameters("@CantidadMaximaExistencia").Value = 0
            cmd.Parameters("@CostoBs").Value = 0
            cmd.Parameters("@CostoUsd").Value = 0
            ' The Serial value is compared after upper-casing, and any value other than "NO"
            ' counts as serialized. For example, "no" gives False and "SI" gives True.
            cmd.Parameters("@ArtSerializado").Value = IIf(dsArticulo.Tables(0).Rows(0)("Serial").ToUpper = "NO", False, True)
            cmd.Parameters("@ArtIMEI").Value = dsArticulo.Tables(0).Rows(0)("HasImei")
            cmd.Parameters("@CodCombo").Value = ""
            cmd.Parameters("@AutorizaDesc").Value = ""
            cmd.Parameters("@AutorizaCambioPrecio").Value = ""
            ' Pesable follows the same rule: only "NO" in any letter case gives False.
            cmd.Parameters("@ArtMedible").Value = IIf(dsArticulo.Tables(0).Rows(0)("Pesable").ToUpper = "NO", False, True)
            cmd.Parameters("@ArtUMVenta").Value = dsArticulo.Tables(0).Rows(0)("UMVenta")
            cmd.Parameters("@ArtFactorUM").Value = dsArticulo.Tables(0).Rows(0)("FactorUM")
            cmd.Parameters("@NumFactFiscal").Value = CodCliente
            cmd.Parameters("@CodigoListaPrecio").Value = ListaPrecio
            cmd.Parameters("@CodVendedorPOS").Value = CodigoVendedorPOS
            cmd.Parameters("@NoFiscal").Value = NoFiscal
            cmd.Parameters("@AplicoDescuentoEspecial").Value = False
            ' The unit price including tax is price plus its tax percentage, for example 10.00 at
            ' 16 gives 10.00 + 1.60 = 11.60. The USD price uses the same formula.
            cmd.Parameters("@PrecioUnt").Value = Precio + (Precio * (PorcImpuesto / 100))
            cmd.Parameters("@PrecioUntUSD").Value = PrecioUSD + (PrecioUSD * (PorcImpuesto / 100))
            cmd.Parameters("@CodListaArtAlt").Value = ""
            ' The quantity in measuring units is the quantity times the article's FactorUM, for
            ' example 3 × 12 = 36.
            cmd.Parameters("@TotalCantidadXUndMed").Value = CType(Replace(Cantidad, ".", ","), Decimal) * dsArticulo.Tables(0).Rows(0)("FactorUM")


            ' Command type and text only need to be set before ExecuteNonQuery. Their position
            ' after the parameters does not matter.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_FACTURALINE"
            cmd.ExecuteNonQuery()

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            'Envio respuesta al cliente
            HttpContext.Current.Response.ContentType = "application/json"
            ' The body is the JSON-serialized string, sent with its quotes. Flush sends it,
            ' SuppressContent stops the web service's own serialized return value from being added
            ' afterwards, and CompleteRequest skips the rest of the pipeline. Dropping any of
            ' these steps would change what the client receives.
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject("SUCCESSFULL"))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Catch ex As Exception
            ' On failure the connection is disposed here. On success the Close and Dispose above
            ' have already released it. Either way the client receives the exception message as a
            ' JSON string.
            cn.Dispose()

            'Envio respuesta al cliente
            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject(ex.Message))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        End Try


    End Function

    ''' <summary>
    ''' Rebuilds a quotation header from a mobile client. First it deletes the quotation lines
    ''' stored under this number, register and opening "000001". Then it inserts the header through
    ''' NORVALOR_INSERTAR_COTIZACIONHDR, taking customer name, address and phone from the customer
    ''' lookup. The outcome is written into the response as JSON, using the same pattern as the line
    ''' method above.
    ''' </summary>
    <WebMethod(Description:="Envia factura en espera al POS")>
    Public Function CreateUpdateCotizacionMovilHDR(NumFactura As String, Tipo As Integer, CodCliente As String, CodigoVendedorSAP As String, NombreVendedorSAP As String, CodigoVendedorPOS As String, NombreVendedorPOS As String, Total As Decimal, CodCaja As String, TotalUSD As Decimal, TasaUSD As Decimal, TasaEUR As Decimal, TasaCOP As Decimal, PorcDescuento As Decimal, MontoDescuento As Decimal, SubTotal As Decimal, MontoImpuesto As Decimal, TipoFacturacion As String, NoFiscal As Boolean) As String
        Dim resultado As String
        Dim ds7 As New DataSet
        Dim ds3 As New DataSet

        Dim dsUsuario As New DataSet
        ' This lookup runs before the Try, so an error here surfaces as a web service fault
        ' instead of the JSON message.
        dsUsuario = GetUsuariosSelect(CodigoVendedorSAP)
        Dim cn As New SqlConnection
        Try
            Dim resultadoDeleteCotizacionLINE As String
            ' The deletion result is stored but does not stop the header insert. Any lines
            ' previously stored under this key are cleared each time the header is resent.
            resultadoDeleteCotizacionLINE = DeleteCotizacionLINECodigo(NumFactura, CodCaja, "000001")

            Dim cmd As New SqlCommand
            cn.ConnectionString = Globales.NORVALOR_BACKOFICE_ConnectionString
            ' resultado names the stage and is appended to the error text in the Catch. If the
            ' delete throws before this assignment, resultado is still Nothing, and VB
            ' concatenation treats it as an empty string.
            resultado = "FACTURAHDR"

            cmd.Connection = cn
            cmd.Connection.Open()

            cmd.Parameters.Add("@NumFactura", SqlDbType.NVarChar)
            cmd.Parameters.Add("@NumTicketFiscal", SqlDbType.NVarChar)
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
            cmd.Parameters.Add("@TipoFacturacion", SqlDbType.NVarChar)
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

            Dim dsCliente As New DataSet
            dsCliente = GetClienteSelectRif(CodCliente)

            Dim dsparam As New DataSet
            dsparam = GetParametrizacionSelectAll()

            Dim dsCaja As New DataSet
            dsCaja = GetCajaSelect(CodCaja)

            cmd.Parameters("@NumFactura").Value = NumFactura
            cmd.Parameters("@NumTicketFiscal").Value = NumFactura
            cmd.Parameters("@FechaFactura").Value = Date.Today
            cmd.Parameters("@CodCliente").Value = CodCliente
            ' Customer fields come from row 0 of the customer lookup, so an unknown customer
            ' throws here and the client receives the error text.
            cmd.Parameters("@NomCliente").Value = dsCliente.Tables(0).Rows(0)("NomCliente")
            cmd.Parameters("@Direccion").Value = dsCliente.Tables(0).Rows(0)("Direccion")
            cmd.Parameters("@CodigoVendedorSAP").Value = CodigoVendedorSAP
            cmd.Parameters("@NombreVendedorSAP").Value = NombreVendedorSAP
            cmd.Parameters("@CodigoVendedorPOS").Value = CodigoVendedorPOS
            cmd.Parameters("@NombreVendedorPOS").Value = NombreVendedorPOS
            cmd.Parameters("@SubTotal").Value = SubTotal
            cmd.Parameters("@PorcDescuento").Value = PorcDescuento
            cmd.Parameters("@MontoDescuento").Value = MontoDescuento
            cmd.Parameters("@MontoImpuesto").Value = MontoImpuesto
            cmd.Parameters("@Exento").Value = 0
            cmd.Parameters("@Total").Value = Total
            cmd.Parameters("@MontoSinAplicar").Value = 0
            cmd.Parameters("@NCobro").Value = ""
            cmd.Parameters("@Comentario").Value = ""
            cmd.Parameters("@CodCaja").Value = CodCaja
            cmd.Parameters("@NomCaja").Value = CodCaja
            cmd.Parameters("@NCorteZ").Value = 1
            cmd.Parameters("@SerieSAP").Value = 70
            cmd.Parameters("@Rif").Value = CodCliente
            cmd.Parameters("@Telefono").Value = dsCliente.Tables(0).Rows(0)("Telefono")
            cmd.Parameters("@Cobrada").Value = True
            cmd.Parameters("@EnEspera").Value = True
            cmd.Parameters("@EnviadoASAP").Value = False
            cmd.Parameters("@NumNotaCredito").Value = ""
            cmd.Parameters("@Almacen").Value = ""
            ' This is the same opening literal used for the line deletion at the top and for the
            ' lines inserted by the line method.
            cmd.Parameters("@CodApertura").Value = "000001"
            cmd.Parameters("@Orden").Value = 1
            cmd.Parameters("@CodigoMoneda").Value = "BSS"
            cmd.Parameters("@NumDocConsPOS").Value = 0
            cmd.Parameters("@DocEntry").Value = 0
            cmd.Parameters("@CodClienteContado").Value = CodCliente
            cmd.Parameters("@Error").Value = ""
            cmd.Parameters("@FechaCreacion").Value = Date.Today
            cmd.Parameters("@FechaModificacion").Value = Date.Today
            cmd.Parameters("@Usuario").Value = NombreVendedorPOS
            cmd.Parameters("@Retencion").Value = 0
            cmd.Parameters("@Comprobante").Value = ""
            cmd.Parameters("@Tasa").Value = 0
            cmd.Parameters("@CantDiasCredito").Value = 0
            ' Due date and creation dates are all the server's current date, with zero credit days
            ' and FacturaACredito False.
            cmd.Parameters("@FechaVencimiento").Value = Date.Today
            cmd.Parameters("@TipoFacturacion").Value = TipoFacturacion
            cmd.Parameters("@Hora").Value = DateTime.Now.TimeOfDay
            cmd.Parameters("@TasaUSD").Value = TasaUSD
            cmd.Parameters("@TasaEUR").Value = TasaEUR
            cmd.Parameters("@TasaCOP").Value = TasaCOP
            cmd.Parameters("@MontoIGTF").Value = 0
            cmd.Parameters("@BaseIGTF").Value = 0
            cmd.Parameters("@MontoSinAplicarUSD").Value = 0
            cmd.Parameters("@FacturaACredito").Value = False
            cmd.Parameters("@RefFactCredito").Value = ""
            cmd.Parameters("@Anulado").Value = False
            cmd.Parameters("@Procesado").Value = False
            cmd.Parameters("@DocumentoBase").Value = "PD"
            cmd.Parameters("@NCotizacion").Value = ""
            cmd.Parameters("@TipoDescuento").Value = ""

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "NORVALOR_INSERTAR_COTIZACIONHDR"
            cmd.ExecuteNonQuery()

            cmd.Connection.Close()
            cmd.Connection.Dispose()

            'Envio respuesta al cliente
            HttpContext.Current.Response.ContentType = "application/json"
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject("SUCCESSFULL"))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        Catch ex As Exception

            'Envio respuesta al cliente
            HttpContext.Current.Response.ContentType = "application/json"
            ' Inside a Catch, Err.Description holds the caught exception's message. For example,
            ' the client may receive "Timeout expired FACTURAHDR". The connection is disposed only
            ' after the response has been completed.
            HttpContext.Current.Response.Write(JsonConvert.SerializeObject(Err.Description & " " & resultado))
            HttpContext.Current.Response.Flush()
            HttpContext.Current.Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
            cn.Dispose()

        End Try


    End Function


End Class
