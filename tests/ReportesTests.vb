''' <summary>
''' Back-office reports (job 24) and portal dashboards (job 25) through the started service: figures
''' computed from the invoices, payments and credit notes given to it, for one register or branch.
''' </summary>
<Collection("Servicio")>
Public Class ReportesTests

    ''' <summary>
    ''' Captured once for the whole class, so every call in a test uses the same day for both ends
    ''' of its date range.
    ''' </summary>
    Private Shared ReadOnly Hoy As Date = Date.Today

    Private Shared Function Nuevo(Prefijo As String) As String
        ' Ticks count 100 ns units, so taking them modulo 10^10 leaves at most ten digits that
        ' repeat only after 1000 seconds. Each test therefore gets register and customer codes
        ' that no earlier run used recently, and its reports are not mixed with older data.
        Return Prefijo & (DateTime.Now.Ticks Mod 10000000000L).ToString()
    End Function

    ''' <summary>
    ''' Saves a paid invoice of the register as the till does (tables taken from the service's own read
    ''' methods): 2 units of A-REP at 100 plus 16 % tax, rate 40 Bs/USD, paid in cash dollars unless on credit or on hold.
    ''' </summary>
    Private Shared Sub Vender(Numero As String, Caja As String, Rif As String, Optional Credito As Boolean = False, Optional EnEspera As Boolean = False)
        ' The "-" document number is only used to get the service's own invoice tables. Rows are
        ' added to them afterwards, so the header, line and tax tables match what
        ' CreateUpdateFacturaTrans expects.
        Dim Factura As DataSet = Servicio.Tablas("GetTablasFacturasByCodigo", "NDocumento", "-", "CodCaja", "-")
        ' The header carries the traced figures: 2 × 100 = 200 subtotal, 16 % of 200 = 32 tax, and
        ' 232 total. On credit, MontoSinAplicar holds the whole 232 as still owed; a paid sale
        ' leaves 0.
        Servicio.Fila(Factura.Tables(0), "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "CodCliente", Rif, "Rif", Rif, "CodigoVendedorPOS", "V" & Caja,
             "SubTotal", 200D, "MontoImpuesto", 32D, "Total", 232D, "TasaUSD", 40D, "FacturaACredito", Credito, "MontoSinAplicar", If(Credito, 232D, 0D))
        ' CostoBs 60 is the cost that the profit report check relies on later.
        Servicio.Fila(Factura.Tables(1), "NumFactura", Numero, "CodCaja", Caja, "CodApertura", "AP" & Caja, "NumLineas", 1, "CodArticulo", "A-REP", "Cantidad", 2D,
             "Precio", 100D, "TotalLinea", 200D, "MontoImpuesto", 32D, "CostoBs", 60D, "TasaUSD", 40D, "AplicoDescuentoEspecial", False)
        Servicio.Fila(Factura.Tables(2), "NumFactura", Numero, "CodCaja", Caja, "CodImpuesto", "IVA", "PorcImpuesto", 16D, "MontoImpuesto", 32D)
        ' An invoice on hold is saved through a different method, with no payment and no link row.
        ' It returns before either is built, so reports that count only finished sales leave it
        ' out.
        If EnEspera Then
            Factura.Tables(0).Rows(0)("EnEspera") = True
            Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateFacturaenEsperaTrans", "Factura", Factura))
            Return
        End If
        Dim Enlace As New DataSet
        ' The link table is built by hand with typed Orden, DocEntry and Total columns. Orden and
        ' DocEntry are left unset here.
        Enlace.Tables.Add("T0").Columns.AddRange({New DataColumn("NumFactura"), New DataColumn("CodCaja"), New DataColumn("CodCliente"), New DataColumn("Orden", GetType(Integer)), New DataColumn("NCobro"), New DataColumn("DocEntry", GetType(Integer)), New DataColumn("Total", GetType(Decimal))})
        Servicio.Fila(Enlace.Tables(0), "NumFactura", Numero, "CodCaja", Caja, "CodCliente", Rif, "NCobro", "C" & Numero, "Total", 232D)
        Dim Cobro As DataSet = Servicio.Tablas("GetTablaCobrosByCodigo", "NDocumento", "-")
        ' A credit sale sends the payment tables empty, so the invoice stays unpaid.
        If Not Credito Then
            Servicio.Fila(Cobro.Tables(0), "NroCobro", "C" & Numero, "NFactura", Numero, "CodCaja", Caja, "CodCliente", Rif, "MontoCobro", 232D)
            ' MontoUSD 5.8 is 232 Bs divided by the rate of 40 Bs/USD.
            Servicio.Fila(Cobro.Tables(1), "NroCobro", "C" & Numero, "NroLinea", 1, "NFactura", Numero, "CodCaja", Caja, "Monto", 232D, "MontoUSD", 5.8D, "FormadePago", "EFECTIVO USD")
        End If
        ' The change tables are sent as empty DataSets.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateFacturaTrans", "Factura", Factura, "Cobro", Cobro, "Facturacobro", Enlace,
                                                    "TipoFactura", If(Credito, "CREDITO", "CONTADO"), "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet).Value)
    End Sub

    <Fact>
    Public Sub LosInformesDeVentasSumanLoVendidoPorLaCaja()
        Dim Caja As String = Nuevo("R"), Rif As String = "J-" & Caja
        Vender(Caja & "-1", Caja, Rif)
        Vender(Caja & "-2", Caja, Rif)

        ' Two sales of 2 units at 100 give quantity 4 and total 400, the amount before tax. The
        ' query is filtered by this register only.
        Dim Productos As DataRow = Servicio.Tablas("ConsultarVentasProductos", "CodigoCaja", Caja, "FechaDesde", Hoy, "FechaHasta", Hoy, "CodigoSeleccionado", "", "TipoBusqueda", "").Tables(0).Rows(0)
        Assert.Equal({"A-REP", "4", "400"}, {CStr(Productos("CodArticulo")), CDec(Productos("Cantidad")).ToString("0"), CDec(Productos("Total")).ToString("0")})
        Dim Cliente As DataTable = Servicio.Tablas("GetListadoReporteVentasPorCliente", "FechaInicio", Hoy, "FechaFin", Hoy, "Cedula", Rif, "Moneda", "USD").Tables(0)
        ' One row per invoice is expected, each 232 / 40 = 5.8 USD, rounded to 2 places to absorb
        ' division remainders.
        Assert.Equal({5.8D, 5.8D}, Cliente.Rows.Cast(Of DataRow).Select(Function(r) Math.Round(CDec(r("Total")), 2)).ToArray())
        Dim Pagos As DataSet = Servicio.Tablas("ConsultarPagosFormaPago", "Caja", Caja, "FechaInicio", Hoy, "FechaFin", Hoy, "FormaPago", "EFECTIVO USD")
        Assert.Equal(2, Pagos.Tables("Encabezado").Rows.Count)
        ' Two cash payments of 232 Bs sum to 464.
        Assert.Equal(464D, Pagos.Tables("FormaPago").Rows.Cast(Of DataRow).Sum(Function(r) CDec(r("Monto"))))
        Dim Vendedor As DataRow = Servicio.Tablas("GetReporteVendedores", "FechaDesde", Hoy, "FechaHasta", Hoy, "CodVendedor", "V" & Caja, "Moneda", "BS").Tables(0).Rows(0)
        Assert.Equal(2, CInt(Vendedor("Facturas")))
        Dim Ganancia As DataRow = Servicio.Tablas("GetReporteCostoGananciaByFecha", "FechaDesde", Hoy, "FechaHasta", Hoy, "Moneda", "BS", "CodArticulo", "A-REP", "GrpArt", "", "Categoria", "").Tables(0).Rows(0)
        ' The profit row is filtered only by date and item, and every test sells A-REP. Its totals
        ' can therefore include other sales of the day, so the check is the relation Ganancia =
        ' Venta − Cantidad × 60, not fixed numbers.
        Assert.Equal(CDec(Ganancia("Venta")) - CDec(Ganancia("Cantidad")) * 60D, CDec(Ganancia("Ganancia")))
    End Sub

    <Fact>
    Public Sub ElPortalYLosInformesDeLaSucursalSoloLlevanLasCajasDeLaSucursal()
        Dim Sucursal As String = Nuevo("S"), Caja As String = Sucursal & "C", Otra As String = Sucursal & "X"
        ' The two registers sit in separate branches: Otra is its own branch id. Only Caja belongs
        ' to the branch under test.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCajaConsolidado", "CodCaja", Caja, "NomCaja", "Caja", "IDScursal", Sucursal, "Sucursal", "Sucursal"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCajaConsolidado", "CodCaja", Otra, "NomCaja", "Otra", "IDScursal", Otra, "Sucursal", "Otra"))
        ' These dashboards are not filtered by register, and other tests sell on the same day. The
        ' lambda is read before and after the sales, and only the difference is checked.
        Dim Ventas = Function() New Decimal() {Servicio.Tablas("GetTotalVentas", "FechaInicio", Hoy, "FechaFinal", Hoy).Tables(0).Rows.Cast(Of DataRow).Sum(Function(r) CDec(r("Total"))),
                                               CDec(Servicio.Tablas("GetAllInterfazInicio", "FechaInicio", Hoy, "FechaFinal", Hoy, "ComentarioUSD", "").Tables(0).Rows(0)("TotalVentas"))}
        Dim Antes As Decimal() = Ventas()
        Vender(Caja & "-1", Caja, "J-" & Caja)
        Vender(Caja & "-2", Caja, "J-" & Caja)
        Vender(Otra & "-1", Otra, "J-" & Otra)
        ' The held invoice lets the checks below prove that sales on hold are left out.
        Vender(Otra & "-2", Otra, "J-" & Otra, EnEspera:=True)
        Servicio.Ajustes()
        ' DataSet.Clone copies the table structure without its rows. The item is then written from
        ' scratch with group G-REP, which the group report below filters on.
        Dim Articulo As DataSet = Servicio.Tablas("GetArticulosSapSelectAll").Clone()
        Servicio.Fila(Articulo.Tables(0), "CodArticulo", "A-REP", "NomArticulo", "Articulo REP", "GrpArticulo", "G-REP")
        Assert.Equal("1", Servicio.Valor("CreateUpdateArticulosKLKPOS", "DatosArticulo", Articulo))
        ' One unit of stock is recorded for A-REP, which the availability report reads.
        Servicio.Valor("CreateUpdateExistencia", "CodArticulo", "A-REP", "CodigoAlmacen", "AL-REP", "Existencia", 1D, "FechaCreacion", Hoy, "FechaModificacion", Hoy)

        ' Three finished sales of 232 give 696; the held fourth invoice adds nothing to either
        ' dashboard.
        Assert.Equal({Antes(0) + 696D, Antes(1) + 696D}, Ventas())
        ' Single also asserts that the daily report gives exactly one row for the register.
        Dim DiariaCaja As DataRow = Servicio.Tablas("GetVentasDiarias", "FechaInicio", Hoy, "FechaFin", Hoy).Tables(0).Select("CodCaja = '" & Otra & "'").Single()
        ' Otra shows 1 invoice of 232, because its held invoice is not counted.
        Assert.Equal({1D, 232D}, {CDec(DiariaCaja("Facturas")), CDec(DiariaCaja("Total"))})
        Dim Diaria As DataRow = Servicio.Tablas("GetVentasDiariasSucursal", "FechaInicio", Hoy, "FechaFinal", Hoy).Tables(0).Select("IDSucursal = '" & Sucursal & "'").Single()
        ' The branch row counts only Caja's 2 invoices, 2 × 232 = 464, even though Otra also sold
        ' that day.
        Assert.Equal({2D, 464D}, {CDec(Diaria("Facturas")), CDec(Diaria("TotalBs"))})
        Assert.Equal(232D, CDec(Servicio.Tablas("GetTotalBolivaresPorCaja", "CodigoCaja", Otra, "FechaInicial", Hoy, "FechaFinal", Hoy).Tables(0).Rows(0)(0)))
        Dim PorCaja As DataRow = Servicio.Tablas("GetTotalVentasGlobalesOMPorSucursal", "fechaInicio", Hoy, "fechafinal", Hoy, "IdSucursal", Sucursal).Tables(0).Rows.Cast(Of DataRow).Single()
        ' 11.6 is 2 × 5.8 USD. Invariant culture keeps "." as the separator whatever the machine's
        ' locale.
        Assert.Equal({Caja, "11.6"}, {CStr(PorCaja("CodCaja")), CDec(PorCaja("TotalOM")).ToString("0.0", Globalization.CultureInfo.InvariantCulture)})
        Dim Cantidad = Function(Datos As DataSet) Datos.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CodArticulo")) & " " & CDec(r("Cantidad")).ToString("0")).ToArray()
        ' The top sale for the branch is A-REP with the 4 units from Caja's two sales. Otra's
        ' units belong to another branch.
        Assert.Equal({"A-REP 4"}, Cantidad(Servicio.Tablas("GetTopVentas", "FechaInicio", Hoy, "FechaFin", Hoy, "IdSucursal", Sucursal, "Rango", "1", "Orden", "DESC")))
        Assert.Equal({"A-REP 4"}, Cantidad(Servicio.Tablas("GetAllInterfazInventarioPorGrupo", "FechaInicio", Hoy, "FechaFinal", Hoy, "IdSucursal", Sucursal, "IdGrupo", "G-REP", "Rango", 5)))
        ' This method takes the item code through its Rango parameter.
        Assert.Equal("Articulo REP", Servicio.Tablas("GetUnidadesDisponiblesPorSucursal", "Rango", "A-REP").Tables(0).Rows(0)("NomArticulo"))
        Dim Inicio = Function(HoraFinal As String) CInt(Servicio.Tablas("GetAllInterfazInicioPorSucursal", "FechaInicio", Hoy, "FechaFinal", Hoy, "ComentarioUSD", "", "IDSucursal", Sucursal, "HoraInicio", "00:00", "HoraFinal", HoraFinal).Tables(0).Rows(0)("CantidadFacturas"))
        ' Up to 23:59:59 the window covers the whole day and finds both invoices. With 00:00 as
        ' the end, the window is empty and the count is 0.
        Assert.Equal({2, 0}, {Inicio("23:59:59"), Inicio("00:00")})

        Dim Generales As DataTable = Servicio.Tablas("ConsultarVentasGeneralesSucursales", "FechaDesde", Hoy, "FechaHasta", Hoy, "CodigoCaja", "", "IDSucursal", Sucursal).Tables(0)
        ' Only Caja appears, with its 2 invoices; Otra is outside the branch.
        Assert.Equal({Caja & " 2"}, Generales.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CodCaja")) & " " & CStr(r("Facturas"))).ToArray())
        ' One payment header per paid invoice of Caja gives 2.
        Assert.Equal(2, Servicio.Tablas("ConsultarPagosFormaPagoSucursal", "CodCaja", "", "FechaDesde", Hoy, "FechaHasta", Hoy, "Idsucursal", Sucursal).Tables("Encabezado").Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaFacturaACreditoQuedaPorCobrarHastaQueSeAbone()
        Dim Caja As String = Nuevo("R"), Rif As String = "J-" & Caja
        Vender(Caja & "-1", Caja, Rif, Credito:=True)
        Vender(Caja & "-2", Caja, Rif)
        ' Both ends of the range are the same day, so each call checks a single date.
        Dim Pendientes = Function(Metodo As String, Desde As Date) Servicio.Tablas(Metodo, "CodCaja", Caja, "FechaDesde", Desde, "FechaHasta", Desde).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NumFactura"))).ToArray()
        ' Only the credit sale is pending; the paid "-2" is not listed. On the next day the list
        ' is empty.
        Assert.Equal({Caja & "-1"}, Pendientes("GetListadoFacturasCreditoPorCobrarCajaFechaEspec", Hoy))
        Assert.Empty(Pendientes("GetListadoFacturasCreditoPorCobrarCajaFechaEspec", Hoy.AddDays(1)))
        Dim Credito As DataRow = Servicio.Tablas("GetListadoFacturasCreditoCabecera", "CodCaja", Caja, "FechaInicio", Hoy, "FechaFin", Hoy, "Moneda", "USD", "Cliente", "", "Vendedor", "").Tables(0).Rows.Cast(Of DataRow).Single()
        ' The credit invoice's 232 Bs at 40 Bs/USD is 5.8 USD.
        Assert.Equal(5.8D, Math.Round(CDec(Credito("Total")), 2))
        Dim Todas = Function(Desde As Date) Servicio.Tablas("GetListadoFacturasCreditoTodasNew", "FechaInicio", Desde, "FechaFin", Desde).Tables(0).Select("CodCaja = '" & Caja & "'").Length
        ' The invoice is listed for today and not for yesterday, so the date range is applied.
        Assert.Equal({1, 0}, {Todas(Hoy), Todas(Hoy.AddDays(-1))})
        ' NAF is sent the register's own invoices of the range.
        Dim PorEnviar = Function(Dia As Date) Servicio.Tablas("GetListadoFacturasPorEnviarORACLE", "Caja", Caja, "FechaInicio", Dia, "FechaFin", Dia).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NumFactura"))).OrderBy(Function(n) n).ToArray()
        Assert.Equal({Caja & "-1", Caja & "-2"}, PorEnviar(Hoy))
        Assert.Empty(PorEnviar(Hoy.AddDays(-1)))
    End Sub

    <Fact>
    Public Sub ElLibroDeVentasPorParametrosSoloLlevaLasCajasMarcadas()
        Dim Marcada As String = Nuevo("R"), Otra As String = Marcada & "X"
        Vender(Marcada & "-1", Marcada, "J-" & Marcada)
        Vender(Otra & "-1", Otra, "J-" & Otra)
        ' The DataTable has one Boolean column per register, named by its code. Today's row marks
        ' only Marcada.
        Dim Cuadro As New DataTable("Cajas")
        Cuadro.Columns.AddRange({New DataColumn("Fecha", GetType(Date)), New DataColumn(Marcada, GetType(Boolean)), New DataColumn(Otra, GetType(Boolean))})
        Cuadro.Rows.Add(Hoy, True, False)
        ' The table is sent as a raw SOAP body holding its XML schema followed by a DiffGram of
        ' its rows, built by hand rather than through Servicio.
        Dim Esquema As New IO.StringWriter, Filas As New IO.StringWriter, Ns As XNamespace = Servicio.Espacio, Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Cuadro.WriteXmlSchema(Esquema)
        Cuadro.WriteXml(Filas, XmlWriteMode.DiffGram)
        Using Cliente As New Net.Http.HttpClient()
            Dim Pedido As New Net.Http.StringContent(New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Ns + "CreateOrUpdateParametrizacionCajaLibrodeVentas",
                New XElement(Ns + "DatosCajasLibro", XElement.Parse(Esquema.ToString()), XElement.Parse(Filas.ToString()))))).ToString(), Text.Encoding.UTF8, "text/xml")
            ' The SOAPAction header is the service namespace plus the method name, in double
            ' quotes.
            Pedido.Headers.Add("SOAPAction", """" & Servicio.Espacio & "CreateOrUpdateParametrizacionCajaLibrodeVentas""")
            ' A successful save is recognised by an element whose text is 0 in the response.
            Assert.Contains(">0<", Cliente.PostAsync(Servicio.Direccion, Pedido).Result.Content.ReadAsStringAsync().Result)
        End Using
        ' Otra's code is Marcada followed by "X", so StartsWith matches both registers. The 2 rows
        ' are the stored settings for both columns.
        Assert.Equal(2, Servicio.Tablas("GetParametrizacionCajaLibrodeVentas", "FechaInicio", Hoy, "FechaFin", Hoy).Tables(0).Rows.Cast(Of DataRow).Count(Function(r) CStr(r("CodCaja")).StartsWith(Marcada)))
        Dim Cajas = Function(Metodo As String) Servicio.Tablas(Metodo, "FechaInicio", Hoy, "FechaFin", Hoy).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CodCaja"))).Where(Function(c) c.StartsWith(Marcada)).ToArray()
        ' The plain sales book lists both registers, whatever their settings.
        Assert.Equal({Marcada, Otra}, Cajas("GetLibrodeVentas"))
        ' The book by settings keeps only the register marked True for today.
        Assert.Equal({Marcada}, Cajas("GetLibrodeVentasGeneralByParametros"))
    End Sub

End Class
