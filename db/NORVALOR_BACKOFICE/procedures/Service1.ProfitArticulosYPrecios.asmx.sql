CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulosProfit @CodArticulo NVARCHAR(100), @NomArticulo NVARCHAR(100),
    @GrpArticulo NVARCHAR(100), @CodBarra NVARCHAR(100), @CodigoAlmacenDefault NVARCHAR(100), @ListaPrecio NVARCHAR(100),
    @Existencia DECIMAL(18,4), @Estatus BIT, @Exento BIT, @Impuesto NVARCHAR(100), @UMVenta NVARCHAR(100), @FactorUM
    DECIMAL(18,4), @Pesable NVARCHAR(100), @TIPO_DIST INT, @CANTVENT_AUT INT, @FechaCreacion DATE, @FechaModificacion DATE,
    @Usuario NVARCHAR(100), @NomGrpArticulo NVARCHAR(100), @PorcDescAuto NVARCHAR(100), @ArtInv BIT, @ArtVent BIT, @ArtCompra
    BIT, @Bloqueado BIT, @Cod_Categoria NVARCHAR(100), @Cod_Clase NVARCHAR(100), @Categoria NVARCHAR(100), @NomCategoria
    NVARCHAR(100), @Tipo NVARCHAR(100), @NomTipo NVARCHAR(100), @Composicion NVARCHAR(100), @NomComposicion NVARCHAR(100),
    @FormGeom NVARCHAR(100), @NomFormGeom NVARCHAR(100), @Textura NVARCHAR(100), @NomTextura NVARCHAR(100), @DescAdicional
    NVARCHAR(100), @Color NVARCHAR(100), @NomColor NVARCHAR(100), @Medida NVARCHAR(100), @UndMedida NVARCHAR(100), @CBM
    NVARCHAR(100), @Serial NVARCHAR(100), @IdSubgrupo NVARCHAR(100), @Subgrupo NVARCHAR(100), @Departamento NVARCHAR(100),
    @Marca NVARCHAR(100), @NomMarca NVARCHAR(100), @Perecedero BIT, @Lote NVARCHAR(100), @FechaExpiracion DATE, @CostoUSD
    DECIMAL(18,4), @CostoBs DECIMAL(18,4), @AlicuotaTransporte DECIMAL(18,4), @AlicuotaImpuesto DECIMAL(18,4), @AlicuotaOtros
    DECIMAL(18,4), @CostoUnitarioTotalBs DECIMAL(18,4), @CostoUnitarioTotalOM DECIMAL(18,4), @IDGrpUndMedida NVARCHAR(100),
    @UMCompra NVARCHAR(100), @FactorUMCompra DECIMAL(18,4), @CodMoneda NVARCHAR(100), @Precio DECIMAL(18,4), @PrecioUsd
    DECIMAL(18,4), @Id_GrpUndMd NVARCHAR(50) = NULL, @NombreGrpUndMedida NVARCHAR(100) = NULL,
    @Id_UndMd1 NVARCHAR(50) = NULL, @NombreUndMedida1 NVARCHAR(100) = NULL, @FactorUndMd1 DECIMAL(18,4) = NULL, @Id_UMProfit1 NVARCHAR(50) = NULL,
    @Id_UndMd2 NVARCHAR(50) = NULL, @NombreUndMedida2 NVARCHAR(100) = NULL, @FactorUndMd2 DECIMAL(18,4) = NULL, @Id_UMProfit2 NVARCHAR(50) = NULL,
    @Id_UndMd3 NVARCHAR(50) = NULL, @NombreUndMedida3 NVARCHAR(100) = NULL, @FactorUndMd3 DECIMAL(18,4) = NULL, @Id_UMProfit3 NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_ARTICULO SET NomArticulo = @NomArticulo, GrpArticulo = @GrpArticulo, CodBarra = @CodBarra,
    CodigoAlmacenDefault = @CodigoAlmacenDefault, ListaPrecio = @ListaPrecio, Existencia = @Existencia, Estatus = @Estatus,
    Exento = @Exento, Impuesto = @Impuesto, UMVenta = @UMVenta, FactorUM = @FactorUM, Pesable = @Pesable, TIPO_DIST =
    @TIPO_DIST, CANTVENT_AUT = @CANTVENT_AUT, FechaModificacion = @FechaModificacion, Usuario = @Usuario, NomGrpArticulo =
    @NomGrpArticulo, PorcDescAuto = @PorcDescAuto, ArtInv = @ArtInv, ArtVent = @ArtVent, ArtCompra = @ArtCompra, Bloqueado =
    @Bloqueado, Cod_Categoria = @Cod_Categoria, Cod_Clase = @Cod_Clase, Categoria = @Categoria, NomCategoria = @NomCategoria,
    Tipo = @Tipo, NomTipo = @NomTipo, Composicion = @Composicion, NomComposicion = @NomComposicion, FormGeom = @FormGeom,
    NomFormGeom = @NomFormGeom, Textura = @Textura, NomTextura = @NomTextura, DescAdicional = @DescAdicional, Color = @Color,
    NomColor = @NomColor, Medida = @Medida, UndMedida = @UndMedida, CBM = @CBM, Serial = @Serial, IdSubgrupo = @IdSubgrupo,
    Subgrupo = @Subgrupo, Departamento = @Departamento, Marca = @Marca, NomMarca = @NomMarca, Perecedero = @Perecedero, Lote
    = @Lote, FechaExpiracion = @FechaExpiracion, CostoUSD = @CostoUSD, CostoBs = @CostoBs, AlicuotaTransporte =
    @AlicuotaTransporte, AlicuotaImpuesto = @AlicuotaImpuesto, AlicuotaOtros = @AlicuotaOtros, CostoUnitarioTotalBs =
    @CostoUnitarioTotalBs, CostoUnitarioTotalOM = @CostoUnitarioTotalOM, IDGrpUndMedida = @IDGrpUndMedida, UMCompra =
    @UMCompra, FactorUMCompra = @FactorUMCompra, CodMoneda = @CodMoneda, Precio = @Precio, PrecioUsd = @PrecioUsd
