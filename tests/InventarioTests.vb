''' <summary>
''' Stock through the started service: purchase orders and receipts, transfers between warehouses,
''' adjustments, the stock audit, the receipt report, merchant accounts and sellers. Each test works
''' on an article and warehouses of its own, so runs on the same database do not meet.
''' </summary>
<Collection("Servicio")>
Public Class InventarioTests

    ''' <summary>
    ''' "I1" plus eight hex characters gives each test fresh articles, warehouses and document
    ''' numbers.
    ''' </summary>
    Private Shared Function Nuevo() As String
        Return "I1" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A DataSet with an empty header table and one line table of the given columns and rows.</summary>
    Private Shared Function Lineas(Columnas As String, ParamArray Filas()() As Object) As DataSet
        ' The HDR table has no columns or rows; only LINE carries data.
        Dim Datos As New DataSet
        Datos.Tables.Add("HDR")
        Dim Tabla As DataTable = Datos.Tables.Add("LINE")
        Dim Nombres() As String = Columnas.Split(" "c)
        For i As Integer = 0 To Nombres.Length - 1
            ' Column types come from the values of the first row (3D gives Decimal, 1 gives
            ' Integer, True gives Boolean), so later rows must use the same types, and a call with
            ' no rows throws here.
            Tabla.Columns.Add(Nombres(i), Filas(0)(i).GetType())
        Next
        For Each Fila As Object() In Filas
            ' Values go in by position, so each row must have exactly one value per name.
            Tabla.Rows.Add(Fila)
        Next
        Return Datos
    End Function

    Private Shared Function Existencia(Articulo As String, Almacen As String) As Decimal
        Dim Filas As DataTable = Servicio.Tablas("GetArticuloExistenciaPorAlmacen", "CodArticulo", Articulo, "CodAlmacen", Almacen).Tables(0)
        ' A missing row reads as 0, so a warehouse never stocked counts as empty.
        Return If(Filas.Rows.Count = 0, 0D, CDec(Filas.Rows(0)("Existencia")))
    End Function

    Private Shared Sub Entrada(Numero As String, Sucursal As String, Articulo As String, Cantidad As Decimal)
        ' Both calls must return "1"; the single line is priced at 1, so its totals equal the
        ' quantity.
        Assert.Equal("1", Servicio.Llamar("CreateEntradaHDR", "Id_Transaccion", Numero, "Id_Proveedor", "P1", "NombreProvedor", "Proveedor", "FechaModificacion", Date.Today, "FechaCreacion", Date.Today,
            "CodSucursal", Sucursal, "Sucursal", Sucursal, "Comentario", "", "Referencia", "", "Enviado", False, "Id_Orden", "", "TotalBs", 0D, "TotalOM", 0D, "Moneda", "USD", "Tasa", 1D, "Anulado", "NO").Value)
        Assert.Equal("1", Servicio.Llamar("CreateEntradaLINE", "Id_Transaccion", Numero, "NroLinea", 1, "CodSucursal", Sucursal, "Sucursal", Sucursal, "CodArticulo", Articulo, "NombreArticulo", "Art",
            "Cantidad", Cantidad, "Estatus", False, "CantPedido", Cantidad, "PrecioBs", 1D, "PrecioOM", 1D, "TotalBs", Cantidad, "TotalOM", Cantidad, "AlicuotaTransporte", 0D, "AlicuotaImpuesto", 0D,
            "AlicuotaOtros", 0D, "CostoUnitarioTotalBs", 1D, "CostoUnitarioTotalOM", 1D, "FechaExpiracion", Date.Today.AddYears(1), "Lote", "L1").Value)
    End Sub

    <Fact>
    Public Sub UnaOrdenDeCompraSeRecibeYLaExistenciaSube()
        Dim Articulo As String = Nuevo(), Almacen As String = Nuevo()
        Dim Orden As String = Servicio.Llamar("GetNextOrdenNumber").Value
        Assert.Equal("1", Servicio.Llamar("CreateOrdenHDR", "Id_Transaccion", Orden, "Id_Proveedor", "P1", "NombreProvedor", "Proveedor", "FechaModificacion", Date.Today, "FechaCreacion", Date.Today,
            "CodSucursal", "S1", "Sucursal", "S1", "Comentario", "", "Referencia", "", "Enviado", False, "Id_Entrega", "", "TotalBs", 40D, "TotalOM", 4D, "Moneda", "USD", "Tasa", 10D).Value)
        Assert.Equal("1", Servicio.Llamar("CreateOrdenLINE", "Id_Transaccion", Orden, "NroLinea", 1, "CodSucursal", "S1", "Sucursal", "S1", "CodArticulo", Articulo, "NombreArticulo", "Art", "Cantidad", 4D,
            "PrecioBs", 10D, "PrecioOM", 1D, "TotalBs", 40D, "TotalOM", 4D, "AlicuotaTransporte", 0D, "AlicuotaImpuesto", 0D, "AlicuotaOtros", 0D, "CostoUnitarioTotalBs", 10D, "CostoUnitarioTotalOM", 1D,
            "FechaExpiracion", Date.Today.AddYears(1), "Lote", "L1").Value)
        Assert.NotEqual(Orden, Servicio.Llamar("GetNextOrdenNumber").Value)
        ' The order's lines come back in Tables(1), and this order has one.
        Assert.Equal(1, Servicio.Tablas("GetOrdenById", "Id_Transaccion", Orden).Tables(1).Rows.Count)

        Dim Numero As String = Servicio.Llamar("GetNextEntradaNumber").Value
        Entrada(Numero, "S1", Articulo, 4D)
        ' The stock is sent twice, 4 and then 1, and the test expects 5, so the second call must
        ' add to the stock and not replace it.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Almacen, "Existencia", 4D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today).Value)
        Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Almacen, "Existencia", 1D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today)
        Assert.Equal(5D, Existencia(Articulo, Almacen))

        ' Stock for the order line is set to the full 4 ordered, after which the status update
        ' must drop the order from the pending list.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SetEXistenciaOrderlineporArticuloEstatus", "codigoorden", Orden, "codigoart", Articulo, "existencia", 4D).Value)
        Servicio.Llamar("UpdateEstatusOrdenLineporArticulo")
        Dim Pendientes As DataSet = Servicio.Tablas("GetBuscarOrdenSelectAll2")
        ' Either the query returns no table at all, or the order number is absent from it.
        Assert.True(Pendientes.Tables.Count = 0 OrElse Pendientes.Tables(0).Select("Id_Transaccion = '" & Orden & "'").Length = 0)
    End Sub

    <Fact>
    Public Sub UnTrasladoSacaDelOrigenYElSincronizadorLoEntraEnElDestino()
        ' Quitado is never stocked in Origen and is only used as a line to be removed.
        Dim Articulo As String = Nuevo(), Quitado As String = Nuevo(), Origen As String = Nuevo(), Destino As String = Nuevo()
        Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Origen, "Existencia", 10D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today)
        ' Transfer numbers are per origin warehouse: the first is Origen-000001 and the next
        ' Origen-000002.
        Dim Numero As String = Servicio.Llamar("GetNextTrasladoNumber", "CodAlmOrigen", Origen).Value
        Assert.Equal(Origen & "-000001", Numero)
        ' Saving the two lines must take 3 of Articulo from the origin, leaving 10 − 3 = 7.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateTrasladoHdrLine", "NDocumento", Numero, "CodSucursalOrigen", "S1", "NomSucOrigen", "S1", "CodAlmOrigen", Origen, "NomAlmOrigen", "O",
            "CodSucursalDestino", "S2", "NomSucDestino", "S2", "CodigoAlmDestino", Destino, "NomAlmDestino", "D", "Datos", Lineas("CodArticulo NomArticulo Cantidad Lote NroLinea", New Object() {Articulo, "Art", 3D, "", 1}, New Object() {Quitado, "Art", 2D, "", 2})).Value)
        Assert.Equal(7D, Existencia(Articulo, Origen))
        Assert.Equal(Origen & "-000002", Servicio.Llamar("GetNextTrasladoNumber", "CodAlmOrigen", Origen).Value)

        Dim Traslado As DataSet = Servicio.Tablas("GetTablasTrasladoBySucursal", "NDocumento", Numero)
        Assert.Equal(Destino, Traslado.Tables("HDR").Rows(0)("CodAlDestino"))
        ' A line removed from the transfer before it is synced enters nothing.
        Traslado.AcceptChanges()
        Traslado.Tables("LINE").Select("CodArticulo = '" & Quitado & "'")(0).Delete()
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateTrasladoSincronizadorNORVALOR", "Datos", Traslado, "NDocumento", Numero).Value)
        ' Only the line kept in the transfer enters the destination: 3 of Articulo and none of
        ' Quitado.
        Assert.Equal(3D, Existencia(Articulo, Destino))
        Assert.Equal(0D, Existencia(Quitado, Destino))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UPDATE_NORVALOR_TRASLADOHDR_Recibido", "NDocumento", Numero).Value)
        ' The header comes back as XML, and its Recibido element must read "true".
        Assert.Equal("true", Servicio.Llamar("GetTRASLADOSHDR_Select", "NDocumento", Numero).Descendants("Recibido").Single().Value)
    End Sub

    <Fact>
    Public Sub UnTrasladoLocalGuardaDestinoSucursalesYLineasNumeradas()
        Dim Numero As String = Nuevo()
        ' The lines carry no NroLinea; the test expects the service to number them 1 and 2 in row
        ' order.
        Dim Datos As DataSet = Lineas("CodArticulo NomArticulo Cantidad Precio Disponible Serializado Imei Serial", New Object() {"A1", "Art", 1, 2D, True, True, "IM1", "S1"}, New Object() {"A2", "Art", 2, 2D, True, False, "", "S2"})
        ' Valor returns the text, and the date is sent as a yyyy-MM-dd string.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateTrasladoHdrLineLocal", "NDocumento", Numero, "CodAlmOrigen", "O", "NbmAlmOrigen", "O", "CodAlDestino", "D", "NbmAlDestino", "Destino",
            "Fecha", Date.Today.ToString("yyyy-MM-dd"), "CodSucOrigen", "S1", "CodSucDestino", "S2", "Datos", Datos))
        Dim Traslado As DataSet = Servicio.Tablas("GetTablasTrasladoBySucursal", "NDocumento", Numero)
        Dim Hdr As DataRow = Traslado.Tables("HDR").Rows(0)
        ' A local transfer is expected to be saved as already received, which CStr renders as
        ' "True".
        Assert.Equal({"Destino", "S1", "S2", "True"}, {CStr(Hdr("NomAlmDestino")), CStr(Hdr("CodSucursalOrigen")), CStr(Hdr("CodSucursalDestino")), CStr(Hdr("Recibido"))})
        ' Each line is reduced to its number and serial joined by a space, for example "1 S1".
        Assert.Equal({"1 S1", "2 S2"}, Traslado.Tables("LINE").Rows.Cast(Of DataRow).Select(Function(r) r("NroLinea") & " " & r("Serial")).ToArray())
    End Sub

    <Fact>
    Public Sub LaAuditoriaDeStockLlevaElSaldoYElListadoLaExistencia()
        Dim Articulo As String = Nuevo(), Almacen As String = Nuevo()
        ' Two audit rows for the same article: 5 in, then 2 out.
        For Each Movimiento As Decimal() In {New Decimal() {5D, 0D}, New Decimal() {0D, 2D}}
            Assert.Equal("1", Servicio.Llamar("InsertarAuditoriaStockKLKPOS", "ObjectType", "59", "NDocumento", "D1", "CodArticulo", Articulo, "NomArticulo", "Art", "InQty", Movimiento(0), "OuQty", Movimiento(1),
                "CodAlmacen", Almacen, "CodSucursal", "S1", "Sucursal", "S1", "GrupoArticulo", "", "TipoDoc", "EM", "NumLine", 1, "WhsCodeHome", Almacen, "WhsCodeDest", Almacen).Value)
        Next
        Dim Auditoria As DataTable = Servicio.Tablas("GetAuditoriaStockNew", "CodArticulo", Articulo, "FechaDesde", Date.Today, "FechaHasta", Date.Today.AddDays(1), "CodigoAlmacen", Almacen).Tables(0)
        ' The balance runs through the rows: 5 after the entry and 5 − 2 = 3 after the exit.
        Assert.Equal({5D, 3D}, Auditoria.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Balance"))).ToArray())
        Assert.Contains("EM", Servicio.Llamar("GetTipoDocumentoAuditoriaStockAll").Descendants("TipoDoc").Select(Function(e) e.Value))

        ' With a stock of −2, the article must appear once in the "N" listing and not at all in
        ' the "P" listing.
        Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Almacen, "Existencia", -2D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today)
        Assert.Single(Servicio.Tablas("GetListadoExistencia", "TipoInv", "N", "CodigoAlmacen", Almacen).Tables(0).Rows)
        ' Llamar returns XML, and an empty set of Table elements means no rows.
        Assert.Empty(Servicio.Llamar("GetListadoExistencia", "TipoInv", "P", "CodigoAlmacen", Almacen).Descendants("Table"))
    End Sub

    <Fact>
    Public Sub ElReporteDeRecepcionMuestraLasEntradasDeLaSucursal()
        ' A fresh branch ensures the report holds only this receipt, so Single succeeds.
        Dim Sucursal As String = Nuevo()
        Entrada(Servicio.Llamar("GetNextEntradaNumber").Value, Sucursal, "A1", 6D)
        Dim Reporte As DataTable = Servicio.Tablas("GetReporteRecepcionMercancia", "CodSucursal", Sucursal, "NDocumento", "", "FechaDesde", Date.Today, "FechaHasta", Date.Today, "TipoDoc", "", "CodArticulo", "").Tables(0)
        Assert.Equal(6D, CDec(Reporte.Rows.Cast(Of DataRow).Single()("Cantidad")))
    End Sub

    <Fact>
    Public Sub LasCuentasMerchantYLosVendedoresSeCreanBuscanYBorran()
        ' The number is read before and after the creation to show that the account takes it.
        Dim Codigo As String = Servicio.Llamar("GetNextCuentaNumber").Value
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCuentaMerchant", "Codigo", Codigo, "CodBanco", "0102", "NombreBanco", "Banco", "CodCtaContable", "1.1.01", "NombreCuenta", "Caja").Value)
        Assert.NotEqual(Codigo, Servicio.Llamar("GetNextCuentaNumber").Value)
        Assert.Equal("Banco", Servicio.Llamar("GetBuscarCtaMerchant", "Codigo", Codigo).Descendants("NombreBanco").Single().Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteCtaMerchant", "Codigo", Codigo).Value)
        ' A second delete of the same code finds nothing and returns UNSUCCESSFULL.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("DeleteCtaMerchant", "Codigo", Codigo).Value)

        Dim Vendedor As String = Servicio.Llamar("GetNextIdVendedores").Value
        ' The insert returns "0"; Activo and PorcComision are sent as text.
        Assert.Equal("0", Servicio.Llamar("InsertVendedor", "CodigoVendedor", Vendedor, "NombreVendedor", "Ana", "Activo", "true", "usuario", "u", "PorcComision", "2").Value)
        ' Seller ids are numeric text, and the next id is the inserted one plus 1.
        Assert.Equal(CStr(CInt(Vendedor) + 1), Servicio.Llamar("GetNextIdVendedores").Value)
        Assert.Equal("Ana", Servicio.Llamar("GetSapVendedoresById", "CodigoVendedor", Vendedor).Descendants("NombreVendedor").Single().Value)
    End Sub

    <Fact>
    Public Sub UnAjusteMueveLaExistenciaPorSuDiferencia()
        Dim Articulo As String = Nuevo(), Almacen As String = Nuevo()
        Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Almacen, "Existencia", 5D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today)
        Dim Codigo As String = Servicio.Llamar("GetNextAjusteInventarioNumber").Value
        ' The adjustment line holds the current stock of 5 and a difference of −2, so 3 must
        ' remain.
        Dim Datos As DataSet = Lineas("Codigo Tipo CodArticulo CodigoAlmacen Existencia Diferencia NomArticulo", New Object() {Codigo, "S", Articulo, Almacen, 5D, -2D, "Art"})
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateAjusteInventario", "Codigo", Codigo, "Fecha", Date.Today.ToString("yyyy-MM-dd"), "Comentario", "", "Tipo", "S", "CodigoAlmacen", Almacen, "Datos", Datos).Value)
        Assert.Equal(3D, Existencia(Articulo, Almacen))
        Assert.NotEqual(Codigo, Servicio.Llamar("GetNextAjusteInventarioNumber").Value)
        Assert.Single(Servicio.Tablas("GetAjusteInventarioLineSelectRow", "Codigo", Codigo).Tables(0).Rows)
        ' Lines that fail leave no header behind.
        Dim Otro As String = Servicio.Llamar("GetNextAjusteInventarioNumber").Value
        ' The same DataSet is reused without NomArticulo, so its line still carries the first
        ' Codigo and not Otro.
        Datos.Tables("LINE").Columns.Remove("NomArticulo")
        ' This failure comes back as UNSUCCESSFULL rather than an exception.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("CreateUpdateAjusteInventario", "Codigo", Otro, "Fecha", Date.Today.ToString("yyyy-MM-dd"), "Comentario", "", "Tipo", "S", "CodigoAlmacen", Almacen, "Datos", Datos).Value)
        ' The next number is unchanged, so no header was kept for Otro.
        Assert.Equal(Otro, Servicio.Llamar("GetNextAjusteInventarioNumber").Value)
    End Sub

    <Fact>
    Public Sub UnTrasladoConUnaLineaMalaNoDejaNadaNiMueveExistencia()
        Dim Articulo As String = Nuevo(), Origen As String = Nuevo()
        Servicio.Llamar("CreateUpdateExistencia", "CodArticulo", Articulo, "CodigoAlmacen", Origen, "Existencia", 10D, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today)
        Dim Numero As String = Servicio.Llamar("GetNextTrasladoNumber", "CodAlmOrigen", Origen).Value
        ' Unlike the good transfer, the destination is "X" and the lines have no Lote column;
        ' Throws demands the exact type Exception.
        Assert.Throws(Of Exception)(Function() Servicio.Llamar("CreateUpdateTrasladoHdrLine", "NDocumento", Numero, "CodSucursalOrigen", "S1", "NomSucOrigen", "S1", "CodAlmOrigen", Origen, "NomAlmOrigen", "O",
            "CodSucursalDestino", "S2", "NomSucDestino", "S2", "CodigoAlmDestino", "X", "NomAlmDestino", "D", "Datos", Lineas("CodArticulo NomArticulo Cantidad NroLinea", New Object() {Articulo, "Art", 3D, 1})))
        ' The origin keeps its 10, so no stock was taken out by the failed save.
        Assert.Equal(10D, Existencia(Articulo, Origen))
        Assert.Empty(Servicio.Llamar("GetTrasladoHDRSelectRow", "NDocumento", Numero).Descendants("Table"))
    End Sub

End Class
