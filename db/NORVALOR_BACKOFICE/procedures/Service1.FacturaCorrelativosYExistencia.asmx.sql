CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_Existe_POS @numfactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT NumFactura FROM NORVALOR_FACTURAHDR WHERE NumFactura = @numfactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_EXISTENCIA @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT l.NumLineas, l.CodArticulo, l.Descripcion, l.Cantidad, l.TotalCantidadXUndMed, l.CodigoAlmacen,
    ISNULL(e.Existencia, 0) AS Existencia
FROM NORVALOR_FACTURALINE l LEFT JOIN NORVALOR_EXISTENCIA e ON e.CodArticulo = l.CodArticulo AND e.CodigoAlmacen = l.CodigoAlmacen
WHERE l.NumFactura = @NumFactura AND l.CodApertura = @CodApertura AND l.CodCaja = @CodCaja
ORDER BY l.NumLineas
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaFactura @CodCaja NVARCHAR(50), @NumActualFact NVARCHAR(50) AS
UPDATE NORVALOR_CAJA SET NumActualFact = @NumActualFact WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaFacturaNew @CodCaja NVARCHAR(50), @NumActualFactFiscal NVARCHAR(50),
    @NumSeriePos NVARCHAR(50) = NULL, @NumFactPos NVARCHAR(50) = NULL, @NumActualFactPOS NVARCHAR(50), @FactManual BIT AS
UPDATE NORVALOR_CAJA SET NumActualFact = @NumActualFactFiscal, NumSerieFactPOS = ISNULL(@NumSeriePos, NumSerieFactPOS),
    NumFactPOS = ISNULL(@NumFactPos, NumFactPOS), NumActualFactPOS = @NumActualFactPOS, FactManual = @FactManual
WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaNotaEntrega @CodCaja NVARCHAR(50), @NumFacturaNF NVARCHAR(50),
    @NumSeriePos NVARCHAR(50) = NULL, @NumFactPos NVARCHAR(50) = NULL, @NumActualFactPOS NVARCHAR(50), @FactManual BIT AS
UPDATE NORVALOR_CAJA SET NumFacturaNF = @NumFacturaNF, NumSerieFactPOS = ISNULL(@NumSeriePos, NumSerieFactPOS),
    NumFactPOS = ISNULL(@NumFactPos, NumFactPOS), NumActualFactPOS = @NumActualFactPOS, FactManual = @FactManual
WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_FACTURACOBRO_SelectAll AS
SELECT * FROM NORVALOR_FACTURACOBRO ORDER BY CodCaja, NumFactura
GO
CREATE PROCEDURE NORVALOR_UpdateExistencia @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen
GO
