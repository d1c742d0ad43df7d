''' <summary>
''' SAP Business One sync and integrator: what only SAP writes goes into the SAP catalog directly;
''' the service reads it, copies it into the POS, moves POS stock and clears the integrator queues.
''' </summary>
<Collection("Servicio")>
Public Class SapSincronizacionTests

    ''' <summary>
    ''' Seeds the document counter from the clock so separate runs start on different numbers. Ticks
    ''' \ 10000000 is whole seconds, Mod 100000000 keeps eight digits, and * 10 keeps the largest
    ''' start, 999999990, inside Integer. For example, a seconds count ending in 00012345 starts the
    ''' counter at 123450.
    ''' </summary>
    Private Shared Numero As Integer = CInt(Date.Now.Ticks \ 10000000 Mod 100000000) * 10

    ''' <summary>A SAP document number no earlier run has used.</summary>
    Private Shared Function Nuevo() As Integer
        ' The counter is Shared, so every call in the class gets a fresh number. The first call
        ' returns the seed plus one, and the numbers go on rising by one.
        Numero += 1
        Return Numero
    End Function

    ''' <summary>The POS stock of an article in one warehouse, 0 when it has none.</summary>
    Private Shared Function Existencia(Articulo As String, Almacen As String) As Decimal
        ' Asks the service for every warehouse's stock of the article. An answer with no table
        ' counts as no stock.
        Dim Datos As DataSet = Servicio.Tablas("GetExistenciasSucursales", "CodArticulo", Articulo)
        If Datos.Tables.Count = 0 Then Return 0
        For Each Fila As DataRow In Datos.Tables(0).Rows
            ' The first row whose warehouse matches gives the figure. An article missing from that
            ' warehouse falls through to 0, so a freshly made article reads 0 everywhere.
            If CStr(Fila("CodigoAlmacen")) = Almacen Then Return CDec(Fila("Existencia"))
        Next
        Return 0
    End Function

    ''' <summary>Company settings with at least one POS warehouse, as the article sync needs them.</summary>
    Private Shared Sub Ajustes()
        ' Table 0 holds the main settings and table 1 the POS warehouses. The settings are saved
        ' only when one of the two is empty.
        Dim Datos As DataSet = Servicio.Tablas("GetParametrizacionSelectAll")
        If Datos.Tables(0).Rows.Count > 0 AndAlso Datos.Tables(1).Rows.Count > 0 Then Return
        For Each T As DataTable In {Datos.Tables(0), Datos.Tables(1)}
            ' Fills an empty table with one row of blank defaults through Servicio.Fila. A table
            ' that already has rows keeps them.
            If T.Rows.Count = 0 Then Servicio.Fila(T)
        Next
        ' The first warehouse row gets code S5W when its code is empty, whether that row was just
        ' added or already stored. A warehouse code that is already set stays untouched.
        If Datos.Tables(1).Rows(0)("CodigoAlmacen") = "" Then Datos.Tables(1).Rows(0)("CodigoAlmacen") = "S5W"
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateParametrizaciones", "Usuario", "T", "DatosParametrizacion", Datos).Value)
    End Sub

    <Fact>
    Public Sub UnaFacturaPorCobrarDeSapVenceConSuFechaDeVencimiento()
        Dim Cliente As String = "S5C" & Nuevo()
        ' Makes two open invoices of 10 for the same customer, both dated yesterday: one due in 30
        ' days and one due yesterday.
        For Each Dias As Integer In {30, -1}
            Dim Doc As Integer = Nuevo()
            Servicio.EnCatalogo("SAP", "INSERT INTO OINV (DocEntry, DocNum, DocStatus, DocSubType, CardCode, DocDate, DocDueDate, DocTotal, PaidToDate, WTSum, WTApplied, U_NumFacturaPOS) VALUES (@p0, @p0, 'O', '--', @p1, @p2, @p3, 10, 0, 0, 0, @p4)",
                Doc, Cliente, Date.Today.AddDays(-1), Date.Today.AddDays(Dias), "F" & Doc)
        Next
        ' An invoice of yesterday is overdue only once its due date has passed.
        Dim Facturas As DataTable = Servicio.Tablas("SincronizarDocumentosPorCobrarSAPB1All", "CardCode", Cliente).Tables(0)
        ' Expects the invoice due in 30 days first, reading NO, and the one due yesterday second,
        ' reading SI. The check depends on the rows coming back in insertion order.
        Assert.Equal({"NO", "SI"}, Facturas.Rows.Cast(Of DataRow).Select(Function(f) CStr(f("Vencida"))).ToArray())
    End Sub

    <Fact>
    Public Sub LosArticulosYCodigosDeBarraDeSapPasanAlPos()
        ' The article sync needs a POS warehouse in the settings, so they are made first.
        Ajustes()
        ' The article and its barcode share the same fresh number, so neither can collide with an
        ' earlier run.
        Dim n As Integer = Nuevo(), Articulo As String = "S5A" & n, Barra As String = "S5B" & n
        Servicio.EnCatalogo("SAP", "INSERT INTO OITM (ItemCode, ItemName, ItmsGrpCod, TaxCodeAR, InvntItem, SellItem, PrchseItem, frozenFor, ManSerNum, UgpEntry, FirmCode, U_PRECIOFIJO) VALUES (@p0, 'Tornillo S5', 95, 'IVA', 'Y', 'Y', 'Y', 'N', 'N', 95, -1, 'N')", Articulo)
        Servicio.EnCatalogo("SAP", "INSERT INTO ITM1 (ItemCode, PriceList, Price, Currency) VALUES (@p0, 95, 10, 'USD')", Articulo)
        ' Group, unit group and price list 95 are inserted only when missing, so reruns on the
        ' same catalog don't break on duplicate keys.
        Servicio.EnCatalogo("SAP", "INSERT INTO OITB (ItmsGrpCod, ItmsGrpNam) SELECT 95, 'Grupo S5' WHERE NOT EXISTS (SELECT 1 FROM OITB WHERE ItmsGrpCod = 95)")
        Servicio.EnCatalogo("SAP", "INSERT INTO OUGP (UgpEntry, UgpCode) SELECT 95, 'UG95' WHERE NOT EXISTS (SELECT 1 FROM OUGP WHERE UgpEntry = 95)")
        Servicio.EnCatalogo("SAP", "INSERT INTO OPLN (ListNum, ListName, PrimCurr) SELECT 95, 'Lista S5', 'USD' WHERE NOT EXISTS (SELECT 1 FROM OPLN WHERE ListNum = 95)")
        Servicio.EnCatalogo("SAP", "INSERT INTO OBCD (BcdCode, ItemCode) VALUES (@p0, @p1)", Barra, Articulo)

        ' GetArticulosSAPAll answers JSON, which the integrator turns back into a DataSet with Json.NET.
        Dim Articulos As DataSet = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataSet)(Servicio.Valor("GetArticulosSAPAll", "CodListaPrecio", "95", "IntervaloFecha", 0))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarArticulosSAPB1Integrador", "Datos", Articulos).Value)
        Dim Maestro As DataRow = Servicio.Tablas("GetMaestroArticuloByCodigo", "CodArticulo", Articulo, "CodListaPrecio", "").Tables(0).Rows(0)
        Assert.Equal("Tornillo S5", Maestro("NomArticulo"))
        Assert.Equal("Grupo S5", Maestro("NomGrpArticulo"))
        Assert.Equal("USD", Maestro("CodMoneda"))
        ' The article was written with U_PRECIOFIJO 'N', so the POS master must read it as not
        ' fixed price.
        Assert.False(CBool(Maestro("PrecioFijo")))

        Dim DeSap As DataSet = Servicio.Tablas("GetItemCodeByCodeBar", "BarCode", Barra)
        ' Copies the SAP barcode rows into the POS, with connection type and URL left empty.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarBarrasSAPB1All", "TipoConexion", "", "UrlERP", "", "Datos", DeSap).Value)
        Assert.Equal(Articulo, Servicio.Tablas("GetItemCodeByCodeBarPOS", "CodBarra", Barra).Tables(0).Rows(0)("CodArticulo"))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteBarCodeSapArticuloIntegrador", "CodArticulo", Articulo, "CodBarra", Barra).Value)
        ' A second delete of the same barcode reports UNSUCCESSFULL, so the delete's result tells
        ' whether a row was actually removed.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("DeleteBarCodeSapArticuloIntegrador", "CodArticulo", Articulo, "CodBarra", Barra).Value)
        Assert.Equal(0, Servicio.Tablas("GetItemCodeByCodeBarPOS", "CodBarra", Barra).Tables(0).Rows.Count)

        ' The integrator finds the article in any of the branch's warehouses, not only in the last one sent.
        For Each Almacen As String In {"S5W1", "S5W2"}
            ' Puts both warehouses under branch 95, each only when missing. The article is then
            ' stocked in S5W1 only, while both warehouses are sent.
            Servicio.EnCatalogo("SAP", "INSERT INTO OWHS (WhsCode, BPLid) SELECT @p0, 95 WHERE NOT EXISTS (SELECT 1 FROM OWHS WHERE WhsCode = @p0)", Almacen)
        Next
        Servicio.EnCatalogo("SAP", "INSERT INTO OITW (ItemCode, WhsCode) VALUES (@p0, 'S5W1')", Articulo)
        Dim Almacenes As New DataSet
        Almacenes.Tables.Add("Almacenes").Columns.Add("CodigoAlmacen")
        Almacenes.Tables(0).Rows.Add("S5W1") : Almacenes.Tables(0).Rows.Add("S5W2")
        Dim DeSucursal As XElement = Servicio.Llamar("GetArticulosSAPSucursalIntegrador", "CodListaPrecioPrincipal", "95", "CodigoSucursal", "95", "Almacen", Almacenes, "Articulo", Articulo, "ListasPreciosPOS", "95")
        ' The method's first child element holds the JSON. Exactly one row means the article is
        ' found once, neither missing nor repeated per warehouse.
        Assert.Single(Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataSet)(DeSucursal.Elements().First().Value).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub LaExistenciaDeSapReemplazaLaDelPos()
        Dim Articulo As String = "S5X" & Nuevo()
        Dim Stock As New DataSet
        ' The column names are lowercase, matching the row layout this test sends to the sync
        ' method.
        Stock.Tables.Add().Columns.AddRange({New DataColumn("itemcode"), New DataColumn("whscode"), New DataColumn("onhand", GetType(Decimal))})
        Stock.Tables(0).Rows.Add(Articulo, "S5W", 7.5D)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaSAPB1All", "TipoConexion", "", "UrlERP", "", "Datos", Stock).Value)
        Stock.Tables(0).Rows(0)("onhand") = 2D
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaSAPB1All", "TipoConexion", "", "UrlERP", "", "Datos", Stock).Value)
        ' The second sync sends 2 after 7.5. A result of 2, not 9.5, shows each sync replaces the
        ' POS stock instead of adding to it.
        Assert.Equal(2D, Existencia(Articulo, "S5W"))
    End Sub

    <Fact>
    Public Sub UnaEntradaDeInventarioDeSapSumaAlPosYSaleDeLaCola()
        Dim Doc As Integer = Nuevo(), Articulo As String = "S5E" & Doc
        ' An entry of 4 units into S5W, plus a queue row whose Code is the entry number as text
        ' and whose branch is S5.
        Servicio.EnCatalogo("SAP", "INSERT INTO OIGN (DocEntry, DocNum, DocDate, BPLId) VALUES (@p0, @p0, @p1, 5)", Doc, Date.Today)
        Servicio.EnCatalogo("SAP", "INSERT INTO IGN1 (DocEntry, LineNum, ItemCode, Quantity, WhsCode) VALUES (@p0, 0, @p1, 4, 'S5W')", Doc, Articulo)
        Servicio.EnCatalogo("SAP", "INSERT INTO [@NORVALOR_ENTRADAINV] (Code, Name, U_SUCURSAL) VALUES (@p0, @p0, 'S5')", CStr(Doc))
        Dim Cola As DataTable = Servicio.Tablas("GetEntradaINVIntegrador", "BplID", "S5").Tables(0)
        Assert.Contains(Cola.Rows.Cast(Of DataRow)(), Function(f) CStr(f("Code")) = CStr(Doc))

        Dim Lineas As DataSet = Servicio.Tablas("GetExistenciaSAPEntradaPorInventarioSucursal", "DocEntry", Doc)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaSAPB1IntegradorEntrada", "Datos", Lineas).Value)
        ' The article is new, so its stock starts at 0 and ends at the 4 units entered.
        Assert.Equal(4D, Existencia(Articulo, "S5W"))

        Assert.Equal("SUCCESSFULL", Servicio.Llamar("BorrarEntradaInvIntegrador", "DocEntry", Doc).Value)
        ' After the first delete takes the entry out of the queue, a second delete finds nothing
        ' and reports UNSUCCESSFULL.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("BorrarEntradaInvIntegrador", "DocEntry", Doc).Value)
    End Sub

    <Fact>
    Public Sub UnaTransferenciaRestaDelOrigenYSumaAlDestino()
        Dim Doc As Integer = Nuevo(), Articulo As String = "S5T" & Doc
        Servicio.EnCatalogo("SAP", "INSERT INTO WTR1 (DocEntry, LineNum, ItemCode, Quantity, WhsCode, FromWhsCod) VALUES (@p0, 0, @p1, 3, 'S5D', 'S5O')", Doc, Articulo)
        Dim Lineas As DataSet = Servicio.Tablas("GetExistenciaSAPTransferenciaSucursal", "DocEntry", Doc)
        ' Only the transfer line exists: 3 units moving from S5O to S5D. Both sync methods are run
        ' on the same lines.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaSAPB1IntegradorNoEncontradoResta", "Datos", Lineas).Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaSAPB1IntegradorEncontrado", "Datos", Lineas).Value)
        ' The new article had no stock at the origin, so taking 3 leaves it at -3.
        Assert.Equal(-3D, Existencia(Articulo, "S5O"))
        Assert.Equal(3D, Existencia(Articulo, "S5D"))
    End Sub

    <Fact>
    Public Sub LosPreciosDeSapSalenEnUnaColumnaPorLista()
        Dim n As Integer = Nuevo(), Articulo As String = "S5P" & n
        ' Price lists 951 and 952 are inserted only when missing. The article gets 10 on the first
        ' list and 12.5 on the second.
        Servicio.EnCatalogo("SAP", "INSERT INTO OPLN (ListNum, ListName) SELECT @p0, 'Lista' WHERE NOT EXISTS (SELECT 1 FROM OPLN WHERE ListNum = @p0)", 951)
        Servicio.EnCatalogo("SAP", "INSERT INTO OPLN (ListNum, ListName) SELECT @p0, 'Lista' WHERE NOT EXISTS (SELECT 1 FROM OPLN WHERE ListNum = @p0)", 952)
        Servicio.EnCatalogo("SAP", "INSERT INTO OITM (ItemCode, CreateDate, UpdateDate) VALUES (@p0, @p1, @p1)", Articulo, Date.Today)
        Servicio.EnCatalogo("SAP", "INSERT INTO ITM1 (ItemCode, PriceList, Price) VALUES (@p0, 951, 10), (@p0, 952, 12.5)", Articulo)
        Dim Precios As String = Servicio.Llamar("GetPreciosArticulosSAPB1integrador", "CodArticulo", Articulo, "CodListaPrecio", "951,952").Value
        ' Expects one JSON key per requested list, named by the list number, with six decimals,
        ' right after the tax percentage.
        Assert.Contains("""PorcImpueto"":16.000000,""951"":10.000000,""952"":12.500000", Precios)
        Dim Recientes As String = Servicio.Llamar("GetPreciosArticulosSAPAllNew", "CodListaPrecio", "951,952", "IntervaloFecha", -1).Value
        Assert.Contains(Articulo, Recientes)
    End Sub

    <Fact>
    Public Sub UnaEntradaDeSapSeLeeConElGrupoDeSuArticulo()
        Dim n As Integer = Nuevo(), Articulo As String = "S5G" & n
        Servicio.EnCatalogo("SAP", "INSERT INTO OITB (ItmsGrpCod, ItmsGrpNam) VALUES (@p0, 'Grupo S5')", n)
        Servicio.EnCatalogo("SAP", "INSERT INTO OITM (ItemCode, ItmsGrpCod) VALUES (@p0, @p1)", Articulo, n)
        ' Its number differs from its entry, as a numbering series makes it.
        Servicio.EnCatalogo("SAP", "INSERT INTO OIGN (DocEntry, DocNum, DocDate, ObjType) VALUES (@p0, @p0 + 500000, @p1, '59')", n, Date.Today)
        Servicio.EnCatalogo("SAP", "INSERT INTO IGN1 (DocEntry, LineNum, ItemCode, Dscription, Quantity, WhsCode, UomCode, NumPerMsr) VALUES (@p0, 0, @p1, 'Art', 3, 'S5W', 'PZA', 1)", n, Articulo)
        ' The warehouse goes in already wrapped in single quotes. The value passed as DocNum
        ' equals the entry, not the document number, so the test expects the lookup to go by the
        ' entry.
        Dim Entrada As String = Servicio.Llamar("GetEntradasPorInventraioIntegrador", "CodAlm", "'S5W'", "DocNum", n).Value
        Assert.Contains("""ItemCode"":""" & Articulo & """", Entrada)
        ' The quantity comes back as text with a comma decimal separator and twelve decimals.
        Assert.Contains("""InQty"":""3,000000000000"",", Entrada)
        Assert.Contains("""ItmsGrpNam"":""Grupo S5""", Entrada)
    End Sub

End Class
