CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCuentaBanco @CodigoBanco NVARCHAR(100), @NombreBanco NVARCHAR(100), @CodigoPais NVARCHAR(100),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(100),
    @CodigoMoneda NVARCHAR(100), @CodigoBancoInt NVARCHAR(100) = NULL AS
UPDATE NORVALOR_SAP_CUENTABANCO SET NombreBanco = @NombreBanco, CodigoPais = @CodigoPais, FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion, Usuario = @Usuario, CodigoMoneda = @CodigoMoneda,
    CodigoBancoInt = COALESCE(@CodigoBancoInt, CodigoBancoInt)
WHERE CodigoBanco = @CodigoBanco;
INSERT INTO NORVALOR_SAP_CUENTABANCO (CodigoBanco, NombreBanco, CodigoPais, FechaCreacion, FechaModificacion, Usuario, CodigoMoneda,
    CodigoBancoInt)
SELECT @CodigoBanco, @NombreBanco, @CodigoPais, @FechaCreacion, @FechaModificacion, @Usuario, @CodigoMoneda,
    @CodigoBancoInt
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_CUENTABANCO WHERE CodigoBanco = @CodigoBanco)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateArticulosPreciosProfit2K8 @ListaPrecio NVARCHAR(100), @CodArticulo NVARCHAR(100), @Precio DECIMAL(18,4),
    @PrecioUsd DECIMAL(18,4), @CostoBs DECIMAL(18,4), @CodMoneda NVARCHAR(100),
    @CodigoAlmacenDefault NVARCHAR(100), @Fecha DATETIME, @Usuario NVARCHAR(100),
    @Precio2 DECIMAL(18,4), @PrecioUsd2 DECIMAL(18,4), @Precio3 DECIMAL(18,4),
    @PrecioUsd3 DECIMAL(18,4), @Precio4 DECIMAL(18,4), @PrecioUsd4 DECIMAL(18,4),
    @Precio5 DECIMAL(18,4), @PrecioUsd5 DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio, PrecioUSD = @PrecioUsd, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen,
    FechaModificacion, Usuario)
SELECT @ListaPrecio, @CodArticulo, @Precio, @PrecioUsd, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha,
    @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = @ListaPrecio AND CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio2, PrecioUSD = @PrecioUsd2, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = '02' AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen,
    FechaModificacion, Usuario)
SELECT '02', @CodArticulo, @Precio2, @PrecioUsd2, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha,
    @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = '02' AND CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio3, PrecioUSD = @PrecioUsd3, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = '03' AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen,
    FechaModificacion, Usuario)
SELECT '03', @CodArticulo, @Precio3, @PrecioUsd3, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha,
    @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = '03' AND CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio4, PrecioUSD = @PrecioUsd4, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = '04' AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen,
    FechaModificacion, Usuario)
SELECT '04', @CodArticulo, @Precio4, @PrecioUsd4, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha,
    @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = '04' AND CodArticulo = @CodArticulo);
UPDATE NORVALOR_SAP_PRECIOS SET PrecioBs = @Precio5, PrecioUSD = @PrecioUsd5, Costo = @CostoBs, CodMoneda = @CodMoneda,
    CodigoAlmacen = @CodigoAlmacenDefault, FechaModificacion = @Fecha, Usuario = @Usuario
WHERE CodigoListaPrecio = '05' AND CodArticulo = @CodArticulo;
INSERT INTO NORVALOR_SAP_PRECIOS (CodigoListaPrecio, CodArticulo, PrecioBs, PrecioUSD, Costo, CodMoneda, CodigoAlmacen,
    FechaModificacion, Usuario)
SELECT '05', @CodArticulo, @Precio5, @PrecioUsd5, @CostoBs, @CodMoneda, @CodigoAlmacenDefault, @Fecha,
    @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_PRECIOS WHERE CodigoListaPrecio = '05' AND CodArticulo = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateVendedor @CodigoVendedor NVARCHAR(100), @NombreVendedor NVARCHAR(100), @Activo NVARCHAR(100),
    @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(100) AS
UPDATE NORVALOR_SAP_VENDEDOR SET NombreVendedor = @NombreVendedor, Activo = CASE WHEN @Activo = 'True' THEN 1 ELSE 0 END,
    Usuario = @Usuario
WHERE CodigoVendedor = @CodigoVendedor;
INSERT INTO NORVALOR_SAP_VENDEDOR (CodigoVendedor, NombreVendedor, Activo, Usuario)
SELECT @CodigoVendedor, @NombreVendedor, CASE WHEN @Activo = 'True' THEN 1 ELSE 0 END, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_VENDEDOR WHERE CodigoVendedor = @CodigoVendedor)
GO
CREATE PROCEDURE NORVALOR_UpdateNCEnviadoASAPConsolidadoProfit @NumNota NVARCHAR(100), @CodCaja NVARCHAR(100), @CodApertura NVARCHAR(100), @NumDocERP NVARCHAR(100) AS
UPDATE NORVALOR_NCREDITOHDR SET EnviadoASAP = 1, NumDocERP = @NumDocERP
WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
