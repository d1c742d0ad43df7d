CREATE PROCEDURE SBO_SP_PostTransactionKLKPOS @object_type NVARCHAR(20), @transaction_type NVARCHAR(1),
    @num_of_cols_in_key INT, @list_of_key_cols_tab_del NVARCHAR(255), @list_of_cols_val_tab_del NVARCHAR(255) AS
UPDATE [@NORVALOR_ARTICULOS] SET Fecha = GETDATE()
WHERE @object_type = '4' AND Codigo = @list_of_cols_val_tab_del AND Sucursal = '';
INSERT INTO [@NORVALOR_ARTICULOS] (Codigo, Sucursal, Enviado, Fecha)
SELECT @list_of_cols_val_tab_del, '', 0, GETDATE()
WHERE @object_type = '4' AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_ARTICULOS]
    WHERE Codigo = @list_of_cols_val_tab_del AND Sucursal = '');
UPDATE [@NORVALOR_PRECIOS] SET Fecha = GETDATE()
WHERE @object_type = '4' AND Codigo = @list_of_cols_val_tab_del AND Sucursal = '';
INSERT INTO [@NORVALOR_PRECIOS] (Codigo, ListaPrecio, Sucursal, Enviado, Fecha)
SELECT P.CodArticulo, P.CodigoListaPrecio, '', 0, GETDATE() FROM NORVALOR_SAP_PRECIOS P
WHERE @object_type = '4' AND P.CodArticulo = @list_of_cols_val_tab_del AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_PRECIOS] X
    WHERE X.Codigo = P.CodArticulo AND X.ListaPrecio = P.CodigoListaPrecio AND X.Sucursal = '');
UPDATE [@NORVALOR_LISTAS_PRECIO] SET Fecha = GETDATE()
WHERE @object_type = '6' AND Codigo = @list_of_cols_val_tab_del AND Sucursal = '';
INSERT INTO [@NORVALOR_LISTAS_PRECIO] (Codigo, Sucursal, Enviado, Fecha)
SELECT @list_of_cols_val_tab_del, '', 0, GETDATE()
WHERE @object_type = '6' AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_LISTAS_PRECIO]
    WHERE Codigo = @list_of_cols_val_tab_del AND Sucursal = '')
GO
CREATE PROCEDURE NORVALOR_EMPRESA_GetCodSucursal AS
SELECT CodigoSucursal, NombreSucursal FROM NORVALOR_PARAMETRIZACION_SUCURSAL WHERE Principal = 1
GO
CREATE PROCEDURE [NORVALOR_@NORVALOR_ARTICULOS_SelectAll_PorEnviarSucursal] @Sucursal NVARCHAR(50) AS
SELECT A.Codigo AS CodArticulo, R.NomArticulo, A.Fecha FROM [@NORVALOR_ARTICULOS] A
LEFT JOIN NORVALOR_SAP_ARTICULO R ON R.CodArticulo = A.Codigo
WHERE A.Sucursal = '' AND NOT EXISTS (SELECT 1 FROM [@NORVALOR_ARTICULOS] E
    WHERE E.Codigo = A.Codigo AND E.Sucursal = @Sucursal AND E.Fecha >= A.Fecha)
