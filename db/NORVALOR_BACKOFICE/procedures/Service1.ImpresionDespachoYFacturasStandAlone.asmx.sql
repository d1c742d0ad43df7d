CREATE PROCEDURE NORVALOR_FACTURALINE_VerificarTodasImpresas @NumFactura NVARCHAR(50) AS
SELECT NumFactura, CodCaja, NumLineas, CodArticulo, ISNULL(Ubicacion, CodigoAlmacen) AS Ubicacion FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND ISNULL(Impreso, 0) = 0 ORDER BY NumLineas
GO
CREATE PROCEDURE PA_NORVALOR_UpdateFacturaLineImpreso_Despacho @NumFactura NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_FACTURALINE SET Impreso = 1 WHERE NumFactura = @NumFactura AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion
GO
CREATE PROCEDURE NORVALOR_NCREDITOLINE_VerificarTodasImpresas @NumNota NVARCHAR(50) AS
SELECT NumNota, CodCaja, NumLineas, CodArticulo, ISNULL(Ubicacion, CodigoAlmacen) AS Ubicacion FROM NORVALOR_NCREDITOLINE
WHERE NumNota = @NumNota AND ISNULL(Impreso, 0) = 0 ORDER BY NumLineas
GO
CREATE PROCEDURE PA_NORVALOR_UpdateNCreditoLineImpreso_Despacho @NumNota NVARCHAR(50), @Ubicacion NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOLINE SET Impreso = 1 WHERE NumNota = @NumNota AND ISNULL(Ubicacion, CodigoAlmacen) = @Ubicacion
GO
CREATE PROCEDURE NORVALOR_IMPRESION_DESPACHO_SelectRutaImpresora_ByUbicacion @Ubicacion NVARCHAR(50) AS
SELECT Ubicacion, RutaImpresora FROM NORVALOR_IMPRESION_DESPACHO WHERE Ubicacion = @Ubicacion
GO
CREATE PROCEDURE NORVALOR_UpdateExistenciaStandAlone @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = GETDATE()
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, GETDATE(), GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_StandAlone AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowStandAlone @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas;
SELECT * FROM NORVALOR_AUDITORIA_STOCK WHERE DocNum = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_Existe_StandAlone @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT NumFactura FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaEnviadoStandAlone @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET EnviadoStandAlone = 1
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
