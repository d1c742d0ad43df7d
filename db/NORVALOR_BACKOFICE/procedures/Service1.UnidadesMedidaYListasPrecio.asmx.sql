CREATE PROCEDURE NORVALOR_GRUPO_UNIDADMEDIDAHDR_SelectRow AS
SELECT * FROM NORVALOR_GRUPO_UNIDADMEDIDAHDR WHERE ISNULL(Bloquedo, 0) = 0 ORDER BY Id_GrpUndMd
GO
CREATE PROCEDURE NORVALOR_GRUPO_UNIDADMEDIDAHDR_SelectRowAll AS
SELECT * FROM NORVALOR_GRUPO_UNIDADMEDIDAHDR ORDER BY Id_GrpUndMd
GO
CREATE PROCEDURE NORVALOR_UNIDADMEDIDA_SelectRow AS
SELECT * FROM NORVALOR_UNIDADMEDIDA WHERE ISNULL(Bloquedo, 0) = 0 ORDER BY Id_UndMd
GO
CREATE PROCEDURE NORVALOR_UNIDADMEDIDA_SelectRowAll AS
SELECT * FROM NORVALOR_UNIDADMEDIDA ORDER BY Id_UndMd
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_Select_UnidadMedidaAsigned @CodUndMed NVARCHAR(50) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_SAP_ARTICULO
WHERE UMVenta = @CodUndMed OR UMCompra = @CodUndMed OR UndMedida = @CodUndMed
GO
CREATE PROCEDURE NORVALOR_UNIDADMEDIDA_INSERTorUPDATE @Id_UndMd NVARCHAR(50), @NombreUndMedida NVARCHAR(100), @FactorUndMd DECIMAL(18,4),
    @Bloquedo BIT, @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50), @Id_UMProfit NVARCHAR(50) = NULL AS
UPDATE NORVALOR_UNIDADMEDIDA SET NombreUndMedida = @NombreUndMedida, FactorUndMd = @FactorUndMd, Bloquedo = @Bloquedo,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE Id_UndMd = @Id_UndMd;
INSERT INTO NORVALOR_UNIDADMEDIDA (Id_UndMd, NombreUndMedida, FactorUndMd, Bloquedo, FechaCreacion, FechaModificacion, Usuario)
SELECT @Id_UndMd, @NombreUndMedida, @FactorUndMd, @Bloquedo, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_UNIDADMEDIDA WHERE Id_UndMd = @Id_UndMd)
GO
CREATE PROCEDURE NORVALOR_UNIDADMEDIDA_DeleteRow @CodUndMed NVARCHAR(50) AS
DELETE FROM NORVALOR_UNIDADMEDIDA WHERE Id_UndMd = @CodUndMed
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_GetNextCodListaPrecio AS
SELECT ISNULL(MAX(CAST(CodigoListaPrecio AS INT)), 0) + 1 AS CodigoListaPrecio FROM NORVALOR_SAP_LISTAPRECIO
GO
CREATE PROCEDURE NORVALOR_PARAMETRIZACION_GetListaPrecioDefault AS
SELECT p.CodListaPrecio, p.ListaPrecio, l.CodMonedaPrimaria
FROM NORVALOR_PARAMETRIZACIONES p
LEFT JOIN NORVALOR_SAP_LISTAPRECIO l ON l.CodigoListaPrecio = p.CodListaPrecio
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateListaPrecio @CodigoListaPrecio NVARCHAR(50), @NombreListaPrecio NVARCHAR(100), @FechaCreacion DATE,
    @FechaModificacion DATE, @Usuario NVARCHAR(50), @CodListaBase NVARCHAR(50) = NULL, @Factor DECIMAL(18,4) = NULL, @CodMonedaPrimaria NVARCHAR(50) = NULL,
    @Bloqueado BIT = NULL, @PermiteVenta BIT = NULL AS
UPDATE NORVALOR_SAP_LISTAPRECIO SET NombreListaPrecio = @NombreListaPrecio, FechaModificacion = @FechaModificacion, Usuario = @Usuario,
    CodListaBase = @CodListaBase, Factor = @Factor, CodMonedaPrimaria = @CodMonedaPrimaria, Bloqueado = @Bloqueado,
    PermiteVenta = @PermiteVenta
WHERE CodigoListaPrecio = @CodigoListaPrecio;
INSERT INTO NORVALOR_SAP_LISTAPRECIO (CodigoListaPrecio, NombreListaPrecio, FechaCreacion, FechaModificacion, Usuario, CodListaBase,
    Factor, CodMonedaPrimaria, Bloqueado, PermiteVenta)
