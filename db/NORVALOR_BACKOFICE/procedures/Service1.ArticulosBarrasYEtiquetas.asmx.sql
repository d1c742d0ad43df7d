CREATE PROCEDURE NORVALOR_POS_GetAlmacenParametrizacionAll AS
SELECT * FROM NORVALOR_PARAMETRIZACION_ALMACENES ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulosKLKPOS
    @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(100), @GrpArticulo NVARCHAR(50), @ListaPrecio NVARCHAR(50), @CodBarra NVARCHAR(50),
    @CodigoAlmacenDefault NVARCHAR(50), @Existencia DECIMAL(18,4), @Estatus BIT, @Impuesto NVARCHAR(50), @Exento BIT,
    @UMVenta NVARCHAR(50), @FactorUM DECIMAL(18,4), @Pesable NVARCHAR(50), @TIPO_DIST INT, @CANTVENT_AUT INT,
    @Precio DECIMAL(18,4), @PrecioUsd DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50),
    @Disponible BIT, @Serial NVARCHAR(50), @HasIMEI BIT, @NomGrpArticulo NVARCHAR(100), @PorcDescAuto NVARCHAR(50),
    @ArtInv BIT, @ArtVent BIT, @ArtCompra BIT, @Bloqueado BIT, @Cod_Categoria NVARCHAR(50),
    @Cod_Clase NVARCHAR(50), @Categoria NVARCHAR(50), @Tipo NVARCHAR(50), @Composicion NVARCHAR(50), @FormGeom NVARCHAR(50),
    @Textura NVARCHAR(50), @DescAdicional NVARCHAR(250), @Color NVARCHAR(50), @Medida NVARCHAR(50), @UndMedida NVARCHAR(50),
    @CBM NVARCHAR(50), @IdSubgrupo NVARCHAR(50), @Subgrupo NVARCHAR(100), @Departamento NVARCHAR(50), @Marca NVARCHAR(50),
    @Perecedero BIT, @Lote NVARCHAR(50), @FechaExpiracion DATE, @CostoUSD DECIMAL(18,4), @CostoBs DECIMAL(18,4),
    @AlicuotaTransporte DECIMAL(18,4), @AlicuotaImpuesto DECIMAL(18,4), @AlicuotaOtros DECIMAL(18,4), @CostoUnitarioTotalBs DECIMAL(18,4), @CostoUnitarioTotalOM DECIMAL(18,4),
    @IDGrpUndMedida NVARCHAR(50), @UMCompra NVARCHAR(50), @FactorUMCompra DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_ARTICULO SET
    NomArticulo = @NomArticulo, GrpArticulo = @GrpArticulo, ListaPrecio = @ListaPrecio, CodBarra = @CodBarra,
    CodigoAlmacenDefault = @CodigoAlmacenDefault, Estatus = @Estatus, Impuesto = @Impuesto, Exento = @Exento,
    UMVenta = @UMVenta, FactorUM = @FactorUM, Pesable = @Pesable, TIPO_DIST = @TIPO_DIST,
    CANTVENT_AUT = @CANTVENT_AUT, Precio = @Precio, PrecioUsd = @PrecioUsd, FechaModificacion = @FechaModificacion,
    Usuario = @Usuario, Disponible = @Disponible, Serial = @Serial, HasIMEI = @HasIMEI,
    NomGrpArticulo = @NomGrpArticulo, PorcDescAuto = @PorcDescAuto, ArtInv = @ArtInv, ArtVent = @ArtVent,
    ArtCompra = @ArtCompra, Bloqueado = @Bloqueado, Cod_Categoria = @Cod_Categoria, Cod_Clase = @Cod_Clase,
    Categoria = @Categoria, Tipo = @Tipo, Composicion = @Composicion, FormGeom = @FormGeom,
    Textura = @Textura, DescAdicional = @DescAdicional, Color = @Color, Medida = @Medida,
    UndMedida = @UndMedida, CBM = @CBM, IdSubgrupo = @IdSubgrupo, Subgrupo = @Subgrupo,
    Departamento = @Departamento, Marca = @Marca, Perecedero = @Perecedero, Lote = @Lote,
    FechaExpiracion = @FechaExpiracion, CostoUSD = @CostoUSD, CostoBs = @CostoBs, AlicuotaTransporte = @AlicuotaTransporte,
    AlicuotaImpuesto = @AlicuotaImpuesto, AlicuotaOtros = @AlicuotaOtros, CostoUnitarioTotalBs = @CostoUnitarioTotalBs, CostoUnitarioTotalOM = @CostoUnitarioTotalOM,
    IDGrpUndMedida = @IDGrpUndMedida, UMCompra = @UMCompra, FactorUMCompra = @FactorUMCompra
