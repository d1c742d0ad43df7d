CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_SelectConsolidadoProfit @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT l.* FROM NORVALOR_NCREDITOLINE l WHERE l.NumNota = @NumNota AND l.CodCaja = @CodCaja
    AND EXISTS (SELECT 1 FROM NORVALOR_NCREDITOHDR h WHERE h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja AND h.CodApertura = @CodApertura)
ORDER BY l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_SelectConsolidadoProfit2K8 @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT l.* FROM NORVALOR_NCREDITOLINE l WHERE l.NumNota = @NumNota AND l.CodCaja = @CodCaja
    AND EXISTS (SELECT 1 FROM NORVALOR_NCREDITOHDR h WHERE h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja AND h.CodApertura = @CodApertura)
ORDER BY l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_ConsolidadoProfit AS
SELECT NumNota, CodCaja, CodApertura, CodCliente, Total FROM NORVALOR_NCREDITOHDR WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY FechaNota
GO
CREATE PROCEDURE NORVALOR_UpdateCobroEnviadoASAPConsolidadoProfit @NumCobro NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @NumDocERP NVARCHAR(50) AS
UPDATE NORVALOR_COBROSHDR SET EnviadoASAP = 1, NumDocERP = @NumDocERP
WHERE NroCobro = @NumCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_COBRO_SelectRowConsolidadoProfit @NroCobro NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_COBRO_HDR_CONSOLIDADO_PROFIT AS
SELECT NroCobro, CodCaja, CodApertura, CodCliente, MontoCobro FROM NORVALOR_COBROSHDR WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY Fecha
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaEnviadoASAPConsolidadoProfit @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @NumDocERP NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET EnviadoASAP = 1, NumDocERP = @NumDocERP
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowConsolidadoProfit @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_CUENTABANCO_SelectAll AS
SELECT CodigoBanco, NombreBanco, CodigoPais, CodigoMoneda FROM NORVALOR_SAP_CUENTABANCO ORDER BY CodigoBanco
GO
CREATE PROCEDURE sp_NORVALOR_TARJETA_SelectAll AS
SELECT CodigoTarjeta, NombreTarjeta, CodigoPais, CodigoMoneda FROM NORVALOR_SAP_TARJETA ORDER BY CodigoTarjeta
GO
CREATE PROCEDURE NORVALOR_GET_FacturasCheckDespachoERP @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT NumFactura, CodCaja, CodApertura, NumLineas, CodArticulo, Cantidad, CodigoAlmacen, ISNULL(Despachado, 0) AS Despachado
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Despachado, 0) = 0
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_UPDATE_FACTURA_DESPACHADA_ERP @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET Entregado = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UPDATE_ARTICULO_DESPACHADO_ERP @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @NumLineas INT AS
UPDATE NORVALOR_FACTURALINE SET Despachado = 1
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumLineas = @NumLineas
GO
CREATE PROCEDURE NORVALOR_GET_FacturasPorDespacharERP AS
SELECT h.NumFactura, h.CodCaja, h.CodApertura, h.CodCliente, h.NomCliente, h.FechaFactura FROM NORVALOR_FACTURAHDR h
WHERE ISNULL(h.Entregado, 0) = 0 AND ISNULL(h.Anulado, 0) = 0 AND EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE l
    WHERE l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja AND l.CodApertura = h.CodApertura AND ISNULL(l.Despachado, 0) = 0)
ORDER BY h.FechaFactura
GO
CREATE PROCEDURE NORVALOR_GET_ArticulosPorDespacharERP @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT NumFactura, CodCaja, CodApertura, NumLineas, CodArticulo, Descripcion, Cantidad, CodigoAlmacen, Serial
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Despachado, 0) = 0
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_NC_LogIntegrador @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @LogErrorIntegrador NVARCHAR(4000) AS
UPDATE NORVALOR_NCREDITOHDR SET LogErrorIntegrador = @LogErrorIntegrador
WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NorvalorInsertSerialLine @Codigo NVARCHAR(50), @Imei NVARCHAR(100), @Serial NVARCHAR(100), @Disponible BIT,
    @NombreUbicacion NVARCHAR(100), @AlmacenUbicacion NVARCHAR(50), @CodArticulo NVARCHAR(50), @NombreArticulo NVARCHAR(100),
    @Serializado BIT, @HasImei BIT, @OldSerial NVARCHAR(100) AS
UPDATE NORVALOR_SAP_SERIALES SET Codigo = @Codigo, Imei = @Imei, Disponible = @Disponible, NombreUbicacion = @NombreUbicacion,
    Almacen = @AlmacenUbicacion, NombreArticulo = @NombreArticulo, Serializado = @Serializado, HasImei = @HasImei
WHERE CodArticulo = @CodArticulo AND Serial = @Serial;
INSERT INTO NORVALOR_SAP_SERIALES (Codigo, Imei, Serial, Disponible, NombreUbicacion, Almacen, CodArticulo, NombreArticulo, Serializado, HasImei)
SELECT @Codigo, @Imei, @Serial, @Disponible, @NombreUbicacion, @AlmacenUbicacion, @CodArticulo, @NombreArticulo, @Serializado, @HasImei
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_SERIALES WHERE CodArticulo = @CodArticulo AND Serial = @Serial)
GO
