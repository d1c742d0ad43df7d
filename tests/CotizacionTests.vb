''' <summary>
''' Quotations (cotizaciones) through the started service: stored in one transaction, read back,
''' marked processed; a quotation whose lines fail leaves nothing behind.
''' </summary>
<Collection("Servicio")>
Public Class CotizacionTests

    ''' <summary>
    ''' Column names of the header table, split on single spaces in Cotizacion; the header table is
    ''' always Tables(0).
    ''' </summary>
    Private Const Hdr As String = "NumFactura NumTicketFiscal CodCliente NomCliente Direccion CodigoVendedorSAP NombreVendedorSAP CodigoVendedorPOS NombreVendedorPOS SubTotal PorcDescuento MontoDescuento MontoImpuesto Exento Total MontoSinAplicar NCobro Comentario CodCaja NomCaja NCorteZ SerieSAP Rif Telefono Cobrada EnEspera EnviadoASAP NumNotaCredito Almacen CodApertura Orden NumDocConsPOS DocEntry CodClienteContado Error CodigoMoneda FechaCreacion FechaModificacion Usuario Retencion Comprobante Tasa CantDiasCredito FechaVencimiento TipoFacturacion TasaUSD TasaEUR TasaCOP MontoIGTF BaseIGTF MontoSinAplicarUSD FacturaACredito RefFactCredito DocumentoBase NCotizacion TipoDescuento"
    ''' <summary>
    ''' Column names of the line table, which becomes Tables(1); every line row repeats NumFactura
    ''' and CodCaja from its header.
    ''' </summary>
    Private Const Line As String = "NumFactura NumLineas CodArticulo Descripcion Cantidad Precio PorcDescuento MontoDescuento TotalLinea Exento CodigoAlmacen CodBarra MontoImpuesto CodCaja CodImpuesto CodApertura Orden PorcImpuesto Devolucion NumNotaCredito CodTecnico NomTecnico PrecioUSD TotalLineaUSD IvaUSD DescuentoUSD Serial Imei TasaUSD TasaEUR TasaCOP TienePromocion CodPromocion ModPromocion PorcDescPro CantidadLlevar CantidadPagar CantidadMaximaExistencia CostoBs CostoUsd ArtSerializado ArtIMEI CodCombo AutorizaDesc AutorizaCambioPrecio ArtMedible ArtUMVenta ArtFactorUM CodigoListaPrecio CodVendedorPOS AplicoDescuentoEspecial PrecioUnt PrecioUntUSD CodListaArtAlt TotalCantidadXUndMed Precio_UM PrecioUsd_UM PrecioUnt_UM PrecioUntUSD_UM"
    ''' <summary>
    ''' Names are padded with spaces and looked up as " Name ", so only whole names match and a
    ''' column whose name merely contains a listed one keeps its own type.
    ''' </summary>
    Private Const Logicos As String = " Cobrada EnEspera EnviadoASAP FacturaACredito Devolucion ArtSerializado ArtIMEI ArtMedible "
    Private Const Fechas As String = " FechaCreacion FechaModificacion FechaVencimiento "
    ''' <summary>
    ''' Only these four columns are String; any column in none of the three lists, including names
    ''' and comments such as NomCliente or Serial, becomes Decimal.
    ''' </summary>
    Private Const Textos As String = " NumFactura CodCaja CodArticulo CodImpuesto "

    ''' <summary>
    ''' A quotation as the till sends it: a header and one line per pair of article and price, 16 % tax.
    ''' </summary>
    Private Shared Function Cotizacion(Numero As String, Caja As String, ParamArray Articulos() As Object) As DataSet
        Dim Datos As New DataSet
        ' The header table is built first, then the line table, so the tables keep their default
        ' names and are reached by index 0 and 1.
        For Each Columnas As String In {Hdr, Line}
            Dim Tabla As DataTable = Datos.Tables.Add()
            For Each Nombre As String In Columnas.Split(" "c)
                ' Types are tried in a fixed order: Boolean, then Date, then String, and Decimal
                ' for everything else.
                Tabla.Columns.Add(Nombre, If(Logicos.Contains(" " & Nombre & " "), GetType(Boolean), If(Fechas.Contains(" " & Nombre & " "), GetType(Date), If(Textos.Contains(" " & Nombre & " "), GetType(String), GetType(Decimal)))))
            Next
        Next
        Dim Encabezado As DataRow = Servicio.Fila(Datos.Tables(0), "NumFactura", Numero, "CodCaja", Caja)
        ' The quotation is saved as held, which is why the first test finds it in
        ' GetCotizacionEnEspera before it is processed.
        Encabezado("EnEspera") = True
        ' Articulos alternates article code and price; an odd count leaves a code without a price,
        ' and Articulos(i + 1) then throws.
        For i As Integer = 0 To Articulos.Length - 1 Step 2
            Dim Linea As DataRow = Servicio.Fila(Datos.Tables(1), "NumFactura", Numero, "CodCaja", Caja)
            ' Lines are numbered from 1 by pair: i = 0 gives 1 and i = 2 gives 2.
            Linea("NumLineas") = i \ 2 + 1
            Linea("CodArticulo") = Articulos(i)
            Linea("Cantidad") = 1
            Linea("Precio") = Articulos(i + 1)
            Linea("TotalLinea") = Articulos(i + 1)
            Linea("CodImpuesto") = "IVA"
            Linea("PorcImpuesto") = 16
            ' Tax is 16 % of the price because the quantity is 1; prices 10 and 20 give 1.6 and
            ' 3.2, which add up to the 4.8 read back in the first test.
            Linea("MontoImpuesto") = CDec(Articulos(i + 1)) * 0.16D
        Next
        Return Datos
    End Function

    <Fact>
    Public Sub UnaCotizacionSeGuardaSeLeeYSeProcesa()
        Dim Numero As String = Servicio.Llamar("GetNextCorrelativoCotizacion", "CodCaja", "Q1").Value
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCotizacion", "Factura", Cotizacion(Numero, "Q1", "A001", 10D, "A002", 20D), "TasaUsd", 36.5D).Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoCotizacion", "Correlativo", Numero, "CodCaja", "Q1").Value)
        ' Substring(3) drops "CT-"; after saving and updating number 41, the next number must be
        ' CT-00000042, padded to eight digits.
        Assert.Equal("CT-" & (CInt(Numero.Substring(3)) + 1).ToString("00000000"), Servicio.Llamar("GetNextCorrelativoCotizacion", "CodCaja", "Q1").Value)

        ' The quotation is read back by number, till and opening "0" into tables named HDR, LINE
        ' and IMPUESTO.
        Dim Tablas As DataSet = Servicio.Tablas("GetTablasCotizacionByCodigoEsperaNew", "NDocumento", Numero, "CodCaja", "Q1", "CodApertura", "0")
        Assert.Equal(1, Tablas.Tables("HDR").Rows.Count)
        Assert.Equal(2, Tablas.Tables("LINE").Rows.Count)
        ' The tax is rounded to two places so that any extra scale in the stored value does not
        ' break the comparison with 1.6 + 3.2.
        Assert.Equal(4.8D, Math.Round(CDec(Tablas.Tables("IMPUESTO").Rows(0)("MontoImpuesto")), 2))
        ' Exactly one held quotation is expected for till Q1, so other held quotations left on Q1
        ' with opening 0 would make this fail.
        Assert.Equal(1, Servicio.Tablas("GetCotizacionEnEspera", "CodCaja", "Q1", "CodApertura", "0").Tables(0).Rows.Count)

        ' The result is not checked here; the empty held list that follows shows the change.
        Servicio.Llamar("UpdateCotizacionProcesada", "NCotizacion", Numero, "CodCaja", "Q1", "Rif", "0", "CodApertura", "0")
        Assert.Equal(0, Servicio.Tablas("GetCotizacionEnEspera", "CodCaja", "Q1", "CodApertura", "0").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaLineaQueFallaNoDejaNadaGuardado()
        Dim Datos As DataSet = Cotizacion("CT-00000009", "C9", "A001", 10D)
        ' Without Precio the line cannot be stored, so the save must fail after the header was
        ' already in the same transaction.
        Datos.Tables(1).Columns.Remove("Precio")
        ' xUnit's Throws matches the exact type Exception, not a subclass.
        Assert.Throws(Of Exception)(Function() Servicio.Llamar("CreateUpdateCotizacion", "Factura", Datos, "TasaUsd", 1D))
        ' No header under this number proves the whole transaction was rolled back.
        Assert.Equal(0, Servicio.Tablas("GetTablasCotizacionByCodigoEsperaNew", "NDocumento", "CT-00000009", "CodCaja", "C9", "CodApertura", "0").Tables("HDR").Rows.Count)

        ' The same at the central office: a new quotation whose line fails leaves no header.
        Dim Central As DataSet = Servicio.Tablas("GetTablasCotizacionesByCodigoStandAlone", "NDocumento", "-", "CodCaja", "-", "CodApertura", "-")
        ' The tables read with "-" keys are used only as a schema for the new header and line
        ' rows.
        Servicio.Fila(Central.Tables(0), "NumFactura", "CT-00000009", "CodCaja", "C9", "CodApertura", "0")
        Servicio.Fila(Central.Tables(1), "NumFactura", "CT-00000009", "CodCaja", "C9", "CodApertura", "0", "NumLineas", 1, "CodArticulo", "A001")
        ' Dropping NumFactFiscal from the line table makes the stand-alone save fail on the line.
        Central.Tables(1).Columns.Remove("NumFactFiscal")
        Assert.Throws(Of Exception)(Function() Servicio.Llamar("CreateUpdateCotizacionTransStandAlone", "Cotizacion", Central))
        ' Valor returns the text, so the check is on "false" and not on a Boolean.
        Assert.Equal("false", Servicio.Valor("GetCotizacionesExisteStandAlone", "Factura", "CT-00000009", "Caja", "C9", "CodApertura", "0"))
    End Sub

End Class
