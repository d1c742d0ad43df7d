CREATE PROCEDURE sp_NORVALOR_GetCierre_X_Reporte @NCierre NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250) AS
SELECT * FROM NORVALOR_CIERRE_X
WHERE NcorteX = @NCierre AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodVendedorPOS = @CodigoVendedorPOS
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_Update_X @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @NCorteX NVARCHAR(250), @FechaFactura DATE AS
UPDATE NORVALOR_FACTURAHDR SET NCorteX = @NCorteX
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(NCorteX, '') = '' AND ISNULL(EnEspera, 0) = 0
    AND FechaFactura >= @FechaFactura AND FechaFactura < DATEADD(day, 1, @FechaFactura)
GO
CREATE PROCEDURE sp_NORVALOR_CAJA_Update_CorrelativoCorteX @Numero NVARCHAR(250), @CodCaja NVARCHAR(250) AS
UPDATE NORVALOR_CAJA SET CorrelativoCorteX = @Numero WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Z_CantidaMovimientostotalescaja @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT AS
SELECT TipoCobro, COUNT(*) AS Cantidad, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_COBROSLINE WHERE CodApertura = @CodApertura GROUP BY TipoCobro ORDER BY TipoCobro;
SELECT COUNT(*) AS Facturas, ISNULL(SUM(Total), 0) AS TotalFacturado, ISNULL(SUM(MontoIGTF), 0) AS MontoIGTF,
MIN(NumFactura) AS FacturaDesde, MAX(NumFactura) AS FacturaHasta,
(SELECT COUNT(*) FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura) AS Notas
FROM NORVALOR_FACTURAHDR WHERE CodApertura = @CodApertura AND ISNULL(EnEspera, 0) = 0;
SELECT CodTipoEgreso, TipoEgreso, ISNULL(SUM(Monto), 0) AS Monto
FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura GROUP BY CodTipoEgreso, TipoEgreso ORDER BY CodTipoEgreso;
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura;
SELECT TipoCobro, TipoMoneda, ISNULL(SUM(MontoVuelto), 0) AS MontoVuelto, ISNULL(SUM(TotalUsd), 0) AS TotalUsd
FROM NORVALOR_VUELTOSOM WHERE CodApertura = @CodApertura GROUP BY TipoCobro, TipoMoneda ORDER BY TipoCobro;
SELECT TipoMoneda, ISNULL(SUM(Monto), 0) AS Monto FROM NORVALOR_BOVEDALINE WHERE CodApertura = @CodApertura
AND NroPase NOT IN (SELECT NroPase FROM NORVALOR_BOVEDAHDR WHERE CodApertura = @CodApertura AND Rechazado = 1)
GROUP BY TipoMoneda ORDER BY TipoMoneda;
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_ANTICIPOCLIENTE WHERE CodApertura = @CodApertura;
SELECT TipoMoneda, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoBs), 0) AS MontoBs, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_FONDOCAJALINE WHERE CodApertura = @CodApertura GROUP BY TipoMoneda ORDER BY TipoMoneda;
SELECT TipoCobro, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUsd), 0) AS MontoUsd
FROM NORVALOR_REINTEGROLINE WHERE CodApertura = @CodApertura GROUP BY TipoCobro ORDER BY TipoCobro
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Z_ArqueosX @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_CIERRE_X WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NcorteX
GO
CREATE PROCEDURE NORVALOR_CIERRE_ValidaCantCierresX @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT COUNT(*) AS FacturasSinArquear FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(NCorteX, '') = '' AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_Arqueodecaja @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @TotalEfectivo DECIMAL(18,4), @TotalCheque DECIMAL(18,4), @TotalTDebito DECIMAL(18,4), @TotalTCredito DECIMAL(18,4), @TotalTAlimentacion DECIMAL(18,4), @TotalNCredito DECIMAL(18,4), @TotalVales DECIMAL(18,4), @TotalRetiros DECIMAL(18,4), @TotalEfectivoContabilizado DECIMAL(18,4), @TotalTrans DECIMAL(18,4), @Comentario NVARCHAR(250), @FechaHoraArqueo DATETIME, @Contabilizado BIT, @TotalPagoNotaCredito DECIMAL(18,4), @TotalDolares DECIMAL(18,4), @TotalTransferenciaUSD DECIMAL(18,4), @TotalTarjetaUSD DECIMAL(18,4), @TotalEuros DECIMAL(18,4), @TotalTransferenciaEuros DECIMAL(18,4), @TotalTarjetaEuros DECIMAL(18,4), @TotalPesos DECIMAL(18,4), @TotalTransferenciaPesos DECIMAL(18,4), @TotalTarjetaPesos DECIMAL(18,4), @TotalMerchant DECIMAL(18,4), @TotalMegaSoft DECIMAL(18,4), @TotalPagoMovil DECIMAL(18,4) AS
UPDATE NORVALOR_ARQUEOCAJA SET TotalEfectivo = @TotalEfectivo,
TotalCheque = @TotalCheque,
TotalTDebito = @TotalTDebito,
TotalTCredito = @TotalTCredito,
TotalTAlimentacion = @TotalTAlimentacion,
TotalNCredito = @TotalNCredito,
TotalVales = @TotalVales,
TotalRetiros = @TotalRetiros,
TotalEfectivoContabilizado = @TotalEfectivoContabilizado,
TotalTrans = @TotalTrans,
Comentario = @Comentario,
FechaHoraArqueo = @FechaHoraArqueo,
Contabilizado = @Contabilizado,
TotalPagoNotaCredito = @TotalPagoNotaCredito,
TotalDolares = @TotalDolares,
TotalTransferenciaUSD = @TotalTransferenciaUSD,
TotalTarjetaUSD = @TotalTarjetaUSD,
TotalEuros = @TotalEuros,
TotalTransferenciaEuros = @TotalTransferenciaEuros,
TotalTarjetaEuros = @TotalTarjetaEuros,
TotalPesos = @TotalPesos,
TotalTransferenciaPesos = @TotalTransferenciaPesos,
TotalTarjetaPesos = @TotalTarjetaPesos,
TotalMerchant = @TotalMerchant,
TotalMegaSoft = @TotalMegaSoft,
TotalPagoMovil = @TotalPagoMovil, Arqueo = 1
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden
GO
CREATE PROCEDURE NORVALOR_Cierredecaja @CodApertura NVARCHAR(250), @TotalEfectivo DECIMAL(18,4), @TotalCheque DECIMAL(18,4), @TotalTDebito DECIMAL(18,4), @TotalTCredito DECIMAL(18,4), @TotalTAlimentacion DECIMAL(18,4), @TotalNCredito DECIMAL(18,4), @TotalVales DECIMAL(18,4), @TotalRetiros DECIMAL(18,4), @TotalEfectivoContabilizado DECIMAL(18,4), @TotalTrans DECIMAL(18,4), @Comentario NVARCHAR(250), @CodigoVendedor NVARCHAR(250), @NombreVendedor NVARCHAR(250), @NCierre NVARCHAR(250), @TotalPagoNotaCredito DECIMAL(18,4), @TotalDolares DECIMAL(18,4), @TotalTransferenciaUSD DECIMAL(18,4), @TotalTarjetaUSD DECIMAL(18,4), @TotalEuros DECIMAL(18,4), @TotalTransferenciaEuros DECIMAL(18,4), @TotalTarjetaEuros DECIMAL(18,4), @TotalPesos DECIMAL(18,4), @TotalTransferenciaPesos DECIMAL(18,4), @TotalTarjetaPesos DECIMAL(18,4), @VueltoEfectivoUSD DECIMAL(18,4), @VueltoEfectivoEUR DECIMAL(18,4), @VueltoEfectivoCOP DECIMAL(18,4), @PaseaBoveda DECIMAL(18,4), @TotalMerchant DECIMAL(18,4), @TotalMegaSoft DECIMAL(18,4), @TotalPagoMovil DECIMAL(18,4) AS
UPDATE NORVALOR_APERTURACAJA SET TotalEfectivo = @TotalEfectivo,
TotalCheque = @TotalCheque,
TotalTDebito = @TotalTDebito,
TotalTCredito = @TotalTCredito,
TotalTAlimentacion = @TotalTAlimentacion,
TotalNCredito = @TotalNCredito,
TotalVales = @TotalVales,
TotalRetiros = @TotalRetiros,
TotalEfectivoContabilizado = @TotalEfectivoContabilizado,
TotalTrans = @TotalTrans,
Comentario = @Comentario,
CodigoVendedor = @CodigoVendedor,
NombreVendedor = @NombreVendedor,
NCierre = @NCierre,
TotalPagoNotaCredito = @TotalPagoNotaCredito,
TotalDolares = @TotalDolares,
TotalTransferenciaUSD = @TotalTransferenciaUSD,
TotalTarjetaUSD = @TotalTarjetaUSD,
TotalEuros = @TotalEuros,
TotalTransferenciaEuros = @TotalTransferenciaEuros,
TotalTarjetaEuros = @TotalTarjetaEuros,
TotalPesos = @TotalPesos,
TotalTransferenciaPesos = @TotalTransferenciaPesos,
TotalTarjetaPesos = @TotalTarjetaPesos,
VueltoEfectivoUSD = @VueltoEfectivoUSD,
VueltoEfectivoEUR = @VueltoEfectivoEUR,
VueltoEfectivoCOP = @VueltoEfectivoCOP,
PaseaBoveda = @PaseaBoveda,
TotalMerchant = @TotalMerchant,
TotalMegaSoft = @TotalMegaSoft,
TotalPagoMovil = @TotalPagoMovil
WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateAperturaCajaCerrar @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_APERTURACAJA SET Cerrado = 1 WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_INSERTAR_NORVALOR_RESUMENCIERRECAJA @NroCierre NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @FechaCierre DATETIME, @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
INSERT INTO NORVALOR_RESUMENCIERRECAJA (NroCierre, CodApertura, CodCaja, FechaCierre, IDSucursal, Sucursal,
TotalFacturaHDR, TotalFacturaLINE, TotalCobroHDR, TotalCobroLINE, TotalNCreditoHDR, TotalNCreditoLINE)
SELECT @NroCierre, @CodApertura, @CodCaja, @FechaCierre, @IDSucursal, @Sucursal,
(SELECT COUNT(*) FROM NORVALOR_FACTURAHDR WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja),
(SELECT COUNT(*) FROM NORVALOR_FACTURALINE WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja),
(SELECT COUNT(*) FROM NORVALOR_COBROSHDR WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja),
(SELECT COUNT(*) FROM NORVALOR_COBROSLINE WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja),
(SELECT COUNT(*) FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja),
(SELECT COUNT(*) FROM NORVALOR_NCREDITOLINE WHERE NumNota IN
    (SELECT NumNota FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja))
GO