WHERE CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_ARTICULO (CodArticulo, NomArticulo, GrpArticulo, CodBarra, CodigoAlmacenDefault, ListaPrecio,
    Existencia, Estatus, Exento, Impuesto, UMVenta, FactorUM, Pesable, TIPO_DIST, CANTVENT_AUT, FechaCreacion,
    FechaModificacion, Usuario, NomGrpArticulo, PorcDescAuto, ArtInv, ArtVent, ArtCompra, Bloqueado, Cod_Categoria,
    Cod_Clase, Categoria, NomCategoria, Tipo, NomTipo, Composicion, NomComposicion, FormGeom, NomFormGeom, Textura,
    NomTextura, DescAdicional, Color, NomColor, Medida, UndMedida, CBM, Serial, IdSubgrupo, Subgrupo, Departamento, Marca,
    NomMarca, Perecedero, Lote, FechaExpiracion, CostoUSD, CostoBs, AlicuotaTransporte, AlicuotaImpuesto, AlicuotaOtros,
    CostoUnitarioTotalBs, CostoUnitarioTotalOM, IDGrpUndMedida, UMCompra, FactorUMCompra, CodMoneda, Precio, PrecioUsd)
SELECT @CodArticulo, @NomArticulo, @GrpArticulo, @CodBarra, @CodigoAlmacenDefault, @ListaPrecio, @Existencia, @Estatus,
    @Exento, @Impuesto, @UMVenta, @FactorUM, @Pesable, @TIPO_DIST, @CANTVENT_AUT, @FechaCreacion, @FechaModificacion,
    @Usuario, @NomGrpArticulo, @PorcDescAuto, @ArtInv, @ArtVent, @ArtCompra, @Bloqueado, @Cod_Categoria, @Cod_Clase,
    @Categoria, @NomCategoria, @Tipo, @NomTipo, @Composicion, @NomComposicion, @FormGeom, @NomFormGeom, @Textura,
    @NomTextura, @DescAdicional, @Color, @NomColor, @Medida, @UndMedida, @CBM, @Serial, @IdSubgrupo, @Subgrupo,
    @Departamento, @Marca, @NomMarca, @Perecedero, @Lote, @FechaExpiracion, @CostoUSD, @CostoBs, @AlicuotaTransporte,
    @AlicuotaImpuesto, @AlicuotaOtros, @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @IDGrpUndMedida, @UMCompra,
    @FactorUMCompra, @CodMoneda, @Precio, @PrecioUsd
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo);
UPDATE NORVALOR_GRUPO_UNIDADMEDIDAHDR SET NombreGrpUndMedida = @NombreGrpUndMedida, FechaModificacion = @FechaModificacion,
    Usuario = @Usuario
