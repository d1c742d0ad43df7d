''' <summary>
''' Combos and promotions, serials and IMEI, dispatch and the branch integrator through the started
''' service, on data the tests create through the service's own methods.
''' </summary>
<Collection("Servicio")>
Public Class PromocionesDespachosTests

    ''' <summary>This run's key, so that runs on one database don't meet.</summary>
    Private Shared ReadOnly K As String = Now.ToString("HHmmssfff")

    ''' <summary>Adds to a DataSet a table of one row from pairs of column and value, typed by the values.</summary>
    Private Shared Function Tabla(Datos As DataSet, ParamArray Pares() As Object) As DataTable
        ' Column types come from the values, so no value may be Nothing. The new table is returned
        ' so Fila can add more rows to it.
        Dim T As DataTable = Datos.Tables.Add()
        For i As Integer = 0 To Pares.Length - 1 Step 2
            T.Columns.Add(CStr(Pares(i)), Pares(i + 1).GetType())
        Next
        Fila(T, Pares)
        Return T
    End Function

    Private Shared Sub Fila(T As DataTable, ParamArray Pares() As Object)
        Dim F As DataRow = T.NewRow()
        For i As Integer = 0 To Pares.Length - 1 Step 2
            ' Pairs are a column name then a value, and each name must match a column of T.
            F(CStr(Pares(i))) = Pares(i + 1)
        Next
        T.Rows.Add(F)
    End Sub

    ''' <summary>A credit invoice of one line of the article from the warehouse, saved through the till's own method.</summary>
    Private Shared Function Factura(Numero As String, Articulo As String, Bodega As String) As String
        ' With empty document and till codes the answer holds the invoice tables empty, and they
        ' serve as the schema to fill.
        Dim Datos As DataSet = Servicio.Tablas("GetTablasFacturasByCodigoDespacho", "NDocumento", "", "CodCaja", "")
        For Each T As DataTable In Datos.Tables
            ' Servicio.Fila gives each table a row, read below as Rows(0), which is stamped with
            ' the invoice number and till D15.
            Dim F As DataRow = Servicio.Fila(T)
            F("NumFactura") = Numero : F("CodCaja") = "D15"
        Next
        Datos.Tables(0).Rows(0)("CodApertura") = "1"
        Dim L As DataRow = Datos.Tables(1).Rows(0)
        L("NumLineas") = 1 : L("CodArticulo") = Articulo : L("CodigoAlmacen") = Bodega : L("Cantidad") = 1 : L("CodApertura") = "1" : L("AplicoDescuentoEspecial") = "False"
        Dim Cobro As New DataSet
        Tabla(Cobro, "NumFactura", Numero, "CodCaja", "D15", "CodCliente", "", "DocEntry", 0, "NCobro", "", "Orden", 0, "Total", 0D)
        ' Saved as CREDITO with empty payment DataSets and a collection record of total 0.
        Return Servicio.Valor("CreateUpdateFacturaTrans", "Factura", Datos, "Cobro", New DataSet, "Facturacobro", Cobro, "TipoFactura", "CREDITO",
            "Efectivo2", New DataSet, "EfectivoVueltosOM", New DataSet)
    End Function

    <Fact>
    Public Sub UnaFacturaSeDespachaPorLineaConSerialYSeImprimePorUbicacion()
        Dim Numero As String = "F" & K, Art As String = "E" & K
        ' Created with no stock under group G & K, so the sales-by-category check can find it by
        ' group.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateArticulos", "CodArticulo", Art, "NomArticulo", "Despacho", "GrpArticulo", "G" & K, "ListaPrecio", "", "CodBarra", Art,
            "Existencia", 0D, "Precio", 1D, "Estatus", False, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T", "Exento", False))
        Assert.Equal("SUCCESSFULL", Factura(Numero, Art, "W15"))
        Dim Vendidas As DataTable = Servicio.Tablas("GetArticulosVendidosCategoria", "FechaInicio", Date.Today, "FechaFinal", Date.Today).Tables(0)
        Assert.Equal(1D, CDec(Vendidas.Select("CodGrpArt = 'G" & K & "'")(0)("Cantidad")))
        ' Counts the rows in table 1 of the IGTF comparison for this invoice on a given day: 1 for
        ' today and 0 for yesterday.
        Dim Igtf = Function(Dia As Date) Servicio.Tablas("GetComparativoIGTF", "NumNota", "", "CodCaja", "", "FechaNota", Dia, "NFactura", Numero, "CodCaja1", "D15", "FechaFactura", Dia).Tables(1).Rows.Count
        Assert.Equal({1, 0}, {Igtf(Date.Today), Igtf(Date.Today.AddDays(-1))})
        Assert.Equal(1, CInt(Servicio.Tablas("GetByFacturaEntregaEstatus", "NFactura", Numero).Tables(0).Rows(0)("LineasPorDespachar")))
        ' Setting the serialized delivery fails while the line has no serial yet.
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("SetByFacturaEntregaSerializado", "NumFactura", Numero, "CodCaja", "D15", "CodApertura", "1"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("EntregaMercanciaPorLineaSerial", "NumFactura", Numero, "CodCaja", "D15", "CodArticulo", Art, "Almacen", "W15",
            "Despachado", True, "linea", 1, "Serial", "ES" & K))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SetByFacturaEntregaSerializado", "NumFactura", Numero, "CodCaja", "D15", "CodApertura", "1"))
        Assert.Equal("ES" & K, Servicio.Tablas("GetTablasFacturasByCodigoDespacho", "NDocumento", Numero, "CodCaja", "D15").Tables("LINE").Rows(0)("Serial"))

        ' How many times the invoice appears in the print queue.
        Dim PorImprimir = Function() Servicio.Tablas("GetFacturaImpresion").Tables(0).Select("NumFactura = '" & Numero & "'").Length
        Assert.Equal(1, PorImprimir())
        ' Printing at location W15 leaves no line unprinted; marking the invoice printed then
        ' takes it off the queue.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateFacturaLineImpreso", "NumFactura", Numero, "CodCaja", "D15", "Ubicacion", "W15"))
        Assert.Equal(0, Servicio.Tablas("VerificarTodasLineasImpresasFacturaLINE", "NumFactura", Numero).Tables(0).Rows.Count)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateFacturaImpreso", "NumFactura", Numero, "CodCaja", "D15"))
        Assert.Equal(0, PorImprimir())
        ' A reprint for W15 puts the invoice back in the queue and marks its one line unprinted
        ' again.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateReimprimirDespacho", "NumFactura", Numero, "CodCaja", "D15", "CodApertura", "1", "Ubicacion", "W15", "TipoDoc", "FAC"))
        Assert.Equal(1, PorImprimir())
        Assert.Equal(1, Servicio.Tablas("VerificarTodasLineasImpresasFacturaLINE", "NumFactura", Numero).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaPromocionSeGuardaConSusEscalasYSeLee()
        Dim Numero As String = Servicio.Valor("GetNextPromocionNumber")
        Dim Lineas As New DataSet
        ' Two scales: take 3 pay 2, and take 6 pay 4.
        Dim T As DataTable = Tabla(Lineas, "Codigo", Numero, "NroLinea", 1, "CantidadVenta", 3D, "CantidadPagar", 2D, "PorcDescuento", 0D, "PrecioPagar", 0D)
        Fila(T, "Codigo", Numero, "NroLinea", 2, "CantidadVenta", 6D, "CantidadPagar", 4D, "PorcDescuento", 0D, "PrecioPagar", 0D)
        Dim Argumentos As New List(Of Object) From {"Codigo", Numero, "descripcion", "Lleve 3 pague 2", "Estatus", True, "FechaInicio", Date.Today,
            "FechaFin", Date.Today.AddDays(7), "HoraInicio", Date.Today, "HoraFin", Date.Today.AddHours(23), "Lunes", True, "DatosLineas", Lineas}
        ' The remaining arguments go as Nothing, name then value, so the call still receives every
        ' argument it names.
        For Each Texto As String In "MensajePromo CodTipoPromo CodGrupoArticulo CodSubGrupo CodMarca CodDepartamento CodCategoria CodComposicion usuario CodGrupoPromo ListasPrecios TipoCondAplicar CodigoListaPrecio".Split(" "c)
            Argumentos.AddRange({Texto, Nothing})
        Next
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdatePromocion", Argumentos.ToArray()))

        Assert.Equal("Lleve 3 pague 2", Servicio.Tablas("GetPromocionHdrSelect", "Codigo", Numero).Tables(0).Rows(0)("Descripcion"))
        Dim Escalas As DataTable = Servicio.Tablas("GetPromocionLineSelect", "Codigo", Numero).Tables(0)
        Assert.Equal(2, Escalas.Rows.Count)
        ' Expects the rows in line order, with the second scale paying 4.
        Assert.Equal(4D, CDec(Escalas.Rows(1)("CantidadPagar")))
        Assert.Single(Servicio.Tablas("GetPromocionesSelectRow", "FechaDesde", Date.Today).Tables(0).Select("Codigo = '" & Numero & "'"))
        Assert.NotEqual(Numero, Servicio.Valor("GetNextPromocionNumber"))
    End Sub

    <Fact>
    Public Sub UnComboEsUnArticuloConExistenciaYPreciosEnBolivaresDeLaTasa()
        Dim Bodega As String = Servicio.Almacen()
        Dim Combo As String = Servicio.Valor("GetNextComboNumber")
        Dim Datos As New DataSet
        Tabla(Datos, "CodCombo", Combo, "NombreCombo", "Combo " & K, "PrecioComboDolares", 5D, "PrecioComboBolivares", 0D, "Inactivo", False, "PorExistencia", False)
        Dim Lineas As DataTable = Nothing
        ' Lines A and B are 2.5 USD each, and Asc(Art) - 64 numbers them 1 and 2. The first pass
        ' creates the lines table and the second adds a row to it.
        For Each Art As String In {"A", "B"}
            Dim Pares As Object() = {"CodCombo", Combo, "CodProducto", Art & K, "NombreProducto", Art, "Cantidad", 1D, "PrecioComboDolares", 2.5D, "PrecioComboBolivares", 0D,
                "CodAlmacen", Bodega, "PrecioVentaDolares", 3D, "PrecioventaBolivares", 0D, "SubTotalBolivares", 0D, "SubTotalDolares", 2.5D, "PorcImpuesto", 0D,
                "MontoImpuestoUsd", 0D, "MontoImpuestoBs", 0D, "CodBarra", Art & K, "IsSerial", False, "NroLinea", Asc(Art) - 64, "CodListaArtAlt", "L" & K}
            If Lineas Is Nothing Then Lineas = Tabla(Datos, Pares) Else Fila(Lineas, Pares)
        Next
        ' An empty table keeps the replacement list fourth in Datos, after the header, the lines
        ' and this empty table.
        Datos.Tables.Add()
        ' Article C & K may replace A & K in list L & K.
        Tabla(Datos, "CodListaArtAlt", "L" & K, "CodCombo", Combo, "CodArtOrigen", "A" & K, "NroLinea", "1", "CodArtAlt", "C" & K,
            "PrecioComboDolares", 2.5D, "PrecioComboBolivares", 0D, "FechaCreacion", Date.Today)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CrearComboServicio1", "Combos", Datos))

        Dim Leido As DataSet = Servicio.Tablas("GetComboSelectAll", "Codigo", Combo)
        Assert.Equal(2, Leido.Tables(1).Rows.Count)
        Assert.Equal("C" & K, Servicio.Tablas("GetComboGrupoReemplazo", "CodCombo", Combo, "CodArticulo", "A" & K, "CodListaArtAlt", "L" & K).Tables(0).Rows(0)("CodArtAlt"))
        ' A new combo reports 100000 in stock before any quantity is set; setting 7 below
        ' overrides it.
        Assert.Equal(100000D, CDec(Servicio.Tablas("GetExistenciasSucursales", "CodArticulo", Combo).Tables(0).Rows(0)("Existencia")))
        Assert.Equal("USD", Servicio.Tablas("GetArticuloSapArticulosCodigo", "Codigo", Combo).Tables(0).Rows(0)("CodMoneda"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("InsertOrUpdateExistenciaCombo", "CodCombo", Combo, "Cantidad", 7D, "Usuario", "T"))
        Assert.Equal(7D, CDec(Servicio.Tablas("GetExistenciasSucursales", "CodArticulo", Combo).Tables(0).Rows(0)("Existencia")))
        ' Creating warehouse stock for Bodega lists the combo with user T.
        Assert.Equal("T", Servicio.Tablas("CreateExistenciasAlmacen", "CodigoAlmacen", Bodega, "Usuario", "T").Tables(0).Select("CodArticulo = '" & Combo & "'")(0)("Usuario"))

        ' At a rate of 40, each 2.5 USD line becomes 100 bolivars and the 5 USD header becomes
        ' 200.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdatePreciosCombo", "TasaUSD", 40D))
        Assert.Equal(100D, CDec(Servicio.Tablas("ConsultarLineaCodigo", "Codigo", Combo).Tables(0).Rows(0)("PrecioComboBolivares")))
        Assert.Equal(200D, CDec(Servicio.Tablas("GetComboSelectAll", "Codigo", Combo).Tables(0).Rows(0)("PrecioComboBolivares")))
    End Sub

    <Fact>
    Public Sub UnGrupoDePromocionReemplazaSusArticulosAlGuardarse()
        Dim Grupo As String = Servicio.Valor("GetNextGrupoPromocionNumber")
        ' Saved twice: first X & K takes and Y & K is given, then only Y & K takes. Afterwards
        ' there is one line, Y & K as LLEVA, and none REGALA, so a save replaces the lines rather
        ' than adding to them.
        For Each Articulos As String() In {New String() {"X" & K, "Y" & K}, New String() {"Y" & K}}
            Dim Datos As New DataSet
            Dim T As DataTable = Tabla(Datos, "CodGrupoPromo", Grupo, "CodArticulo", Articulos(0), "TipoAccion", "LLEVA")
            If Articulos.Length > 1 Then Fila(T, "CodGrupoPromo", Grupo, "CodArticulo", Articulos(1), "TipoAccion", "REGALA")
            Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateGrupoPromocion", "CodGrupoPromo", Grupo, "Descripcion", "Grupo " & K, "CodGrupoArticulo", "",
                "CodSubGrupo", "", "CodMarca", "", "CodDepartamento", "", "CodCategoria", "", "CodComposicion", "", "SoloArticuloSelecionados", True, "DatosArtc", Datos))
        Next
        Assert.Equal(1, Servicio.Tablas("GetGrupoPromocionSelectAllByCodigo", "Codigo", Grupo).Tables(1).Rows.Count)
        Assert.Equal("Y" & K, Servicio.Tablas("GetPromocionGrupoLineSelect", "CodGrupoPromo", Grupo, "TipoAccion", "LLEVA").Tables(0).Rows(0)("CodArticulo"))
        Assert.Equal(0, Servicio.Tablas("GetPromocionGrupoLineSelect", "CodGrupoPromo", Grupo, "TipoAccion", "REGALA").Tables(0).Rows.Count)
        Assert.NotEqual(Grupo, Servicio.Valor("GetNextGrupoPromocionNumber"))
    End Sub

    <Fact>
    Public Sub UnSerialSeMarcaNoDisponibleYVuelveAEstarlo()
        Dim Art As String = "S" & K, Serial As String = "SN" & K
        ' Serial SN & K of article S & K in W15, at location U1.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("InsertarSerialDestinoEntrega", "CodArticulo", Art, "Serial", Serial, "CodAlmacen", "W15", "Ubicacion", "U1", "NombreUbicacion", "Pasillo"))
        Assert.Equal("true", Servicio.Valor("IsSerialExists", "CodArticulo", Art, "Serial", Serial, "Almacen", "W15"))
        Assert.Equal("true", Servicio.Valor("CheckSerialAvailability", "CodSerial", Serial))

        ' Once marked unavailable, the serial fails the availability check and drops out of W15's
        ' serial list.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("MarcarSerialesNoDisponibles", "CodArticulo", Art, "Serial", Serial, "Imei", "", "CodAlmOrigen", "W15"))
        Assert.Equal("false", Servicio.Valor("CheckSerialAvailability", "CodSerial", Serial))
        Assert.Equal(0, Servicio.Tablas("GetSerials", "CodArticle", Art, "CodAlmacen", "W15").Tables(0).Rows.Count)
        ' Naming another warehouse answers "false"; W15 answers "true" and the serial is listed
        ' again.
        Assert.Equal("false", Servicio.Valor("UpdateSerialAvailability", "CodArticulo", Art, "Almacen", "OTRO", "CodSerial", Serial, "Available", True))
        Assert.Equal("true", Servicio.Valor("UpdateSerialAvailability", "CodArticulo", Art, "Almacen", "W15", "CodSerial", Serial, "Available", True))
        Assert.Equal(Serial, Servicio.Tablas("SearchSerialByCodArticle", "CodArticle", Art, "Almacen", "W15").Tables(0).Rows(0)("Serial"))
    End Sub

    <Fact>
    Public Sub UnDespachoGuardaLosSerialesDeLaFacturaYSuDevolucionLosLibera()
        Dim Art As String = "D" & K, Serial As String = "DS" & K
        ' First a dispatch that is not returned, which takes the serial, then the same dispatch as
        ' returned with note N & K, which frees it.
        For Each Devuelto As Boolean In {False, True}
            Dim Datos As New DataSet
            Tabla(Datos, "CodArticulo", Art, "Ubicacion", "U1", "Serial", Serial, "Descripcion", "Equipo", "NroFactura", "F" & K, "CodCaja", "D15",
                "CodApertura", "1", "Devuelto", Devuelto, "NumNota", If(Devuelto, "N" & K, ""))
            Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateFacturaSerialesDespacho", "DatosDespacho", Datos))
            ' When not returned the check must answer "false"; when returned it must answer
            ' anything else.
            Assert.Equal(Not Devuelto, Servicio.Valor("CheckSerialAvailability", "CodSerial", Serial) = "false")
        Next
        ' The invoice's serial is still found after the return.
        Dim Vendidos As DataTable = Servicio.Tablas("BuscarSerialeImeiByFacturaNC", "CodArticulo", Art, "Factura", "F" & K, "Codigocaja", "D15", "CodigoApertura", "1").Tables(0)
        Assert.Equal(Serial, Vendidos.Rows(0)("Serial"))
        Assert.Equal("SUCCESSFULL", Servicio.Valor("UpdateSeriales1", "CodArticulo", Art, "Serial", Serial, "ubicacion", "U2"))
        Assert.Equal("U2", Servicio.Tablas("GetArticuloSerialAlmacen", "CodArticulo", Art, "serial", Serial).Tables(0).Rows(0)("Ubicacion"))
    End Sub

    <Fact>
    Public Sub UnArticuloCambiadoEnLaCentralSeEnviaALaSucursal()
        Dim Bodega As String = Servicio.Almacen(), Art As String = "R" & K
        ' An empty code gives the table's schema, which is filled through a row from
        ' Servicio.Fila.
        Dim Datos As DataSet = Servicio.Tablas("GetArticulosPPALSucursalIntegrador", "CodArticulo", "")
        Dim F As DataRow = Servicio.Fila(Datos.Tables(0))
        F("CodArticulo") = Art : F("NomArticulo") = "Remoto" : F("CodBarra") = "0" : F("Serial") = "NO" : F("Precio") = 2.5D : F("PrecioUSD") = 2.5D
        For Each Logico As String In {"ArtInv", "ArtVent", "ArtCompra", "Bloqueado"} : F(Logico) = False : Next
        F("FactorUM") = 1 : F("FactorUMCompra") = 1
        Assert.Equal("SUCCESSFULL", Servicio.Valor("SincronizarArticulosPPALIntegrador", "Datos", Datos))
        Assert.Equal("true", Servicio.Valor("ExisteArticuloDestino", "CodArticulo", Art, "CodAlmDestino", Bodega))
        ' Records an update of object type 4 keyed by ItemCode = Art, which puts the article on
        ' the list for branch S15.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("InsertOrUpdateTransaccionPOS", "object_type", "4", "transaction_type", "U", "num_of_cols_in_key", 1,
            "list_of_key_cols_tab_del", "ItemCode", "list_of_cols_val_tab_del", Art))
        Assert.Single(Servicio.Tablas("GetArticulosIntegradorKLKPOS", "Sucursal", "S15").Tables(0).Select("CodArticulo = '" & Art & "'"))
        Dim Enviado As DataRow = Servicio.Tablas("GetArticulosPPALSucursalIntegrador", "CodArticulo", Art).Tables(0).Rows(0)
        ' The sent row carries the article code as its barcode, not the "0" given, and a USD price
        ' of 2.5.
        Assert.Equal(Art, Enviado("CodBarra"))
        Assert.Equal(2.5D, CDec(Enviado("PrecioUSD")))
    End Sub

    <Fact>
    Public Sub UnArticuloCambiadoQuedaPorEnviarALaSucursalHastaQueSeMarcaEnviado()
        Dim Art As String = "I" & K
        ' True only when the article is listed exactly once as pending for branch S15.
        Dim PorEnviar = Function() Servicio.Tablas("GetArticulosIntegradorKLKPOS", "Sucursal", "S15").Tables(0).Select("CodArticulo = '" & Art & "'").Length = 1
        Dim Cambio = Function() Servicio.Valor("InsertOrUpdateTransaccionPOS", "object_type", "4", "transaction_type", "U", "num_of_cols_in_key", 1,
            "list_of_key_cols_tab_del", "ItemCode", "list_of_cols_val_tab_del", Art)
        Assert.Equal("SUCCESSFULL", Cambio())
        Assert.True(PorEnviar())
        ' Marking it sent for S15 takes it off the list.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("ActualizaEstatusArticulosIntegradorKLKPOS", "Articulo", Art, "Sucursal", "S15"))
        Assert.False(PorEnviar())
        ' Waits 20 ms so the second change is recorded after the sent mark; the article must then
        ' be pending again.
        Threading.Thread.Sleep(20)
        Assert.Equal("SUCCESSFULL", Cambio())
        Assert.True(PorEnviar())
        ' Object type 99 with key column x is refused.
        Assert.Equal("UNSUCCESSFULL", Servicio.Valor("InsertOrUpdateTransaccionPOS", "object_type", "99", "transaction_type", "U", "num_of_cols_in_key", 1,
            "list_of_key_cols_tab_del", "x", "list_of_cols_val_tab_del", Art))
    End Sub

End Class
