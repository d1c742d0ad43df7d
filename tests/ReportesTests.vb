''' <summary>
''' Back-office reports (job 24) and portal dashboards (job 25) through the started service: figures
''' computed from the invoices, payments and credit notes given to it, for one register or branch.
''' </summary>
<Collection("Servicio")>
Public Class ReportesTests

    Private Shared ReadOnly Hoy As Date = Date.Today

    Private Shared Function Nuevo(Prefijo As String) As String
        Return Prefijo & (DateTime.Now.Ticks Mod 10000000000L).ToString()
    End Function

    ''' <summary>
    ''' Saves a paid invoice of the register as the till does (tables taken from the service's own read
    ''' methods): 2 units of A-REP at 100 plus 16 % tax, rate 40 Bs/USD, paid in cash dollars unless on credit.
    ''' </summary>
    Private Shared Sub Vender(Numero As String, Caja As String, Rif As String, Optional Credito As Boolean = False)
        Dim Factura As DataSet = Servicio.Tablas("GetTablasFacturasByCodigo", "NDocumento", "-", "CodCaja", "-")
        Servicio.Fila(Factura.Tables(0), "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "CodCliente", Rif, "Rif", Rif, "CodigoVendedorPOS", "V" & Caja,
             "SubTotal", 200D, "MontoImpuesto", 32D, "Total", 232D, "TasaUSD", 40D, "FacturaACredito", Credito, "MontoSinAplicar", If(Credito, 232D, 0D))
        Servicio.Fila(Factura.Tables(1), "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "NumLineas", 1, "CodArticulo", "A-REP", "Cantidad", 2D,
             "Precio", 100D, "TotalLinea", 200D, "MontoImpuesto", 32D, "CostoBs", 60D, "TasaUSD", 40D, "AplicoDescuentoEspecial", False)
        Servicio.Fila(Factura.Tables(2), "NumFactura", Numero, "CodCaja", Caja, "CodImpuesto", "IVA", "PorcImpuesto", 16D, "MontoImpuesto", 32D)
        Dim Enlace As New DataSet
        Enlace.Tables.Add("T0").Columns.AddRange({New DataColumn("NumFactura"), New DataColumn("CodCaja"), New DataColumn("CodCliente"), New DataColumn("Orden", GetType(Integer)), New DataColumn("NCobro"), New DataColumn("DocEntry", GetType(Integer)), New DataColumn("Total", GetType(Decimal))})
        Servicio.Fila(Enlace.Tables(0), "NumFactura", Numero, "CodCaja", Caja, "CodCliente", Rif, "NCobro", "C" & Numero, "Total", 232D)
        Dim Cobro As DataSet = Servicio.Tablas("GetTablaCobrosByCodigo", "NDocumento", "-")
        If Not Credito Then
            Servicio.Fila(Cobro.Tables(0), "NroCobro", "C" & Numero, "NFactura", Numero, "CodCaja", Caja, "CodCliente", Rif, "MontoCobro", 232D)
            Servicio.Fila(Cobro.Tables(1), "NroCobro", "C" & Numero, "NroLinea", 1, "NFactura", Numero, "CodCaja", Caja, "Monto", 232D, "MontoUSD", 5.8D, "FormadePago", "EFECTIVO USD")
        End If
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateFacturaTrans", "Factura", Factura, "Cobro", Cobro, "Facturacobro", Enlace,
                                                    "TipoFactura", If(Credito, "CREDITO", "CONTADO"), "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet).Value)
    End Sub

    ''' <summary>
    ''' A sale in the branch catalog that the portal reads: the branch's own till fills it, no method of this
    ''' service does, so the test plays that till.
    ''' </summary>
    Private Shared Sub VentaSucursal(Caja As String, Numero As String, Articulo As String, Cantidad As Decimal, Total As Decimal, EnEspera As Boolean)
        Servicio.EnCatalogo("NORVALOR_SUCURSAL", "INSERT INTO NORVALOR_FACTURAHDR (NumFactura, CodCaja, FechaFactura, Total, TasaUSD, EnEspera, Anulado) VALUES (@p0, @p1, @p2, @p3, 40, @p4, 0);" &
                   "INSERT INTO NORVALOR_FACTURALINE (NumFactura, CodCaja, NumLineas, CodArticulo, Cantidad, TotalLinea) VALUES (@p0, @p1, 1, @p5, @p6, @p3)",
                   Numero, Caja, Hoy, Total, EnEspera, Articulo, Cantidad)
    End Sub

    <Fact>
    Public Sub LosInformesDeVentasSumanLoVendidoPorLaCaja()
        Dim Caja As String = Nuevo("R"), Rif As String = "J-" & Caja
        Vender(Caja & "-1", Caja, Rif)
        Vender(Caja & "-2", Caja, Rif)

        Dim Productos As DataRow = Servicio.Tablas("ConsultarVentasProductos", "CodigoCaja", Caja, "FechaDesde", Hoy, "FechaHasta", Hoy, "CodigoSeleccionado", "", "TipoBusqueda", "").Tables(0).Rows(0)
        Assert.Equal({"A-REP", "4", "400"}, {CStr(Productos("CodArticulo")), CDec(Productos("Cantidad")).ToString("0"), CDec(Productos("Total")).ToString("0")})
        Dim Cliente As DataTable = Servicio.Tablas("GetListadoReporteVentasPorCliente", "FechaInicio", Hoy, "FechaFin", Hoy, "Cedula", Rif, "Moneda", "USD").Tables(0)
        Assert.Equal({5.8D, 5.8D}, Cliente.Rows.Cast(Of DataRow).Select(Function(r) Math.Round(CDec(r("Total")), 2)).ToArray())
        Dim Pagos As DataSet = Servicio.Tablas("ConsultarPagosFormaPago", "Caja", Caja, "FechaInicio", Hoy, "FechaFin", Hoy, "FormaPago", "EFECTIVO USD")
        Assert.Equal(2, Pagos.Tables("Encabezado").Rows.Count)
        Assert.Equal(464D, Pagos.Tables("FormaPago").Rows.Cast(Of DataRow).Sum(Function(r) CDec(r("Monto"))))
        Dim Vendedor As DataRow = Servicio.Tablas("GetReporteVendedores", "FechaDesde", Hoy, "FechaHasta", Hoy, "CodVendedor", "V" & Caja, "Moneda", "BS").Tables(0).Rows(0)
        Assert.Equal(2, CInt(Vendedor("Facturas")))
        Dim Ganancia As DataRow = Servicio.Tablas("GetReporteCostoGananciaByFecha", "FechaDesde", Hoy, "FechaHasta", Hoy, "Moneda", "BS", "CodArticulo", "A-REP", "GrpArt", "", "Categoria", "").Tables(0).Rows(0)
        Assert.Equal(CDec(Ganancia("Venta")) - CDec(Ganancia("Cantidad")) * 60D, CDec(Ganancia("Ganancia")))
    End Sub

    <Fact>
    Public Sub ElPortalSumaLasVentasDeLaSucursalPorCajaSinLasEnEspera()
        Dim Sucursal As String = Nuevo("S"), Caja As String = Sucursal & "C"
        Servicio.EnCatalogo("NORVALOR_SUCURSAL", "INSERT INTO NORVALOR_CAJA_CONSOLIDADO (CodCaja, NomCaja, IDSucursal, Sucursal) VALUES (@p0, 'Caja', @p1, 'Sucursal')", Caja, Sucursal)
        VentaSucursal(Caja, "1", "A-P1", 1D, 116D, False)
        VentaSucursal(Caja, "2", "A-P2", 3D, 232D, False)
        VentaSucursal(Caja, "3", "A-P1", 9D, 500D, True)

        Assert.Equal(348D, CDec(Servicio.Tablas("GetTotalBolivaresPorCaja", "CodigoCaja", Caja, "FechaInicial", Hoy, "FechaFinal", Hoy).Tables(0).Rows(0)(0)))
        Assert.Equal(2, CInt(Servicio.Tablas("GetCantidadFacturasPorCaja", "FechaInicio", Hoy, "FechaFinal", Hoy, "CodigoCaja", Caja).Tables(0).Rows(0)(0)))
        Dim PorCaja As DataRow = Servicio.Tablas("GetTotalVentasGlobalesOMPorSucursal", "fechaInicio", Hoy, "fechafinal", Hoy, "IdSucursal", Sucursal).Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({Caja, "8.7"}, {CStr(PorCaja("CodCaja")), CDec(PorCaja("TotalOM")).ToString("0.0", Globalization.CultureInfo.InvariantCulture)})
        Assert.Equal({"A-P2", "A-P1"}, Servicio.Tablas("GetTotalArticuloMasVendidoTienda", "FechaInicio", Hoy, "FechaFinal", Hoy, "IdSucursal", Sucursal).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CodArticulo"))).ToArray())
        Assert.Equal(0, Servicio.Tablas("GetTotalVentasGlobalesBsPorSucursal", "fechaInicio", Hoy.AddDays(1), "fechafinal", Hoy.AddDays(2), "IdSucursal", Sucursal).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaFacturaACreditoQuedaPorCobrarHastaQueSeAbone()
        Dim Caja As String = Nuevo("R"), Rif As String = "J-" & Caja
        Vender(Caja & "-1", Caja, Rif, Credito:=True)
        Vender(Caja & "-2", Caja, Rif)
        Dim Pendientes = Function(Metodo As String, Desde As Date) Servicio.Tablas(Metodo, "CodCaja", Caja, "FechaDesde", Desde, "FechaHasta", Desde).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NumFactura"))).ToArray()
        Assert.Equal({Caja & "-1"}, Pendientes("GetListadoFacturasCreditoPorCobrarCajaFechaEspec", Hoy))
        Assert.Empty(Pendientes("GetListadoFacturasCreditoPorCobrarCajaFechaEspec", Hoy.AddDays(1)))
        Dim Credito As DataRow = Servicio.Tablas("GetListadoFacturasCreditoCabecera", "CodCaja", Caja, "FechaInicio", Hoy, "FechaFin", Hoy, "Moneda", "USD", "Cliente", "", "Vendedor", "").Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal(5.8D, Math.Round(CDec(Credito("Total")), 2))
    End Sub

    <Fact>
    Public Sub ElLibroDeVentasPorParametrosSoloLlevaLasCajasMarcadas()
        Dim Marcada As String = Nuevo("R"), Otra As String = Marcada & "X"
        Vender(Marcada & "-1", Marcada, "J-" & Marcada)
        Vender(Otra & "-1", Otra, "J-" & Otra)
        Dim Cuadro As New DataTable("Cajas")
        Cuadro.Columns.AddRange({New DataColumn("Fecha", GetType(Date)), New DataColumn(Marcada, GetType(Boolean)), New DataColumn(Otra, GetType(Boolean))})
        Cuadro.Rows.Add(Hoy, True, False)
        Dim Esquema As New IO.StringWriter, Filas As New IO.StringWriter, Ns As XNamespace = Servicio.Espacio, Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Cuadro.WriteXmlSchema(Esquema)
        Cuadro.WriteXml(Filas, XmlWriteMode.DiffGram)
        Using Cliente As New Net.Http.HttpClient()
            Dim Pedido As New Net.Http.StringContent(New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Ns + "CreateOrUpdateParametrizacionCajaLibrodeVentas",
                New XElement(Ns + "DatosCajasLibro", XElement.Parse(Esquema.ToString()), XElement.Parse(Filas.ToString()))))).ToString(), Text.Encoding.UTF8, "text/xml")
            Pedido.Headers.Add("SOAPAction", """" & Servicio.Espacio & "CreateOrUpdateParametrizacionCajaLibrodeVentas""")
            Assert.Contains(">0<", Cliente.PostAsync(Servicio.Direccion, Pedido).Result.Content.ReadAsStringAsync().Result)
        End Using
        Assert.Equal(2, Servicio.Tablas("GetParametrizacionCajaLibrodeVentas", "FechaInicio", Hoy, "FechaFin", Hoy).Tables(0).Rows.Cast(Of DataRow).Count(Function(r) CStr(r("CodCaja")).StartsWith(Marcada)))
        Dim Cajas = Function(Metodo As String) Servicio.Tablas(Metodo, "FechaInicio", Hoy, "FechaFin", Hoy).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CodCaja"))).Where(Function(c) c.StartsWith(Marcada)).ToArray()
        Assert.Equal({Marcada, Otra}, Cajas("GetLibrodeVentas"))
        Assert.Equal({Marcada}, Cajas("GetLibrodeVentasGeneralByParametros"))
    End Sub

End Class
