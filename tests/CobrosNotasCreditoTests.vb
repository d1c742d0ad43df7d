''' <summary>
''' Customers and suppliers, payments (cobros), credit notes and customer advances through the
''' started service, on registers and customers of this area only ("C7", "N11", "A12", ...).
''' </summary>
<Collection("Servicio")>
Public Class CobrosNotasCreditoTests

    ''' <summary>
    ''' Each constant lists a table's column names separated by single spaces, the form Tabla
    ''' splits. A column the test does not name becomes Decimal 0, or today's date when its name
    ''' starts with Fecha, so a test only gives values for the fields it cares about.
    ''' </summary>
    Private Const CobroHdr As String = "NroCobro Rif CodCliente Cliente MontoCobro NFactura NCorteZ CodCaja NomCaja EnviadoASAP CodApertura CodigoVendedorPOS Orden NumCobroConsPOS Contado Error FechaCreacion FechaModificacion Usuario TasaUSD TasaEUR TasaCOP NumFactFiscal"
    Private Const CobroLine As String = "NroCobro NroLinea NFactura Monto FormadePago CuentaSAP CodFPago NCorteZ CodCaja NomCaja EnviadoASAP TipoCobro NTransaccion CodigoBanco NombreBanco CodApertura CodigoVendedorPOS Orden Usuario TarjetaCredito IdFPagoSAP PorcISLR MontoISLR PorcITF MontoITF Tasa MontoUSD BancotransferenciaUSD NTransaccionUSD ComentarioUSD MontoCambio TasaUSD TasaEUR TasaCOP TipoCobroIGTF FormadePagoIGTF CuentaSAPIGTF CodFPagoIGTF CodigoCuentaBancaria CodigoTarjeta CodigoBancoFPago CodigoCajaERP FormaPagoERP"
    Private Const Denominacion As String = "NCobro NFactura denominacion Serial Codcaja Comentario MontoPago TipoMoneda TipoTransaccion"
    Private Const NotaHdr As String = "NumNota NumTicketFiscal CodCliente NomCliente Direccion CodigoVendedorSAP NombreVendedorSAP CodigoVendedorPOS NombreVendedorPOS SubTotal PorcDescuento MontoDescuento MontoImpuesto Exento Total Comentario CodCaja NomCaja NCorteZ SerieSAP Rif Telefono EnviadoASAP FacturaAfectada FechaFactura CodApertura Orden CodigoMoneda FechaCreacion FechaModificacion Usuario Devuelto Aplicado TasaUSD TasaEUR TasaCOP TasaUSDFact TasaEURFact TasaCOPFact MontoIGTF CodCajaFactAfectada CodAperturaFactAfectada FormadePagoIGTF TipoCobroIGTF CodFPagoIGTF CuentaSAPIGTF TipoNotaCredito TotalUSD Motivo Aplicable DocumentoBase MontoAplicable MontoAplicableUSD NumFactFiscalAfectada SerialImpresoraFiscalAfectada NoFiscal Retencion PorcRetencion"
    Private Const NotaLine As String = "NumNota NumLineas CodArticulo Descripcion Cantidad Precio PorcDescuento MontoDescuento TotalLinea Exento CodigoAlmacen CodBarra MontoImpuesto CodCaja CodImpuesto PorcImpuesto TasaUSD TasaEUR TasaCOP TasaUSDFact TasaEURFact TasaCOPFact CodCajaFactAfectada CodAperturaFactAfectada PrecioUSD Serial Imei ArtSerializado ArtIMEI CodCombo TienePromocion CodPromocion ModPromocion PorcDescPro CantidadLlevar CantidadPagar CantidadMaximaExistencia CostoBs CostoUsd NumLineaFacturaAfectada ArtMedible ArtUMVenta ArtFactorUM CodigoListaPrecio TotalCantidadXUndMed"
    Private Const FacturaLine As String = "NumFactura NumLineas CodArticulo NumNotaCredito AplicoDescuentoEspecial PrecioUnt PrecioUntUSD CodListaArtAlt TotalCantidadXUndMed Precio_UM PrecioUsd_UM PrecioUnt_UM PrecioUntUSD_UM"
    Private Const FacturaHdr As String = "NumFactura NumTicketFiscal CodCliente NomCliente Direccion CodigoVendedorSAP NombreVendedorSAP CodigoVendedorPOS NombreVendedorPOS SubTotal PorcDescuento MontoDescuento MontoImpuesto Exento Total MontoSinAplicar NCobro Comentario CodCaja NomCaja NCorteZ SerieSAP Rif Telefono Cobrada EnEspera EnviadoASAP NumNotaCredito Almacen CodApertura Orden CodigoMoneda NumDocConsPOS DocEntry CodClienteContado Error Usuario Retencion Comprobante Tasa CantDiasCredito FechaVencimiento TipoFacturacion TasaUSD TasaEUR TasaCOP MontoIGTF BaseIGTF MontoSinAplicarUSD FacturaACredito RefFactCredito DocumentoBase NCotizacion TipoDescuento NoFiscal"
    Private Const VentaLine As String = "NumFactura NumLineas CodArticulo Descripcion Cantidad Precio PorcDescuento MontoDescuento TotalLinea Exento CodigoAlmacen CodBarra MontoImpuesto CodCaja CodImpuesto CodApertura Orden PorcImpuesto Devolucion NumNotaCredito CodTecnico NomTecnico PrecioUSD TotalLineaUSD IvaUSD DescuentoUSD Serial IMEI TasaUSD TasaEUR TasaCOP TienePromocion CodPromocion ModPromocion PorcDescPro CantidadLlevar CantidadPagar CantidadMaximaExistencia CostoBs CostoUsd ArtSerializado ArtIMEI CodCombo AutorizaDesc AutorizaCambioPrecio ArtMedible ArtUMVenta ArtFactorUM CodigoListaPrecio CodVendedorPOS AplicoDescuentoEspecial PrecioUnt PrecioUntUSD CodListaArtAlt TotalCantidadXUndMed Precio_UM PrecioUsd_UM PrecioUnt_UM PrecioUntUSD_UM"
    Private Const ReciboHdr As String = "NroRecibo CodCliente NomCliente TotalDeuda TotalAbonado MontoSinAplicar TotalDeudaUSD TotalAbonadoUSD MontoSinAplicarUSD CodCaja NomCaja CodApertura NomVendedorPOS CodigoVendedorPOS TasaUsd TasaEUR TasaCOP"
    Private Const ReciboLine As String = "NroRecibo NFactura NroCobro RefFactCredito TotalDeuda TotalAbonado MontoSinAplicar TotalDeudaUSD TotalAbonadoUSD MontoSinAplicarUSD CodCaja NomCaja CodApertura FechaFactura CodCajaFactura CodAperturaFactura CodigoVendedorPOS TasaUsd TasaEUR TasaCOP NumFactFiscal"
    Private Const ReintegroHdr As String = "NroReInt Rif NomCliente Monto MontoUsd NumNC NumNCFiscal CodCliente NCorteZ CodCaja NomCaja CodApertura CodSerieCaja CodigoVendedorPOS Usuario TasaUSD TasaEUR TasaCOP Orden"
    Private Const ReintegroLine As String = "NroReInt NroLinea NumNC NumNCFiscal Monto TipoCobro FormadePago NTransaccion NroLote CodigoBanco NombreBanco CuentaSAP CodFPago PorcISLR MontoISLR PorcITF MontoITF MontoUsd BancoTransferenciaOM NTransaccionOM TipoMonedaOM TasaUSD TasaEUR TasaCOP NCorteZ CodApertura CodCaja NomCaja CodigoVendedorPOS Usuario IdFPagoSAP"
    Private Const Vuelto As String = "NumFactura CodCliente NomCliente NCobro CodCaja NomCaja CodApertura MontoVuelto Tasa TotalUsd TipoMoneda TipoCobro CodigoVendedorPOS NombreVendedorPOS TasaUSD TasaEUR TasaCOP NumFactFiscal"
    Private Const Anticipo As String = "NroDoc CodCliente NomCliente Telefono Direccion CodApertura CodCaja NombreVendedorPOS CodigoVendedorPOS SaldoAnterior SaldoAnteriorUSD Monto MontoUSD Comentario TasaUSD TasaEUR TasaCOP"

    ''' <summary>
    ''' Adds to the DataSet a table of the given columns with one row: the named values (their type
    ''' gives the column's), today in Fecha* columns and 0 in the others.
    ''' </summary>
    Private Shared Function Tabla(Datos As DataSet, Columnas As String, ParamArray Valores() As Object) As DataRow
        ' Valores is read as name/value pairs. An odd count throws on Valores(i + 1), and a name
        ' given twice keeps its last value.
        Dim Dados As New Dictionary(Of String, Object)
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Dados(CStr(Valores(i))) = Valores(i + 1)
        Next
        ' Tables.Add() with no name gives default names (Table1, Table2, ...), so callers and the
        ' service reach these tables by position, in the order the Tabla calls are made.
        Dim T As DataTable = Datos.Tables.Add()
        For Each Nombre As String In Columnas.Split(" "c)
            ' A named value fixes the column's type, so "NumLineas", 1 makes an Integer column and
            ' "NumNotaCredito", "" a String one, while a Nothing value would throw on GetType.
            ' Names in Valores that are not in Columnas are ignored, and a column name listed
            ' twice makes Columns.Add throw.
            T.Columns.Add(Nombre, If(Dados.ContainsKey(Nombre), Dados(Nombre).GetType(), If(Nombre.StartsWith("Fecha"), GetType(Date), GetType(Decimal))))
        Next
        Dim Fila As DataRow = T.Rows.Add()
        For Each Columna As DataColumn In T.Columns
            ' CObj types the If as Object so today's Date and the Decimal 0 can share one
            ' expression. Each default fits its column, since unnamed columns are only ever Date
            ' or Decimal.
            Fila(Columna) = If(Dados.ContainsKey(Columna.ColumnName), Dados(Columna.ColumnName), If(Columna.DataType Is GetType(Date), CObj(Date.Today), 0D))
        Next
        Return Fila
    End Function

    Private Shared Function Filas(Metodo As String, ParamArray Argumentos() As Object) As DataRowCollection
        ' Only the first table of the returned DataSet is used, so Filas suits reads that return a
        ' single table.
        Return Servicio.Tablas(Metodo, Argumentos).Tables(0).Rows
    End Function

    Private Shared Function Unico(Prefijo As String) As String
        ' The "N" format gives 32 hex digits with no hyphens and the first 8 are kept. Unico("NC")
        ' thus yields a 10-character code that differs on each run and does not clash with
        ' documents stored by earlier runs.
        Return Prefijo & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A credit note of one line (invoice line 2 returned) and its 16 % tax.</summary>
    Private Shared Function Nota(Numero As String, Cliente As String) As DataSet
        Dim Datos As New DataSet
        ' Total 116 is the line's 100 plus the 16 of the tax table. CodCaja N11 and
        ' FacturaAfectada F11 tie the note to the invoice that Factura builds.
        Tabla(Datos, NotaHdr, "NumNota", Numero, "CodCliente", Cliente, "CodCaja", "N11", "CodApertura", "AP11", "FacturaAfectada", "F11", "Total", 116D, "Aplicable", True)
        Tabla(Datos, NotaLine, "NumNota", Numero, "NumLineas", 1, "CodArticulo", "B2", "CodCaja", "N11", "Cantidad", 1D, "TotalLinea", 100D, "NumLineaFacturaAfectada", 2)
        ' The tax table has its own column list, with PorcImpuesto left at Decimal 0. It is the
        ' third table (index 2), the one a later test breaks.
        Tabla(Datos, "NumNota CodCaja CodImpuesto PorcImpuesto MontoImpuesto", "NumNota", Numero, "CodCaja", "N11", "CodImpuesto", "IVA", "MontoImpuesto", 16D)
        Return Datos
    End Function

    ''' <summary>The invoice the note returns from: line 1 kept, line 2 returned.</summary>
    Private Shared Function Factura(Numero As String) As DataSet
        Dim Datos As New DataSet
        ' With no values this adds four Decimal columns holding one row of zeros. It takes index
        ' 0, so the invoice lines sit at index 1.
        Tabla(Datos, "NumDocConsPOS DocEntry CodClienteContado Error")
        Dim Linea As DataRow = Tabla(Datos, FacturaLine, "NumFactura", "F11", "NumLineas", 1, "CodArticulo", "B1", "NumNotaCredito", "", "PrecioUnt", 50D)
        Linea.Table.Rows.Add("F11", 2, "B2", Numero, 0D, 100D, 0D, 0D, 1D, 0D, 0D, 0D, 0D)
        Return Datos
    End Function

    <Fact>
    Public Sub ClientesYProveedoresSeGuardanYSeLeen()
        ' These are shared name/value pairs, all strings with booleans as "true"/"false", to which
        ' each save adds its own credit fields.
        Dim Cliente As String() = {"CodCliente", "C7", "RifCliente", "V-7", "NomCliente", "CLIENTE SIETE", "Telefono", "", "Telefono1", "", "Correo", "", "Estatus", "true", "Direccion", "", "E", "", "CreadoModificado", "false", "Agente", "", "CodigoRet", "", "NombreRet", "", "Tasa", "0", "correoe", "", "face", "", "twiter", "", "instag", "", "ListaPrecio", "1"}
        ' The back-office save is the only one that sends VentasACredito "true", with a limit of
        ' 500.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateClienteBackOffice", Cliente.Concat({"LimiteCredito", "500", "DiasCredito", "30", "VentasACredito", "true", "Bloqueado", "false", "Fidelizacion", "false", "PuntosAcumulados", "0", "PuntosCambiados", "0", "SaldoAcumulado", "0"}).ToArray()).Value)
        ' This later save sends LimiteCredito 800 and omits VentasACredito.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCliente", Cliente.Concat({"DiasCredito", "15", "LimiteCredito", "800"}).ToArray()).Value)
        ' Exactly one C7 row after two saves shows the second save updated the customer instead of
        ' adding another.
        Assert.Single(Filas("GetClienteSelectAll").Cast(Of DataRow).Where(Function(f) f("CodCliente").ToString() = "C7"))
        ' The read returns the later limit, 800 rather than 500, and VentasACredito is still true
        ' although the second save did not send it.
        Dim Credito As DataRow = Filas("GetDatosCreditoByCodCleinte", "Cedula", "C7")(0)
        Assert.Equal(800D, CDec(Credito("LimiteCredito")))
        Assert.True(CBool(Credito("VentasACredito")))

        ' Supplier round trip: save, read by Rif, delete by Rif, after which the same read returns
        ' no rows.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CREATE_PROVEDOR_UPDATE", "Id_Proveedor", "P7", "NombreProveedor", "PROVEEDOR SIETE", "Rif", "J-7", "Telefono", "", "Correo", "", "Direccion", "").Value)
        Assert.Equal("PROVEEDOR SIETE", Filas("GetProveedorSelect", "Rif", "J-7")(0)("NombreProveedor"))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("DeleteProveedor", "Rif", "J-7").Value)
        Assert.Empty(Filas("GetProveedorSelect", "Rif", "J-7"))
    End Sub

    <Fact>
    Public Sub UnCobroSeGuardaConSusLineasYDenominaciones()
        ' The next number is fetched before the payment method exists. Creating the method under
        ' that code is what makes the next call return a different number.
        Dim Forma As String = Servicio.Llamar("GetNextFormasPagoNumber").Value
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCondicionPago", "CodFPago", Forma, "Descripcion", "EFECTIVO USD", "TipoFPago", "EF", "CuentaSAP", "", "PorcRetISLR", 0, "PorcDebBanc", 0, "Activo", True, "CodCtaSAP", "", "TarjetaCredito", "", "IdFPagoSAP", "", "CodigoBanco", "", "CodigoTarjeta", "", "CodigoCuentaBancaria", "", "CodigoCajaERP", "", "FormaPagoERP", "").Value)
        Assert.Equal("EFECTIVO USD", Filas("GetFormaPagoSelect", "CodFPago", Forma)(0)("Descripcion"))
        Assert.NotEqual(Forma, Servicio.Llamar("GetNextFormasPagoNumber").Value)

        Dim Numero As String = Servicio.Llamar("GetNextNumCobro").Value
        Dim Cobro As New DataSet, Efectivo As New DataSet
        ' The read checks the header amount of 150. Customer and register C10 keep these rows
        ' within this test's own codes.
        Tabla(Cobro, CobroHdr, "NroCobro", Numero, "CodCliente", "C10", "CodCaja", "C10", "CodApertura", "AP10", "MontoCobro", 150D)
        Dim Linea As DataRow = Tabla(Cobro, CobroLine, "NroCobro", Numero, "NroLinea", 1, "CodFPago", Forma, "Monto", 100D)
        Linea.Table.Rows.Add(Linea.ItemArray)("NroLinea") = 2
        ' NCobro links the denomination row to the payment: one 20 note with TipoTransaccion
        ' COBRO.
        Tabla(Efectivo, Denominacion, "NCobro", Numero, "denominacion", 20, "MontoPago", 20D, "TipoTransaccion", "COBRO")
        ' Payment and cash tables go in one call, with an empty DataSet for the change part. The
        ' read afterwards must find the header, both lines and the denomination.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateCobroTrans", "Cobro", Cobro, "Efectivo2", Efectivo, "EfectivoVueltosOM", New DataSet).Value)

        Dim Leido As DataSet = Servicio.Tablas("GetTablaCobrosByCodigo", "NDocumento", Numero)
        Assert.Equal(150D, CDec(Leido.Tables("HDR").Rows(0)("MontoCobro")))
        ' Two LINE rows show the copied line was stored as a line of its own under its NroLinea.
        Assert.Equal(2, Leido.Tables("LINE").Rows.Count)
        Assert.Equal(20, CInt(Filas("GetTablasCobrosDenominacionUsByCodigo", "NCobro", Numero)(0)("Denominacion")))
        ' The saved number is read as an integer and the next one is expected one higher: if
        ' Numero were "41", the next would be 42.
        Assert.Equal(CInt(Numero) + 1, CInt(Servicio.Llamar("GetNextNumCobro").Value))
    End Sub

    <Fact>
    Public Sub UnaNotaDeCreditoSeGuardaYSeAplicaComoPago()
        Dim Numero As String = Unico("NC")
        ' The note and the invoice it returns from are saved together in one call.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateNotaCreditoTrans", "NotaCredito", Nota(Numero, "C11"), "Factura", Factura(Numero)).Value)

        ' The note is read back by note number and register, with HDR, LINE and IMPUESTO reached
        ' by name.
        Dim Leida As DataSet = Servicio.Tablas("GetTablasNCreditoByCodigo", "NDocumento", Numero, "CodCaja", "N11")
        Assert.Equal(116D, CDec(Leida.Tables("HDR").Rows(0)("Total")))
        Assert.Equal(100D, CDec(Leida.Tables("LINE").Rows(0)("PrecioUnt")))
        Assert.Equal(16D, CDec(Leida.Tables("IMPUESTO").Rows(0)("MontoImpuesto")))

        ' The lambda re-runs the query on each call and counts only this note. Other notes of
        ' customer C11 left by earlier runs therefore do not change the expected 1 and 0.
        Dim Disponibles = Function() Filas("GetNCreditoFormaPago", "CodCliente", "C11").Cast(Of DataRow).Count(Function(f) f("NumNota").ToString() = Numero)
        Assert.Equal(1, Disponibles())
        ' Marking the note applied for its register and apertura takes it off the notes offered as
        ' payment.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateNCreditoAplicado", "NumNota", Numero, "CodCaja", "N11", "CodApertura", "AP11").Value)
        Assert.Equal(0, Disponibles())
    End Sub

    <Fact>
    Public Sub UnAnticipoSeNumeraPorCajaYSumaAlSaldoAFavor()
        ' The number is requested per register, here A12.
        Dim Numero As String = Servicio.Llamar("GetNextCorrelativoReciboAnticipoCliente", "CodCaja", "A12").Value
        Dim Datos As New DataSet
        Tabla(Datos, Anticipo, "NroDoc", Numero, "CodCliente", "C12", "NomCliente", "CLIENTE DOCE", "CodCaja", "A12", "CodApertura", "AP12", "MontoUSD", 25D)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateAnticipoCliente", "datos", Datos).Value)
        ' The counter is advanced by this separate call after the save. Only after it does the
        ' next number differ.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoAnticipoCliente", "Correlativo", Numero, "CodCaja", "A12").Value)
        Assert.NotEqual(Numero, Servicio.Llamar("GetNextCorrelativoReciboAnticipoCliente", "CodCaja", "A12").Value)
        Assert.Equal(25D, CDec(Filas("GetAnticipoClienteRecibo", "NumDoc", Numero, "CodCaja", "A12", "CodApertura", "AP12")(0)("MontoUSD")))

        ' Sums MontoUSD over every row of the customer, so the balance is checked as a difference
        ' rather than an absolute value.
        Dim Saldo = Function() Filas("GetSaldoAFavorCliente", "CodCliente", "C12").Cast(Of DataRow).Sum(Function(f) CDec(f("MontoUSD")))
        ' Taken before the update so any balance left by earlier runs cancels out: with 40 before,
        ' 65 is expected after.
        Dim Antes As Decimal = Saldo()
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateSaldoAFavorCliente", "CodCliente", "C12", "MontoBs", 0, "MontoUSD", 25).Value)
        Assert.Equal(Antes + 25D, Saldo())
        ' The result is not checked. The balance fields are built from Antes, before and after
        ' adding 25, and the history read that follows must list this document.
        Servicio.Llamar("CreateUpdateSaldoAFavorHistorico", "CodCliente", "C12", "NomCliente", "CLIENTE DOCE", "NumDoc", Numero, "TipoDoc", "AC", "CodApertura", "AP12", "CodCaja", "A12", "MontoAFavorUSD", 25, "SaldoUSD", Antes + 25D, "SaldoUSDAnterior", Antes, "Tasa", "1")
        Assert.Contains(Filas("GetSaldoAFavorCliente_EstadoCuenta", "CodCliente", "C12").Cast(Of DataRow), Function(f) f("NumDoc").ToString() = Numero)
    End Sub

    <Fact>
    Public Sub UnaNotaDeCreditoQueFallaNoDejaNadaGuardado()
        Dim Numero As String = Unico("NC")
        Dim Datos As DataSet = Nota(Numero, "C11")
        ' Tables(2) is the tax table built by Nota; without its MontoImpuesto column the save must
        ' fail.
        Datos.Tables(2).Columns.Remove("MontoImpuesto")
        ' Assert.Throws passes only for exactly System.Exception, not a derived type, unlike the
        ' ThrowsAny used in other tests.
        Assert.Throws(Of Exception)(Function() Servicio.Llamar("CreateUpdateNotaCreditoTrans", "NotaCredito", Datos, "Factura", Factura(Numero)))
        Dim Leida As DataSet = Servicio.Tablas("GetTablasNCreditoByCodigo", "NDocumento", Numero, "CodCaja", "N11")
        ' Header and lines are checked as one sum that must be zero, so the failing tax table left
        ' neither the header nor the line stored.
        Assert.Equal(0, Leida.Tables("HDR").Rows.Count + Leida.Tables("LINE").Rows.Count)
    End Sub

    <Fact>
    Public Sub ElCorrelativoDeNotaDeCreditoPasaALaSiguienteSerieAlLlegarAlTope()
        ' Sending "01-001-00000041" stores the following number, 00000042, in the same series.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoCajaNotaCreditoNew", "CodCaja", "N75", "NumActualNCPOS", "01-001-00000041", "NumActualNCFiscal", "00000007", "Manual", False).Value)
        Assert.Equal("01-001-00000042", Filas("GetCajaSelect", "CodCaja", "N75")(0)("NumActualNCPOS"))
        ' At the top of the eight-digit counter, the next number starts series 002 at 00000001.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoCajaNotaCreditoNew", "CodCaja", "N75", "NumActualNCPOS", "01-001-99999999", "NumActualNCFiscal", "00000008", "Manual", False).Value)
        Dim Caja As DataRow = Filas("GetCajaSelect", "CodCaja", "N75")(0)
        Assert.Equal("01-002-00000001", Caja("NumActualNCPOS"))
        ' The fiscal counter is stored one past the value sent, 00000008 giving 00000009, in
        ' NumActualNC.
        Assert.Equal("00000009", Caja("NumActualNC"))
    End Sub

    <Fact>
    Public Sub LaDevolucionDeUnaFacturaACreditoBajaSuSaldoYLoQueQuedaPorDevolver()
        ' One unique code serves as both the invoice number and its apertura, so each run works on
        ' a fresh invoice.
        Dim Ap As String = Unico("F"), Venta As New DataSet, Cobro As New DataSet
        ' A credit invoice of 116, with all 116 still unapplied.
        Tabla(Venta, FacturaHdr, "NumFactura", Ap, "CodCliente", "C11", "CodCaja", "N11", "CodApertura", Ap, "Total", 116D, "MontoSinAplicar", 116D, "FacturaACredito", True)
        Tabla(Venta, VentaLine, "NumFactura", Ap, "NumLineas", 1, "CodArticulo", "B1", "CodCaja", "N11", "CodApertura", Ap, "Cantidad", 3D, "NumNotaCredito", "")
        ' A third, empty table is added so the invoice DataSet has three tables.
        Venta.Tables.Add()
        ' The invoice-payment table names only the invoice, register and total; its other columns
        ' default to 0.
        Tabla(Cobro, "NumFactura CodCaja CodCliente Orden NCobro DocEntry Total", "NumFactura", Ap, "CodCaja", "N11", "Total", 116D)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateFacturaTrans", "Factura", Venta, "Cobro", New DataSet, "Facturacobro", Cobro, "TipoFactura", "CREDITO", "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet).Value)

        ' These key pairs are shared by the line calls that follow; the register goes under
        ' "Caja".
        Dim Linea As Object() = {"NumFactura", Ap, "CodApertura", Ap, "Caja", "N11", "CodArticulo", "B1"}
        ' Returns 2 of the line's 3 units.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("GetUpdateFacturaLineCantidadDevuelta", Linea.Concat({"Cantidad", 2D, "NumLineas", 1}).ToArray()).Value)
        ' The remaining returnable quantity is 3 sold minus 2 returned, which is 1.
        Assert.Equal(1D, CDec(Filas("GetFacturaLineExistenciaNC", Linea.Concat({"NumLinea", 1}).ToArray())(0)("CantidadDisponible")))
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("GetUpdateFacturaLineDevuelto", Linea.Concat({"NumLineas", 1}).ToArray()).Value)
        ' Lowering the pending amount by 16 takes MontoSinAplicar from 116 to 100, as the read
        ' then checks.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateFacturaCreditoMontoPendiente", "NumFactura", Ap, "CodApertura", Ap, "Caja", "N11", "CodCliente", "C11", "Monto", 16D, "MontoUSD", 0D).Value)

        Dim Leida As DataSet = Servicio.Tablas("GetTablasFacturasByCodigonc", "NDocumento", Ap, "CodCaja", "N11", "CodApertura", Ap)
        Assert.Equal(100D, CDec(Leida.Tables("HDR").Rows(0)("MontoSinAplicar")))
        Assert.True(CBool(Leida.Tables("LINE").Rows(0)("Devolucion")))
        ' The same call with a customer other than the invoice's returns UNSUCCESSFULL.
        Assert.Equal("UNSUCCESSFULL", Servicio.Llamar("UpdateFacturaCreditoMontoPendiente", "NumFactura", Ap, "CodApertura", Ap, "Caja", "N11", "CodCliente", "OTRO", "Monto", 16D, "MontoUSD", 0D).Value)
    End Sub

    <Fact>
    Public Sub UnReciboDeCobroSeNumeraPorCajaYSeReimprime()
        ' Receipts are numbered per register, here R72.
        Dim Numero As String = Servicio.Llamar("GetNextCorrelativoReciboCobro", "CodCaja", "R72").Value
        Dim Recibo As New DataSet
        Tabla(Recibo, ReciboHdr, "NroRecibo", Numero, "CodCliente", "C72", "CodCaja", "R72", "CodApertura", "AP72", "TotalAbonado", 40D)
        Tabla(Recibo, ReciboLine, "NroRecibo", Numero, "NFactura", "F72", "CodCaja", "R72", "CodApertura", "AP72", "TotalAbonado", 40D)
        ' A line that fails leaves no header behind.
        Dim Roto As DataSet = Recibo.Copy()
        ' Copy keeps both layout and rows, so Roto differs from Recibo only in its line table
        ' lacking TotalAbonado.
        Roto.Tables(1).Columns.Remove("TotalAbonado")
        Assert.ThrowsAny(Of Exception)(Function() Servicio.Llamar("CreateUpdateReciboCobroTrans", "ReciboCobro", Roto, "TasaDolar", 1D))
        ' Roto's header had every column, yet nothing is found under the number.
        Assert.Empty(Servicio.Tablas("GetTablasReciboCobroByCodigoReimpresion", "NDocumento", Numero, "CodCaja", "R72", "CodApertura", "AP72").Tables("HDR").Rows)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateReciboCobroTrans", "ReciboCobro", Recibo, "TasaDolar", 1D).Value)
        ' As with advances, the counter moves on through a separate call after the save.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdateCorrelativoReciboCobro", "Correlativo", Numero, "CodCaja", "R72").Value)
        Assert.NotEqual(Numero, Servicio.Llamar("GetNextCorrelativoReciboCobro", "CodCaja", "R72").Value)

        Dim Leido As DataSet = Servicio.Tablas("GetTablasReciboCobroByCodigoReimpresion", "NDocumento", Numero, "CodCaja", "R72", "CodApertura", "AP72")
        Assert.Equal(40D, CDec(Leido.Tables("HDR").Rows(0)("TotalAbonado")))
        Assert.Equal("F72", Leido.Tables("LINE").Rows(0)("NFactura"))
        ' The reprint list for customer C72 must include this receipt.
        Assert.Contains(Filas("GetReciboCobroReimpresion", "CodCliente", "C72").Cast(Of DataRow), Function(f) f("NroRecibo").ToString() = Numero)
    End Sub

    <Fact>
    Public Sub UnReintegroYUnVueltoSeGuardanConSusDenominaciones()
        Dim Numero As String = Unico("RI"), Reintegro As New DataSet, Billetes As New DataSet, Vueltos As New DataSet
        Tabla(Reintegro, ReintegroHdr, "NroReInt", Numero, "NumNC", "NC73", "CodCaja", "R73", "Monto", 50D)
        Tabla(Reintegro, ReintegroLine, "NroReInt", Numero, "NroLinea", 1, "CodCaja", "R73", "Monto", 50D)
        ' The denomination row sets neither NCobro nor NFactura, so both stay at Decimal 0.
        Tabla(Billetes, Denominacion, "denominacion", 10, "MontoPago", 50D, "TipoTransaccion", "REINTEGRO")
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateUpdateReintegroTrans", "Reintegro", Reintegro, "Denominacion", Billetes).Value)
        Dim Leido As DataSet = Servicio.Tablas("GetTablaReitegroByCodigo", "NDocumento", Numero, "CodCaja", "R73")
        Assert.Equal("NC73", Leido.Tables("HDR").Rows(0)("NumNC"))
        Assert.Equal(50D, CDec(Leido.Tables("LINE").Rows(0)("Monto")))
        ' The denomination is still found under the refund number with NC73 as NFactura, so the
        ' save links it to the refund and to the note named in the refund header.
        Assert.Equal("NC73", Filas("GetTablasCobrosDenominacionUsByCodigo", "NCobro", Numero)(0)("NFactura"))

        ' The change row is keyed to the refund number through NCobro, under the register R73 and
        ' apertura AP73 that the read also uses.
        Tabla(Vueltos, Vuelto, "NCobro", Numero, "CodCaja", "R73", "CodApertura", "AP73", "MontoVuelto", 5D)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateVueltosOM", "Cobro", Vueltos).Value)
        Assert.Equal(5D, CDec(Filas("GetTablaVueltosSelectRow", "NDocumento", Numero, "CodCaja", "R73", "CodApertura", "AP73")(0)("MontoVuelto")))
    End Sub

End Class
