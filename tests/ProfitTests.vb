''' <summary>
''' Profit Plus 2K8 through its database: what only Profit writes goes into the PROFIT catalog
''' directly; the service reads it, copies it into the POS and writes its own documents back.
''' </summary>
<Collection("Servicio")>
Public Class ProfitTests

    ''' <summary>
    ''' The seed is whole seconds (ticks \ 10,000,000), kept to eight digits and multiplied by ten.
    ''' For example, seconds ending in 45678901 give 456789010, which is below Integer's limit. A
    ''' run one second later starts ten higher, so runs that draw fewer than ten numbers (this class
    ''' draws four) reuse none.
    ''' </summary>
    Private Shared Numero As Integer = CInt(Date.Now.Ticks \ 10000000 Mod 100000000) * 10

    ''' <summary>A document number no earlier run has used.</summary>
    Private Shared Function Nuevo() As Integer
        ' The counter is shared by the whole class. The purchase test reads it back afterwards, so
        ' no other draw may come between its own two.
        Numero += 1
        Return Numero
    End Function

    ''' <summary>A table added to Datos with the named columns (typed from the first row) and the rows given.</summary>
    Private Shared Function Tabla(Datos As DataSet, Columnas As String, ParamArray Filas As Object()()) As DataSet
        ' Column types come from the first row, so Filas needs at least one row and that row must
        ' hold no Nothing. Columnas is split on single spaces and must name one column per value,
        ' in order.
        Dim T As DataTable = Datos.Tables.Add()
        Dim Nombres() As String = Columnas.Split(" "c)
        For i As Integer = 0 To Nombres.Length - 1
            T.Columns.Add(Nombres(i), Filas(0)(i).GetType())
        Next
        For Each Fila As Object() In Filas
            T.Rows.Add(Fila)
        Next
        ' Returns the DataSet rather than the table, so a call can start from New DataSet.
        Return Datos
    End Function

    ''' <summary>Settings with a branch and warehouse P7A among the POS's own warehouses.</summary>
    Private Shared Sub Ajustes()
        ' Table 0 holds the settings row and table 1 the POS's own warehouses.
        Dim Datos As DataSet = Servicio.Tablas("GetParametrizacionSelectAll")
        ' Writes nothing when settings exist and already list P7A, so every test can call this.
        If Datos.Tables(0).Rows.Count > 0 AndAlso Datos.Tables(1).Select("CodigoAlmacen = 'P7A'").Length > 0 Then Return
        ' A settings row with TasaDolar 10 is added only when none exists; an existing row keeps
        ' its values.
        If Datos.Tables(0).Rows.Count = 0 Then Servicio.Fila(Datos.Tables(0), "TasaDolar", 10)
        Servicio.Fila(Datos.Tables(1), "CodigoAlmacen", "P7A")
        ' The whole DataSet is written back, so warehouses already listed stay.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateParametrizaciones", "Usuario", "T", "DatosParametrizacion", Datos))
    End Sub

    <Fact>
    Public Sub LosMaestrosDeProfitPasanAlPos()
        ' Each master is inserted only when its code is missing, so reruns leave one row and the
        ' later Single checks hold.
        Servicio.EnCatalogo("PROFIT", "INSERT INTO banco (co_ban, des_ban) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM banco WHERE co_ban = @p0)", "P7B", "Banco P7")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO caja (cod_caja, descrip, moneda, saldo) SELECT @p0, @p1, @p2, 0 WHERE NOT EXISTS (SELECT 1 FROM caja WHERE cod_caja = @p0)", "P7C", "Caja P7", "BS")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO tarjeta (co_tar, des_tar) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM tarjeta WHERE co_tar = @p0)", "P7T", "Visa P7")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO cuenta_bancaria (cod_cta, num_cta, co_banco, moneda, saldo) SELECT @p0, @p1, @p2, @p3, 0 WHERE NOT EXISTS (SELECT 1 FROM cuenta_bancaria WHERE cod_cta = @p0)", "P7CTA", "0102000011112222", "P7B", "BS")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO moneda (co_mone, mone_des) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM moneda WHERE co_mone = @p0)", "P7M", "Moneda P7")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO impuesto (tipo, descripcio, porc_vent) SELECT @p0, @p1, @p2 WHERE NOT EXISTS (SELECT 1 FROM impuesto WHERE tipo = @p0)", "P7", "IVA P7", 16)
        ' The article is deleted and inserted anew, so its values, including a modification date
        ' of today, are this run's.
        Servicio.EnCatalogo("PROFIT", "DELETE FROM articulo WHERE co_art = @p0", "P7-ART")
        ' Sales unit UND has factor 1 and second unit CAJ has equi_uni2 = 12. The tax type is P7,
        ' which has 16% in impuesto, and prec_vta1 is 11.6; these feed the unit, tax and price
        ' checks below.
        Servicio.EnCatalogo("PROFIT", "INSERT INTO articulo (co_art, art_des, co_lin, lin_des, co_subl, subl_des, co_cat, cat_des, ref, tipo, tipo_imp, manj_ser, uni_venta, suni_venta, tuni_venta, des_uni1, des_uni2, des_uni3, equi_uni1, equi_uni2, equi_uni3, ult_cos_un, ult_cos_om, cos_pro_un, cos_pro_om, prec_vta1, prec_vta2, prec_vta3, prec_vta4, prec_vta5, fe_us_mo) " &
                 "VALUES (@p0, 'Harina P7', 'L1', 'Viveres', 'S1', 'Harinas', 'C1', 'Basicos', '', 'V', 'P7', 0, 'UND', 'CAJ', '', 'Unidad', 'Caja', '', 1, 12, 0, 5, 0.5, 4, 0.4, 11.6, 23.2, 0, 0, 0, @p1)", "P7-ART", Date.Today)
        Servicio.EnCatalogo("PROFIT", "DELETE FROM existencia WHERE co_art = @p0", "P7-ART")
        Servicio.EnCatalogo("PROFIT", "INSERT INTO existencia (co_art, co_alma, stock_act) VALUES (@p0, 'P7A', 8)", "P7-ART")

        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarBancos2K8", "Datos", Servicio.Tablas("ProfitGetBancos2K8")))
        Assert.Single(Servicio.Tablas("GetBancoIntAll").Tables(0).Select("CodigoBanco = 'P7B' AND NombreBanco = 'Banco P7'"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarCajas2K8", "Datos", Servicio.Tablas("ProfitGetCajas2K8")))
        Assert.Single(Servicio.Tablas("GetCajasERP").Tables(0).Select("CodCaja = 'P7C' AND Moneda = 'BS'"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarTarjetas2K8", "Datos", Servicio.Tablas("ProfitGetTarjetas2K8")))
        Assert.Single(Servicio.Tablas("GetTarjetaAll").Tables(0).Select("CodigoTarjeta = 'P7T'"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarCuentasBancos2K8", "Datos", Servicio.Tablas("ProfitGetCuentasBancos2K8")))
        ' The account's POS name is the bank name plus the last six digits of num_cta
        ' "0102000011112222", giving "Banco P7 (112222)".
        Assert.Single(Servicio.Tablas("GetCuentaBancoAll").Tables(0).Select("CodigoBanco = 'P7CTA' AND NombreBanco = 'Banco P7 (112222)'"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarMonedas2K8", "Datos", Servicio.Tablas("ProfitGetMonedas2K8")))
        Assert.Single(Servicio.Tablas("GetMonedasSAPB1All").Tables(0).Select("CodigoMoneda = 'P7M'"))

        Dim Articulos As DataSet = Servicio.Tablas("ProfitGetArticulosAll2K8Transaccional", "DiasAnteriores", -1)
        ' porc_vent 16 shows that the article row carries the rate of its tax type P7.
        Assert.Equal(16D, CDec(Articulos.Tables(0).Select("co_art = 'P7-ART'")(0)("porc_vent")))
        ' Clears a unit group left by an earlier run so the sync below builds it again; its answer
        ' is not checked.
        Servicio.Valor("DeleteGrupoUndMedida", "CodGrpUndMed", "P7-ART")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarArticulos2K8", "Datos", Articulos, "CodigoAlmacen", "P7A", "CodListaPrecio", "01"))
        ' The CAJ unit becomes P7-ART-CAJ, the article code plus the unit code, with factor 12
        ' from equi_uni2.
        Assert.Equal(12D, CDec(Servicio.Tablas("GetUnidadesMedidaByGrupoUM", "CodGrpUM", "P7-ART").Tables(0).Select("Id_UndMd = 'P7-ART-CAJ'")(0)("FactorUndMd")))
        ' Runs twice because the second pass over the same articles must also succeed. The Single
        ' check after it shows no second P7-ART-CAJ was added.
        For Each Vez As Integer In {1, 2}
            Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarUnidadesConsolidado", "Datos", Articulos))
        Next
        Assert.Single(Servicio.Tablas("GetGrupoUndMedidaMaestroByCodigo", "CodGrpUM", "P7-ART").Tables(1).Select("Id_UndMd = 'P7-ART-CAJ'"))

        ' Settings must list P7A before prices and stock are synced.
        Ajustes()
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarPrecios2K8", "Datos", Servicio.Tablas("ProfitGetPrecios2K8Transaccional", "DiasAnteriores", -1)))
        Dim Precio As DataRow = Servicio.Tablas("GetArticuloConsultaPrecioByListaPrecio", "CodigoBarra", "P7-ART", "CodListaPrecio", "01").Tables(0).Rows(0)
        Assert.Equal("Harina P7", Precio("NomArticulo"))
        Assert.Equal(10D, CDec(Precio("PrecioUsd")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitSincronizarExistencias2K8", "Datos", Servicio.Tablas("ProfitGetExistenciaByAlmacen2K8", "CodigoAlmacen", "P7A")))
        ' The 8 units seeded in existencia reach the POS row for P7A.
        Assert.Equal(8D, CDec(Servicio.Tablas("GetExistenciasSucursales", "CodArticulo", "P7-ART").Tables(0).Select("CodigoAlmacen = 'P7A'")(0)("Existencia")))
    End Sub

    <Fact>
    Public Sub UnTrasladoDeProfitEntraAlPosUnaSolaVez()
        Ajustes()
        ' A fresh number keeps this transfer apart from those of earlier runs.
        Dim Tras As Integer = Nuevo()
        Servicio.EnCatalogo("PROFIT", "INSERT INTO traslado (tras_num, fecha, alm_orig, alm_dest) VALUES (@p0, @p1, 'P7X', 'P7A')", Tras, Date.Today)
        Servicio.EnCatalogo("PROFIT", "INSERT INTO traslado_reng (tras_num, reng_num, co_art, total_art) VALUES (@p0, 1, 'P7-TR', 3)", Tras)
        ' The origin list P7Y lacks P7X, yet the transfer must be found. So a destination match in
        ' the comma-separated list "P7A, P7Z" is enough to select it.
        Dim Cabecera As DataSet = Servicio.Tablas("ProfitGetTraslados2K8", "ListaAlmacenesOrigen", "P7Y", "ListaAlmacenesDestino", "P7A, P7Z")
        Dim Encabezado() As DataRow = Cabecera.Tables(0).Select("tras_num = " & Tras)
        Assert.Single(Encabezado)
        Dim Traslado As New DataSet
        ' Clone copies only the schema, so the header table holds this one transfer. Copy is
        ' needed for the lines because a DataTable can belong to only one DataSet.
        Traslado.Tables.Add(Cabecera.Tables(0).Clone())
        Traslado.Tables(0).ImportRow(Encabezado(0))
        Dim Renglones As DataTable = Servicio.Tablas("ProfitGetTrasladoRenglones2K8", "TrasNum", Tras).Tables(0).Copy()
        Renglones.TableName = "Renglones"
        Traslado.Tables.Add(Renglones)

        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateTrasladoProfit2K8", "DatosTraslado", Traslado))
        Dim Movimientos As DataTable = Servicio.Tablas("GetAuditoriaStockNew", "CodArticulo", "P7-TR", "FechaDesde", Date.Today.AddDays(-1), "FechaHasta", Date.Today.AddDays(1), "CodigoAlmacen", "P7A").Tables(0)
        ' The stock audit shows 3 units entering P7A under the transfer number.
        Assert.Equal(3D, CDec(Movimientos.Select("DocNum = '" & Tras & "'")(0)("Inqty")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateTrasladoProfit2K8", "TrasNum", Tras, "TipoAlmacen", "destino"))
        ' Once the destination side is marked, the transfer no longer lists for P7A.
        Assert.Empty(Servicio.Tablas("ProfitGetTraslados2K8", "ListaAlmacenesOrigen", "P7Y", "ListaAlmacenesDestino", "P7A").Tables(0).Select("tras_num = " & Tras))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateTrasladoProfit2K8", "TrasNum", Tras, "TipoAlmacen", "Origen"))
        ' The side is passed as "destino", "Origen" and "ORIGEN". The negated number is expected
        ' to answer UNSUCCESSFULL.
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("UpdateTrasladoProfit2K8", "TrasNum", -Tras, "TipoAlmacen", "ORIGEN"))
    End Sub

    <Fact>
    Public Sub DevolucionesYComprasDeProfitSeRegistranYSeMarcan()
        Ajustes()
        ' Creates one provider return and one purchase invoice, each with its own number and a
        ' line of 2 of P7-DV in P7A. The line table is the document's name plus "_reng".
        For Each Doc As String In {"devolucion_proveedor", "factura_compra"}
            Dim Num As Integer = Nuevo()
            Servicio.EnCatalogo("PROFIT", "INSERT INTO " & Doc & " (fact_num, fec_emis) VALUES (@p0, @p1)", Num, Date.Today)
            Servicio.EnCatalogo("PROFIT", "INSERT INTO " & Doc & "_reng (fact_num, reng_num, co_art, co_alma, total_art) VALUES (@p0, 1, 'P7-DV', 'P7A', 2)", Num)
        Next
        ' Reads everything pending for P7A, leftovers of earlier runs included.
        Dim Devoluciones As DataSet = Servicio.Tablas("ProfitGetDevolucionesProveedor2K8", "ListaAlmacenes", "P7A")
        Dim Compras As DataSet = Servicio.Tablas("ProfitGetFacturasCompra2K8", "ListaAlmacenes", "P7A")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateDevolucionProveedor2K8", "DatosTraslado", Devoluciones))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateFacturaCompraProfit2K8", "DatosFactCompra", Compras))
        Dim Movimientos As DataTable = Servicio.Tablas("GetAuditoriaStockNew", "CodArticulo", "P7-DV", "FechaDesde", Date.Today.AddDays(-1), "FechaHasta", Date.Today.AddDays(1), "CodigoAlmacen", "P7A").Tables(0)
        ' The return drew its number first, so it is Numero - 1 and the invoice is Numero. The
        ' return takes 2 out as NCP and the purchase puts 2 in as EMC.
        Assert.Equal(2D, CDec(Movimientos.Select("TipoDoc = 'NCP' AND DocNum = '" & (Numero - 1) & "'")(0)("Ouqty")))
        Assert.Equal(2D, CDec(Movimientos.Select("TipoDoc = 'EMC' AND DocNum = '" & Numero & "'")(0)("Inqty")))

        ' Marking the same DataSets as taken must leave nothing pending for P7A.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateDevolucionProveedorProfit2K8", "Datos", Devoluciones))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateFacturaCompraProfit2K8", "Datos", Compras))
        Assert.Equal(0, Servicio.Tablas("ProfitGetDevolucionesProveedor2K8", "ListaAlmacenes", "P7A").Tables(0).Rows.Count)
        Assert.Equal(0, Servicio.Tablas("ProfitGetFacturasCompra2K8", "ListaAlmacenes", "P7A").Tables(0).Rows.Count)
    End Sub

    ''' <summary>A POS credit note of one line (article P7-NC, warehouse P7A), with its invoice and customer.</summary>
    Private Shared Function Nota(Lineas As DataSet) As Object()
        ' An invoice not on credit with ERP number 7, and customer J-P7.
        Dim Factura As DataSet = Tabla(New DataSet, "FacturaACredito NumDocERP", New Object() {False, 7})
        Dim Cliente As DataSet = Tabla(New DataSet, "CodCliente Agente", New Object() {"J-P7", "No"})
        ' The totals agree with the line: subtotal 10, tax 1.6 at 16%, total 11.6.
        Dim Notas As DataSet = Tabla(New DataSet, "CodigoVendedorSAP FechaNota FechaFactura SubTotal PorcDescuento MontoDescuento MontoImpuesto Total Error NumTicketFiscal NCorteZ",
                                     New Object() {"", Date.Today, Date.Today, 10D, 0D, 0D, 1.6D, 11.6D, "", "T1", "Z1"})
        Dim Renglones As DataTable = Lineas.Tables(0).Copy()
        Renglones.TableName = "Lineas"
        Notas.Tables.Add(Renglones)
        ' Name and value pairs, spread as the arguments of the integration call.
        Return {"DatosFactura", Factura, "DatosCliente", Cliente, "DatosNotaCredito", Notas}
    End Function

    Private Shared Function Lineas() As DataSet
        ' One line of 2 units at 5, total 10, tax code P7.
        Return Tabla(New DataSet, "NumLineas NumLineasFactura CodArticulo Descripcion CodigoAlmacen Cantidad TotalCantidadXUndMed ArtUMVenta Precio PorcDescuento CodImpuesto TotalLinea CostoBs CostoUsd CodigoListaPrecio",
                     New Object() {1, 1, "P7-NC", "Harina", "P7A", 2D, 2D, "UND", 5D, 0D, "P7", 10D, 4D, 0.4D, "01"})
    End Function

    <Fact>
    Public Sub UnaNotaDeCreditoSeIntegraEnProfitConSusCorrelativos()
        Dim Nc As Integer = CInt(Servicio.Valor("ObtenerCorrelativoProfitNotaCredito")), Cobro As Integer = CInt(Servicio.Valor("ObtenerCorrelativoProfitCobro"))
        ' The scalar is Nothing when the article has no stock row in P7A yet; the check below
        ' counts that as 0.
        Dim Antes As Object = Servicio.EnCatalogo("PROFIT", "SELECT stock_act FROM existencia WHERE co_art = 'P7-NC' AND co_alma = 'P7A'")
        ' The account records of credit notes run on their own numbers.
        Servicio.EnCatalogo("PROFIT", "INSERT INTO docum_cc (tipo_doc, nro_doc) VALUES ('N/CR', @p0)", Nc + 100)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitIntegrarNotaCredito2K8", Nota(Lineas())))
        ' The note number still moves by exactly one despite the account record at Nc + 100.
        Assert.Equal(Nc + 1, CInt(Servicio.Valor("ObtenerCorrelativoProfitNotaCredito")))
        Assert.Equal(Cobro + 1, CInt(Servicio.Valor("ObtenerCorrelativoProfitCobro")))
        ' The 2 returned units come back into stock.
        Assert.Equal(If(IsNothing(Antes), 0D, CDec(Antes)) + 2D, CDec(Servicio.EnCatalogo("PROFIT", "SELECT stock_act FROM existencia WHERE co_art = 'P7-NC' AND co_alma = 'P7A'")))
        ' Both collection lines point at the account records made for the note and the debit note.
        Assert.Equal(2, CInt(Servicio.EnCatalogo("PROFIT", "SELECT COUNT(*) FROM cobro_reng r JOIN docum_cc d ON d.tipo_doc = r.tp_doc_cob AND d.nro_doc = r.doc_num WHERE r.cob_num = @p0", Cobro + 1)))
    End Sub

    <Fact>
    Public Sub UnaNotaDeCreditoQueFallaNoDejaNadaEnProfit()
        Dim Nc As Integer = CInt(Servicio.Valor("ObtenerCorrelativoProfitNotaCredito"))
        Dim Malas As DataSet = Lineas()
        ' Without TotalCantidadXUndMed the integration is expected to fail.
        Malas.Tables(0).Columns.Remove("TotalCantidadXUndMed")
        Assert.NotEqual("SUCCESSFULL", Servicio.Valor("ProfitIntegrarNotaCredito2K8", Nota(Malas)))
        ' After the failure the counter is unchanged and no note lines exist under the number the
        ' note would have used, so nothing was partly written.
        Assert.Equal(Nc, CInt(Servicio.Valor("ObtenerCorrelativoProfitNotaCredito")))
        Assert.Equal(0, CInt(Servicio.EnCatalogo("PROFIT", "SELECT COUNT(*) FROM nota_credito_reng WHERE fact_num = @p0", Nc + 1)))
    End Sub

    <Fact>
    Public Sub UnClienteDelPosSeCreaEnProfit()
        ' Nuevo makes the customer code new on each run.
        Dim Cliente As DataSet = Tabla(New DataSet, "CodCliente NomCliente Direccion Telefono", New Object() {"J-P7" & Nuevo(), "Tienda P7", "Caracas", "0212"})
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ProfitIntegrarCliente2K8", "Datos", Cliente))
        ' Profit's code is "J" plus the text after "J-"; for example, "J-P7456789011" becomes
        ' "JP7456789011".
        Assert.Equal("Tienda P7", Servicio.EnCatalogo("PROFIT", "SELECT cli_des FROM cliente WHERE co_cli = @p0", "J" & Cliente.Tables(0).Rows(0)("CodCliente").ToString().Substring(2)))
    End Sub

End Class
