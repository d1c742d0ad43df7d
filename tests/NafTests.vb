''' <summary>
''' The NAF ERP (Oracle, here its stand-in catalog NAF) through the started service: transfers sent
''' through its package, POS documents written into its tables and read back, stock and offers
''' taken from it.
''' </summary>
<Collection("Servicio")>
Public Class NafTests

    Private Shared Function Nuevo(Prefijo As String) As String
        ' The prefix plus the first 8 hex digits of a new GUID, upper-cased (for example "N6T"
        ' followed by 8 characters). Every call gives a fresh code, unlike the per-run key used in
        ' the app tests.
        Return Prefijo & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
    End Function

    ''' <summary>The JSON a Get...Oracle method answers, read as the integrator reads it (Json.NET).</summary>
    Private Shared Function Tabla(Json As String) As DataTable
        ' Table("TABLA") gives Nothing if the JSON has no table of that name.
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataSet)(Json).Tables("TABLA")
    End Function

    ''' <summary>A store transfer: saved in the POS, sent to NAF's package header, lines and close.</summary>
    Private Shared Function Traslado(Documento As String) As DataSet
        ' The header moves goods from store warehouse N6A to office N6O, and from branch N6 to
        ' branch 01.
        Assert.NotNull(Servicio.Llamar("InsertTrasladoOficinaHDR", "NDocumento", Documento, "CodAlmOrigen", "N6A", "NomAlmOrigen", "Tienda",
            "CodAlDestino", "N6O", "NomDestino", "Oficina", "Fecha", Date.Today, "Enviado", False, "CodSucursalOrigen", "N6",
            "CodSucursalDestino", "01", "Recibido", False, "CorreoEnviado", False, "LogError", "", "EnviadoaSAP", False, "Observacion", "Prueba"))
        ' Quantities are i × 2, so N6ART1 gets 2 and N6ART2 gets 4.
        For i As Integer = 1 To 2
            Servicio.Llamar("InsertTrasladoOficinaLINE", "CodArticulo", "N6ART" & i, "NomArticulo", "Articulo " & i, "Cantidad", i * 2, "Precio", 2.5D,
                "Estado", True, "NDocumento", Documento, "Id", i, "Serial", "", "Imei", "", "Disponible", True, "Serializado", False,
                "EstadoDestino", False, "EstadoOrigen", True, "CodSucursalDestino", "01", "CodSucursalOrigen", "N6", "CodAlmOrigen", "N6A",
                "CodAlDestino", "N6O", "Clase", "C1", "Categoria", "K1", "NArticulo", "N6ART" & i, "CodAlterArticulo", "ALT" & i)
        Next
        ' The POS reads the transfer back as a DataSet that includes a "LINE" table, and that
        ' DataSet is what the package call is given.
        Return Servicio.Tablas("GetRegistrosTrasladoOficina", "Solicitud", "", "Ndocumento", Documento)
    End Function

    <Fact>
    Public Sub UnTrasladoDeTiendaLlegaANafPorSuPaquete()
        Dim Documento As String = Nuevo("N6T")
        Dim Datos As DataSet = Traslado(Documento)
        Assert.Equal(2, Datos.Tables("LINE").Rows.Count)

        Assert.Equal("SUCCESSFULL", Servicio.Llamar("CreateTrasladoOracle", "Datos", Datos).Value)
        ' The header row in ARINTE is found by the POS document number, and its state must be
        ' "EVD".
        Assert.Equal("EVD", Servicio.EnCatalogo("NAF", "SELECT ESTADO FROM ARINTE WHERE NO_DOC_VISTA = @p0", Documento))
        Dim Lineas As DataTable = Tabla(Servicio.Llamar("GettrasladoRenglonesOracle", "DocEntry", Documento).Value)
        ' The codes are sorted so the check does not depend on the order the package returns lines
        ' in.
        Assert.Equal({"N6ART1", "N6ART2"}, Lineas.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NO_ARTI"))).OrderBy(Function(x) x).ToArray())
        ' N6ART2 was saved with 2 × 2 = 4.
        Assert.Equal(4D, Lineas.Select("NO_ARTI = 'N6ART2'")(0)("CANTIDAD"))

        ' Sent again, the package refuses the header and no line goes.
        Assert.Equal("Ha ocurrido un error actualizando la cabecera del traslado(El traslado " & Documento & " ya existe)",
                     Servicio.Llamar("CreateTrasladoOracle", "Datos", Datos).Value)
    End Sub

    <Fact>
    Public Sub UnaFacturaEnviadaANafSeSumaSeLeeYSeBorra()
        ' "C" plus 8 hex digits, cut to 6 characters, gives a short branch code that is new on
        ' every run.
        Dim Centro As String = Nuevo("C").Substring(0, 6)
        ' An FA invoice of 116,50 and a DV return of 16,50, both with gross 100,50. Amounts go as
        ' strings with a comma decimal, and dates as dd/MM/yyyy.
        For Each Doc In {New With {.Mov = Centro & "F1", .Tipo = "FA", .Total = "116,50"}, New With {.Mov = Centro & "D1", .Tipo = "DV", .Total = "16,50"}}
            Assert.Equal("SUCCESSFULL", Servicio.Llamar("INSERT_PVHENCABEZADO_ORACLE", "NO_CIA", "01", "NO_TRANSA_MOV", Doc.Mov, "CENTROD", Centro,
                "TIPO_DOC", Doc.Tipo, "NO_FISICO", Doc.Mov, "NOMBRE_CLIENTE", "Cliente N6", "TOTAL_BRUTO", "100,50", "TOTAL_IMP", "16",
                "TOTAL", Doc.Total, "FECHA", Date.Today.ToString("dd/MM/yyyy")).Value)
        Next
        ' Only the invoice gets a line, at price 50,25.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("INSERT_PVHLINEAS_ORACLE", "NO_CIA", "01", "NO_TRANSA_MOV", Centro & "F1", "LINEA", "1",
            "NO_ARTI", "N6ART1", "CANTIDAD", "2", "PRECIO", "50,25").Value)

        ' The read methods take their dates as yyyyMMdd, unlike the dd/MM/yyyy the insert methods
        ' take.
        Dim Hoy As String = Date.Today.ToString("yyyyMMdd")
        Dim Facturas As DataSet = Servicio.Tablas("GetDatosFacturasOracle", "CodSucursal", Centro, "Desde", Hoy, "Hasta", Hoy)
        Assert.Equal(2, Facturas.Tables("TABLA").Rows.Count)
        ' 116.50 − 16.50 = 100.
        Assert.Equal(100D, CDec(Facturas.Tables("TABLA2").Rows(0)("TOTAL"))) ' the return subtracts
        Assert.Equal(100.5D, CDec(Facturas.Tables("TABLA2").Rows(0)("TOTAL_BRUTO"))) ' only invoices
        Dim Diario As DataRow = Servicio.Tablas("GetDatosFacturasDiarioOracle", "CodSucursal", Centro).Tables("TABLA2").Rows(0)
        ' 116.5 is the invoice alone. Adding the return would have given 133 or 100.
        Assert.Equal(116.5D, CDec(Diario("TOTAL"))) ' the day's invoices, not its return
        Dim Lineas As DataTable = Servicio.Tablas("GetDatosFacturaEspecificaOracle", "NFactura", Centro & "F1").Tables(0)
        Assert.Equal(50.25D, CDec(Lineas.Rows(0)("PRECIO")))

        ' The answers are the lowercase strings "true" and "false", not Booleans.
        Assert.Equal("true", Servicio.Llamar("DocumentoPVHEncabezadoExiste", "NO_TRANSA_MOV", Centro & "F1").Value)
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("BorrarDocumentoPVHEncabezado", "NO_TRANSA_MOV", Centro & "F1").Value)
        Assert.Equal("false", Servicio.Llamar("DocumentoPVHEncabezadoExiste", "NO_TRANSA_MOV", Centro & "F1").Value)
        ' Deleting the header also leaves the invoice with no readable lines.
        Assert.Equal(0, Servicio.Tablas("GetDatosFacturaEspecificaOracle", "NFactura", Centro & "F1").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ElConsecutivoDeLaIntegracionNoRepiteNumerosEntreLlamadasALaVez()
        Dim Antes As Long = CLng(Servicio.Tablas("GetDocEntryIntegracion").Tables(0).Rows(0)(0))
        Dim Respuestas As New Concurrent.ConcurrentBag(Of String)
        ' Ten calls run at once and each answer is collected thread-safely. Some calls may fail.
        Threading.Tasks.Parallel.For(0, 10, Sub(i) Respuestas.Add(Servicio.Llamar("UpdateDocEntryIntegracion").Value))
        Dim Avances As Integer = Respuestas.Where(Function(r) r = "SUCCESSFULL").Count
        ' At least one call must succeed.
        Assert.InRange(Avances, 1, 10)
        ' For example, if the counter was 500 and 7 calls succeeded, it must now read 507. A
        ' failed call must not use up a number, and no number may be handed out twice.
        Assert.Equal(Antes + Avances, CLng(Servicio.Tablas("GetDocEntryIntegracion").Tables(0).Rows(0)(0))) ' one number per success
    End Sub

    <Fact>
    Public Sub UnCobroEnviadoANafSeLeePorSucursalYSeBorra()
        ' "000001", then the 6-character centre, then "16", 14 characters in all.
        Dim Centro As String = Nuevo("K").Substring(0, 6), Caja As String = "000001" & Centro & "16" ' NAF numbers a branch's payments ...<centre>16
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("INSERT_PVMOVIMIENTOS_CAJA_ORACLE", "NO_CIA", "01", "NO_TRANSA_CAJA", Caja,
            "FECHA", Date.Today.ToString("dd/MM/yyyy"), "TOTAL_P", "50,75", "CENTROD", Centro, "CENTROF", "F1").Value)
        ' The payment method row uses the same NO_TRANSA_CAJA as the movement, which is what links
        ' the two.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("INSERT_PVFORMA_PAGO_ORACLE", "NO_CIA", "01", "NO_TRANSA_CAJA", Caja, "FORMA_PAGO", "EF",
            "MONTO", "50,75", "NO_FISICO_DOC", "F1", "TSTAMP", Date.Today.ToString("dd/MM/yyyy")).Value)

        ' A window from yesterday to tomorrow takes in today's record however the bounds are
        ' compared.
        Dim Desde As String = Date.Today.AddDays(-1).ToString("yyyyMMdd"), Hasta As String = Date.Today.AddDays(1).ToString("yyyyMMdd")
        Dim Cobros As DataSet = Servicio.Tablas("GetDatosCobrosOracle", "CodSucursal", Centro, "Desde", Desde, "Hasta", Hasta)
        ' TABLA2 holds the cash movement and TABLA its payment method.
        Assert.Equal(50.75D, CDec(Cobros.Tables("TABLA2").Rows(0)("TOTAL_P")))
        Assert.Equal(50.75D, CDec(Cobros.Tables("TABLA").Rows(0)("MONTO")))

        Assert.Equal("SUCCESSFULL", Servicio.Llamar("BorrarDocumentoPHVMovimientosCaja", "NO_TRANSA_CAJA", Caja).Value)
        Cobros = Servicio.Tablas("GetDatosCobrosOracle", "CodSucursal", Centro, "Desde", Desde, "Hasta", Hasta)
        ' Deleting the movement by its NO_TRANSA_CAJA empties both tables, including the payment.
        Assert.Equal(0, Cobros.Tables("TABLA").Rows.Count + Cobros.Tables("TABLA2").Rows.Count)
    End Sub

    <Fact>
    Public Sub LaExistenciaDeNafPasaAlPos()
        Dim Almacen As String = Nuevo("B"), Articulo As String = Nuevo("N6X")
        ' With the other columns at zero, the expected stock is 10 + 5,5 − 3 = 12,5.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("INSERT_ARINMA_ORACLE", "NO_CIA", "01", "BODEGA", Almacen, "NO_ARTI", Articulo,
            "SAL_ANT_UN", "10", "COMP_UN", "5,5", "OTRS_UN", "0", "VENT_UN", "3", "CONS_UN", "0").Value)
        Dim Stock As DataTable = Tabla(Servicio.Llamar("GetExistenciaOracle", "almacen", Almacen).Value)
        Assert.Equal(12.5D, CDec(Stock.Rows(0)("existencia")))

        Dim Datos As New DataSet
        ' A DataTable can belong to only one DataSet. Stock already belongs to the deserialised
        ' one, so adding it directly would throw; the copy avoids that.
        Datos.Tables.Add(Stock.Copy())
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarExistenciaOracleAll", "TipoConexion", "", "UrlERP", "", "Datos", Datos).Value)
        Dim Pos As DataTable = Servicio.Tablas("VerificarExistencias", "CodArticulo", Articulo).Tables(0)
        ' The warehouse code passes through unchanged as the POS warehouse.
        Assert.Equal(Almacen, Pos.Rows(0)("CodigoAlmacen"))
        Assert.Equal(12.5D, CDec(Pos.Rows(0)("Existencia")))
    End Sub

    <Fact>
    Public Sub UnArticuloDeNafSinCodigoDeBarrasPasaAlPosConSuCodigo()
        Dim Bodega As String = Servicio.Almacen(), Articulo As String = Nuevo("N6U")
        ' A description row, a warehouse row and an MI price of 10 are inserted, with no barcode
        ' anywhere.
        Servicio.EnCatalogo("NAF", "INSERT INTO ARINDA (NO_CIA, NO_ARTI, DESCRIPCION, GRUPO, CLASE, CATEGORIA, APLICA_IMPUESTO) VALUES ('01', @p0, 'Sin barras', 'G1', 'C1', 'K1', 'E');
            INSERT INTO ARINMA (NO_CIA, BODEGA, NO_ARTI) VALUES ('01', @p1, @p0); INSERT INTO ARINTP (NO_CIA, TIPO, CODIGO, PRECIO) VALUES ('01', 'MI', @p0, 10)", Articulo, Bodega)
        Dim Articulos As DataTable = Tabla(Servicio.Llamar("GetArticulosOracle").Value)
        ' Every other article is deleted so that the sync receives only the new one.
        For Each Otro As DataRow In Articulos.Select("NO_ARTI <> '" & Articulo & "'")
            Otro.Delete()
        Next
        ' AcceptChanges removes the rows marked Deleted. Without it they would stay in the table
        ' as deleted rows.
        Articulos.AcceptChanges()
        ' The filtered table's own DataSet is passed, so the sync sees exactly that table.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("SincronizarArticulosOracleAll", "TipoConexion", "", "UrlERP", "", "Datos", Articulos.DataSet).Value)
        ' With no barcode, the POS barcode is set to the article code.
        Assert.Equal(Articulo, Servicio.Tablas("GetArticuloSapArticulosCodigo", "Codigo", Articulo).Tables(0).Rows(0)("CodBarra"))
    End Sub

    <Fact>
    Public Sub UnaOfertaDeNafSeMarcaProcesadaUnaVez()
        Dim Centro As String = Nuevo("O").Substring(0, 6)
        ' The header and its detail both start with IND_PROCESADO 'N', which is what the two
        ' promotion lists show.
        Servicio.EnCatalogo("NAF", "INSERT INTO PVENCABEZADO_OFERTA_NORVALOR (NO_CIA, CENTROD, COD_OFERTA, DESCRIPCION, PORCENTAJE, IND_PROCESADO) VALUES ('01', @p0, 'OF1', 'Oferta', 10, 'N')", Centro)
        Servicio.EnCatalogo("NAF", "INSERT INTO PVDETALLE_OFERTA_NORVALOR (NO_CIA, CENTROD, COD_OFERTA, NO_ARTI, TIPO_ACCION, IND_PROCESADO) VALUES ('01', @p0, 'OF1', 'N6ART1', 'A', 'N')", Centro)
        Assert.Equal(1, Servicio.Tablas("GetPromocionesNAFHDR", "CodSucursal", Centro).Tables(0).Rows.Count)
        Assert.Equal(1, Servicio.Tablas("GetPromocionesNAFDetalles", "CodSucursal", Centro).Tables(0).Rows.Count)

        ' Marking the offer processed removes it from both lists, header and detail.
        Assert.Equal("SUCCESSFULL", Servicio.Llamar("UpdatePromocionOracle", "Sucursal", Centro, "CodOferta", "OF1").Value)
        Assert.Equal(0, Servicio.Tablas("GetPromocionesNAFHDR", "CodSucursal", Centro).Tables(0).Rows.Count)
        Assert.Equal(0, Servicio.Tablas("GetPromocionesNAFDetalles", "CodSucursal", Centro).Tables(0).Rows.Count)
        ' An offer that does not exist gets an error text that names it and repeats the company,
        ' branch and offer code.
        Assert.Equal("Ha ocurrido un error actualizando la promocion (No existe la oferta OF9)('01', '" & Centro & "','OF9')",
                     Servicio.Llamar("UpdatePromocionOracle", "Sucursal", Centro, "CodOferta", "OF9").Value)
    End Sub
End Class
