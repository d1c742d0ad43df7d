''' <summary>
''' Profit integration through its REST API (job #38) through the started service: masters read from
''' Profit's API are copied into the POS catalog, POS documents are posted to it and a bad one is refused.
''' Profit's own data is put in its catalog (PROFIT) of the SQL stand-in, as only Profit writes it.
''' </summary>
<Collection("Servicio")>
Public Class ProfitApiTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test seeds under its own key. The key is
    ''' "P8" plus six hex digits of a new GUID, which keeps codes apart across runs on one catalog.
    ''' </summary>
    Private ReadOnly K As String = "P8" & Guid.NewGuid().ToString("N").Substring(0, 6)

    ''' <summary>The JSON array a Get method answers, as the one-table DataSet its Sincronizar method takes.</summary>
    Private Shared Function Tabla(Metodo As String, ParamArray Argumentos() As Object) As DataSet
        ' For these Get methods the answer text is a JSON array of objects.
        Dim Json As String = Servicio.Valor(Metodo, Argumentos)
        ' The JSON reader turns the array into a root element with one child per object. Each
        ' property becomes an element named after it, carrying a type attribute such as "number",
        ' "boolean" or "null".
        Dim Raiz As XElement = XElement.Load(Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(Text.Encoding.UTF8.GetBytes(Json), Xml.XmlDictionaryReaderQuotas.Max))
        Dim Datos As New DataSet, T As DataTable = Datos.Tables.Add()
        For Each Item As XElement In Raiz.Elements()
            Dim Fila As DataRow = T.NewRow()
            For Each Campo As XElement In Item.Elements()
                Dim Tipo As String = CStr(Campo.Attribute("type"))
                ' The first item that carries a field fixes that column's type for all later rows.
                ' A number gives Decimal, a boolean gives Boolean, and anything else, null
                ' included, gives String.
                If Not T.Columns.Contains(Campo.Name.LocalName) Then T.Columns.Add(Campo.Name.LocalName, If(Tipo = "number", GetType(Decimal), If(Tipo = "boolean", GetType(Boolean), GetType(String))))
                ' Null fields are never assigned, so their cells stay DBNull. Val reads a dot as
                ' the decimal point whatever the culture, so "40.5" becomes 40.5D.
                If Tipo <> "null" Then Fila(Campo.Name.LocalName) = If(Tipo = "number", CDec(Val(Campo.Value)), If(Tipo = "boolean", CObj(CBool(Campo.Value)), Campo.Value))
            Next
            T.Rows.Add(Fila)
        Next
        Return Datos
    End Function

    <Fact>
    Public Sub Job38_ArticulosPreciosExistenciaYSerialesDeProfitPasanAlPOS()
        ' Seeds article K & "A" with serial handling on, a tax-included price of 116 in list K for
        ' warehouse K & "W", a stock of 5 there and serial K & "S". @p0 to @p4 bind to the
        ' trailing arguments in order.
        Servicio.EnCatalogo("PROFIT", "INSERT INTO saImpuesto (tipo_imp, porc_vent) VALUES (@p0, 16); INSERT INTO saLineaArticulo (co_lin, lin_des) VALUES (@p0, 'Linea');
            INSERT INTO saArticulo (co_art, art_des, co_lin, tipo, tipo_iva, uni_venta, equivalencia, maneja_serial, codigoBarra_Ref, codigoBarra_Mod) VALUES (@p1, 'Articulo', @p0, 'V', @p0, 'UND', 1, 1, NULL, @p2);
            INSERT INTO saArtPrecio (co_art, co_precio, co_alma, monto, incluye_imp) VALUES (@p1, @p0, @p3, 116, 1); INSERT INTO saStockAlmacen (co_alma, co_art, stock) VALUES (@p3, @p1, 5);
            INSERT INTO saSerial (serial, co_art, co_alma) VALUES (@p4, @p1, @p3)", K, K & "A", K & "B", K & "W", K & "S")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarArticulos", "Datos", Tabla("ProfitGetArticulosAll"), "CodigoAlmacen", K & "W", "CodListaPrecio", K))
        Dim Precios As DataSet = Tabla("ProfitGetPreciosByCodListaPrecio", "CodListaPrecio", K, "CodAlmacen", K & "W")
        ' Row 0 is taken because list K and warehouse K & "W" exist only for this test.
        Assert.Equal(116D, Precios.Tables(0).Rows(0)("monto"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarPreciosTodos", "Datos", Precios, "CodListaPrecio", K, "TasaUSD", 40D))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarExistencias", "Datos", Tabla("ProfitGetExistenciaByAlmacen", "CodAlmacen", K & "W")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarSeriales", "Datos", Tabla("ProfitGetSerialesByAlmacen", "CodigoAlmacen", K & "W")))
        Dim Total As DataSet = Servicio.Tablas("GetExistenciaTotalPOS")
        ' Single fails on no row or on duplicates, so exactly one POS total of 5, the seeded
        ' stock, must exist for K & "A".
        Assert.Equal(5D, CDec(Total.Tables(0).Select($"CodArticulo = '{K}A'").Single()("Existencia")))
        ' The POS total just read is sent back as the consolidated stock of branch K.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SincronizarExistenciaConsolidado", "Datos", Total, "CodigoSucursal", K, "Sucursal", "Sucursal"))
    End Sub

    <Fact>
    Public Sub BancosTarjetasVendedoresYOtrosMaestrosDeProfitPasanAlPOS()
        ' Currency K gets two rates, 30 on the earlier date and 40.5 on the later one, so the rate
        ' query has to choose by date.
        Servicio.EnCatalogo("PROFIT", "INSERT INTO saBanco (co_ban, des_ban) VALUES (@p0, 'Banco'); INSERT INTO saCuentaBancaria (cod_cta, co_ban, co_mone) VALUES (@p1, @p0, 'BS');
            INSERT INTO saTarjetaCredito (co_tar, des_tar) VALUES (@p0, 'Tarjeta'); INSERT INTO saVendedor (co_ven, ven_des, inactivo, comisionv) VALUES (@p0, 'Vendedor', 0, 5);
            INSERT INTO saAlmacen (co_alma, des_alma) VALUES (@p0, 'Almacen'); INSERT INTO saMoneda (co_mone, mone_des) VALUES (@p0, 'Moneda');
            INSERT INTO saCuentaIngEgr (co_cta_ingr_egr, descrip) VALUES (@p0, 'Cuenta'); INSERT INTO saTipoPrecio (co_precio, des_precio) VALUES (@p0, 'Lista');
            INSERT INTO saImpuesto (tipo_imp, porc_vent) VALUES (@p0, 8); INSERT INTO saTasa (co_mone, fecha, tasa_v) VALUES (@p0, '2020-01-01', 30); INSERT INTO saTasa (co_mone, fecha, tasa_v) VALUES (@p0, '2021-01-01', 40.5)", K, K & "C")
        ' Each pair is a Get method and the Sincronizar method that is fed its answer through
        ' Tabla.
        For Each Par As String() In {({"ProfitGetBancos", "ProfitSincronizarBancos"}), ({"ProfitGetCuentasBancos", "ProfitSincronizarCuentasBancos"}),
                                     ({"ProfitGetTarjetas", "ProfitSincronizarTarjetas"}), ({"ProfitGetVendedores", "ProfitSincronizarVendedor"}),
                                     ({"ProfitGetAlmacenes", "ProfitSincronizarAlmacen"}), ({"ProfitGetMonedas", "ProfitSincronizarMonedas"}),
                                     ({"ProfitGetPlanDeCuentas", "ProfitSincronizarPlanDeCuentas"}), ({"ProfitGetListasPrecios", "ProfitSincronizarListaPrecios"}),
                                     ({"ProfitGetImpuestos", "ProfitSincronizarImpuestos"}), ({"ProfitGetListasImpuestos", "ProfitSincronizarListaImpuestos"})}
            Assert.Equal("SUCCESSFULL", Servicio.Valor(Par(1), "Datos", Tabla(Par(0))))
        Next
        ' Account K & "C" must show the name of bank K, so the sync joins each account to its
        ' bank.
        Assert.Single(Servicio.Tablas("GetCuentaBancoAll").Tables(0).Select($"CodigoBanco = '{K}C' AND NombreBanco = 'Banco'"))
        Assert.Single(Servicio.Tablas("GetTarjetaAll").Tables(0).Select($"CodigoTarjeta = '{K}'"))
        Assert.Single(Servicio.Tablas("GetListasDePrecioSAPB1").Tables(0).Select($"CodigoListaPrecio = '{K}' AND NombreListaPrecio = 'Lista'"))
        ' Only the later rate, 40.5, is expected, and it is matched in the raw JSON text.
        Assert.Contains("""tasa_v"":40.5", Servicio.Valor("ProfitGetTasa", "CodigoMoneda", K))
    End Sub

    <Fact>
    Public Sub DocumentosDelPOSSeIntegranAProfitYLosQueNoPuedeTomarSeRechazan()
        Servicio.EnCatalogo("PROFIT", "INSERT INTO saArticulo (co_art, art_des, co_lin, tipo, tipo_iva, uni_venta, equivalencia, maneja_serial, codigoBarra_Ref, codigoBarra_Mod) VALUES (@p0, 'Articulo', '', 'V', '', 'UND', 1, 0, NULL, NULL)", K & "A")
        ' Success is the quoted JSON string "OK" inside the answer.
        Assert.Contains("""OK""", Servicio.Valor("ProfitIntegrarCliente", "jsonCliente", $"{{""co_cli"":""{K}"",""cli_des"":""Cliente"",""rif"":""J1""}}"))
        Dim Factura As String = $"{{""doc_num"":""{K}"",""co_cli"":""{K}"",""renglones"":[{{""co_art"":""{K}A"",""total_art"":1}}]}}"
        Assert.Contains("""OK""", Servicio.Valor("ProfitIntegrarFactura", "jsonFactura", Factura))
        Assert.Contains("""OK""", Servicio.Valor("ProfitIntegrarCobro", "jsonCobro", $"{{""cob_num"":""{K}"",""co_cli"":""{K}""}}"))
        Assert.Contains("""OK""", Servicio.Valor("ProfitIntegrarNotaCredito", "jsonNC", $"{{""doc_num"":""{K}"",""co_cli"":""{K}""}}"))
        Assert.Contains("""OK""", Servicio.Valor("ProfitIntegrarDespacho", "jsonDespacho", Factura))
        ' Refused: the same invoice again, an unknown customer, an unknown article.
        Assert.Contains("ya existe", Servicio.Valor("ProfitIntegrarFactura", "jsonFactura", Factura))
        ' Both doc_num and co_cli become "X", so the number is new and only the unknown customer
        ' is left to cause the refusal.
        Assert.Contains("no existe", Servicio.Valor("ProfitIntegrarFactura", "jsonFactura", Factura.Replace($"""co_cli"":""{K}""", """co_cli"":""X""").Replace($"""doc_num"":""{K}""", """doc_num"":""X""")))
        ' Collection number K & "B" is new, so the refusal must come from article "nada", which no
        ' test seeds.
        Assert.Contains("no existe", Servicio.Valor("ProfitIntegrarCobro", "jsonCobro", $"{{""cob_num"":""{K}B"",""co_cli"":""{K}"",""lineas"":[{{""co_art"":""nada""}}]}}"))
    End Sub

End Class
