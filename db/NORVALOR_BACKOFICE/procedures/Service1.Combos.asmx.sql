CREATE PROCEDURE NORVALOR_INSERTAR_COMBOHDR @CodCombo NVARCHAR(50), @NombreCombo NVARCHAR(100),
    @PrecioComboDolares DECIMAL(18,4), @PrecioComboBolivares DECIMAL(18,4), @Inactivo BIT, @PorExistencia BIT AS
UPDATE NORVALOR_COMBOHDR SET NombreCombo = @NombreCombo, PrecioComboDolares = @PrecioComboDolares,
    PrecioComboBolivares = @PrecioComboBolivares, Inactivo = @Inactivo, PorExistencia = @PorExistencia
WHERE CodCombo = @CodCombo;
INSERT INTO NORVALOR_COMBOHDR (CodCombo, NombreCombo, PrecioComboDolares, PrecioComboBolivares, Inactivo, PorExistencia)
SELECT @CodCombo, @NombreCombo, @PrecioComboDolares, @PrecioComboBolivares, @Inactivo, @PorExistencia
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COMBOHDR WHERE CodCombo = @CodCombo)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COMBOLINE @CodCombo NVARCHAR(50), @CodProducto NVARCHAR(50), @NombreProducto NVARCHAR(100),
    @Cantidad DECIMAL(18,4), @PrecioComboDolares DECIMAL(18,4), @PrecioComboBolivares DECIMAL(18,4), @CodAlmacen NVARCHAR(50),
    @CodUbicacion NVARCHAR(50), @FechaCreacion DATE, @FechaModificacion DATE, @HoraModificacion TIME,
    @PrecioVentaDolares DECIMAL(18,4), @PrecioventaBolivares DECIMAL(18,4), @SubTotalBolivares DECIMAL(18,4),
    @SubTotalDolares DECIMAL(18,4), @PorcImpuesto DECIMAL(18,4), @MontoImpuestoUsd DECIMAL(18,4), @MontoImpuestoBs DECIMAL(18,4),
    @CodBarra NVARCHAR(50), @IsSerial BIT, @NroLinea INT, @CodListaArtAlt NVARCHAR(50) AS
INSERT INTO NORVALOR_COMBOLINE (CodCombo, CodProducto, NombreProducto, Cantidad, PrecioComboDolares, PrecioComboBolivares,
    CodAlmacen, CodUbicacion, FechaCreacion, FechaModificacion, HoraModificacion, PrecioVentaDolares, PrecioventaBolivares,
    SubTotalBolivares, SubTotalDolares, PorcImpuesto, MontoImpuestoUsd, MontoImpuestoBs, CodBarra, IsSerial, NroLinea, CodListaArtAlt)
VALUES (@CodCombo, @CodProducto, @NombreProducto, @Cantidad, @PrecioComboDolares, @PrecioComboBolivares,
    @CodAlmacen, @CodUbicacion, @FechaCreacion, @FechaModificacion, @HoraModificacion, @PrecioVentaDolares, @PrecioventaBolivares,
    @SubTotalBolivares, @SubTotalDolares, @PorcImpuesto, @MontoImpuestoUsd, @MontoImpuestoBs, @CodBarra, @IsSerial, @NroLinea, @CodListaArtAlt)
GO
CREATE PROCEDURE NORVALOR_BORRAR_COMBO_ARTICULOSALTERNATIVOS @CodListaArtAlt NVARCHAR(50) AS
DELETE FROM NORVALOR_COMBO_ARTICULOSALTERNATIVOS WHERE CodListaArtAlt = @CodListaArtAlt
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COMBO_ARTICULOSALTERNATIVOS @CodListaArtAlt NVARCHAR(50), @CodCombo NVARCHAR(50),
    @CodArtOrigen NVARCHAR(50), @NroLinea NVARCHAR(50), @CodArtAlt NVARCHAR(50), @PrecioComboDolares DECIMAL(18,4),
    @PrecioComboBolivares DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE AS
INSERT INTO NORVALOR_COMBO_ARTICULOSALTERNATIVOS (CodListaArtAlt, CodCombo, CodArtOrigen, NroLinea, CodArtAlt,
    PrecioComboDolares, PrecioComboBolivares, FechaCreacion, FechaModificacion)
