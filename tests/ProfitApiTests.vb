''' <summary>
''' Profit integration through its REST API (job #38) through the started service: masters read from
''' Profit's API are copied into the POS catalog, POS documents are posted to it and a bad one is refused.
''' Profit's own data is put in its catalog (PROFIT) of the SQL stand-in, as only Profit writes it.
''' </summary>
<Collection("Servicio")>
Public Class ProfitApiTests

    Private ReadOnly K As String = "P8" & Guid.NewGuid().ToString("N").Substring(0, 6)

    Private Shared Sub Profit(Sql As String)
        Using Cn As New SqlClient.SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=PROFIT;User ID=wspos;Password=wspos")
            Cn.Open()
            For Each s As String In Sql.Split(";"c)
                Call New SqlClient.SqlCommand(s, Cn).ExecuteNonQuery()
            Next
        End Using
    End Sub

    Private Shared Function Texto(Metodo As String, ParamArray Argumentos() As Object) As String
        Return Servicio.Llamar(Metodo, Argumentos).Value
    End Function

    ''' <summary>The JSON array a Get method answers, as the one-table DataSet its Sincronizar method takes.</summary>
    Private Shared Function Tabla(Metodo As String, ParamArray Argumentos() As Object) As DataSet
        Dim Json As String = Texto(Metodo, Argumentos)
        Dim Raiz As XElement = XElement.Load(Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(Text.Encoding.UTF8.GetBytes(Json), Xml.XmlDictionaryReaderQuotas.Max))
        Dim Datos As New DataSet, T As DataTable = Datos.Tables.Add()
        For Each Item As XElement In Raiz.Elements()
            Dim Fila As DataRow = T.NewRow()
            For Each Campo As XElement In Item.Elements()
                Dim Tipo As String = CStr(Campo.Attribute("type"))
                If Not T.Columns.Contains(Campo.Name.LocalName) Then T.Columns.Add(Campo.Name.LocalName, If(Tipo = "number", GetType(Decimal), If(Tipo = "boolean", GetType(Boolean), GetType(String))))
                If Tipo <> "null" Then Fila(Campo.Name.LocalName) = If(Tipo = "number", CDec(Val(Campo.Value)), If(Tipo = "boolean", CObj(CBool(Campo.Value)), Campo.Value))
            Next
            T.Rows.Add(Fila)
        Next
        Return Datos
    End Function

    <Fact>
    Public Sub Job38_ArticulosPreciosExistenciaYSerialesDeProfitPasanAlPOS()
        Profit($"INSERT INTO saImpuesto (tipo_imp, porc_vent) VALUES ('{K}', 16); INSERT INTO saLineaArticulo (co_lin, lin_des) VALUES ('{K}', 'Linea');
            INSERT INTO saArticulo (co_art, art_des, co_lin, tipo, tipo_iva, uni_venta, equivalencia, maneja_serial, codigoBarra_Ref, codigoBarra_Mod) VALUES ('{K}A', 'Articulo', '{K}', 'V', '{K}', 'UND', 1, 1, NULL, '{K}B');
            INSERT INTO saArtPrecio (co_art, co_precio, co_alma, monto, incluye_imp) VALUES ('{K}A', '{K}', '{K}W', 116, 1); INSERT INTO saStockAlmacen (co_alma, co_art, stock) VALUES ('{K}W', '{K}A', 5);
            INSERT INTO saSerial (serial, co_art, co_alma) VALUES ('{K}S', '{K}A', '{K}W')")
        Assert.Equal("SUCCESSFULL", Texto("ProfitSincronizarArticulos", "Datos", Tabla("ProfitGetArticulosAll"), "CodigoAlmacen", K & "W", "CodListaPrecio", K))
        Dim Precios As DataSet = Tabla("ProfitGetPreciosByCodListaPrecio", "CodListaPrecio", K, "CodAlmacen", K & "W")
        Assert.Equal(116D, Precios.Tables(0).Rows(0)("monto"))
        Assert.Equal("SUCCESSFULL", Texto("ProfitSincronizarPreciosTodos", "Datos", Precios, "CodListaPrecio", K, "TasaUSD", 40D))
        Assert.Equal("SUCCESSFULL", Texto("ProfitSincronizarExistencias", "Datos", Tabla("ProfitGetExistenciaByAlmacen", "CodAlmacen", K & "W")))
        Assert.Equal("SUCCESSFULL", Texto("ProfitSincronizarSeriales", "Datos", Tabla("ProfitGetSerialesByAlmacen", "CodigoAlmacen", K & "W")))
        Dim Total As DataSet = Servicio.ComoDataSet(Servicio.Llamar("GetExistenciaTotalPOS"))
        Assert.Equal(5D, CDec(Total.Tables(0).Select($"CodArticulo = '{K}A'").Single()("Existencia")))
        Assert.Equal("SUCCESSFULL", Texto("SincronizarExistenciaConsolidado", "Datos", Total, "CodigoSucursal", K, "Sucursal", "Sucursal"))
    End Sub

    <Fact>
    Public Sub BancosTarjetasVendedoresYOtrosMaestrosDeProfitPasanAlPOS()
        Profit($"INSERT INTO saBanco (co_ban, des_ban) VALUES ('{K}', 'Banco'); INSERT INTO saCuentaBancaria (cod_cta, co_ban, co_mone) VALUES ('{K}C', '{K}', 'BS');
            INSERT INTO saTarjetaCredito (co_tar, des_tar) VALUES ('{K}', 'Tarjeta'); INSERT INTO saVendedor (co_ven, ven_des, inactivo, comisionv) VALUES ('{K}', 'Vendedor', 0, 5);
            INSERT INTO saAlmacen (co_alma, des_alma) VALUES ('{K}', 'Almacen'); INSERT INTO saMoneda (co_mone, mone_des) VALUES ('{K}', 'Moneda');
            INSERT INTO saCuentaIngEgr (co_cta_ingr_egr, descrip) VALUES ('{K}', 'Cuenta'); INSERT INTO saTipoPrecio (co_precio, des_precio) VALUES ('{K}', 'Lista');
            INSERT INTO saImpuesto (tipo_imp, porc_vent) VALUES ('{K}', 8); INSERT INTO saTasa (co_mone, fecha, tasa_v) VALUES ('{K}', '2020-01-01', 30); INSERT INTO saTasa (co_mone, fecha, tasa_v) VALUES ('{K}', '2021-01-01', 40.5)")
        For Each Par As String() In {({"ProfitGetBancos", "ProfitSincronizarBancos"}), ({"ProfitGetCuentasBancos", "ProfitSincronizarCuentasBancos"}),
                                     ({"ProfitGetTarjetas", "ProfitSincronizarTarjetas"}), ({"ProfitGetVendedores", "ProfitSincronizarVendedor"}),
                                     ({"ProfitGetAlmacenes", "ProfitSincronizarAlmacen"}), ({"ProfitGetMonedas", "ProfitSincronizarMonedas"}),
                                     ({"ProfitGetPlanDeCuentas", "ProfitSincronizarPlanDeCuentas"}), ({"ProfitGetListasPrecios", "ProfitSincronizarListaPrecios"}),
                                     ({"ProfitGetImpuestos", "ProfitSincronizarImpuestos"})}
            Assert.Equal("SUCCESSFULL", Texto(Par(1), "Datos", Tabla(Par(0))))
        Next
        Assert.Single(Servicio.ComoDataSet(Servicio.Llamar("GetCuentaBancoAll")).Tables(0).Select($"CodigoBanco = '{K}C' AND NombreBanco = 'Banco'"))
        Assert.Single(Servicio.ComoDataSet(Servicio.Llamar("GetTarjetaAll")).Tables(0).Select($"CodigoTarjeta = '{K}'"))
        Assert.Contains("""tasa_v"":40.5", Texto("ProfitGetTasa", "CodigoMoneda", K))
    End Sub

    <Fact>
    Public Sub DocumentosDelPOSSeIntegranAProfitYLosQueNoPuedeTomarSeRechazan()
        Profit($"INSERT INTO saArticulo (co_art, art_des, co_lin, tipo, tipo_iva, uni_venta, equivalencia, maneja_serial, codigoBarra_Ref, codigoBarra_Mod) VALUES ('{K}A', 'Articulo', '', 'V', '', 'UND', 1, 0, NULL, NULL)")
        Assert.Contains("""OK""", Texto("ProfitIntegrarCliente", "jsonCliente", $"{{""co_cli"":""{K}"",""cli_des"":""Cliente"",""rif"":""J1""}}"))
        Dim Factura As String = $"{{""doc_num"":""{K}"",""co_cli"":""{K}"",""renglones"":[{{""co_art"":""{K}A"",""total_art"":1}}]}}"
        Assert.Contains("""OK""", Texto("ProfitIntegrarFactura", "jsonFactura", Factura))
        Assert.Contains("""OK""", Texto("ProfitIntegrarCobro", "jsonCobro", $"{{""cob_num"":""{K}"",""co_cli"":""{K}""}}"))
        Assert.Contains("""OK""", Texto("ProfitIntegrarNotaCredito", "jsonNC", $"{{""doc_num"":""{K}"",""co_cli"":""{K}""}}"))
        Assert.Contains("""OK""", Texto("ProfitIntegrarDespacho", "jsonDespacho", Factura))
        ' Refused: the same invoice again, an unknown customer, an unknown article.
        Assert.Contains("ya existe", Texto("ProfitIntegrarFactura", "jsonFactura", Factura))
        Assert.Contains("no existe", Texto("ProfitIntegrarFactura", "jsonFactura", Factura.Replace($"""co_cli"":""{K}""", """co_cli"":""X""").Replace($"""doc_num"":""{K}""", """doc_num"":""X""")))
        Assert.Contains("no existe", Texto("ProfitIntegrarCobro", "jsonCobro", $"{{""cob_num"":""{K}B"",""co_cli"":""{K}"",""lineas"":[{{""co_art"":""nada""}}]}}"))
    End Sub

End Class