WHERE CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_ARTICULO (
    CodArticulo, NomArticulo, GrpArticulo, ListaPrecio, CodBarra, CodigoAlmacenDefault, Existencia, Estatus,
    Impuesto, Exento, UMVenta, FactorUM, Pesable, TIPO_DIST, CANTVENT_AUT, Precio,
    PrecioUsd, FechaCreacion, FechaModificacion, Usuario, Disponible, Serial, HasIMEI, NomGrpArticulo,
    PorcDescAuto, ArtInv, ArtVent, ArtCompra, Bloqueado, Cod_Categoria, Cod_Clase, Categoria,
    Tipo, Composicion, FormGeom, Textura, DescAdicional, Color, Medida, UndMedida,
    CBM, IdSubgrupo, Subgrupo, Departamento, Marca, Perecedero, Lote, FechaExpiracion,
    CostoUSD, CostoBs, AlicuotaTransporte, AlicuotaImpuesto, AlicuotaOtros, CostoUnitarioTotalBs, CostoUnitarioTotalOM, IDGrpUndMedida,
    UMCompra, FactorUMCompra)
SELECT
    @CodArticulo, @NomArticulo, @GrpArticulo, @ListaPrecio, @CodBarra, @CodigoAlmacenDefault, @Existencia, @Estatus,
    @Impuesto, @Exento, @UMVenta, @FactorUM, @Pesable, @TIPO_DIST, @CANTVENT_AUT, @Precio,
    @PrecioUsd, @FechaCreacion, @FechaModificacion, @Usuario, @Disponible, @Serial, @HasIMEI, @NomGrpArticulo,
    @PorcDescAuto, @ArtInv, @ArtVent, @ArtCompra, @Bloqueado, @Cod_Categoria, @Cod_Clase, @Categoria,
    @Tipo, @Composicion, @FormGeom, @Textura, @DescAdicional, @Color, @Medida, @UndMedida,
    @CBM, @IdSubgrupo, @Subgrupo, @Departamento, @Marca, @Perecedero, @Lote, @FechaExpiracion,
    @CostoUSD, @CostoBs, @AlicuotaTransporte, @AlicuotaImpuesto, @AlicuotaOtros, @CostoUnitarioTotalBs, @CostoUnitarioTotalOM, @IDGrpUndMedida,
    @UMCompra, @FactorUMCompra
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio, PrecioUSD = @PrecioUsd, FechaModificacion = GETDATE(), Usuario = @Usuario
WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, FechaModificacion, Usuario)
SELECT @ListaPrecio, @CodArticulo, @Precio, @PrecioUsd, GETDATE(), @Usuario
WHERE ISNULL(@ListaPrecio, '') <> ''
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo);
INSERT INTO NORVALOR_SAP_BARRAS (CodArticulo, CodBarra)
SELECT @CodArticulo, @CodBarra
WHERE ISNULL(@CodBarra, '') <> ''
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo AND CodBarra = @CodBarra);
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, w.CodigoAlmacen, @Existencia, GETDATE(), GETDATE() FROM NORVALOR_PARAMETRIZACION_ALMACENES w
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA e WHERE e.CodArticulo = @CodArticulo AND e.CodigoAlmacen = w.CodigoAlmacen)
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectAll AS
SELECT * FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_BARRAS_ByCodArticulo @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo ORDER BY CodBarra
GO
CREATE PROCEDURE NORVALOR_SAP_BARRAS_Eliminar_ByCodArticulo @CodArticulo NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_BARRAS_Insertar @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50) AS
INSERT INTO NORVALOR_SAP_BARRAS (CodArticulo, CodBarra)
SELECT @CodArticulo, @CodBarra
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo AND CodBarra = @CodBarra)
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULOS_ByCodBarra @CodBarra NVARCHAR(50) AS
SELECT a.* FROM NORVALOR_SAP_ARTICULO a
WHERE a.CodBarra = @CodBarra OR a.CodArticulo IN (SELECT b.CodArticulo FROM NORVALOR_SAP_BARRAS b WHERE b.CodBarra = @CodBarra)
GO
CREATE PROCEDURE sp_NORVALOR_SAP_Barras_All AS
SELECT b.CodArticulo, b.CodBarra, a.NomArticulo
FROM NORVALOR_SAP_BARRAS b LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = b.CodArticulo
ORDER BY b.CodArticulo, b.CodBarra
GO
CREATE PROCEDURE NORVALOR_ETIQUETAS_GetContenidoFormatoZPL @Codigo NVARCHAR(50) AS
SELECT ContenidoFormatoZPL FROM NORVALOR_ETIQUETAS WHERE Codigo = @Codigo
GO
CREATE PROCEDURE NORVALOR_ETIQUETAS_SelectAll AS
SELECT * FROM NORVALOR_ETIQUETAS ORDER BY Codigo
GO
CREATE PROCEDURE sp_NORVALOR_SAP_Barras_SelectAll @CodBarra NVARCHAR(50) AS
SELECT CodArticulo FROM NORVALOR_SAP_BARRAS WHERE CodBarra = @CodBarra
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectRowByListaPrecioEtiquetas @CodArticulo NVARCHAR(50), @CodListaPrecio NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, ISNULL(p.PrecioBs, a.Precio) AS Precio, ISNULL(p.PrecioUSD, a.PrecioUsd) AS PrecioUsd,
    a.Impuesto, a.Exento
FROM NORVALOR_SAP_ARTICULO a
LEFT JOIN NORVALOR_SAP_PRECIOS p ON p.CodArticulo = a.CodArticulo AND p.CodigoListaPrecio = @CodListaPrecio
WHERE a.CodArticulo = @CodArticulo OR a.CodBarra = @CodArticulo
GO