ORDER BY A.Codigo
GO
CREATE PROCEDURE [NORVALOR_@NORVALOR_ARTICULOS_UpdateEnviadoSucursal] @Sucursal NVARCHAR(50), @Codigo NVARCHAR(50) AS
UPDATE [@NORVALOR_ARTICULOS] SET Enviado = 1, Fecha = GETDATE() WHERE Sucursal = @Sucursal AND Codigo = @Codigo;
INSERT INTO [@NORVALOR_ARTICULOS] (Codigo, Sucursal, Enviado, Fecha)
SELECT @Codigo, @Sucursal, 1, GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM [@NORVALOR_ARTICULOS] WHERE Sucursal = @Sucursal AND Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_ARTICULOS_GetArticulosSucursalIntegradorKLKPOS @CodArticulo NVARCHAR(50) AS
SELECT CodArticulo, NomArticulo, ISNULL(GrpArticulo, '') AS GrpArticulo, ISNULL(ListaPrecio, '') AS ListaPrecio,
    ISNULL(CodBarra, '0') AS CodBarra, ISNULL(Impuesto, '') AS Impuesto, ISNULL(UMVenta, '') AS UMVenta,
    ISNULL(FactorUM, 1) AS FactorUM, ISNULL(Pesable, 'NO') AS Pesable, ISNULL(ArtInv, 0) AS ArtInv,
    ISNULL(PrecioUsd, 0) AS Precio, ISNULL(PrecioUsd, 0) AS PrecioUSD, ISNULL(NomGrpArticulo, '') AS NomGrpArticulo,
    ISNULL(PorcDescAuto, '0') AS PorcDescAuto, ISNULL(ArtVent, 0) AS ArtVent, ISNULL(ArtCompra, 0) AS ArtCompra,
    ISNULL(Bloqueado, 0) AS Bloqueado, ISNULL(Categoria, '') AS Categoria, ISNULL(Tipo, '') AS Tipo,
    ISNULL(Composicion, '') AS Composicion, ISNULL(FormGeom, '') AS FormGeom, ISNULL(Textura, '') AS Textura,
    ISNULL(DescAdicional, '') AS DescAdicional, ISNULL(Color, '') AS Color, ISNULL(Medida, '') AS Medida,
    ISNULL(UndMedida, '') AS UndMedida, ISNULL(CBM, '') AS CBM, ISNULL(NomCategoria, '') AS NomCategoria,
    ISNULL(NomTipo, '') AS NomTipo, ISNULL(NomComposicion, '') AS NomComposicion, ISNULL(NomFormGeom, '') AS NomFormGeom,
    ISNULL(NomTextura, '') AS NomTextura, ISNULL(NomColor, '') AS NomColor, ISNULL(NomMarca, '') AS NomMarca,
    ISNULL(Serial, 'NO') AS Serial, ISNULL(Marca, '') AS Marca, ISNULL(IDGrpUndMedida, '') AS IDGrpUndMedida,
    ISNULL(UMCompra, '') AS UMCompra, ISNULL(FactorUMCompra, 1) AS FactorUMCompra
FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulos
    @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(100) = NULL, @GrpArticulo NVARCHAR(50) = NULL,
    @ListaPrecio NVARCHAR(50) = NULL, @CodBarra NVARCHAR(50) = NULL, @CodigoAlmacenDefault NVARCHAR(50) = NULL,
    @Existencia DECIMAL(18,4) = NULL, @Estatus BIT = NULL, @Impuesto NVARCHAR(50) = NULL, @Exento BIT = NULL,
    @UMVenta NVARCHAR(50) = NULL, @FactorUM DECIMAL(18,4) = NULL, @Pesable NVARCHAR(50) = NULL,
    @TIPO_DIST INT = NULL, @CANTVENT_AUT INT = NULL, @Precio DECIMAL(18,4) = NULL, @PrecioUsd DECIMAL(18,4) = NULL,
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL,
    @NomGrpArticulo NVARCHAR(100) = NULL, @PorcDescAuto NVARCHAR(50) = NULL, @ArtInv BIT = NULL, @ArtVent BIT = NULL,
    @ArtCompra BIT = NULL, @Bloqueado BIT = NULL, @Cod_Categoria NVARCHAR(50) = NULL, @Cod_Clase NVARCHAR(50) = NULL,
    @Categoria NVARCHAR(50) = NULL, @Tipo NVARCHAR(50) = NULL, @Composicion NVARCHAR(50) = NULL,
    @FormGeom NVARCHAR(50) = NULL, @Textura NVARCHAR(50) = NULL, @DescAdicional NVARCHAR(250) = NULL,
    @Color NVARCHAR(50) = NULL, @Medida NVARCHAR(50) = NULL, @UndMedida NVARCHAR(50) = NULL,
    @CBM NVARCHAR(50) = NULL, @NomCategoria NVARCHAR(100) = NULL, @NomTipo NVARCHAR(100) = NULL,
    @NomComposicion NVARCHAR(100) = NULL, @NomFormGeom NVARCHAR(100) = NULL, @NomTextura NVARCHAR(100) = NULL,
    @NomColor NVARCHAR(100) = NULL, @NomMarca NVARCHAR(100) = NULL, @Disponible BIT = NULL,
    @Serial NVARCHAR(50) = NULL, @HasIMEI BIT = NULL, @IdSubgrupo NVARCHAR(50) = NULL,
    @Subgrupo NVARCHAR(100) = NULL, @Departamento NVARCHAR(50) = NULL, @Marca NVARCHAR(50) = NULL,
    @Perecedero BIT = NULL, @Lote NVARCHAR(50) = NULL, @FechaExpiracion DATE = NULL, @CostoUSD DECIMAL(18,4) = NULL,
    @CostoBs DECIMAL(18,4) = NULL, @AlicuotaTransporte DECIMAL(18,4) = NULL, @AlicuotaImpuesto DECIMAL(18,4) = NULL,
    @AlicuotaOtros DECIMAL(18,4) = NULL, @CostoUnitarioTotalBs DECIMAL(18,4) = NULL,
    @CostoUnitarioTotalOM DECIMAL(18,4) = NULL, @IDGrpUndMedida NVARCHAR(50) = NULL, @UMCompra NVARCHAR(50) = NULL,
    @FactorUMCompra DECIMAL(18,4) = NULL, @CodMoneda NVARCHAR(50) = NULL, @PrecioFijo BIT = NULL AS
