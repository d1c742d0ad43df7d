CREATE PROCEDURE sp_NORVALOR_FACTURA_PORENVIAR_SAP_INDIVIDUAL_LINE @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_PORENVIAR_SAP_INDIVIDUAL_ARTICULOLINE @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT CodArticulo, CodigoAlmacen, SUM(Cantidad) AS Cantidad FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GROUP BY CodArticulo, CodigoAlmacen ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_UpdateFactura_Individual_EnviadoASAP @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET EnviadoASAP = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_COBROS_PORENVIAR_SAP_INDIVIDUAL AS
SELECT NroCobro, NFactura, CodCaja, CodApertura, Fecha, CodCliente, MontoCobro FROM NORVALOR_COBROSHDR
WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY Fecha, NroCobro
GO
CREATE PROCEDURE sp_NORVALOR_COBROS_PORENVIAR_SAP_INDIVIDUAL_LINE @NroCobro NVARCHAR(50), @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro AND NFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro AND NFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_UpdateCobro_Individual_EnviadoASAP @NroCobro NVARCHAR(50), @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
UPDATE NORVALOR_COBROSHDR SET EnviadoASAP = 1 WHERE NroCobro = @NroCobro AND NFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_COBROHDR_UpdateLogErrorIntegrador @NumCobro NVARCHAR(50) = NULL, @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @IDSucursal NVARCHAR(50), @LogError NVARCHAR(250) = NULL, @DocEntryAsiento NVARCHAR(50) = NULL AS
UPDATE NORVALOR_COBROSHDR SET Error = ISNULL(@LogError, Error), DocEntryAsiento = ISNULL(@DocEntryAsiento, DocEntryAsiento)
WHERE NFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND (@NumCobro IS NULL OR NroCobro = @NumCobro)
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_PORENVIAR_SAP_INDIVIDUAL AS
SELECT NumNota, CodCaja, CodApertura, FechaNota, CodCliente, Total FROM NORVALOR_NCREDITOHDR
WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY FechaNota, NumNota
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_PORENVIAR_SAP_INDIVIDUAL_LINE @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_NCREDITOLINE WHERE NumNota = @NumNota AND CodCaja = @CodCaja ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_UpdateNotaCredito_Individual_EnviadoASAP @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET EnviadoASAP = 1 WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_UpdateLogErrorIntegrador @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IDSucursal NVARCHAR(50), @LogError NVARCHAR(250) AS
UPDATE NORVALOR_FACTURAHDR SET Error = @LogError WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_NCREDITOHDR_UpdateLogErrorIntegrador @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IDSucursal NVARCHAR(50), @LogError NVARCHAR(250) AS
UPDATE NORVALOR_NCREDITOHDR SET Error = @LogError WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_STOCK_VERIFICA_DOCUMENTO @DocNum NVARCHAR(50), @ItemCode NVARCHAR(50), @TipoDoc NVARCHAR(50), @TipoDoc2 NVARCHAR(50), @NumLinea NVARCHAR(50) AS
SELECT COUNT(*) AS Existe FROM NORVALOR_AUDITORIA_STOCK
WHERE DocNum = @DocNum AND ItemCode = @ItemCode AND (TipoDoc = @TipoDoc OR TipoDoc = @TipoDoc2) AND NumLine = @NumLinea
GO
