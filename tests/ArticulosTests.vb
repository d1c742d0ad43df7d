''' <summary>
''' Articles and their masters, warehouses, units of measure, price lists and prices through the
''' started service, on data the tests create through the service's own methods.
''' </summary>
<Collection("Servicio")>
Public Class ArticulosTests

    ''' <summary>This run's key, so that runs on one database don't meet.</summary>
    Private Shared ReadOnly K As String = Now.ToString("HHmmssfff")

    ''' <summary>
    ''' Several methods in this class return more than one table, but callers of this helper get
    ''' only the first; the arguments alternate parameter name and value, as every call below shows.
    ''' </summary>
    Private Shared Function Tabla(Metodo As String, ParamArray Argumentos() As Object) As DataTable
        Return Servicio.Tablas(Metodo, Argumentos).Tables(0)
    End Function

    ''' <summary>
    ''' An article as the back office saves it: the shape of the article master filled in, pairs of
    ''' column and value on top. Saving articles needs the company settings; they are made once.
    ''' </summary>
    Private Shared Function Articulo(Codigo As String, Lista As String, Precio As Decimal, ParamArray Valores() As String) As String
        ' Runs before every article save, so a test that creates an article doesn't depend on
        ' another test having made the settings first.
        Servicio.Ajustes()
        ' The article master query is run only for its DataSet's shape; clearing its rows leaves
        ' every column of the master and makes the saved set hold just the one new row.
        Dim Datos As DataSet = Tabla("GetArticulosSapSelectAll").DataSet
        Datos.Tables(0).Rows.Clear()
        Dim Fila As DataRow = Servicio.Fila(Datos.Tables(0))
        Fila("CodArticulo") = Codigo : Fila("NomArticulo") = "Articulo " & Codigo : Fila("ListaPrecio") = Lista
        ' The dollar price is a tenth of the local one, so the 10 given in the first test reads
        ' back later as 1.
        Fila("Precio") = Precio : Fila("PrecioUsd") = Precio / 10
        ' Valores holds column and value pairs, so it steps by two; an odd count makes Valores(i +
        ' 1) run past the end and throw.
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Fila(Valores(i)) = Valores(i + 1)
        Next
        Return Servicio.Valor("CreateUpdateArticulosKLKPOS", "DatosArticulo", Datos)
    End Function

    ''' <summary>
    ''' Creates a price list under the next free code; an empty Base makes a list with no base, and
    ''' Factor is what a derived list multiplies its base prices by.
    ''' </summary>
    Private Shared Function Lista(Base As String, Factor As Decimal) As String
        Dim Codigo As String = Servicio.Valor("GetNextCodListaPrecio")
        ' This method answers "0" on success, unlike the "1" or "SUCCESSFULL" most others below
        ' give.
        Assert.Equal("0", Servicio.Valor("CreateUpdate_ListaPrecio", "CodigoListaPrecio", Codigo, "NombreListaPrecio", "Lista " & K, "FechaCreacion", Date.Today,
            "FechaModificacion", Date.Today, "Usuario", "T", "CodListaBase", Base, "Factor", Factor, "CodMonedaPrimaria", "Bs", "Bloqueado", False, "PermiteVenta", True))
        Return Codigo
    End Function

    <Fact>
    Public Sub UnArticuloSeCreaConSusMaestrosSeBuscaPorBarrasYSeBorra()
        ' Every code carries the run's key, so the searches below find exactly this run's rows and
        ' counts such as 1 hold on a shared database.
        Dim Grupo As String = "G" & K, Marca As String = "M" & K, Art As String = "A4" & K
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateGrupoArticulo", "CodGrpArt", Grupo, "Descripcion", "Grupo"))
        Assert.Equal("1", Servicio.Valor("CreateMarca", "Codigo", Marca, "Nombre", "Marca", "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T"))
        Assert.Equal("1", Articulo(Art, "", 10D, "GrpArticulo", Grupo, "NomGrpArticulo", "Grupo", "Marca", Marca, "CodBarra", "B" & Art))

        Assert.Equal(Grupo, Tabla("GetMaestroArticuloByCodigo", "CodArticulo", Art, "CodListaPrecio", "").Rows(0)("GrpArticulo"))
        ' Exactly one row is expected because the search text is this run's unique article code.
        Assert.Equal(1, Tabla("GetArticuloTodosBusquedaArticulo", "Cadena", Art, "Cadena1", "", "Cadena2", "", "Cadena3", "").Rows.Count)
        Assert.Single(Tabla("GetArticulosAllCotizacion").Select("CodArticulo = '" & Art & "'"))
        Assert.Single(Tabla("GetArticuloValeFacturasTodos").Select("CodArticulo = '" & Art & "'"))
        ' The second save passes no brand and no dollar price; the checks after it expect the
        ' brand and the 1 worked out from 10 / 10 at creation to survive the update.
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateArticulos", "CodArticulo", Art, "NomArticulo", "Otro " & Art, "GrpArticulo", Grupo, "ListaPrecio", "",
            "CodBarra", "B" & Art, "Existencia", 0D, "Precio", 10D, "Estatus", False, "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T", "Exento", False))
        Dim Guardado As DataRow = Tabla("GetArticuloSapArticulosCodigo", "Codigo", Art).Rows(0)
        Assert.Equal("Otro " & Art, Guardado("NomArticulo"))
        Assert.Equal(Marca, Guardado("Marca"))
        Assert.Equal(1D, CDec(Guardado("PrecioUsd")))
        Assert.Equal(1, Tabla("GetListaArticuloByMarca", "Marca", Marca).Rows.Count)
        ' The article's barcode table is read and a second row appended; Rows.Add fills columns by
        ' position, so this relies on the table's first two columns being the article and the
        ' barcode.
        Dim Barras As DataTable = Tabla("GetCodBarrasByCodArticulo", "CodArticulo", Art)
        Barras.Rows.Add(Art, "C" & Art)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("CreateUpdateBarras", "Datos", Barras.DataSet))
        Assert.Equal(Art, Tabla("GetItemCodeByCodeBarPOS_SAP_Articulo", "CodBarra", "C" & Art).Rows(0)("CodArticulo"))
        ' Two barcodes: the B one given at creation and the C one just added.
        Assert.Equal(2, Tabla("GetCodBarrasByCodArticulo", "CodArticulo", Art).Rows.Count)
        Assert.Equal("Otro " & Art, Tabla("GetArticuloConsultaEtiquetas", "CodigoBarra", "C" & Art, "CodListaPrecio", "").Rows(0)("NomArticulo"))

        Assert.Equal("SUCCESSFULL", Servicio.Valor("DeleteArticulos", "CodArticulo", Art))
        ' The expected empty result shows that deleting the article also takes its barcodes with
        ' it.
        Assert.Equal(0, Tabla("GetItemCodeByCodeBarPOS_SAP_Articulo", "CodBarra", "C" & Art).Rows.Count)
        Assert.Equal("SUCCESSFULL", Servicio.Valor("DeleteGrupoArticulo", "CodGrpArt", Grupo))
        Assert.Equal("1", Servicio.Valor("DeleteMarcaByCodigo", "Codigo", Marca))
    End Sub

    <Fact>
    Public Sub UnAlmacenYUnGrupoDeUnidadesSeGuardanYSeLeen()
        ' Two units with factors 1 and 12 are made before the group that lists them.
        Dim Almacen As String = "W" & K, Grupo As String = "GU" & K
        Assert.Equal("1", Servicio.Valor("CreateUpdateAlmacen", "CodigoAlmacen", Almacen, "NombreAlmacen", "Galpon", "CodSucursal", "S1", "User", "T"))
        Assert.Equal("S1", Tabla("GetAlmacenByCodigo", "codigo", Almacen).Rows(0)("CodSucursal"))
        Assert.Equal("1", Servicio.Valor("CreateUpdateUnidadMedida", "Codigo", "U1" & K, "Descripcion", "Unidad", "FactorUM", 1D, "Bloqueado", False, "IDUsuario", "T"))
        Assert.Equal("1", Servicio.Valor("CreateUpdateUnidadMedida", "Codigo", "U12" & K, "Descripcion", "Caja", "FactorUM", 12D, "Bloqueado", False, "IDUsuario", "T"))

        ' The group doesn't exist yet, so this read returns empty tables and serves only for their
        ' shape: table 0 the header, table 1 the lines.
        Dim Datos As DataSet = Servicio.Tablas("GetGrupoUndMedidaMaestroByCodigo", "CodGrpUM", Grupo)
        Dim Hdr As DataRow = Servicio.Fila(Datos.Tables(0))
        Hdr("Id_GrpUndMd") = Grupo : Hdr("NombreGrpUndMedida") = "Cajas" : Hdr("Usuario") = "T"
        For Each Unidad As String In {"U1", "U12"}
            Dim Linea As DataRow = Servicio.Fila(Datos.Tables(1))
            Linea("Id_UndMd") = Unidad & K : Linea("NombreUndMedida") = Unidad
        Next
        Assert.Equal("1", Servicio.Valor("CreateUpdateGrupoUndMedida", "DatosGrpUndMed", Datos))
        Dim Unidades As DataTable = Tabla("GetUnidadesMedidaByGrupoUM", "CodGrpUM", Grupo)
        ' The lines carry no factor; the 12 read back comes from the unit master made above.
        Assert.Equal(12D, CDec(Unidades.Select("Id_UndMd = 'U12" & K & "'")(0)("FactorUndMd")))

        ' RemoveAt drops the U12 line from the set outright rather than marking it deleted, so the
        ' second save is expected to drop the units missing from the set, leaving one.
        Datos.Tables(1).Rows.RemoveAt(1)
        Assert.Equal("1", Servicio.Valor("CreateUpdateGrupoUndMedida", "DatosGrpUndMed", Datos))
        Assert.Equal(1, Tabla("GetUnidadesMedidaByGrupoUM", "CodGrpUM", Grupo).Rows.Count)
        ' Without its lines table the call fails and the group keeps its unit.
        Dim SinLineas As DataSet = Datos.Copy()
        SinLineas.Tables.RemoveAt(1)
        ' Any answer but "1" is accepted as failure; the count after it checks that nothing was
        ' changed.
        Assert.NotEqual("1", Servicio.Valor("CreateUpdateGrupoUndMedida", "DatosGrpUndMed", SinLineas))
        Assert.Equal(1, Tabla("GetUnidadesMedidaByGrupoUM", "CodGrpUM", Grupo).Rows.Count)
        Assert.Equal("1", Servicio.Valor("DeleteGrupoUndMedida", "CodGrpUndMed", Grupo))
        Assert.Equal(0, Servicio.Tablas("GetGrupoUndMedidaMaestroByCodigo", "CodGrpUM", Grupo).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub UnaListaDerivadaTomaYSigueLosPreciosDeSuBase()
        ' Base has no base list and factor 1; Derivada follows it with factor 0.8.
        Dim Art As String = "A6" & K, Base As String = Lista("", 1D), Derivada As String = Lista(Base, 0.8D)
        Assert.Equal("1", Articulo(Art, Base, 72.4D))
        ' Deriving prices from the base gives 72.4 × 0.8 = 57.92, which the XML answer writes with
        ' four decimals as 57.9200.
        Assert.Equal("0", Servicio.Valor("CreatePreciosArticulosByListaBase", "CodListaPrecio", Derivada, "CodListaPrecioBase", Base, "Factor", 0.8D))
        Assert.Contains("<Precio>57.9200</Precio>", Servicio.Llamar("GetArticuloConsultaEtiquetas", "CodigoBarra", Art, "CodListaPrecio", Derivada).ToString())

        ' Both lists are new and hold only this article, so row 0 here and in the derived list
        ' below is always this run's article.
        Dim Precios As DataTable = Tabla("GetArticulosPreciosByListaPrecio", "CodListaPrecio", Base)
        Precios.Rows(0)("PrecioBsNuevo") = 12D
        Assert.Equal("0", Servicio.Valor("Update_Precios", "Datos", Precios.DataSet))
        Assert.Equal("0", Servicio.Valor("Update_PreciosSAPARTICULOS", "Datos", Precios.DataSet))
        ' A row that matches no article is reported, even when a later row updates.
        Dim Ninguno As DataRow = Precios.NewRow()
        Ninguno.ItemArray = Precios.Rows(0).ItemArray
        Ninguno("CodArticulo") = "NINGUNO" & K
        Precios.Rows.InsertAt(Ninguno, 0)
        Assert.Equal("1", Servicio.Valor("Update_PreciosSAPARTICULOS", "Datos", Precios.DataSet))
        ' Re-deriving from the new base price gives 12 × 0.8 = 9.6, which the master read through
        ' the derived list shows as PrecioBs while Precio stays the base 12.
        Assert.Equal("0", Servicio.Valor("UpdatePreciosArticulosByListaBase", "CodListaPrecio", Derivada, "CodListaPrecioBase", Base, "Factor", 0.8D))
        Dim Maestro As DataRow = Tabla("GetMaestroArticuloByCodigo", "CodArticulo", Art, "CodListaPrecio", Derivada).Rows(0)
        Assert.Equal(12D, CDec(Maestro("Precio")))
        Assert.Equal(9.6D, CDec(Maestro("PrecioBs")))
        Assert.Equal(CDec(Tabla("GetArticulosPreciosByListaPrecio", "CodListaPrecio", Derivada).Rows(0)("PrecioUSD")), CDec(Maestro("PrecioUSD")))
        ' A DataTable names a second column of the same name with a 1 suffix, so this checks that
        ' the query returns a single PrecioUSD column.
        Assert.False(Maestro.Table.Columns.Contains("PrecioUSD1"))
        Servicio.Valor("DeleteArticulos", "CodArticulo", Art)
    End Sub

    <Fact>
    Public Sub UnUsuarioSoloVeLosPreciosDeLasListasQueTieneAutorizadas()
        ' Otra doubles its base, so the article's 10 there becomes 20.
        Dim Art As String = "A7" & K, Usuario As String = "P" & K, Base As String = Lista("", 1D), Otra As String = Lista(Base, 2D)
        Assert.Equal("1", Articulo(Art, Base, 10D))
        Assert.Equal("0", Servicio.Valor("CreatePreciosArticulosByListaBase", "CodListaPrecio", Otra, "CodListaPrecioBase", Base, "Factor", 2D))
        ' The user has no lists authorized yet, so the answer is "false".
        Assert.Equal("false", Servicio.Valor("GetuserlevelboolPrecios", "userid", Usuario))

        Dim Permisos As DataTable = Tabla("GetUserSecurityPrecios", "UserID", Usuario)
        ' Mark must be Boolean for True to be stored in it and saved as an authorization.
        Assert.Equal(GetType(Boolean), Permisos.Columns("Mark").DataType)
        Permisos.Select("CodigoListaPrecio = '" & Otra & "'")(0)("Mark") = True
        Assert.Equal("1", Servicio.Valor("SaveUserSecurityPrecios", "Cambios", Permisos.DataSet))
        Assert.Equal("true", Servicio.Valor("GetuserlevelboolPrecios", "userid", Usuario))
        ' Only Otra is authorized, so Single expects one price row, the doubled 20; a row for the
        ' base list as well would make Single throw.
        Dim Precios As DataTable = Tabla("GetPreciosArticulo", "CodArticulo", Art, "CodigoAlmacen", "", "IdUsuario", Usuario)
        Assert.Equal(20D, CDec(Precios.Rows.Cast(Of DataRow).Single()("PrecioBs")))
        Servicio.Valor("DeleteArticulos", "CodArticulo", Art)
    End Sub

    ''' <summary>Every master an article names counts as assigned while the article lives.</summary>
    <Fact>
    Public Sub LosMaestrosDeUnArticuloCuentanComoAsignadosMientrasExiste()
        ' One code fills every master field of the article; none of those masters is created
        ' first, since being named by a living article is what the checks below ask about.
        Dim Art As String = "A8" & K, Codigo As String = "X" & K
        Assert.Equal("1", Articulo(Art, "", 1D, "Categoria", Codigo, "Textura", Codigo, "Composicion", Codigo, "FormGeom", Codigo, "Color", Codigo,
            "Tipo", Codigo, "IDGrpUndMedida", Codigo, "UMVenta", Codigo, "Departamento", Codigo))
        ' The method names are built from these words, which differ from the article's column
        ' names for two of them (FormGeom, Tipo).
        For Each Maestro As String In {"Categoria", "Textura", "Composicion", "FormaGeometrica", "Color", "TipoArticulo"}
            Assert.Equal("true", Servicio.Valor("Get" & Maestro & "Asignado", "Codigo", Codigo))
        Next
        ' Group and unit are both the code, as IDGrpUndMedida and UMVenta were set to it.
        Assert.Equal("true", Servicio.Valor("GetUndMedGrpUMAsignadaArticulo", "CodGrpUndMed", Codigo, "CodUndMed", Codigo))
        Assert.Equal("1", Servicio.Valor("CreateUpdateCategoria", "Codigo", Codigo, "Descripcion", "Categoria " & Codigo, "IDUsuario", "T"))
        Assert.Equal("Categoria " & Codigo, Tabla("GetCategoriaArticuloByCodigo", "Codigo", Codigo).Rows(0)("Descripcion"))

        ' Every article in the old department moves to the new one, so the old code finds none and
        ' the new one finds only this run's article.
        Assert.Equal("1", Servicio.Valor("UpdateDepartamentoEnNORVALOR_SAP_ARTICULO", "Departamento", Codigo, "DepartamentoNew", "N" & Codigo))
        Assert.Equal(0, Tabla("GetListaArticuloByDepartamento", "Departamento", Codigo).Rows.Count)
        Assert.Equal(1, Tabla("GetListaArticuloByDepartamento", "Departamento", "N" & Codigo).Rows.Count)

        Servicio.Valor("DeleteArticulos", "CodArticulo", Art)
        ' Once the article is deleted, its masters are expected to count as unassigned.
        Assert.Equal("false", Servicio.Valor("GetColorAsignado", "Codigo", Codigo))
        Assert.Equal("false", Servicio.Valor("GetGrupoUndMedidaAsignado", "CodGrpUndMed", Codigo))
    End Sub

    <Fact>
    Public Sub UnMaestroNoSeCreaDosVecesYElSiguienteNumeroAvanza()
        Dim Codigo As String = Servicio.Valor("GetNextMarcaNumber")
        Assert.Equal("1", Servicio.Valor("CreateMarca", "Codigo", Codigo, "Nombre", "Marca", "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T"))
        ' A second create with the same code is refused with "0" and leaves the first name, which
        ' the read below checks.
        Assert.Equal("0", Servicio.Valor("CreateMarca", "Codigo", Codigo, "Nombre", "Otra", "FechaCreacion", Date.Today, "FechaModificacion", Date.Today, "Usuario", "T"))
        ' Codes are compared as strings, ordinally, so the next number must sort after the one
        ' just used.
        Assert.True(String.CompareOrdinal(Servicio.Valor("GetNextMarcaNumber"), Codigo) > 0)
        Assert.Equal("Marca", Tabla("GetMarcaByCodigo", "Codigo", Codigo).Rows(0)("Nombre"))
        Assert.Equal("1", Servicio.Valor("DeleteMarcaByCodigo", "Codigo", Codigo))
        ' Deleting a code that is already gone answers "0".
        Assert.Equal("0", Servicio.Valor("DeleteMarcaByCodigo", "Codigo", Codigo))
    End Sub

    <Fact>
    Public Sub LaExistenciaContadaPorLaPDAQuitaElArticuloDeLosDeExistenciaCero()
        Dim Art As String = "A9" & K, Almacen As String = "V" & K
        Assert.Equal("1", Articulo(Art, "", 1D))
        Assert.Equal("1", Servicio.Valor("CreateUpdateAlmacen", "CodigoAlmacen", Almacen, "NombreAlmacen", "Nuevo", "CodSucursal", "S1", "User", "T"))
        ' Creating the warehouse's stock returns its rows; the new article's row carries the user
        ' who made them, "T".
        Assert.Equal("T", Tabla("CreateExistenciasAlmacen", "CodigoAlmacen", Almacen, "Usuario", "T").Select("CodArticulo = '" & Art & "'").Single()("Usuario"))
        Assert.Equal("true", Servicio.Valor("VerificaExistenciaCero", "CodArticulo", Art))

        ' The count's set has the order header in table 0 and its counted lines in table 1, with
        ' CountQuantity typed Decimal.
        Dim Conteo As New DataSet
        Conteo.Tables.Add().Columns.Add("DocEntry")
        Conteo.Tables(0).Rows.Add("1")
        Conteo.Tables.Add().Columns.AddRange({New DataColumn("itemcode"), New DataColumn("whscode"), New DataColumn("CountQuantity", GetType(Decimal)), New DataColumn("CrtUserId")})
        Conteo.Tables(1).Rows.Add(Art, Almacen, 7D, "PDA")
        Assert.Equal("0", Servicio.Valor("InsertOrUpdateExistenciasPDA", "Datos", Conteo))
        ' The count is expected to update the same stock row, which now names the counting user
        ' and a stock of 7, so the article no longer counts as having zero stock.
        Assert.Equal("PDA", Tabla("CreateExistenciasAlmacen", "CodigoAlmacen", Almacen, "Usuario", "T").Select("CodArticulo = '" & Art & "'")(0)("Usuario"))
        Assert.Equal("false", Servicio.Valor("VerificaExistenciaCero", "CodArticulo", Art))
        Assert.Equal(7D, CDec(Tabla("SeleccionarPrecioExistenciaPDA", "Busqueda", Art).Rows(0)("Existencia")))
        Servicio.Valor("DeleteArticulos", "CodArticulo", Art)
    End Sub

    ''' <summary>A purchase order counted on a PDA: counted lines go to SAP B1, short ones to the audit.</summary>
    <Fact>
    Public Sub DeUnaOrdenContadaSeEnviaLoContadoYSeAuditaLoQueFalta()
        ' K is HHmmssfff, at most 235959999, so it fits an Integer; leading zeros drop, as
        ' "000512345" gives 512345.
        Dim Orden As Integer = CInt(K)
        ' Each array is line number, ordered quantity and counted quantity; LeftOverQty is their
        ' difference, giving 0, 1 and 4.
        For Each Linea As Decimal() In {New Decimal() {1, 5, 5}, New Decimal() {2, 2, 1}, New Decimal() {3, 4, 0}}
            Servicio.Llamar("TempDeOrdenCompras_InsertarModificar_Articulo", "DocEntry", Orden, "CrtUserId", "T", "CodeBars", "B" & Linea(0), "LineNum", Linea(0),
                "ItemCode", "I" & Linea(0), "LineStatus", "O", "Quantity", Linea(1), "CountQuantity", Linea(2), "OpenQty", Linea(1), "LeftOverQty", Linea(1) - Linea(2),
                "Price", 1D, "Currency", "Bs", "Dscription", "d", "UomCode", "U", "UomEntry", 1, "BaseQty", 1D, "TaxCode", "IVA", "WhsCode", "01",
                "ArtNoPedido", False, "BinAbs", "0", "ScanEndTime", Now, "ScanDuration", 1D)
        Next
        Assert.Equal(3, Tabla("TempDeOrdenCompras_Buscar_Articulos", "DocEntry", Orden, "CrtUserId", "T").Rows.Count)
        Assert.Equal("I2", Tabla("OrdenesCompras_Buscar_ArticuloPedido", "DocEntry", Orden, "CodeBars", "B2", "CrtUserId", "T").Rows(0)("ItemCode"))
        Assert.Equal(2, Tabla("OrdenesCompras_Buscar_ArticuloAEnviar", "DocEntry", Orden, "CrtUserId", "T").Rows.Count)
        Dim Faltas As DataTable = Tabla("SeleccionarArticulosParaAuditoriaPDA", "DocEntry", Orden, "CrtUserId", "T")
        ' The audit holds the lines with a shortfall, I2 (1 short) and I3 (4 short), in that
        ' order, so Rows(1) below is I3.
        Assert.Equal({"I2", "I3"}, Faltas.Rows.Cast(Of DataRow).Select(Function(F) CStr(F("ItemCode"))))
        Assert.Equal(4D, CDec(Faltas.Rows(1)("LeftOverQty")))
    End Sub

End Class