UPDATE NORVALOR_SAP_ARTICULO SET
    NomArticulo = @NomArticulo, GrpArticulo = @GrpArticulo, ListaPrecio = @ListaPrecio, CodBarra = @CodBarra,
    CodigoAlmacenDefault = COALESCE(@CodigoAlmacenDefault, CodigoAlmacenDefault), Estatus = @Estatus,
    Impuesto = COALESCE(@Impuesto, Impuesto), Exento = @Exento, UMVenta = COALESCE(@UMVenta, UMVenta),
    FactorUM = COALESCE(@FactorUM, FactorUM), Pesable = COALESCE(@Pesable, Pesable),
    TIPO_DIST = COALESCE(@TIPO_DIST, TIPO_DIST), CANTVENT_AUT = COALESCE(@CANTVENT_AUT, CANTVENT_AUT),
    Precio = @Precio, PrecioUsd = COALESCE(@PrecioUsd, PrecioUsd), FechaModificacion = @FechaModificacion,
    Usuario = @Usuario, NomGrpArticulo = COALESCE(@NomGrpArticulo, NomGrpArticulo),
    PorcDescAuto = COALESCE(@PorcDescAuto, PorcDescAuto), ArtInv = COALESCE(@ArtInv, ArtInv),
    ArtVent = COALESCE(@ArtVent, ArtVent), ArtCompra = COALESCE(@ArtCompra, ArtCompra),
    Bloqueado = COALESCE(@Bloqueado, Bloqueado), Cod_Categoria = COALESCE(@Cod_Categoria, Cod_Categoria),
    Cod_Clase = COALESCE(@Cod_Clase, Cod_Clase), Categoria = COALESCE(@Categoria, Categoria),
    Tipo = COALESCE(@Tipo, Tipo), Composicion = COALESCE(@Composicion, Composicion),
    FormGeom = COALESCE(@FormGeom, FormGeom), Textura = COALESCE(@Textura, Textura),
    DescAdicional = COALESCE(@DescAdicional, DescAdicional), Color = COALESCE(@Color, Color),
    Medida = COALESCE(@Medida, Medida), UndMedida = COALESCE(@UndMedida, UndMedida), CBM = COALESCE(@CBM, CBM),
    NomCategoria = COALESCE(@NomCategoria, NomCategoria), NomTipo = COALESCE(@NomTipo, NomTipo),
    NomComposicion = COALESCE(@NomComposicion, NomComposicion), NomFormGeom = COALESCE(@NomFormGeom, NomFormGeom),
    NomTextura = COALESCE(@NomTextura, NomTextura), NomColor = COALESCE(@NomColor, NomColor),
    NomMarca = COALESCE(@NomMarca, NomMarca), Disponible = COALESCE(@Disponible, Disponible),
    Serial = COALESCE(@Serial, Serial), HasIMEI = COALESCE(@HasIMEI, HasIMEI),
    IdSubgrupo = COALESCE(@IdSubgrupo, IdSubgrupo), Subgrupo = COALESCE(@Subgrupo, Subgrupo),
    Departamento = COALESCE(@Departamento, Departamento), Marca = COALESCE(@Marca, Marca),
    Perecedero = COALESCE(@Perecedero, Perecedero), Lote = COALESCE(@Lote, Lote),
    FechaExpiracion = COALESCE(@FechaExpiracion, FechaExpiracion), CostoUSD = COALESCE(@CostoUSD, CostoUSD),
    CostoBs = COALESCE(@CostoBs, CostoBs), AlicuotaTransporte = COALESCE(@AlicuotaTransporte, AlicuotaTransporte),
    AlicuotaImpuesto = COALESCE(@AlicuotaImpuesto, AlicuotaImpuesto),
    AlicuotaOtros = COALESCE(@AlicuotaOtros, AlicuotaOtros),
    CostoUnitarioTotalBs = COALESCE(@CostoUnitarioTotalBs, CostoUnitarioTotalBs),
    CostoUnitarioTotalOM = COALESCE(@CostoUnitarioTotalOM, CostoUnitarioTotalOM),
    IDGrpUndMedida = COALESCE(@IDGrpUndMedida, IDGrpUndMedida), UMCompra = COALESCE(@UMCompra, UMCompra),
    FactorUMCompra = COALESCE(@FactorUMCompra, FactorUMCompra), CodMoneda = COALESCE(@CodMoneda, CodMoneda),
    PrecioFijo = COALESCE(@PrecioFijo, PrecioFijo)