VALUES (@CodListaArtAlt, @CodCombo, @CodArtOrigen, @NroLinea, @CodArtAlt, @PrecioComboDolares, @PrecioComboBolivares,
    @FechaCreacion, @FechaModificacion)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulosCOMBO @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(100),
    @GrpArticulo NVARCHAR(50), @ListaPrecio NVARCHAR(50), @CodBarra NVARCHAR(50), @CodigoAlmacenDefault NVARCHAR(50),
    @Existencia DECIMAL(18,4), @Exento BIT, @Impuesto NVARCHAR(50), @Estatus BIT, @UMVenta NVARCHAR(50), @FactorUM DECIMAL(18,4),
    @Pesable NVARCHAR(50), @TIPO_DIST INT, @CANTVENT_AUT INT, @Precio DECIMAL(18,4), @PrecioUsd DECIMAL(18,4),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50), @NomGrpArticulo NVARCHAR(100), @PorcDescAuto NVARCHAR(50),
    @ArtInv BIT, @ArtVent BIT, @ArtCompra BIT, @Bloqueado BIT, @Cod_Categoria NVARCHAR(50), @Cod_Clase NVARCHAR(50),
    @Categoria NVARCHAR(50), @Tipo NVARCHAR(50), @Composicion NVARCHAR(50), @FormGeom NVARCHAR(50), @Textura NVARCHAR(50),
    @DescAdicional NVARCHAR(250), @Color NVARCHAR(50), @Medida NVARCHAR(50), @UndMedida NVARCHAR(50), @CBM NVARCHAR(50),
    @Disponible BIT, @Serial NVARCHAR(50), @HasIMEI BIT, @IdSubgrupo NVARCHAR(50), @Departamento NVARCHAR(50), @Marca NVARCHAR(50),
    @Perecedero BIT, @Lote NVARCHAR(50), @FechaExpiracion DATE, @CostoUSD DECIMAL(18,4), @CostoBs DECIMAL(18,4),
    @AlicuotaTransporte DECIMAL(18,4), @AlicuotaImpuesto DECIMAL(18,4), @AlicuotaOtros DECIMAL(18,4),
    @CostoUnitarioTotalBs DECIMAL(18,4), @CostoUnitarioTotalOM DECIMAL(18,4), @IDGrpUndMedida NVARCHAR(50),
    @UMCompra NVARCHAR(50), @FactorUMCompra DECIMAL(18,4), @CodMoneda NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ARTICULO SET NomArticulo = @NomArticulo, GrpArticulo = @GrpArticulo, ListaPrecio = @ListaPrecio,
    CodBarra = @CodBarra, CodigoAlmacenDefault = @CodigoAlmacenDefault, Exento = @Exento, Impuesto = @Impuesto,
    Estatus = @Estatus, UMVenta = @UMVenta, FactorUM = @FactorUM, Precio = @Precio, PrecioUsd = @PrecioUsd,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario, ArtVent = @ArtVent, Bloqueado = @Bloqueado, CodMoneda = @CodMoneda
WHERE CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_ARTICULO (CodArticulo, NomArticulo, GrpArticulo, ListaPrecio, CodBarra, CodigoAlmacenDefault,
    Existencia, Estatus, Impuesto, Exento, UMVenta, FactorUM, Pesable, TIPO_DIST, CANTVENT_AUT, Precio, PrecioUsd,
    FechaCreacion, FechaModificacion, Usuario, Disponible, Serial, HasIMEI, NomGrpArticulo, PorcDescAuto, ArtInv, ArtVent,
    ArtCompra, Bloqueado, Cod_Categoria, Cod_Clase, Categoria, Tipo, Composicion, FormGeom, Textura, DescAdicional, Color,
    Medida, UndMedida, CBM, IdSubgrupo, Departamento, Marca, Perecedero, Lote, FechaExpiracion, CostoUSD, CostoBs,
    AlicuotaTransporte, AlicuotaImpuesto, AlicuotaOtros, CostoUnitarioTotalBs, CostoUnitarioTotalOM, IDGrpUndMedida,
    UMCompra, FactorUMCompra, CodMoneda)
SELECT @CodArticulo, @NomArticulo, @GrpArticulo, @ListaPrecio, @CodBarra, @CodigoAlmacenDefault,
    @Existencia, @Estatus, @Impuesto, @Exento, @UMVenta, @FactorUM, @Pesable, @TIPO_DIST, @CANTVENT_AUT, @Precio, @PrecioUsd,
    @FechaCreacion, @FechaModificacion, @Usuario, @Disponible, @Serial, @HasIMEI, @NomGrpArticulo, @PorcDescAuto, @ArtInv, @ArtVent,
    @ArtCompra, @Bloqueado, @Cod_Categoria, @Cod_Clase, @Categoria, @Tipo, @Composicion, @FormGeom, @Textura, @DescAdicional, @Color,
    @Medida, @UndMedida, @CBM, @IdSubgrupo, @Departamento, @Marca, @Perecedero, @Lote, @FechaExpiracion, @CostoUSD, @CostoBs,
    @AlicuotaTransporte, @AlicuotaImpuesto, @AlicuotaOtros, @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @IDGrpUndMedida,
    @UMCompra, @FactorUMCompra, @CodMoneda
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_POS_UpdateArticulo_ExistenciaCOMBO @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50),
    @Existencia DECIMAL(18,4), @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50), @PorExistencia BIT AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE sp_NORVALOR_COMBO_SELECT_ALL @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COMBOHDR WHERE CodCombo = @Codigo;
SELECT * FROM NORVALOR_COMBOLINE WHERE CodCombo = @Codigo ORDER BY NroLinea;
SELECT * FROM NORVALOR_COMBOHDR ORDER BY CodCombo;
SELECT * FROM NORVALOR_COMBO_ARTICULOSALTERNATIVOS WHERE CodCombo = @Codigo ORDER BY CodListaArtAlt, NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_COMBO_UpdateCombo @TasaUSD DECIMAL(18,4) AS
UPDATE NORVALOR_COMBOLINE SET PrecioComboBolivares = PrecioComboDolares * @TasaUSD,
    PrecioventaBolivares = PrecioVentaDolares * @TasaUSD, SubTotalBolivares = SubTotalDolares * @TasaUSD,
    MontoImpuestoBs = MontoImpuestoUsd * @TasaUSD;
UPDATE NORVALOR_COMBO_ARTICULOSALTERNATIVOS SET PrecioComboBolivares = PrecioComboDolares * @TasaUSD;
UPDATE NORVALOR_SAP_ARTICULO SET Precio = PrecioUsd * @TasaUSD
WHERE CodArticulo IN (SELECT CodCombo FROM NORVALOR_COMBOHDR);
UPDATE NORVALOR_COMBOHDR SET PrecioComboBolivares = PrecioComboDolares * @TasaUSD
GO
CREATE PROCEDURE sp_NORVALOR_ConsultarlineaCombo @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_COMBOLINE WHERE CodCombo = @Codigo ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_PosGetNextComboNumber AS
SELECT MAX(CodCombo) FROM NORVALOR_COMBOHDR
GO