SELECT @CodigoListaPrecio, @NombreListaPrecio, @FechaCreacion, @FechaModificacion, @Usuario, @CodListaBase,
    @Factor, @CodMonedaPrimaria, @Bloqueado, @PermiteVenta
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_LISTAPRECIO WHERE CodigoListaPrecio = @CodigoListaPrecio)
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_GetByID @CodigoListaPrecio NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_LISTAPRECIO WHERE CodigoListaPrecio = @CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_SelectAll_ListasBase AS
SELECT * FROM NORVALOR_SAP_LISTAPRECIO
WHERE ISNULL(CodListaBase, '') = '' OR CodListaBase = CodigoListaPrecio
ORDER BY CodigoListaPrecio
GO
CREATE PROCEDURE sp_NORVALOR_SAP_LISTAPRECIO_SelectAll AS
SELECT * FROM NORVALOR_SAP_LISTAPRECIO ORDER BY CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_SelectListasPrecioVentaFront AS
SELECT * FROM NORVALOR_SAP_LISTAPRECIO WHERE PermiteVenta = 1 AND ISNULL(Bloqueado, 0) = 0 ORDER BY CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_CursorInsertarListaPrecio @CodListaPrecio NVARCHAR(50), @CodListaPrecioBase NVARCHAR(50), @Factor DECIMAL(18,4) AS
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, FechaModificacion, Usuario)
SELECT @CodListaPrecio, b.CodArticulo, b.PrecioBs * @Factor, b.PrecioUSD * @Factor, GETDATE(), b.Usuario
FROM NORVALOR_SAP_PRECIOS b
WHERE b.CodigoListaPrecio = @CodListaPrecioBase
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS n WHERE n.CodigoListaPrecio = @CodListaPrecio AND n.CodArticulo = b.CodArticulo)
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_ActualizarPreciosByListaPrecio @CodListaPrecio NVARCHAR(50), @CodListaPrecioBase NVARCHAR(50), @Factor DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_PRECIOS SET
    PrecioBs = (SELECT b.PrecioBs * @Factor FROM NORVALOR_SAP_PRECIOS b
        WHERE b.CodigoListaPrecio = @CodListaPrecioBase AND b.CodArticulo = NORVALOR_SAP_PRECIOS.CodArticulo),
    PrecioUSD = (SELECT b.PrecioUSD * @Factor FROM NORVALOR_SAP_PRECIOS b
        WHERE b.CodigoListaPrecio = @CodListaPrecioBase AND b.CodArticulo = NORVALOR_SAP_PRECIOS.CodArticulo),
    FechaModificacion = GETDATE()
WHERE CodigoListaPrecio = @CodListaPrecio
    AND EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS b
        WHERE b.CodigoListaPrecio = @CodListaPrecioBase AND b.CodArticulo = NORVALOR_SAP_PRECIOS.CodArticulo)
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_SelectArticulosByListaPrecio @CodListaPrecio NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @CodListaPrecio ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_SelectArticulosPreciosByListaPrecio @CodListaPrecio NVARCHAR(50) AS
SELECT p.CodigoListaPrecio, p.CodArticulo, a.NomArticulo, p.PrecioBs, p.PrecioUSD,
    p.PrecioBs AS PrecioBsNuevo, p.PrecioUSD AS PrecioUSDNuevo, p.Usuario
FROM NORVALOR_SAP_PRECIOS p
LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = p.CodArticulo
WHERE p.CodigoListaPrecio = @CodListaPrecio
ORDER BY p.CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_PRECIOS_Update_Precios @CodigoListaPrecio NVARCHAR(50), @CodArticulo NVARCHAR(50), @PrecioBs DECIMAL(18,4),
    @PrecioUSD DECIMAL(18,4), @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @PrecioBs, PrecioUSD = @PrecioUSD, FechaModificacion = GETDATE(), Usuario = @Usuario
WHERE CodigoListaPrecio = @CodigoListaPrecio AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, FechaModificacion, Usuario)
SELECT @CodigoListaPrecio, @CodArticulo, @PrecioBs, @PrecioUSD, GETDATE(), @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @CodigoListaPrecio AND CodArticulo = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULO_UpdatePrecioByLista @CodigoListaPrecio NVARCHAR(50), @CodArticulo NVARCHAR(50), @PrecioBs DECIMAL(18,4),
    @PrecioUSD DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_ARTICULO SET Precio = @PrecioBs, PrecioUsd = @PrecioUSD
WHERE CodArticulo = @CodArticulo AND ListaPrecio = @CodigoListaPrecio
GO
CREATE PROCEDURE NORVALOR_SAP_LISTAPRECIO_SelectAll_BuscadorSelector AS
SELECT CodigoListaPrecio, NombreListaPrecio FROM NORVALOR_SAP_LISTAPRECIO WHERE ISNULL(Bloqueado, 0) = 0 ORDER BY CodigoListaPrecio
GO
