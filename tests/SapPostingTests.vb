''' <summary>
''' SAP Business One posting (job 35) through the started service and the DI API stand-in: a cut's
''' invoice, its payment, credit note and journal entries, credit sales, and what SAP refuses.
''' </summary>
<Collection("Servicio")>
Public Class SapPostingTests

    ''' <summary>
    ''' Each constant is a space-separated column list that Tabla and Registro split into names, in
    ''' the order the row values must follow.
    ''' </summary>
    Private Const Hdr As String = "CodCliente NomCliente FechaNota CodigoMoneda CodCaja NCorteZ CodApertura"
    Private Const Cobro As String = "Cliente Fecha NCorteZ TipoCobro CuentaSAP Monto MontoD ISLR ITF CodCaja CodApertura"
    Private Const CobroHdr As String = "NroCobro Rif CodCliente Cliente MontoCobro NFactura NCorteZ CodCaja NomCaja EnviadoASAP CodApertura CodigoVendedorPOS Orden NumCobroConsPOS Contado Error FechaCreacion FechaModificacion Usuario TasaUSD TasaEUR TasaCOP NumFactFiscal"
    Private Const CobroLine As String = "NroCobro NroLinea NFactura Monto FormadePago CuentaSAP CodFPago NCorteZ CodCaja NomCaja EnviadoASAP TipoCobro NTransaccion CodigoBanco NombreBanco CodApertura CodigoVendedorPOS Orden Usuario TarjetaCredito IdFPagoSAP PorcISLR MontoISLR PorcITF MontoITF Tasa MontoUSD BancotransferenciaUSD NTransaccionUSD ComentarioUSD MontoCambio TasaUSD TasaEUR TasaCOP TipoCobroIGTF FormadePagoIGTF CuentaSAPIGTF CodFPagoIGTF CodigoCuentaBancaria CodigoTarjeta CodigoBancoFPago CodigoCajaERP FormaPagoERP"

    ''' <summary>What only SAP writes: its separators, an item and a 16 % tax code.</summary>
    Private Shared Sub Maestros()
        ' Each insert runs only when its row is missing, so every test can call Maestros without
        ' creating duplicates. OADM gets "," as decimal separator and "." for thousands.
        Servicio.EnCatalogo("SAP", "INSERT INTO OADM (DecSep, ThousSep) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM OADM)", ",", ".")
        Servicio.EnCatalogo("SAP", "INSERT INTO OITM (ItemCode, ItemName) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM OITM WHERE ItemCode = @p0)", "SP-ART", "Cuaderno")
        Servicio.EnCatalogo("SAP", "INSERT INTO OSTC (Code, Rate) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM OSTC WHERE Code = @p0)", "SP16", 16)
    End Sub

    ''' <summary>A table added to Datos with the named columns (typed from the first row) and the rows given.</summary>
    Private Shared Function Tabla(Datos As DataSet, Columnas As String, ParamArray Filas As Object()()) As DataSet
        Dim T As DataTable = Datos.Tables.Add()
        Dim Nombres() As String = Columnas.Split(" "c)
        For i As Integer = 0 To Nombres.Length - 1
            ' Column types come from the first row: Date, String, or Decimal for anything else.
            ' Integers such as NroLinea 1 therefore end up in Decimal columns, and at least one
            ' row is required.
            Dim V As Object = Filas(0)(i)
            T.Columns.Add(Nombres(i), If(TypeOf V Is Date, GetType(Date), If(TypeOf V Is String, GetType(String), GetType(Decimal))))
        Next
        For Each Fila As Object() In Filas
            T.Rows.Add(Fila)
        Next
        Return Datos
    End Function

    ''' <summary>A table of one row added to Datos: the named values, today in Fecha* columns, 0 in the others.</summary>
    Private Shared Sub Registro(Datos As DataSet, Columnas As String, ParamArray Pares() As Object)
        Dim Fila As New List(Of Object)
        For Each Nombre As String In Columnas.Split(" "c)
            ' Pares alternates name and value. The even-index check accepts a match only where a
            ' name stands. For example, "NroCobro" at 0 takes its value from index 1.
            Dim i As Integer = Array.IndexOf(Pares, Nombre)
            ' Any column not named gets today if it starts with Fecha, otherwise 0D, including
            ' text columns such as Rif.
            Fila.Add(If(i >= 0 AndAlso i Mod 2 = 0, Pares(i + 1), If(Nombre.StartsWith("Fecha"), CObj(Date.Today), 0D)))
        Next
        Tabla(Datos, Columnas, Fila.ToArray())
    End Sub

    ''' <summary>A back-office customer, sent to SAP by CrearActualizarClientes.</summary>
    Private Shared Function Cliente(Codigo As String) As String
        Servicio.Ajustes()
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCliente", "CodCliente", Codigo, "RifCliente", "J-" & Codigo, "NomCliente", "Tienda " & Codigo, "Telefono", "0212",
            "Telefono1", "", "Correo", "t@x.com", "Estatus", True, "Direccion", "Caracas", "E", "", "CreadoModificado", True, "Agente", "", "CodigoRet", "", "NombreRet", "",
            "Tasa", 0D, "correoe", "", "face", "", "twiter", "", "instag", "", "ListaPrecio", "", "DiasCredito", 0, "LimiteCredito", 0D).Value)
        ' The Error column of the first row is the result; the tests expect "SUCCESSFULL" there.
        Return Servicio.Tablas("CrearActualizarClientes", "CodCliente", Codigo).Tables(0).Rows(0)("Error").ToString()
    End Function

    ''' <summary>The result row of a posting method: Caja, Z, Resultado, Descripcion, Serial.</summary>
    Private Shared Function Fila(Metodo As String, ParamArray Argumentos() As Object) As DataRow
        Return Servicio.Tablas(Metodo, Argumentos).Tables(0).Rows(0)
    End Function

    Private Shared Function Corte() As String
        ' Eight hex digits of a new GUID give each test its own cut number. Through "Corte Z: " &
        ' Z, SAP documents can be looked up by that number.
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub ElCorteDeUnaCajaSeContabilizaEnSap()
        Maestros()
        Dim Z As String = Corte(), Cli As String = "SP" & Z
        Assert.Equal("SUCCESSFULL", Cliente(Cli))
        Assert.Equal("Tienda " & Cli, Servicio.EnCatalogo("SAP", "SELECT CardName FROM OCRD WHERE CardCode = @p0", Cli))

        Dim Factura As DataSet = Tabla(Tabla(New DataSet, Hdr, New Object() {Cli, "", Date.Today, "VES", "SP1", Z, "A1"}),
            "CodArticulo CodBarra Descripcion Cantidad Precio CodImpuesto CodigoAlmacen MontoDescuento PorcDescuento", New Object() {"SP-ART", "", "Cuaderno", 2D, 50D, "SP16", "01", 0D, 0D})
        ' Two units at 50 give 100, plus 16 % tax under SP16, so the invoice total is 116.
        Dim R As DataRow = Fila("CrearFacturasVentasConsolidadoPreliminar", "DatosFacturas", Factura, "CodSucursal", 1)
        ' The expected row is register, cut, result 0, message, and the opening code A1.
        Assert.Equal({"SP1", Z, "0", "Factura Procesada", "A1"}, R.ItemArray)
        Assert.Equal(116D, CDec(Servicio.EnCatalogo("SAP", "SELECT DocTotal FROM OINV WHERE NumAtCard = @p0", "Corte Z: " & Z)))

        ' The service hands out the payment number, and the opening code is made unique from the
        ' cut.
        Dim Numero As String = Servicio.Llamar("GetNextNumCobro").Value, Ap As String = "AP" & Z, Pago As New DataSet
        Registro(Pago, CobroHdr, "NroCobro", Numero, "CodCliente", Cli, "NCorteZ", Z, "CodCaja", "SPC", "CodApertura", Ap, "MontoCobro", 116D)
        Registro(Pago, CobroLine, "NroCobro", Numero, "NroLinea", 1, "NCorteZ", Z, "CodCaja", "SPC", "CodApertura", Ap, "TipoCobro", "Efectivo", "CuentaSAP", "1.1.01", "Monto", 116D)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCobroTrans", "Cobro", Pago, "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet).Value)
        Assert.Contains(Ap, Servicio.Llamar("GetListadoCobrosPorEnviarSAP").ToString())
        ' The payment posted to SAP is the one the service lists as pending for this register and
        ' opening, not the DataSet built above.
        Pago = Servicio.Tablas("GetListadoCobrosPorEnviarSAPLINE", "CodCaja", "SPC", "CodApertura", Ap, "IdSucursal", "1")
        Assert.Equal({"SPC", Z, "0", "Cobro registrado", Ap}, Fila("CrearCobrosSAP", "Cobro", Pago, "CodSucursal", 1).ItemArray)
        ' Paying the full 116 closes the invoice (DocStatus C).
        Assert.Equal("C", Servicio.EnCatalogo("SAP", "SELECT DocStatus FROM OINV WHERE NumAtCard = @p0", "Corte Z: " & Z))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCobroEnviadoASAP", "Caja", "SPC", "Apertura", Ap, "Sucursal", "1").Value)
        ' Once the payment is marked as sent, the opening no longer appears in the pending list.
        Assert.DoesNotContain(Ap, Servicio.Llamar("GetListadoCobrosPorEnviarSAP").ToString())

        ' Index 7 is MontoDescuento, so the credit note is sent without that column.
        Factura.Tables(1).Columns.RemoveAt(7)
        ' One unit at 50 plus 16 % gives the 58 checked in ORIN.
        Factura.Tables(1).Rows(0)("Cantidad") = 1D
        Assert.Equal("NC Procesada", Fila("CrearNCVentasConsolidado", "DatosFacturas", Factura, "CodSucursal", 1)("Descripcion"))
        Assert.Equal(58D, CDec(Servicio.EnCatalogo("SAP", "SELECT DocTotal FROM ORIN WHERE NumAtCard = @p0", "Corte Z: " & Z)))

        Dim Asiento As DataSet = Tabla(Tabla(New DataSet, "Fecha NomCaja NCorteZ CodCaja Error", New Object() {Date.Today, "Caja SP1", Z, "SP1", ""}),
            "NCorteZ CuentaSAP Monto", New Object() {Z, "1.1.02", 3.5D})
        ' An empty result table is the expected outcome. The entries are then checked in OJDT: two
        ' with Ref2 = Z and an amount of 3.5.
        Assert.Empty(Servicio.Tablas("CrearAsientoSAP", "Cobro", Asiento).Tables(0).Rows)
        Assert.Equal(2, CInt(Servicio.EnCatalogo("SAP", "SELECT COUNT(*) FROM OJDT WHERE Ref2 = @p0 AND LocTotal = 3.5", Z)))
    End Sub

    <Fact>
    Public Sub UnaVentaACreditoCreaElClienteYSuCobroLaCierra()
        Maestros()
        Cliente("SPX")
        Dim Z As String = Corte(), Cli As String = "SK" & Z
        ' Cli has never been created as a customer. The credit posting has to create it from the
        ' name in the header, which is checked in OCRD.
        Dim Factura As DataSet = Tabla(Tabla(New DataSet, "NumFactura CodCliente FechaFactura NomCliente Direccion CodigoMoneda NomCaja CodCaja NCorteZ Error",
            New Object() {"F" & Z, Cli, Date.Today, "Credito " & Z, "Valencia", "VES", "Corte Z: " & Z, "SP2", Z, ""}),
            "NumFactura NumLineas CodArticulo Descripcion Cantidad Precio PorcDescuento CodImpuesto CodigoAlmacen", New Object() {"F" & Z, 1D, "SP-ART", "Cuaderno", 1D, 100D, 10D, "SP16", "01"})
        Assert.Equal("Factura Procesada", Fila("CrearFacturasVentasCredito", "DatosFacturas", Factura, "CodSucursal", 1)("Descripcion"))
        Assert.Equal("Credito " & Z, Servicio.EnCatalogo("SAP", "SELECT CardName FROM OCRD WHERE CardCode = @p0", Cli))

        Dim Pago As DataSet = Tabla(New DataSet, "Cliente Fecha NCorteZ TipoCobro CuentaSAP Monto CodCaja CodApertura",
            New Object() {Cli, Date.Today, Z, "Transferencia", "1.1.03", 104.4D, "SP2", "A2"})
        Assert.Equal("Cobro registrado", Fila("CrearCobrosSAPCredito", "Cobro", Pago)("Descripcion"))
        Assert.Equal(104.4D, CDec(Servicio.EnCatalogo("SAP", "SELECT PaidToDate FROM OINV WHERE CardCode = @p0 AND DocStatus = 'C'", Cli)))
    End Sub

    <Fact>
    Public Sub SapRechazaUnArticuloDesconocidoYUnCobroSinFacturaAbierta()
        Maestros()
        Dim Z As String = Corte()
        Cliente("SPX")
        Dim Factura As DataSet = Tabla(Tabla(New DataSet, Hdr, New Object() {"SPX", "", Date.Today, "VES", "SP3", Z, "A3"}),
            "CodArticulo CodBarra Descripcion Cantidad Precio CodImpuesto CodigoAlmacen PorcDescuento", New Object() {"NO-EXISTE", "", "X", 1D, 5D, "SP16", "01", 0D})
        ' The credit note names an item SAP does not have. The result is -10 with the item code in
        ' the message, and no ORIN row is written for the cut.
        Dim R As DataRow = Fila("CrearNCVentasConsolidado", "DatosFacturas", Factura, "CodSucursal", 1)
        Assert.Equal("-10", R("Resultado").ToString().Trim())
        Assert.Contains("NO-EXISTE", R("Descripcion").ToString())
        Assert.Null(Servicio.EnCatalogo("SAP", "SELECT DocEntry FROM ORIN WHERE NumAtCard = @p0", "Corte Z: " & Z))

        ' SPX has no open invoice for this payment, so SAP refuses it with that message.
        Dim Pago As DataSet = Tabla(New DataSet, Cobro, New Object() {"SPX", Date.Today, Z, "Efectivo", "1.1.01", 10D, 10D, 0D, 0D, "SP3", "A3"})
        Assert.Contains("not an open invoice", Fila("CrearCobrosSAP", "Cobro", Pago, "CodSucursal", 1)("Descripcion").ToString())
        ' A payment that fails before SAP (a line without its amount) is not reported as done.
        Pago.Tables(0).Rows(0)("Monto") = DBNull.Value
        Assert.Equal("-1", Fila("CrearCobrosSAP", "Cobro", Pago, "CodSucursal", 1)("Resultado"))
    End Sub

    <Fact>
    Public Sub UnaEntradaDeSapPasaALaPdaSinNadaEnviado()
        ' The document number comes from the clock, at most eight digits, so each run syncs a new
        ' entry.
        Dim Doc As Decimal = DateTime.Now.Ticks Mod 100000000L
        Dim Entrada As DataSet = Tabla(New DataSet, "DocEntry DocNum DocCur BPLId BPLName WhsCode DocStatus CrtUserId CodeBars LineNum ItemCode LineStatus Quantity Price Currency Dscription UomCode UomEntry BaseQty TaxCode BinAbs",
            New Object() {Doc, Doc, "VES", "1", "Sede", "01", "O", "PDA", "750", 0D, "SP-ART", "O", 4D, 5D, "VES", "Cuaderno", "UND", 1D, 1D, "SP16", 0D})
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SincronizarEntradaPDA", "Documento", Doc, "Sucursal", "1", "Datos", Entrada))
        ' The second table holds the entry's lines: the 4 units from SAP with nothing sent yet.
        Dim Linea As DataRow = Servicio.Tablas("GetEntregaSap_PDAPorIntegrarEstructura", "Documento", Doc).Tables(1).Rows(0)
        Assert.Equal(4D, CDec(Linea("Quantity")))
        Assert.Equal(0D, CDec(Linea("CantEnviada")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SincronizarSerialesTransaccional", "documento", Doc, "Datos", Tabla(New DataSet, "itemcode DistNumber LocCode", New Object() {"SP-ART", "SN" & Doc, "01"})))
        Dim Serie As DataRow = Servicio.Tablas("Get_EntregasSapSerial", "CodigoArticulo", "SP-ART", "NroDoc", Doc).Tables(0).Rows(0)
        ' The serial row shows the document number in StatusDocumento and the warehouse given.
        Assert.Equal({"SN" & Doc, CStr(Doc), "01"}, {CStr(Serie("Serial")), CStr(Serie("StatusDocumento")), CStr(Serie("Almacen"))})
    End Sub

End Class