WHERE CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_ARTICULO (CodArticulo, 
    NomArticulo, GrpArticulo, ListaPrecio, CodBarra, CodigoAlmacenDefault, Existencia, Estatus, Impuesto, Exento,
    UMVenta, FactorUM, Pesable, TIPO_DIST, CANTVENT_AUT, Precio, PrecioUsd, FechaCreacion, FechaModificacion,
    Usuario, NomGrpArticulo, PorcDescAuto, ArtInv, ArtVent, ArtCompra, Bloqueado, Cod_Categoria, Cod_Clase,
    Categoria, Tipo, Composicion, FormGeom, Textura, DescAdicional, Color, Medida, UndMedida, CBM, NomCategoria,
    NomTipo, NomComposicion, NomFormGeom, NomTextura, NomColor, NomMarca, Disponible, Serial, HasIMEI, IdSubgrupo,
    Subgrupo, Departamento, Marca, Perecedero, Lote, FechaExpiracion, CostoUSD, CostoBs, AlicuotaTransporte,
    AlicuotaImpuesto, AlicuotaOtros, CostoUnitarioTotalBs, CostoUnitarioTotalOM, IDGrpUndMedida, UMCompra,
    FactorUMCompra, CodMoneda, PrecioFijo)
SELECT @CodArticulo,
    @NomArticulo, @GrpArticulo, @ListaPrecio, @CodBarra, @CodigoAlmacenDefault, @Existencia, @Estatus, @Impuesto,
    @Exento, @UMVenta, @FactorUM, @Pesable, @TIPO_DIST, @CANTVENT_AUT, @Precio, @PrecioUsd, @FechaCreacion,
    @FechaModificacion, @Usuario, @NomGrpArticulo, @PorcDescAuto, @ArtInv, @ArtVent, @ArtCompra, @Bloqueado,
    @Cod_Categoria, @Cod_Clase, @Categoria, @Tipo, @Composicion, @FormGeom, @Textura, @DescAdicional, @Color,
    @Medida, @UndMedida, @CBM, @NomCategoria, @NomTipo, @NomComposicion, @NomFormGeom, @NomTextura, @NomColor,
    @NomMarca, @Disponible, @Serial, @HasIMEI, @IdSubgrupo, @Subgrupo, @Departamento, @Marca, @Perecedero, @Lote,
    @FechaExpiracion, @CostoUSD, @CostoBs, @AlicuotaTransporte, @AlicuotaImpuesto, @AlicuotaOtros,
    @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @IDGrpUndMedida, @UMCompra, @FactorUMCompra, @CodMoneda, @PrecioFijo
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo);
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacenDefault, @Existencia, @FechaCreacion, @FechaModificacion
WHERE @CodigoAlmacenDefault IS NOT NULL AND NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA
    WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacenDefault)
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_ExisteArticulo @CodArticulo NVARCHAR(50), @CodAlmDestino NVARCHAR(50) AS
SELECT CodArticulo FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodAlmDestino
GO