WHERE Id_GrpUndMd = @Id_GrpUndMd;
INSERT INTO NORVALOR_GRUPO_UNIDADMEDIDAHDR (Id_GrpUndMd, NombreGrpUndMedida, FechaCreacion, FechaModificacion, Usuario)
SELECT @Id_GrpUndMd, @NombreGrpUndMedida, @FechaCreacion, @FechaModificacion, @Usuario
WHERE @Id_GrpUndMd <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPO_UNIDADMEDIDAHDR WHERE Id_GrpUndMd = @Id_GrpUndMd);
UPDATE NORVALOR_UNIDADMEDIDA SET NombreUndMedida = @NombreUndMedida1, FactorUndMd = @FactorUndMd1,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Id_UndMd = @Id_UndMd1;
INSERT INTO NORVALOR_UNIDADMEDIDA (Id_UndMd, NombreUndMedida, FactorUndMd, FechaCreacion, FechaModificacion, Usuario)
SELECT @Id_UndMd1, @NombreUndMedida1, @FactorUndMd1, @FechaCreacion, @FechaModificacion, @Usuario
WHERE @Id_UndMd1 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_UNIDADMEDIDA WHERE Id_UndMd = @Id_UndMd1);
INSERT INTO NORVALOR_GRUPO_UNIDADMEDIDALINE (Id_GrpUndMd, Id_UndMd, NombreUndMedida)
SELECT @Id_GrpUndMd, @Id_UndMd1, @NombreUndMedida1
WHERE @Id_GrpUndMd <> '' AND @Id_UndMd1 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPO_UNIDADMEDIDALINE
    WHERE Id_GrpUndMd = @Id_GrpUndMd AND Id_UndMd = @Id_UndMd1);
UPDATE NORVALOR_UNIDADMEDIDA SET NombreUndMedida = @NombreUndMedida2, FactorUndMd = @FactorUndMd2,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Id_UndMd = @Id_UndMd2;
INSERT INTO NORVALOR_UNIDADMEDIDA (Id_UndMd, NombreUndMedida, FactorUndMd, FechaCreacion, FechaModificacion, Usuario)
SELECT @Id_UndMd2, @NombreUndMedida2, @FactorUndMd2, @FechaCreacion, @FechaModificacion, @Usuario
WHERE @Id_UndMd2 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_UNIDADMEDIDA WHERE Id_UndMd = @Id_UndMd2);
INSERT INTO NORVALOR_GRUPO_UNIDADMEDIDALINE (Id_GrpUndMd, Id_UndMd, NombreUndMedida)
SELECT @Id_GrpUndMd, @Id_UndMd2, @NombreUndMedida2
WHERE @Id_GrpUndMd <> '' AND @Id_UndMd2 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPO_UNIDADMEDIDALINE
    WHERE Id_GrpUndMd = @Id_GrpUndMd AND Id_UndMd = @Id_UndMd2);
UPDATE NORVALOR_UNIDADMEDIDA SET NombreUndMedida = @NombreUndMedida3, FactorUndMd = @FactorUndMd3,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Id_UndMd = @Id_UndMd3;
INSERT INTO NORVALOR_UNIDADMEDIDA (Id_UndMd, NombreUndMedida, FactorUndMd, FechaCreacion, FechaModificacion, Usuario)
SELECT @Id_UndMd3, @NombreUndMedida3, @FactorUndMd3, @FechaCreacion, @FechaModificacion, @Usuario
WHERE @Id_UndMd3 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_UNIDADMEDIDA WHERE Id_UndMd = @Id_UndMd3);
INSERT INTO NORVALOR_GRUPO_UNIDADMEDIDALINE (Id_GrpUndMd, Id_UndMd, NombreUndMedida)
SELECT @Id_GrpUndMd, @Id_UndMd3, @NombreUndMedida3
WHERE @Id_GrpUndMd <> '' AND @Id_UndMd3 <> '' AND NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPO_UNIDADMEDIDALINE
    WHERE Id_GrpUndMd = @Id_GrpUndMd AND Id_UndMd = @Id_UndMd3)
GO
