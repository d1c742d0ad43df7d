''' <summary>
''' Register opening, cash fund and count, X and Z closings, and the vault (operating registers,
''' balances, passes, vouchers, movements) through the started service, on data it stores itself.
''' </summary>
<Collection("Servicio")>
Public Class CajaBovedaTests

    Private Const Cierre As String = "FechaCierre Facturas Notas Efectivo Cheque Debito Credito TALim TiAlim Transferencia Dolares TransferenciaUSD TarjetaUSD Euros TransferenciaEuros TarjetaEuros Pesos TransferenciaPesos TarjetaPesos NC Egresos Retenciones Total Efectivo1 Cheque1 Debito1 Credito1 TALim1 TiAlim1 Transferencia1 Dolares1 TransferenciaUSD1 TarjetaUSD1 Euros1 TransferenciaEuros1 TarjetaEuros1 Pesos1 TransferenciaPesos1 TarjetaPesos1 NC1 Egresos1 Retenciones1 Total1 Efectivo2 Cheque2 Debito2 Credito2 TALim2 TiAlim2 Transferencia2 Dolares2 TransferenciaUSD2 TarjetaUSD2 Euros2 TransferenciaEuros2 TarjetaEuros2 Pesos2 TransferenciaPesos2 TarjetaPesos2 NC2 Egresos2 Retenciones2 Total2 TotalCierre Comentario CodCaja NCorteZ CodApertura CodVendedorPOS TotalPagoNotaCredito TotalPagoNotaCredito1 TotalPagoNotaCredito2 VueltoEfectivo VueltoEfectivo1 VueltoEfectivo2 VueltoEfectivoUSD VueltoEfectivoUSD1 VueltoEfectivoUSD2 VueltoEfectivoEUR VueltoEfectivoEUR1 VueltoEfectivoEUR2 VueltoEfectivoCOP VueltoEfectivoCOP1 VueltoEfectivoCOP2 VueltoOFP vueltoOFP1 VueltoOFP2 Sobrante Sobrante1 Sobrante2 PaseaBoveda PaseaBoveda1 PaseaBoveda2 IGTF TotalMerchant TotalMerchant1 TotalMerchant2 TotalMegaSoft TotalMegaSoft1 TotalMegaSoft2 TotalPagoMovil TotalPagoMovil1 TotalPagoMovil2 TotalAnticipos TotalAnticipos1 TotalAnticipos2 VueltoPagoMovil VueltoTransferencia VueltoTransferenciaOM FondoDeCaja TotalFacturaCredito TotalFacturaCredito1 TotalFacturaCredito2 TotalReintegros TotalReintegros1 TotalReintegros2 FacturasCredito TotalFacturaContado VueltoMerchant TasaDeCambio"
    Private Const CobroHdr As String = "NroCobro Rif CodCliente Cliente MontoCobro NFactura NCorteZ CodCaja NomCaja EnviadoASAP CodApertura CodigoVendedorPOS Orden NumCobroConsPOS Contado Error FechaCreacion FechaModificacion Usuario TasaUSD TasaEUR TasaCOP NumFactFiscal"
    Private Const CobroLine As String = "NroCobro NroLinea NFactura Monto FormadePago CuentaSAP CodFPago NCorteZ CodCaja NomCaja EnviadoASAP TipoCobro NTransaccion CodigoBanco NombreBanco CodApertura CodigoVendedorPOS Orden Usuario TarjetaCredito IdFPagoSAP PorcISLR MontoISLR PorcITF MontoITF Tasa MontoUSD BancotransferenciaUSD NTransaccionUSD ComentarioUSD MontoCambio TasaUSD TasaEUR TasaCOP TipoCobroIGTF FormadePagoIGTF CuentaSAPIGTF CodFPagoIGTF CodigoCuentaBancaria CodigoTarjeta CodigoBancoFPago CodigoCajaERP FormaPagoERP"
    Private Const Factura As String = "NumFactura NumTicketFiscal CodCliente NomCliente Direccion CodigoVendedorSAP NombreVendedorSAP CodigoVendedorPOS NombreVendedorPOS SubTotal PorcDescuento MontoDescuento MontoImpuesto Exento Total MontoSinAplicar NCobro Comentario CodCaja NomCaja NCorteZ SerieSAP Rif Telefono Cobrada EnEspera EnviadoASAP NumNotaCredito Almacen CodApertura Orden CodigoMoneda NumDocConsPOS DocEntry CodClienteContado Error Usuario Retencion Comprobante Tasa CantDiasCredito FechaVencimiento TipoFacturacion TasaUSD TasaEUR TasaCOP MontoIGTF BaseIGTF MontoSinAplicarUSD FacturaACredito RefFactCredito DocumentoBase NCotizacion TipoDescuento NoFiscal"
    Private Const Fondo As String = "NroFDC Numlinea CodApertura CodCaja NomCaja TipoMoneda Monto MontoBs MontoUSD CodVendedorPOS NomVendedorPOS TasaUsd TasaEur TasaCOP MontoApertura MontoAperturaUSD SaldoFDC SaldoFDCUSD CodigoSerieCaja"
    Private Const Pase As String = "NroPase Nrolinea CodApertura CodCaja NomCaja Tipo_Pase TipoMoneda Monto Comentario"
    Private Const Vale As String = "NroVale TipoTransaccion Motivo Monto MontoUSD RIF NomReceptor Direccion Telefono Comentario usuario AprobadoPor CodCtaSAP NConciliacion TasaUSD TasaEUR CodTenedorV NomTenedorV CodTransaccion NroLinea TipoMoneda CodTipoMoneda CodBovedaPrincipal NomBovedaPrincipal"
    Private Const Movimiento As String = "NroTransaccion TipoTransaccion Motivo Monto RIF NomReceptor Direccion Telefono Comentario SucursalOrigen CodSucursalOrigen SucursalDestino CodSucursalDestino usuario AprobadoPor CodCtaSAP TasaUSD TasaEUR TasaCOP CodTenedorV NomTenedorV Anulado NReferencia FechaAnulacion NroLinea TipoMoneda CodTipoMoneda"

    ''' <summary>
    ''' Adds a table of the given columns with one row: the named values (their type gives the
    ''' column's), today in Fecha* columns, 0 in the others.
    ''' </summary>
    Private Shared Function Tabla(Datos As DataSet, Nombre As String, Columnas As String, ParamArray Valores() As Object) As DataRow
        ' Values come as name/value pairs: even positions are column names and odd positions are
        ' their values. An odd count makes the last name read past the array and throw. Lookups
        ' ignore case, and a name given twice keeps its later value.
        Dim Dados As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Dados(CStr(Valores(i))) = Valores(i + 1)
        Next
        ' Tables.Add throws if the DataSet already has a table of this name, so each helper call
        ' needs a new name or a new DataSet.
        Dim T As DataTable = Datos.Tables.Add(Nombre)
        For Each Columna As String In Columnas.Split(" "c)
            ' A column named in the pairs takes the runtime type of its value, so passing "" makes
            ' it a String column and passing 1 makes it an Integer column; a Nothing value would
            ' throw here. Unnamed columns starting with "Fecha" are Date, and every other column
            ' is Decimal.
            T.Columns.Add(Columna, If(Dados.ContainsKey(Columna), Dados(Columna).GetType(), If(Columna.StartsWith("Fecha"), GetType(Date), GetType(Decimal))))
        Next
        ' Rows.Add with no arguments appends a row of defaults, which the loop below then
        ' overwrites column by column.
        Dim Fila As DataRow = T.Rows.Add()
        For Each Columna As DataColumn In T.Columns
            ' Only pairs whose names appear in the column list reach the row; any other pair is
            ' dropped silently. CObj gives the Date and the Decimal 0 a common Object type so one
            ' If can hold both.
            Fila(Columna) = If(Dados.ContainsKey(Columna.ColumnName), Dados(Columna.ColumnName), If(Columna.DataType Is GetType(Date), CObj(Date.Today), 0D))
        Next
        Return Fila
    End Function

    ''' <summary>
    ''' Calls a method whose first argument is a DataTable (Servicio.Llamar sends DataSets only): the
    ''' table's own schema, with its main-table mark, and its diffgram.
    ''' </summary>
    Private Shared Function ConTabla(Metodo As String, Nombre As String, Tabla As DataTable, Optional Otro As String = Nothing, Optional OtroValor As Object = Nothing) As String
        ' The envelope uses the SOAP 1.1 namespace, and every element in the body is qualified
        ' with the service's own namespace.
        Dim Ns As XNamespace = Servicio.Espacio, Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim Esquema As New IO.StringWriter, Filas As New IO.StringWriter
        ' The schema and the diffgram are written to separate writers because each must become its
        ' own child element of the parameter.
        Tabla.WriteXmlSchema(Esquema)
        Tabla.WriteXml(Filas, XmlWriteMode.DiffGram)
        ' If no extra parameter is given, the If yields Nothing, and LINQ to XML ignores null
        ' content, so the body then holds only the table parameter.
        Dim Sobre As New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Ns + Metodo,
            New XElement(Ns + Nombre, XElement.Parse(Esquema.ToString()), XElement.Parse(Filas.ToString())), If(Otro Is Nothing, Nothing, New XElement(Ns + Otro, OtroValor)))))
        Using Cliente As New Net.Http.HttpClient()
            Dim Pedido As New Net.Http.StringContent(Sobre.ToString(), Text.Encoding.UTF8, "text/xml")
            ' The SOAPAction value is the service namespace joined to the method name, wrapped in
            ' literal double quotes.
            Pedido.Headers.Add("SOAPAction", """" & Servicio.Espacio & Metodo & """")
            ' The call blocks on .Result instead of awaiting. The reply is parsed, and the text of
            ' the first element named Metodo plus "Result" is returned. If that element is
            ' missing, for example in a fault reply, First throws.
            Return XElement.Parse(Cliente.PostAsync(Servicio.Direccion, Pedido).Result.Content.ReadAsStringAsync().Result).Descendants(Ns + (Metodo & "Result")).First().Value
        End Using
    End Function

    Private Shared Function Unico(Prefijo As String) As String
        ' Format "N" gives 32 hex digits with no hyphens, and the first eight become the suffix,
        ' so "CBA" becomes an 11-character code. Each run then works on codes that no earlier run
        ' stored.
        Return Prefijo & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>Opens the register "CB" under the given code for seller V1, order 1, fund 100.</summary>
    Private Shared Sub Abrir(Apertura As String)
        ' Every test opens the same register code "CB" under seller V1 and Orden 1, and later
        ' queries in these tests use those same values.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateAperturaCaja", "CodApertura", Apertura, "CodCaja", "CB", "NomCaja", "Caja B", "FechaApertura", "", "MontoApertura", 100D,
            "Arqueo", False, "CodigoVendedorSAP", "S1", "NombreVendedorSAP", "Sap", "CodigoVendedorPOS", "V1", "NombreVendedorPOS", "Ana", "Comentario", "", "FechaCreacion", Date.Today,
            "FechaModificacion", Date.Today, "Usuario", "T", "FechaHoraArqueo", Date.Today, "Orden", 1))
    End Sub

    ''' <summary>The closing figures of a register as the till sends them: Efectivo cash, the rest 0.</summary>
    Private Shared Function Cifras(Apertura As String, Efectivo As Decimal, Corte As String) As DataSet
        Dim Ds As New DataSet
        ' Efectivo and Total get the same amount, so a closing of 120 has cash 120 and total 120,
        ' with every other figure 0. Facturas, Notas and Comentario become String columns because
        ' "" is passed for them.
        Tabla(Ds, "CIERRE", Cierre, "CodApertura", Apertura, "CodCaja", "CB", "CodVendedorPOS", "V1", "Efectivo", Efectivo, "Total", Efectivo,
              "Facturas", "", "Notas", "", "Comentario", "", "NcorteX", Corte, "NCorteZ", Corte)
        Return Ds
    End Function

    <Fact>
    Public Sub UnaAperturaRecibeFondoEgresosYCobrosYSeArquea()
        ' The opening code is new, so it must report available before the opening and unavailable
        ' after it.
        Dim Ap As String = Unico("CBA")
        Assert.Equal("true", Servicio.Valor("VerificaNextAperturaCajaNumberDisponible", "CodApertura", Ap))
        Abrir(Ap)
        Assert.Equal("false", Servicio.Valor("VerificaNextAperturaCajaNumberDisponible", "CodApertura", Ap))

        Dim Almacen As New DataSet, Forma As New DataSet
        ' The warehouse flag is Boolean because True is passed. The one payment-form DataSet is
        ' sent both as the payment forms and as the refund forms.
        Tabla(Almacen, "A", "CodigoAlmacen AlmacenPredeterminado", "CodigoAlmacen", "CBA1", "AlmacenPredeterminado", True)
        Tabla(Forma, "F", "CodFPago", "CodFPago", "CBEF")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCaja", "CodCaja", "CB", "NomCaja", "Caja B", "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "CodSeriePOS", "CB",
            "DatosAlmacenes", Almacen, "DatosFormaPago", Forma, "DatosFormaReintegro", Forma))
        ' The next fund number is read before saving, so the check after the save can confirm that
        ' the counter moved past it.
        Dim Numero As String = Servicio.Valor("GetNextNumberFDC", "CodCaja", "CB")
        Dim Fdc As New DataSet
        Tabla(Fdc, "HDR", Fondo, "NroFDC", Numero, "CodApertura", Ap, "CodCaja", "CB", "CodVendedorPOS", "V1", "MontoApertura", 100D)
        ' The header and the line share NroFDC, CodApertura and seller. The line supplies MontoBs
        ' directly as 365 next to 10 USD, and the total read below must return that 365.
        Tabla(Fdc, "LINE", Fondo, "NroFDC", Numero, "Numlinea", 1, "CodApertura", Ap, "CodCaja", "CB", "CodVendedorPOS", "V1", "TipoMoneda", "USD", "Monto", 10D, "MontoBs", 365D, "MontoUSD", 10D)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateFondoDeCaja", "DatosFDC", Fdc))
        Assert.NotEqual(Numero, Servicio.Valor("GetNextNumberFDC", "CodCaja", "CB"))
        Assert.Equal(365D, CDec(Servicio.Tablas("GetTotalFondoCajaByCodApertura", "CodApertura", Ap, "CodVendedorPOS", "V1").Tables(0).Rows(0)("MontoBs")))

        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateArqueoCaja_Egresos", "CodApertura", Ap, "CodCaja", "CB", "CodigoVendedorPOS", "V1", "Orden", 1, "CodEgreso", 1,
            "CodTipoEgreso", "E1", "TipoEgreso", "TAXI", "Monto", 30D, "Id_Usuario", "T", "NombreUsuario", "T", "Comentario", ""))
        Dim Cobro As New DataSet
        ' MontoCobro 250 matches the two cash lines built next: 200 on the first line and 50 on
        ' the second.
        Tabla(Cobro, "HDR", CobroHdr, "NroCobro", Ap, "CodCaja", "CB", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1, "MontoCobro", 250D)
        Dim Linea As DataRow = Tabla(Cobro, "LINE", CobroLine, "NroCobro", Ap, "NroLinea", 1, "CodCaja", "CB", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1, "TipoCobro", "EFECTIVO", "Monto", 200D)
        ' Rows.Add(ItemArray) appends a copy of the first line and returns the new row, so only
        ' its NroLinea changes to 2 here.
        Linea.Table.Rows.Add(Linea.ItemArray)("NroLinea") = 2
        Linea.Table.Rows(1)("Monto") = 50D
        ' Empty DataSets stand for the two change-related parameters, since this collection has no
        ' change.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCobroTrans", "Cobro", Cobro, "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet))

        ' The per-seller amounts come back as separate named tables. Each table's first row must
        ' carry what was stored above: 250 collected, 30 spent and 10 USD in the fund.
        Dim Montos As DataSet = Servicio.Tablas("GetArqueoCaja_MontosporVendedor", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1)
        Assert.Equal(250D, CDec(Montos.Tables("Montos").Rows(0)("Monto")))
        Assert.Equal(30D, CDec(Montos.Tables("Egresos").Rows(0)("Monto")))
        Assert.Equal(10D, CDec(Montos.Tables("FondoDeCaja").Rows(0)("MontoUSD")))

        ' CreateArqueoCaja takes a DataTable, so it goes through ConTabla with Orden as the extra
        ' element. The counted 220 equals the 250 collected minus the 30 expense, and the
        ' read-back must return the same 220.
        Assert.Equal("SUCCESSFULL", ConTabla("CreateArqueoCaja", "Datos", Cifras(Ap, 220D, "").Tables(0), "Orden", 1))
        Assert.Equal(220D, CDec(Servicio.Tablas("GetArqueoCaja_MontosSelectrow", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1).Tables(0).Rows(0)("TotalEfectivo")))
    End Sub

    <Fact>
    Public Sub UnCierreXYUnCierreZSeGuardanLeenYResumen()
        Dim Ap As String = Unico("CBX")
        Abrir(Ap)
        ' The X closing goes through Valor with the whole DataSet, and both cut fields carry "X1"
        ' so the report can be looked up by that number.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("NORVALORCierreDeCaja_X", "Datos", Cifras(Ap, 120D, "X1")))
        Assert.Equal(120D, CDec(Servicio.Tablas("GetCierre_X_Reporte", "NCierre", "X1", "CodApertura", Ap, "CodCaja", "CB", "CodigoVendedorPOS", "V1").Tables("tabla1").Rows(0)("Efectivo")))
        Assert.Single(Servicio.Tablas("NORVALOR_CIERRE_Z_ArqueosX", "CodApertura", Ap, "CodCaja", "CB").Tables(0).Rows)
        ' After one X closing, this check reports "true". The invoice test shows it reporting
        ' "false" before any X cut exists.
        Assert.Equal("true", Servicio.Valor("NORVALOR_CIERRE_Z_VerificaCantCierresX", "CodApertura", Ap, "CodCaja", "CB"))

        ' Each Z call builds a new DataSet through Cifras rather than reusing one, since a table
        ' can belong to only one DataSet.
        Assert.Equal("SUCCESSFULL", ConTabla("NORVALORCierreDeCaja", "Datos", Cifras(Ap, 120D, "Z1").Tables(0)))
        Assert.Equal("SUCCESSFULL", ConTabla("CreateCierreCaja", "Datos", Cifras(Ap, 120D, "Z1").Tables(0), "NombreVendedorPos", "Ana"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateAperturaCajaCerrar", "CodApertura", Ap))
        ' This local Cierre hides the column-list constant for the rest of the method; Cifras is a
        ' separate method and still sees the constant.
        Dim Cierre As DataSet = Servicio.Tablas("GetStructuraTablasCierre", "CodApertura", Ap)
        Assert.True(CBool(Cierre.Tables("Apertura").Rows(0)("Cerrado")))
        ' The Z number "Z1" sent in the closing figures is what the opening row must report as
        ' NCierre once the opening is closed.
        Assert.Equal("Z1", Cierre.Tables("Apertura").Rows(0)("NCierre"))
        Assert.Equal(120D, CDec(Cierre.Tables("Apertura").Rows(0)("TotalEfectivo")))
        Assert.Single(Cierre.Tables("Cierre").Rows)
        ' Only the table count is checked, not the contents of the nine tables.
        Assert.Equal(9, Servicio.Tablas("GetCierre_Z_MovimientosCaja", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1).Tables.Count)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateTransaccionesCorteZ", "NCierre", "Z1", "CodApertura", Ap, "CodVendedor", "V1", "Orden", 1, "Numero", "Z1", "CodCaja", "CB"))

        Servicio.Ajustes()
        ' The summary is created only after the opening is closed and the Z cut is stamped on its
        ' transactions.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateNORVALOR_RESUMENCIERRECAJA", "CodApertura", Ap, "CodCaja", "CB"))
    End Sub

    ''' <summary>A pass of one USD line from register CB's opening to the operating register given.</summary>
    Private Shared Function PasarABoveda(Ap As String, Boveda As String, Monto As Decimal) As String
        Dim Numero As String = Unico("PB"), Monedas As New DataSet
        ' The single line's Monto equals TotalPase, so the pass total and its lines agree. The
        ' pass starts neither posted nor rejected, with no receiver.
        Tabla(Monedas, "LINE", Pase, "NroPase", Numero, "Nrolinea", 1, "CodApertura", Ap, "CodCaja", "CB", "NomCaja", "Caja B", "Tipo_Pase", "EFECTIVO", "TipoMoneda", "USD", "Monto", Monto, "Comentario", "")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdatePaseBoveda", "Numero", Numero, "CodApertura", Ap, "CodCaja", "CB", "NomCaja", "Caja B", "Fecha", Date.Today, "TotalPase", Monto,
            "Usuario", "T", "Autorizado", "T", "Recibido", "", "Contabilizado", False, "Rechazado", False, "FechaContabilizado", Date.Today, "Comentario", "", "Comentario1", "",
            "DataMonedas", Monedas, "idcajaoperativa", Boveda, "nomcajaoperativa", "Boveda", "TasaUSD", 36.5D, "TasaEUR", 40D, "TasaCOP", 0.01D, "CodigoVendedorPOS", "V1", "NombreVendedorPOS", "Ana"))
        Return Numero
    End Function

    <Fact>
    Public Sub UnPaseABovedaSeApruebaYSumaAlSaldoDeLaCajaOperativa()
        Dim Boveda As String = Unico("BO"), Ap As String = Unico("CBP")
        ' The operating register gets a unique code, so its balance starts from nothing stored by
        ' earlier runs.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateCajaOperativa", "Id_CajaOperativa", Boveda, "Descripcion", "Boveda principal", "Fecha_Creacion", Date.Today, "Fecha_Modificacion", Date.Today,
            "Usuario", "T", "CuentaContable", "", "ContraPartida", "", "NombreCuenta", "", "NombreCuenta1", "", "Tipocaja", 1))
        Assert.Equal("Boveda principal", Servicio.Tablas("GetCajaOperativaSelect", "Caja", Boveda).Tables(0).Rows(0)("Descripcion"))
        ' After the counter is set to PB-000041, the next read must return PB-000042, which shows
        ' the stored number advanced by one with its zero padding kept.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateCorrelativoPaseBoveda", "CodCaja", "CB", "NumPaseBoveda", "PB-000041"))
        Assert.Equal("PB-000042", Servicio.Tablas("GetPaseBovedaCorrelativo", "CodCaja", "CB").Tables(0).Rows(0)(0))
        Abrir(Ap)
        Dim Numero As String = PasarABoveda(Ap, Boveda, 40D)
        Assert.Equal(Boveda, Servicio.Tablas("GetPasesBovedaSelectAll", "CodCaja", "CB", "CodApertura", Ap).Tables(0).Rows(0)("CodBovedaPrincipal"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdatePasesBovedaAprobado", "NroPase", Numero, "CodCaja", "CB", "CodApertura", Ap, "Usuario", "Jefe"))
        ' The approved 40 USD pass must appear in the X report of the register opening.
        Assert.Equal(40D, CDec(Servicio.Tablas("GetArqueoCaja_PaseBoveda", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "TipoReporte", "X").Tables(0).Rows(0)("Monto")))

        ' The pairs put the SaldoDisponible value at index 11: names sit at even positions, and
        ' SaldoDisponible is the sixth name.
        Dim Saldo As Object() = {"CodigoTipoCaja", Boveda, "TipoCaja", "Boveda", "CodigoMoneda", "USD", "TipoMoneda", "DOLAR", "MontoApertura", 0D, "SaldoDisponible", 40D,
            "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T", "EnviadoASAP", False}
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateSaldoDisponibleSuma", Saldo))
        ' A second add with the same data must add again rather than replace the balance.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateSaldoDisponibleSuma", Saldo))
        Saldo(11) = 15D
        ' Trace of the balance: 40 + 40 = 80 after the two adds, and 80 − 15 = 65 after this
        ' subtraction, which is what the search must return.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateSaldoDisponibleResta", Saldo))
        Assert.Equal(65D, CDec(Servicio.Tablas("GetBuscarSaldoDisponible", "Codigo", Boveda).Tables(0).Rows(0)("SaldoDisponible")))
    End Sub

    <Fact>
    Public Sub UnPaseRechazadoNoCuentaEnElArqueoNiSePuedeAprobar()
        Dim Ap As String = Unico("CBR")
        Abrir(Ap)
        ' "BOR" is an operating register code that this test never creates.
        Dim Numero As String = PasarABoveda(Ap, "BOR", 25D)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdatePaseBovedaLineRechazado", "NroPase", Numero, "CodCaja", "CB", "CodApertura", Ap, "Motivo", "Falta", "Usuario", "Jefe"))
        ' Once the pass is rejected, approving it must report "UNSUCCESSFULL".
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("UpdatePasesBovedaAprobado", "NroPase", Numero, "CodCaja", "CB", "CodApertura", Ap, "Usuario", "Jefe"))
        Assert.Empty(Servicio.Tablas("GetArqueoCaja_PaseBoveda", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "TipoReporte", "X").Tables(0).Rows)
        ' The listing covers only today and only the RECHAZADO status, and the rejected pass must
        ' appear among its rows.
        Assert.Contains(Servicio.Tablas("ListadoPasesLiberadosRechazadosXEstatus", "FechaInicio", Date.Today, "FechaFin", Date.Today, "Estatus", "RECHAZADO", "CodCaja", "CB").Tables(0).Rows.Cast(Of DataRow), Function(f) f("NroPase").ToString() = Numero)
    End Sub

    <Fact>
    Public Sub UnVendedorSeAgregaALaAperturaYSeQuita()
        Dim Ap As String = Unico("CBV")
        ' Adding a seller to an opening that does not exist yet must fail.
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("CreateUpdateAperturaCajaUser", "CodApertura", Ap, "CodigoVendedorPOS", "V2", "NombreVendedorPOS", "Luis"))
        Abrir(Ap)
        ' This method answers "False" with a capital F, unlike the lowercase "true" and "false"
        ' from the other checks, and the comparison is exact.
        Assert.Equal("False", Servicio.Valor("ArqueoCaja_VerifyAddUser", "CodApertura", Ap))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateAperturaCajaUser", "CodApertura", Ap, "CodigoVendedorPOS", "V2", "NombreVendedorPOS", "Luis"))
        ' The added seller is the second Arqueo row and gets Orden 2, following V1's Orden 1.
        Assert.Equal(2, CInt(Servicio.Tablas("GetStructuraTablasCierre", "CodApertura", Ap).Tables("Arqueo").Rows(1)("Orden")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ArqueoCaja_DeleteUser", "CodApertura", Ap, "CodigoVendedorPOS", "V2"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("AperturaCaja_Delete", "CodApertura", Ap, "CodigoVendedorPOS", "V1"))
        ' Once both sellers are removed, the opening code must report available again.
        Assert.Equal("true", Servicio.Valor("VerificaNextAperturaCajaNumberDisponible", "CodApertura", Ap))
    End Sub

    <Fact>
    Public Sub UnValeSeGuardaSeLeeYSeCierra()
        Dim Numero As String = Servicio.Valor("GetValesCorrelativo")
        Dim Vales As New DataSet, Facturas As New DataSet
        For Each Nombre As String In {"HDR", "LINE"}
            ' HDR and LINE are built from the same column list with the same values, so the header
            ' also carries NroLinea 1 and account C1.
            Tabla(Vales, Nombre, Vale, "NroVale", Numero, "NroLinea", 1, "TipoMoneda", "USD", "Monto", 12D, "NomReceptor", "Pedro", "CodCtaSAP", "C1")
        Next
        ' A second line on another account keeps its own account.
        Dim Segunda As DataRow = Vales.Tables("LINE").Rows.Add(Vales.Tables("LINE").Rows(0).ItemArray)
        Segunda("NroLinea") = 2 : Segunda("CodCtaSAP") = "C2"
        Assert.Equal("SUCCESSFULL", Servicio.Valor("Create_Vales", "datos", Vales))
        Dim Leido As DataSet = Servicio.Tablas("GetValesAll", "Nrodoc", Numero, "fecha", Date.Today)
        Assert.Equal("Pedro", Leido.Tables("HDR").Rows(0)("NomReceptor"))
        ' The line accounts are compared as a sequence, so they must come back in the order C1,
        ' C2.
        Assert.Equal({"C1", "C2"}, Leido.Tables("LINE").Rows.Cast(Of DataRow).Select(Function(f) f("CodCtaSAP").ToString()))
        ' Reading the same number with yesterday's date must return no header, so the date is part
        ' of the lookup.
        Assert.Empty(Servicio.Tablas("GetValesAll", "Nrodoc", Numero, "fecha", Date.Today.AddDays(-1)).Tables("HDR").Rows)
        Assert.NotEqual(Numero, Servicio.Valor("GetValesCorrelativo"))

        Tabla(Facturas, "FACT", "NroVale CodTransaccion CodProveedor Proveedor NroFactura FechaFactura Monto CodCtaSAP TasaUSD TasaEUR MontoUsd Estatus CodArticulo NomArticulo Cantidad PrecioUnitario Iva TotalLinea",
              "NroVale", Numero, "NroFactura", "F1", "Monto", 12D, "Estatus", True)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdate_Vales_factura", "NroVale", Numero, "datos", Facturas))
        Assert.Contains(Servicio.Tablas("GetValesAConciliarAll").Tables(0).Rows.Cast(Of DataRow), Function(f) f("NroVale").ToString() = Numero)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("Cerrar_Vale", "Nrodoc", Numero, "ComentarioVale", "Conciliado", "Cerrado", True))
        ' After closing, the voucher must be gone from the general search while still having
        ' existed for reconciliation just before.
        Assert.DoesNotContain(Servicio.Tablas("GetbusquedavalesAll").Tables(0).Rows.Cast(Of DataRow), Function(f) f("NroVale").ToString() = Numero)
    End Sub

    <Theory>
    <InlineData("GetMovimientoBovedaCorrelativo", "CreateUpdate_MovimientoBoveda", "UpdateMoviminetoBovedaEgresoAnulado", "GetMovimientosBovedaAll")>
    <InlineData("GetMovimientoBovedaCorrelativoIngresos", "CreateUpdate_MovimientoBovedaIngresos", "UpdateMoviminetoBovedaIngresoAnulado", "GetMovimientosBovedaIngresosAll")>
    Public Sub UnMovimientoDeBovedaSeGuardaYSeAnula(Correlativo As String, Crear As String, Anular As String, Leer As String)
        Dim Numero As String = Servicio.Valor(Correlativo)
        Dim Mov As New DataSet
        For Each Nombre As String In {"HDR", "LINE"}
            Tabla(Mov, Nombre, Movimiento, "NroTransaccion", Numero, "NroLinea", 1, "TipoMoneda", "USD", "Monto", 70D, "Anulado", "0", "Motivo", "Deposito")
        Next
        ' A line that fails leaves no header behind.
        Dim Rota As DataSet = Mov.Copy()
        Rota.Tables("LINE").Columns.Remove("Monto")
        Assert.NotEqual("SUCCESSFULL", Servicio.Valor(Crear, "datos", Rota))
        ' The failed save must leave no header under the same number and today's date.
        Assert.Empty(Servicio.Tablas(Leer, "Nrodoc", Numero, "fecha", Date.Today).Tables("HDR").Rows)
        Assert.Equal("SUCCESSFULL", Servicio.Valor(Crear, "datos", Mov))
        Assert.NotEqual(Numero, Servicio.Valor(Correlativo))
        ' Voiding with a wrong date returns "-1", and the movement must stay invisible under that
        ' date.
        Assert.Equal("-1", Servicio.Valor(Anular, "NroTransaccion", Numero, "FechaTransaccion", Date.Today.AddDays(-1), "NReferencia", "R0"))
        Assert.Empty(Servicio.Tablas(Leer, "Nrodoc", Numero, "fecha", Date.Today.AddDays(-1)).Tables("HDR").Rows)
        ' Voiding with the right date returns "0". Anulado was created as a String column from
        ' "0", so the void shows up as the string "1".
        Assert.Equal("0", Servicio.Valor(Anular, "NroTransaccion", Numero, "FechaTransaccion", Date.Today, "NReferencia", "R1"))
        Dim Leido As DataSet = Servicio.Tablas(Leer, "Nrodoc", Numero, "fecha", Date.Today)
        Assert.Equal("1", Leido.Tables("HDR").Rows(0)("Anulado"))
        ' The void must keep the line amount of 70 unchanged.
        Assert.Equal(70D, CDec(Leido.Tables("LINE").Rows(0)("Monto")))
    End Sub

    <Fact>
    Public Sub LasFacturasDeLaAperturaSeTotalizanYSeMarcanConElCorteX()
        Dim Ap As String = Unico("CBF"), Fac As New DataSet, Cobro As New DataSet
        Abrir(Ap)
        Tabla(Fac, "HDR", Factura, "NumFactura", Ap, "CodCaja", "CB", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1, "Total", 60.76D, "FacturaACredito", True, "EnEspera", False, "Cobrada", False)
        ' LINE and IMPUESTOS are added with no columns, so the invoice is sent without item or tax
        ' lines.
        Fac.Tables.Add("LINE") : Fac.Tables.Add("IMPUESTOS")
        Tabla(Cobro, "FC", "NumFactura CodCaja CodCliente Orden NCobro DocEntry Total", "NumFactura", Ap, "CodCaja", "CB", "Total", 116D)
        ' The same DataSet is sent twice, its header row changed each time: totals 60.76 and 10,
        ' which add up to 70.76.
        For Each Total As Decimal In {60.76D, 10D}
            ' Appending the total to the opening code gives each of the two invoices its own
            ' number.
            Fac.Tables("HDR").Rows(0)("NumFactura") = Ap & Total : Fac.Tables("HDR").Rows(0)("Total") = Total
            Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateFacturaTrans", "Factura", Fac, "Cobro", New DataSet, "Facturacobro", Cobro, "TipoFactura", "CREDITO", "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet))
        Next

        ' The sum of the two credit invoices, 60.76 + 10 = 70.76, comes back as plain text
        ' "70.76". The register status XML below shows the same sum with four decimals.
        Assert.Equal("70.76", Servicio.Valor("GetTotalFacturadoImpresora", "CodCaja", "CB", "CodApertura", Ap, "Cobrada", False))
        Assert.Contains("<TotalFacturado>70.7600</TotalFacturado>", Servicio.Llamar("GetCajas_TotalesyEstatus", "Fecha", Date.Today).ToString())
        Assert.Equal(70.76D, CDec(Servicio.Tablas("GetArqueoCaja_FacturaCredito", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "TipoReporte", "X").Tables(0).Rows(0)("Total")))
        ' The check reports "false" while no invoice of the opening carries an X cut, and "true"
        ' after the X1 mark.
        Assert.Equal("false", Servicio.Valor("NORVALOR_CIERRE_Z_VerificaCantCierresX", "CodApertura", Ap, "CodCaja", "CB"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("NORVALOR_FACTURAHDR_Update_X", "CodCaja", "CB", "CodApertura", Ap, "NCorteX", "X1", "FechaFactura", Date.Today))
        Assert.Equal("true", Servicio.Valor("NORVALOR_CIERRE_Z_VerificaCantCierresX", "CodApertura", Ap, "CodCaja", "CB"))
        ' A second X mark on invoices already marked X1 must report "UNSUCCESSFULL".
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("NORVALOR_FACTURAHDR_Update_X", "CodCaja", "CB", "CodApertura", Ap, "NCorteX", "X2", "FechaFactura", Date.Today))
        ' The Contadores table must count both invoices of the opening.
        Assert.Equal(2, CInt(Servicio.Tablas("GetCierre_Z_MovimientosCaja", "CodApertura", Ap, "CodigoVendedorPOS", "V1", "Orden", 1).Tables("Contadores").Rows(0)("Facturas")))
    End Sub

End Class
