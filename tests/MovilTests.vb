''' <summary>
''' The mobile sales app (JSON over HTTP POST), the breakdown of SAP sales offers into boxes and the
''' licence lookup, through the started service on data the tests give it.
''' </summary>
<Collection("Servicio")>
Public Class MovilTests

    ''' <summary>This run's key, so that runs on one database don't meet.</summary>
    Private Shared ReadOnly K As String = Now.ToString("HHmmssf")

    ''' <summary>
    ''' Passes the method name and its alternating parameter names and values to Servicio.Tablas and
    ''' keeps only the first table of the result, which is all that most checks read.
    ''' </summary>
    Private Shared Function Tabla(Metodo As String, ParamArray Argumentos() As Object) As DataTable
        Return Servicio.Tablas(Metodo, Argumentos).Tables(0)
    End Function

    ''' <summary>Calls a method the way the app does: HTTP POST with a JSON object; returns the body.</summary>
    Private Shared Function Movil(Metodo As String, Json As String) As String
        ' A new client serves each call and is disposed afterwards. The blocking .Result calls
        ' keep each test sequential.
        Using Cliente As New Net.Http.HttpClient()
            Dim Pedido As New Net.Http.StringContent(Json, Text.Encoding.UTF8, "application/json")
            ' The body is returned whatever the HTTP status. A string result arrives JSON-encoded,
            ' so success reads as "SUCCESSFULL" with its quotes, while a number such as a
            ' quotation correlative comes back bare.
            Return Cliente.PostAsync(Servicio.Direccion & "/" & Metodo, Pedido).Result.Content.ReadAsStringAsync().Result
        End Using
    End Function

    ''' <summary>A customer, an article with stock, and the pieces of JSON the app sends for them.</summary>
    Private Shared Function Venta(Cliente As String, Articulo As String) As String
        ' Sets up a customer through the app's own JSON method, then one article and its stock
        ' through the service directly. It returns the fields that every header and line of the
        ' sale shares.
        Servicio.Ajustes()
        Assert.Equal("""SUCCESSFULL""", Movil("CreateUpdateClienteMovil", "{""CodCliente"":""" & Cliente & """,""RifCliente"":""" & Cliente & """,""NomCliente"":""Ana"",""Telefono"":""0412"",""Telefono1"":"""",""Correo"":""a@x.com"",""Estatus"":true,""Direccion"":""Calle 1"",""E"":"""",""CreadoModificado"":""1"",""Fecha"":"""",""Contribuyente"":false,""CodigoRet"":"""",""NombreRetencion"":"""",""Tasa"":0,""Facebook"":"""",""Instagram"":"""",""Twitter"":"""",""Puntos"":0}"))
        Dim Articulos As DataSet = Servicio.Tablas("GetArticulosSapSelectAll")
        ' The select-all result serves only as a schema here. Clearing it means the create call
        ' receives the single article built below and no existing ones.
        Articulos.Tables(0).Rows.Clear()
        Dim Fila As DataRow = Servicio.Fila(Articulos.Tables(0))
        Fila("CodArticulo") = Articulo : Fila("NomArticulo") = "Cuaderno" : Fila("Serial") = "NO" : Fila("Pesable") = "NO" : Fila("FactorUM") = 1
        ' Through Servicio.Valor the answer is plain "1", not the JSON-quoted form the HTTP path
        ' gives.
        Assert.Equal("1", Servicio.Valor("CreateUpdateArticulosKLKPOS", "DatosArticulo", Articulos))
        ' Five units in warehouse M01. The line lookup later reports this warehouse for the parked
        ' sale.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateExistenciaindividual", "Codigo", Articulo, "Almacen", "M01", "Existencia", 5D, "Fechacreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T"))
        ' The fragment has no braces, so Linea and Encabezado can splice it between their own
        ' fields. POS seller "MP" and SAP seller "MV" differ, so a check can tell which one the
        ' POS stored.
        Return """CodCliente"":""" & Cliente & """,""Tipo"":1,""CodigoVendedorSAP"":""MV"",""NombreVendedorSAP"":""Vendedor"",""CodigoVendedorPOS"":""MP"",""NombreVendedorPOS"":""Vendedor"",""TasaUSD"":40,""TasaEUR"":44,""TasaCOP"":0.01,""PorcDescuento"":0,""MontoDescuento"":0,""TipoFacturacion"":""V"",""NoFiscal"":false"
    End Function

    ''' <summary>
    ''' Quantity 2 at price 50 gives a line total of 100. Its tax of 16 is 16% of that, and these
    ''' numbers are what the POS checks read back.
    ''' </summary>
    Private Shared Function Linea(Comun As String, Numero As String, Caja As String, Articulo As String) As String
        Return "{" & Comun & ",""NumFactura"":""" & Numero & """,""CodCaja"":""" & Caja & """,""Articulo"":""" & Articulo & """,""Nombre"":""Cuaderno"",""Cantidad"":2,""Precio"":50,""PrecioUSD"":1.25,""Serial"":"""",""indice"":1,""MontoImpuesto"":16,""CodImpuesto"":""IVA"",""PorcImpuesto"":16,""ListaPrecio"":""01""}"
    End Function

    Private Shared Function Encabezado(Comun As String, Numero As String, Caja As String) As String
        ' The header totals agree with one line from Linea: subtotal 100 plus tax 16 gives total
        ' 116.
        Return "{" & Comun & ",""NumFactura"":""" & Numero & """,""CodCaja"":""" & Caja & """,""Total"":116,""TotalUSD"":2.9,""SubTotal"":100,""MontoImpuesto"":16}"
    End Function

    <Fact>
    Public Sub UnPedidoYUnaCotizacionDelMovilQuedanEnEsperaParaElPOS()
        ' The run key K makes both codes new for each run. The customer code is also used as the
        ' parked sale's invoice number.
        Dim Cliente As String = "VM" & K, Caja As String = "MC" & K
        Dim Comun As String = Venta(Cliente, "MA" & K)

        ' The app parks a sale under the customer's ID; the POS lists it among the invoices on hold.
        Assert.Equal("""SUCCESSFULL""", Movil("CreateUpdateFacturaenEsperaTransMovilHDR", Encabezado(Comun, Cliente, Caja)))
        ' The line carries the same NumFactura and CodCaja as the header, which is how the two are
        ' tied together.
        Assert.Equal("""SUCCESSFULL""", Movil("CreateUpdateFacturaenEsperaTransMovilLINE", Linea(Comun, Cliente, Caja, "MA" & K)))
        ' The warehouse is not in the JSON sent; it comes from the stock set up in Venta.
        Assert.Contains("""CodigoAlmacen"":""M01""", Movil("FacturasenEsperaLINEMovil", "{""NumFactura"":""" & Cliente & """}"))
        ' The POS reads the hold by document, register and opening "000001".
        Dim Espera As DataRow = Tabla("GetFacturaLineEnEsperaEliminar", "NDocumento", Cliente, "CodCaja", Caja, "CodApertura", "000001").Rows(0)
        ' 2 × 50 = 100, taken from Linea's quantity and price.
        Assert.Equal(100D, CDec(Espera("TotalLinea")))
        ' The POS keeps the POS seller code, not the SAP one.
        Assert.Equal("MP", Espera("CodVendedorPOS"))
        ' The customer name was sent in mixed case and comes back upper-cased.
        Assert.Contains("""NomCliente"":""ANA""", Movil("FacturasenEsperaMovil", "{""NumFactura"":""" & Cliente & """}"))
        Assert.Equal("""SUCCESSFULL""", Movil("EliminarPedidoMovil", "{""NumFactura"":""" & Cliente & """}"))
        ' With no parked sale left, the list serialises as an empty "Table" array, not as an
        ' error.
        Assert.Equal("{""Table"":[]}", Movil("FacturasenEsperaMovil", "{""NumFactura"":""" & Cliente & """}"))

        ' A quotation takes the register's next number and is read back by the POS's own method.
        Dim Numero As String = Movil("GetNextCorrelativoCotizacionMovil", "{""CodCaja"":""" & Caja & """}")
        ' The register code is new this run, so its quotation counter starts at 1. The number
        ' comes back unquoted, unlike the SUCCESSFULL answers.
        Assert.Equal("CT-00000001", Numero)
        Assert.Equal("""SUCCESSFULL""", Movil("CreateUpdateCotizacionMovilHDR", Encabezado(Comun, Numero, Caja)))
        Assert.Equal("""SUCCESSFULL""", Movil("CreateUpdateCotizacionMovilLINE", Linea(Comun, Numero, Caja, "MA" & K)))
        ' Table 0 holds the header and table 1 the lines.
        Dim Pos As DataSet = Servicio.Tablas("GetTablasCotizacionByCodigoEsperaNew", "NDocumento", Numero, "CodCaja", Caja, "CodApertura", "000001")
        Assert.Equal(116D, CDec(Pos.Tables(0).Rows(0)("Total")))
        Assert.Equal(2D, CDec(Pos.Tables(1).Rows(0)("Cantidad")))
    End Sub

    <Fact>
    Public Sub UnaOfertaDeSapSeDesglosaEnCajasYPasaAOrdenDeVenta()
        ' K is seven digits (HHmmssf, for example 1430257), so it fits an Integer. It serves as
        ' both DocEntry and DocNum of the offer.
        Dim Doc As Integer = CInt(K), Oferta As String = CStr(Doc)
        ' @p0 fills both DocEntry and DocNum. The row goes straight into the catalog's OQUT table,
        ' dated today.
        Servicio.EnCatalogo("SAP", "INSERT INTO OQUT (DocEntry, DocNum, DocType, CANCELED, CardCode, CardName, DocDate) VALUES (@p0, @p0, 'I', 'N', 'C1', 'Ana', @p1)", Doc, Date.Today)
        Assert.Contains("""DocEntry"":" & Doc, Servicio.Valor("GetOfertasVentaSap", "IntervaloFecha", -1))

        ' The integrator copies the offer into the POS as GetOfertasVentaSap gave it, amounts as they are.
        Dim Datos As New DataSet
        ' Two tables, header then lines, in the order the sync call takes them.
        Dim Hdr As DataTable = Datos.Tables.Add(), Lin As DataTable = Datos.Tables.Add()
        For Each C As String In "DocEntry DocNum ObjType DocDate DocDueDate CardCode CardName NumAtCard VatSum DocTotal BplName DocStatus CANCELED".Split(" "c)
            ' Types follow the name: names ending in Date become Date, DocEntry and DocNum become
            ' Integer, names ending in Sum or Total become Decimal (VatSum, DocTotal), and
            ' everything else is String.
            Hdr.Columns.Add(C, If(C.EndsWith("Date"), GetType(Date), If(C = "DocEntry" Or C = "DocNum", GetType(Integer), If(C.EndsWith("Sum") Or C.EndsWith("Total"), GetType(Decimal), GetType(String)))))
        Next
        For Each C As String In "DocEntry LineNum ItemCode Dscription Quantity Price Currency LineTotal WhsCode CodeBars TaxCode Weight1 unitMsr NumPerMsr ObjType LineStatus".Split(" "c)
            ' Contains is a substring test on the whole literal. It types exactly the five named
            ' columns, because none of the other column names occurs inside that literal.
            Lin.Columns.Add(C, If(C = "DocEntry" Or C = "LineNum", GetType(Integer), If("Quantity Price LineTotal Weight1 NumPerMsr".Contains(C), GetType(Decimal), GetType(String))))
        Next
        ' Only the fields the checks need are set; the rest stay null.
        Dim H As DataRow = Servicio.Fila(Hdr) : H("DocEntry") = Doc : H("DocNum") = Doc : H("DocTotal") = 116.5D : H("CANCELED") = "N"
        ' A single line of 10 pieces. The box split further down has to add up to this.
        Dim L As DataRow = Servicio.Fila(Lin) : L("DocEntry") = Doc : L("ItemCode") = "OV1" : L("Quantity") = 10 : L("WhsCode") = "01"
        ' Both connection arguments are empty because the data is passed in directly.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SincronizarOfertaVentaSAPb1", "TipoConexion", "", "UrlERP", "", "Datos", Datos))
        ' Exactly one row must match, so the offer is not duplicated.
        Assert.Single(Tabla("GetOfertaVentaToDesgloseSelectAll").Select("DocEntry = " & Doc))
        ' 116.5 is stored as given. It is not recomputed from the line, which carries no price.
        Assert.Equal(116.5D, CDec(Tabla("GetOfertaVentaSapSelectRow", "DocEntry", Oferta).Rows(0)("DocTotal")))

        ' Ten pieces go into two boxes of the offer: the next box number counts only that offer's boxes.
        Assert.Equal("1", Servicio.Valor("GetNextTipoDesgloseCajaNumber", "Ndoc", Oferta))
        ' The DocEntry query serves as a row template for the box lines added next.
        Dim Lineas As DataSet = Servicio.Tablas("GetDesgloseLineSelectRow", "DocEntry", Oferta)
        ' Box 1 takes 6 and box 2 takes 4, so 6 + 4 = 10 matches the offer line and CantPiezas.
        For Each Caja As Integer In {1, 2}
            Dim F As DataRow = Servicio.Fila(Lineas.Tables(0))
            F("NumLinea") = Caja : F("ItemCode") = "OV1" : F("Quantity") = If(Caja = 1, 6, 4) : F("Ncaja") = Caja : F("TipoConteo") = "CAJA" : F("WhsCode") = "01"
        Next
        Dim Desglose As String = Servicio.Valor("GetNextDesgloseNumber")
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateDesglose", "NumDesglose", Desglose, "NumOferta", Oferta, "CantCaja", "2", "Peso", 20D, "EnviadoaSap", False,
            "Estatus", True, "CantPiezas", 10D, "Cliente", "Ana", "Sucursal", "Sede", "Fecha", Date.Today, "Supervisor", "S", "Auxiliar", "A", "CantCajaCont", 0, "DatosPedido1", Lineas))
        ' After boxes 1 and 2 are saved for this offer, the next box number is 3.
        Assert.Equal("3", Servicio.Valor("GetNextTipoDesgloseCajaNumber", "Ndoc", Oferta))
        ' Containers have their own counter, and no container was used, so it still gives 1.
        Assert.Equal("1", Servicio.Valor("GetNextTipoDesgloseContenedorNumber", "Ndoc", Oferta))
        Assert.Equal(2, Tabla("GetCajasDesgloseByOfertaVenta", "NumDoc", Oferta).Rows.Count)
        ' Table 1 holds box 2's content, which is the 4 pieces.
        Assert.Equal(4D, CDec(Servicio.Tablas("GetDesgloseSelect", "NumDesglose", Desglose, "NCaja", "2", "NContenedor", "").Tables(1).Rows(0)("Quantity")))

        ' Once processed the offer leaves the breakdown list, its boxes go to SAP as one order line.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateOfertaVentaProcesada", "DocEntry", Oferta))
        ' The processed flag is what removes the offer from the breakdown list.
        Assert.Empty(Tabla("GetOfertaVentaToDesgloseSelectAll").Select("DocEntry = " & Doc))
        ' The two boxes add up into a single order line: 6 + 4 = 10.
        Assert.Equal(10D, CDec(Servicio.Tablas("GetObtenerDatosOfertaVentaEnvioSAPSelect", "DocNum", Oferta).Tables(1).Rows(0)("Quantity")))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateOfertaVentaToOrdenVentaEnviadoASAP", "Codigo", Oferta, "ItemCode", "OV1"))
        ' Once marked as sent, the order no longer appears among the ones waiting to be
        ' integrated.
        Assert.Empty(Tabla("GetDesloseToOredenPorIntegrarSAP").Select("DocEntry = " & Doc))
    End Sub

    <Fact>
    Public Sub UnaLicenciaDesconocidaNoSeEncuentra()
        ' A RIF and key made from K match no licence, so no rows come back.
        Assert.Empty(Tabla("Get_Vencimiento_ByRif_Llave", "Rif", "J" & K, "Llave", "LLAVE-" & K, "Sucursal", "S1").Rows)
        ' The licence branch info is expected to be empty in this database.
        Assert.Empty(Tabla("Get_InfoSucursalLicencia").Rows)
    End Sub

    <Fact>
    Public Sub UnaCajaUsadaDejaDeEstarDisponible()
        Dim Codigo As String = "E" & K
        ' The packaging is created with Disponible set to True, so it starts in the available
        ' list.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateTipoEmbalaje", "Codigo", Codigo, "NroId", Codigo, "TipoEmbalaje", "Caja", "Alto", 1D, "Ancho", 1D, "Largo", 1D,
            "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T", "Disponible", True))
        Assert.Single(Tabla("GetTiposEmbalajeDisponibles").Select("Codigo = '" & Codigo & "'"))
        ' Marking it used takes it off the available list, but the full list still shows it.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateStatusTipoCaja", "NroId", Codigo))
        Assert.Empty(Tabla("GetTiposEmbalajeDisponibles").Select("Codigo = '" & Codigo & "'"))
        Assert.Single(Tabla("GetTiposEmbalajeAll").Select("Codigo = '" & Codigo & "'"))
    End Sub

    <Fact>
    Public Sub SinRegistrosElMovilRecibeLasRespuestasDelCodigo()
        ' Prefix J goes to a different registry than prefix V in the next test. StartsWith lets
        ' the message carry extra text after it.
        Assert.StartsWith("""Servidor del Seniat no puede ser accesado""", Movil("ValidarCedulaMovil", "{""Cedula"":""1"",""prefijo"":""J""}"))
        ' An unknown article and serial give the string "False", JSON-quoted.
        Assert.Equal("""False""", Movil("GetArticuloSerialAlmacenMovil", "{""CodArticulo"":""MA" & K & """,""serial"":""S1""}"))
        ' The check expects "1" for a password made from K.
        Assert.Equal("""1""", Movil("VerificaSupervisorMovil", "{""Pass"":""clave" & K & """}"))
        ' Deleting an order that does not exist answers UNSUCCESSFULL, where an existing one gave
        ' SUCCESSFULL.
        Assert.Equal("""UNSUCCESSFULL""", Movil("EliminarPedidoMovil", "{""NumFactura"":""N" & K & """}"))
    End Sub

    <Fact>
    Public Sub LaCedulaSeValidaContraElRegistroElectoral()
        ' A number written with dashes is still accepted. The answer begins with the registered
        ' name in upper case.
        Assert.StartsWith("""ANA MARIA PEREZ""", Movil("ValidarCedulaMovil", "{""Cedula"":""12-345-678"",""prefijo"":""V""}"))
        ' For prefix V, the number 1 gets that registry's unreachable message.
        Assert.StartsWith("""Servidor del CNE no puede ser accesado""", Movil("ValidarCedulaMovil", "{""Cedula"":""1"",""prefijo"":""V""}"))
    End Sub

End Class
