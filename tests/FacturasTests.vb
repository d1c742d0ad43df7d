''' <summary>
''' POS invoices, invoices on hold and customers through the started service: an invoice saved in one
''' transaction with its lines, taxes and payment is read back and reprinted; a held invoice is saved,
''' changed, listed and deleted; a customer is found by its Rif, by what it bought, and removed.
''' </summary>
<Collection("Servicio")>
Public Class FacturasTests

    ''' <summary>
    ''' This header list ends with NoFiscal, so it is not the same string as the quotation header
    ''' list.
    ''' </summary>
    Private Const Hdr As String = "NumFactura NumTicketFiscal CodCliente NomCliente Direccion CodigoVendedorSAP NombreVendedorSAP CodigoVendedorPOS NombreVendedorPOS SubTotal PorcDescuento MontoDescuento MontoImpuesto Exento Total MontoSinAplicar NCobro Comentario CodCaja NomCaja NCorteZ SerieSAP Rif Telefono Cobrada EnEspera EnviadoASAP NumNotaCredito Almacen CodApertura Orden CodigoMoneda NumDocConsPOS DocEntry CodClienteContado Error FechaCreacion FechaModificacion Usuario Retencion Comprobante Tasa CantDiasCredito FechaVencimiento TipoFacturacion TasaUSD TasaEUR TasaCOP MontoIGTF BaseIGTF MontoSinAplicarUSD FacturaACredito RefFactCredito DocumentoBase NCotizacion TipoDescuento NoFiscal"
    Private Const Line As String = "NumFactura NumLineas CodArticulo Descripcion Cantidad Precio PorcDescuento MontoDescuento TotalLinea Exento CodigoAlmacen CodBarra MontoImpuesto CodCaja CodImpuesto CodApertura Orden PorcImpuesto Devolucion NumNotaCredito CodTecnico NomTecnico PrecioUSD TotalLineaUSD IvaUSD DescuentoUSD Serial IMEI TasaUSD TasaEUR TasaCOP TienePromocion CodPromocion ModPromocion PorcDescPro CantidadLlevar CantidadPagar CantidadMaximaExistencia CostoBs CostoUsd ArtSerializado ArtIMEI CodCombo AutorizaDesc AutorizaCambioPrecio ArtMedible ArtUMVenta ArtFactorUM CodigoListaPrecio CodVendedorPOS AplicoDescuentoEspecial PrecioUnt PrecioUntUSD CodListaArtAlt TotalCantidadXUndMed Precio_UM PrecioUsd_UM PrecioUnt_UM PrecioUntUSD_UM"
    ''' <summary>
    ''' Each column list is also the key Fila uses to find its table, so two calls with the same
    ''' list add rows to the same table.
    ''' </summary>
    Private Const Imp As String = "NumFactura CodCaja CodImpuesto PorcImpuesto MontoImpuesto"
    Private Const CobroHdr As String = "NroCobro Rif CodCliente Cliente MontoCobro NFactura NCorteZ CodCaja NomCaja EnviadoASAP CodApertura CodigoVendedorPOS Orden NumCobroConsPOS Contado Error FechaCreacion FechaModificacion Usuario TasaUSD TasaEUR TasaCOP NumFactFiscal"
    Private Const CobroLine As String = "NroCobro NroLinea NFactura Monto FormadePago CuentaSAP CodFPago NCorteZ CodCaja NomCaja EnviadoASAP TipoCobro NTransaccion CodigoBanco NombreBanco CodApertura CodigoVendedorPOS Orden Usuario TarjetaCredito IdFPagoSAP PorcISLR MontoISLR PorcITF MontoITF Tasa MontoUSD BancotransferenciaUSD NTransaccionUSD ComentarioUSD MontoCambio TasaUSD TasaEUR TasaCOP TipoCobroIGTF FormadePagoIGTF CuentaSAPIGTF CodFPagoIGTF CodigoCuentaBancaria CodigoTarjeta CodigoBancoFPago CodigoCajaERP FormaPagoERP"
    Private Const FactCobro As String = "NumFactura CodCaja CodCliente Orden NCobro DocEntry Total"
    Private Const Efectivo As String = "NCobro NFactura Denominacion Serial CodCaja Comentario MontoPago TipoMoneda TipoTransaccion"
    ''' <summary>
    ''' Names are padded with spaces so that Contains matches whole names only.
    ''' </summary>
    Private Const Logicos As String = " Cobrada EnEspera EnviadoASAP FacturaACredito NoFiscal Devolucion ArtSerializado ArtIMEI ArtMedible AplicoDescuentoEspecial Contado "
    Private Const Enteros As String = " Orden NumDocConsPOS DocEntry CantDiasCredito NumLineas CodTecnico NroLinea NumCobroConsPOS Denominacion "
    Private Const Fechas As String = " FechaCreacion FechaModificacion FechaVencimiento "

    ''' <summary>Adds a table with these columns and one row of defaults, then the given pairs of column and value.</summary>
    Private Shared Function Fila(Datos As DataSet, Columnas As String, ParamArray Valores() As Object) As DataRow
        ' Tables made by Fila carry their column list in ExtendedProperties; for any other table
        ' CStr gives an empty string, which never equals a list.
        Dim Tabla As DataTable = Datos.Tables.Cast(Of DataTable).FirstOrDefault(Function(t) CStr(t.ExtendedProperties("Columnas")) = Columnas)
        If Tabla Is Nothing Then
            ' Tables are named T0, T1, … in the order of their first use; Factura adds Hdr then
            ' Line, so they sit at indexes 0 and 1.
            Tabla = Datos.Tables.Add("T" & Datos.Tables.Count)
            Tabla.ExtendedProperties("Columnas") = Columnas
            For Each Nombre As String In Columnas.Split(" "c)
                Dim Clave As String = " " & Nombre & " "
                ' Types are tried in order: Boolean, Integer and Date lists, then a case-sensitive
                ' prefix for Decimal, else String; TotalLineaUSD and PorcDescPro become Decimal,
                ' CantDiasCredito becomes Integer, BancotransferenciaUSD becomes String.
                Tabla.Columns.Add(Nombre, If(Logicos.Contains(Clave), GetType(Boolean), If(Enteros.Contains(Clave), GetType(Integer), If(Fechas.Contains(Clave), GetType(Date),
                    If(Text.RegularExpressions.Regex.IsMatch(Nombre, "^(Monto|Total|Precio|Porc|Tasa|Cantidad|Costo|SubTotal|Exento|Retencion|Base|Iva|Descuento|ArtFactorUM)"), GetType(Decimal), GetType(String))))))
            Next
        End If
        ' Creating the row and setting the column–value pairs is left to Servicio.Fila.
        Return Servicio.Fila(Tabla, Valores)
    End Function

    ''' <summary>An invoice of one line per pair of article and price (quantity 2, 16 % tax) for a customer, with its tax total.</summary>
    Private Shared Function Factura(Numero As String, Caja As String, Cliente As String, ParamArray Articulos() As Object) As DataSet
        ' Impuesto sums the tax of all lines for the header.
        Dim Datos As New DataSet, Impuesto As Decimal = 0
        ' The opening is "AP" plus the till and the seller is "V" plus the till, which is why the
        ' tests use APF1, APF2 and VF2; the customer code is also sent as the Rif.
        Dim Encabezado As DataRow = Fila(Datos, Hdr, "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "CodCliente", Cliente, "Rif", Cliente, "CodigoVendedorPOS", "V" & Caja)
        For i As Integer = 0 To Articulos.Length - 1 Step 2
            ' With quantity 2 the line amount doubles the price: price 10 gives 20.
            Dim Monto As Decimal = 2 * CDec(Articulos(i + 1))
            ' AplicoDescuentoEspecial is False on the first line and True on every later one; the
            ' reprint test expects {False, True}.
            Fila(Datos, Line, "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "NumLineas", i \ 2 + 1, "CodArticulo", Articulos(i), "Cantidad", 2D,
                 "TotalCantidadXUndMed", 2D, "Precio", Articulos(i + 1), "TotalLinea", Monto, "CodImpuesto", "IVA", "PorcImpuesto", 16D, "MontoImpuesto", Monto * 0.16D, "AplicoDescuentoEspecial", i > 0)
            Impuesto += Monto * 0.16D
        Next
        Encabezado("MontoImpuesto") = Impuesto
        ' Total is the base plus 16 % tax: lines of 20 and 10 give 4.8 tax, and 4.8 / 0.16 × 1.16
        ' = 34.8; an invoice with no articles gets 0.
        Encabezado("Total") = Impuesto / 0.16D * 1.16D
        Return Datos
    End Function

    ''' <summary>Saves an invoice the way the till does: taxes, one payment line, the invoice–payment link and one note of cash.</summary>
    Private Shared Function Guardar(Datos As DataSet, Tipo As String) As String
        ' Guardar needs the header row that Factura put in Tables(0).
        Dim Hd As DataRow = Datos.Tables(0).Rows(0), Numero As String = CStr(Hd("NumFactura")), Caja As String = CStr(Hd("CodCaja"))
        ' A single IVA row carries the header's whole tax; if Factura made no lines, this table
        ' becomes Tables(1) instead of Tables(2).
        Fila(Datos, Imp, "NumFactura", Numero, "CodCaja", Caja, "CodImpuesto", "IVA", "PorcImpuesto", 16D, "MontoImpuesto", Hd("MontoImpuesto"))
        ' Payment, invoice–payment link and cash go to the service as separate parameters, so each
        ' gets its own DataSet.
        Dim Cobro As New DataSet, Enlace As New DataSet, Billetes As New DataSet
        ' The payment number is "C" plus the invoice number, and the tests read the payment back
        ' under that key.
        Fila(Cobro, CobroHdr, "NroCobro", "C" & Numero, "NFactura", Numero, "CodCaja", Caja, "CodCliente", Hd("CodCliente"), "MontoCobro", Hd("Total"))
        Fila(Cobro, CobroLine, "NroCobro", "C" & Numero, "NroLinea", 1, "NFactura", Numero, "CodCaja", Caja, "Monto", Hd("Total"), "FormadePago", "EFECTIVO")
        Fila(Enlace, FactCobro, "NumFactura", Numero, "CodCaja", Caja, "CodCliente", Hd("CodCliente"), "NCobro", "C" & Numero, "Total", Hd("Total"))
        ' One 20 USD note is always recorded, whatever the total.
        Fila(Billetes, Efectivo, "NCobro", "C" & Numero, "NFactura", Numero, "CodCaja", Caja, "Denominacion", 20, "MontoPago", 20D, "TipoMoneda", "USD")
        ' The last argument is an empty DataSet with no tables; the returned text is compared with
        ' "SUCCESSFULL" by the callers.
        Return Servicio.Llamar("CreateUpdateFacturaTrans", "Factura", Datos, "Cobro", Cobro, "Facturacobro", Enlace, "TipoFactura", Tipo,
                               "Efectivo2", Billetes, "EfectivoVueltosOM", New DataSet).Value
    End Function

    <Fact>
    Public Sub UnaFacturaSeGuardaSeLeeYSeReimprime()
        ' Eight hex characters of a new Guid give each run its own invoice number.
        Dim Numero As String = "FA-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.Equal("SUCCESSFULL", Guardar(Factura(Numero, "F1", "J-F1", "A001", 10D, "A002", 5D), "CONTADO"))

        Dim Leida As DataSet = Servicio.Tablas("GetTablasFacturasByCodigo", "NDocumento", Numero, "CodCaja", "F1")
        Assert.Equal(2, Leida.Tables("LINE").Rows.Count)
        Assert.Equal(4.8D, CDec(Leida.Tables("IMPUESTO").Rows(0)("MontoImpuesto")))
        ' The IGTF query must find the invoice on today's date (1 row) and not on tomorrow's (0
        ' rows).
        Assert.Equal({1, 0}, {Date.Today, Date.Today.AddDays(1)}.Select(Function(d) Servicio.Tablas("GetDatosFacturaIGTF", "CodCliente", "J-F1", "NumFactura", Numero, "FechaFactura", d).Tables(0).Rows.Count).ToArray())
        Dim Copia As DataSet = Servicio.Tablas("GetTablasFacturasByCodigoReimprimir", "NDocumento", Numero, "CodCaja", "F1", "CodApertura", "APF1")
        Assert.Equal(34.8D, CDec(Copia.Tables("HDR").Rows(0)("Total")))
        ' The reprinted lines keep the special-discount flags that Factura set from the line
        ' position.
        Assert.Equal({False, True}, Copia.Tables("LINE").Rows.Cast(Of DataRow).Select(Function(r) CBool(r("AplicoDescuentoEspecial"))).ToArray())
        Assert.Equal(2, Servicio.Tablas("GetTablasDocumentoByCodigoReimprimir", "NDocumento", Numero, "CodCaja", "F1", "CodApertura", "APF1", "TipoDoc", "FA").Tables("LINE").Rows.Count)
        Assert.Equal(1, Servicio.Tablas("GetCobrosByCodigo", "NDocumento", "C" & Numero).Tables("LINE").Rows.Count)
        ' The stock audit for this document and today must hold one row per line, each taking out
        ' the line quantity of 2.
        Dim Stock As DataSet = Servicio.Tablas("GetAuditoriaPorDocumentosStock", "DocNum", Numero, "ObjType", "13", "TipoDoc", "FA", "TipoDocCancel", "", "FechaDesde", Date.Today, "FechaHasta", Date.Today)
        Assert.Equal({2D, 2D}, Stock.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Ouqty"))).ToArray())

        ' Until its status is updated, the saved invoice appears among the transactions still to
        ' send for its till.
        Assert.Equal(Numero, Servicio.Tablas("GetTransaccionesAEnviarIndividual", "CodCaja", "F1", "NumFactura", Numero).Tables(0).Rows(0)("NumFactura"))
        ' Once marked as paid and sent with a DocEntry, the invoice must drop out of the till's
        ' list to send.
        Servicio.Llamar("UpdateFacturasStatus", "NumFactura", Numero, "CodCaja", "F1", "Cobrada", True, "EnviadoASAP", True, "E", "", "DocEntry", 7, "CodClienteContado", "")
        Assert.DoesNotContain(Numero, Servicio.Tablas("GetTransaccionesAEnviarPorCajas", "CodCaja", "F1").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NumFactura"))))
    End Sub

    <Fact>
    Public Sub UnaFacturaEnEsperaSeGuardaCambiaYSeElimina()
        Dim Siguiente As String = Servicio.Llamar("GetNextNumFacturaenEspera", "CodCaja", "F2", "CodigoVendedorPOS", "VF2", "CodApertura", "APF2").Value
        Dim Espera As DataSet = Factura(Siguiente, "F2", "J-F2", "A001", 10D)
        ' Factura never sets EnEspera, so it is set here before saving.
        Espera.Tables(0).Rows(0)("EnEspera") = True
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateFacturaenEsperaTrans", "Factura", Espera).Value)
        Assert.Equal("E" & (CInt(Siguiente.Substring(1)) + 1), Servicio.Llamar("GetNextNumFacturaenEspera", "CodCaja", "F2", "CodigoVendedorPOS", "VF2", "CodApertura", "APF2").Value)

        ' The same number is saved again with two lines; the read-back must show the second
        ' version: tax (20 + 40) × 0.16 = 9.6.
        Espera = Factura(Siguiente, "F2", "J-F2", "A001", 10D, "A003", 20D)
        Espera.Tables(0).Rows(0)("EnEspera") = True
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateFacturaenEsperaPreTrans", "Factura", Espera).Value)
        Dim Leida As DataSet = Servicio.Tablas("GetTablasFacturasByCodigoEspera", "NDocumento", Siguiente)
        Assert.Equal(2, Leida.Tables("LINE").Rows.Count)
        Assert.Equal(9.6D, CDec(Leida.Tables("IMPUESTO").Rows(0)("MontoImpuesto")))
        Assert.Equal(1, Servicio.Tablas("GetFacturasenEspera", "CodCaja", "F2", "CodigoVendedorPOS", "VF2", "CodApertura", "APF2").Tables("HDR").Rows.Count)

        ' Deletion is keyed by number, Rif and opening; both the header list and the line query
        ' must then be empty.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteFacturasEnEspera", "NumFactura", Siguiente, "Rif", "J-F2", "CodApertura", "APF2").Value)
        Assert.Equal(0, Servicio.Tablas("GetFacturasenEsperaNuevo", "CodCaja", "F2", "CodApertura", "APF2").Tables("HDR").Rows.Count)
        Assert.Equal(0, Servicio.Tablas("GetFacturaLineEnEsperaNew", "NDocumento", Siguiente, "CodCaja", "F2", "CodApertura", "APF2").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnClienteSeBuscaPorRifYPorLoQueComproYSeElimina()
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCliente", "CodCliente", "CF3", "RifCliente", "J-F3", "NomCliente", "Cliente F3", "Telefono", "", "Telefono1", "",
            "Correo", "", "Estatus", True, "Direccion", "", "E", "", "CreadoModificado", True, "Agente", "", "CodigoRet", "", "NombreRet", "", "Tasa", 0D,
            "correoe", "", "face", "", "twiter", "", "instag", "", "ListaPrecio", "", "DiasCredito", 0, "LimiteCredito", 0D).Value)
        Assert.Equal("Cliente F3", Servicio.Tablas("GetClienteSelectRif", "Rif", "J-F3").Tables(0).Rows(0)("NomCliente"))
        ' The amount already sold is read first, because earlier runs may have sold A009 to CF3.
        Dim Antes As Decimal = CDec(Servicio.Llamar("GetCliente_VerificarVenta", "CodCliente", "CF3", "CodArticulo", "A009", "Fecha", Date.Today).Value)
        ' The invoice uses customer CF3, so its Rif is also CF3 and not the J-F3 stored for the
        ' customer.
        Assert.Equal("SUCCESSFULL", Guardar(Factura("FA-" & Guid.NewGuid().ToString("N").Substring(0, 8), "F3", "CF3", "A009", 1D), "CONTADO"))
        ' The invoice line has quantity 2, so the amount sold must grow by exactly 2.
        Assert.Equal(Antes + 2, CDec(Servicio.Llamar("GetCliente_VerificarVenta", "CodCliente", "CF3", "CodArticulo", "A009", "Fecha", Date.Today).Value))

        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteCliente", "CodCliente", "CF3").Value)
        Assert.Equal(0, Servicio.Tablas("GetClienteSelect", "CodCliente", "CF3").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaFacturaACreditoNoGuardaCobroYQuedaPendiente()
        Dim Numero As String = "FA-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' One line at 50 gives 100 at quantity 2, 16 tax and a total of 116, which is left wholly
        ' unpaid.
        Dim Datos As DataSet = Factura(Numero, "F4", "J-F4", "A001", 50D)
        Datos.Tables(0).Rows(0)("FacturaACredito") = True
        Datos.Tables(0).Rows(0)("MontoSinAplicar") = 116D
        ' Guardar still sends a payment, but with type CREDITO no payment header may be stored
        ' under "C" plus the number.
        Assert.Equal("SUCCESSFULL", Guardar(Datos, "CREDITO"))
        Assert.Equal(0, Servicio.Tablas("GetCobrosByCodigo", "NDocumento", "C" & Numero).Tables("HDR").Rows.Count)
        ' The credit list is looked up by J-F4 because Factura stores that value as the customer
        ' code.
        Assert.Contains(Numero, Servicio.Tablas("GetFacturasCredito", "CodCliente", "J-F4").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NumFactura"))))
    End Sub

    <Fact>
    Public Sub ElCorrelativoDeLaCajaPasaALaSerieSiguiente()
        ' One DataSet with a single table holding a single CodFPago column and no rows serves all
        ' three list parameters.
        Dim Vacio As New DataSet
        Vacio.Tables.Add("T").Columns.Add("CodFPago")
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCaja", "CodCaja", "F6", "NomCaja", "Caja F6", "FechaCreacion", Date.Today, "FechaModificacion", Date.Today,
            "IGTF", False, "Merchant", False, "BalanzaConectada", False, "RFID", False, "DatosAlmacenes", Vacio, "DatosFormaPago", Vacio, "DatosFormaReintegro", Vacio).Value)
        ' The POS counter is set to the last number of series 0001; the test expects the next
        ' series to begin at 1 (F6-0002-00000001) and the fiscal counter to move from 00000009 to
        ' 00000010.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoCajaFacturaNew", "CodCaja", "F6", "NumActualFactPOS", "F6-0001-99999999", "NumActualFactFiscal", "00000009", "Manual", True).Value)
        Dim Caja As DataRow = Servicio.Tablas("GetCajaSelectCorrelativos", "CodCaja", "F6").Tables(0).Rows(0)
        Assert.Equal("F6-0002-00000001", Caja("NumActualFactPOS"))
        Assert.Equal("00000010", Caja("NumActualFact"))
        Assert.True(CBool(Caja("FactManual")))
    End Sub

    <Fact>
    Public Sub UnaLineaQueFallaDeshaceLaFacturaEntera()
        Dim Numero As String = "FA-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Datos As DataSet = Factura(Numero, "F5", "J-F5", "A001", 10D)
        ' Without PrecioUnt the line insert fails after the header was written inside the same
        ' transaction.
        Datos.Tables(1).Columns.Remove("PrecioUnt")
        ' ThrowsAny also accepts subclasses of Exception, unlike Throws.
        Dim Fallo As Exception = Assert.ThrowsAny(Of Exception)(Function() Guardar(Datos, "CONTADO"))
        Assert.Contains("FACTURALINE", Fallo.Message)
        ' No header under this number proves the save was undone as a whole.
        Assert.Equal(0, Servicio.Tablas("GetFacturasByCodigo", "NDocumento", Numero).Tables("HDR").Rows.Count)
    End Sub

End Class
