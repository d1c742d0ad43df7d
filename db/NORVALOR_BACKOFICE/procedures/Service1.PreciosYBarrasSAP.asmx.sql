CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulosPrecios @ListaPrecio NVARCHAR(50) = NULL, @CodArticulo NVARCHAR(50),
    @Precio DECIMAL(18,4), @PrecioUsd DECIMAL(18,4), @CostoBs DECIMAL(18,4) = NULL, @CodMoneda NVARCHAR(50) = NULL,
    @CodigoAlmacenDefault NVARCHAR(50) = NULL, @Fecha DATETIME = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio, PrecioUSD = @PrecioUsd, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen, FechaCreacion, FechaModificacion, Usuario)
SELECT @ListaPrecio, @CodArticulo, @Precio, @PrecioUsd, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha, @Fecha, @Usuario
WHERE @ListaPrecio IS NOT NULL AND NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_ARTICULO SET Precio = @Precio, PrecioUsd = @PrecioUsd, FechaModificacion = @Fecha
WHERE CodArticulo = @CodArticulo AND (ListaPrecio = @ListaPrecio OR @ListaPrecio IS NULL)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateBarra @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50) AS
INSERT INTO NORVALOR_SAP_BARRAS (CodArticulo, CodBarra)
SELECT @CodArticulo, @CodBarra
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo AND CodBarra = @CodBarra)
GO
CREATE PROCEDURE NORVALOR_POS_UpdateBarrasArticuloBloqueado @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ARTICULO SET CodBarra = @CodBarra WHERE CodArticulo = @CodArticulo AND Bloqueado = 1
GO
CREATE PROCEDURE sp_NORVALOR_FACTURASSAP_PORENVIAR AS
SELECT DISTINCT CodCaja, CodApertura FROM NORVALOR_FACTURAHDR
WHERE ISNULL(EnviadoASAP, 0) = 0 AND ISNULL(EnEspera, 0) = 0 ORDER BY CodCaja, CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURASSAP_PORENVIAR_LINE @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) = NULL AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0 AND ISNULL(EnEspera, 0) = 0 ORDER BY NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURASSAP_PORENVIAR_ARTICULOSLINE @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) = NULL AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumFactura IN (SELECT NumFactura FROM NORVALOR_FACTURAHDR
    WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0 AND ISNULL(EnEspera, 0) = 0)
ORDER BY NumFactura, NumLineas
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaEnviadoASAPCredito @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) = NULL AS
UPDATE NORVALOR_FACTURAHDR SET EnviadoASAP = 1
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0 AND ISNULL(EnEspera, 0) = 0
GO
