CREATE PROCEDURE sp_NORVALOR_FONDOCAJA_SelectAll @CodCaja NVARCHAR(250), @CodApertuara NVARCHAR(250), @CodVendedorPOS NVARCHAR(250) AS
SELECT * FROM NORVALOR_FONDOCAJAHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertuara AND CodVendedorPOS = @CodVendedorPOS ORDER BY NroFDC;
SELECT * FROM NORVALOR_FONDOCAJALINE
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertuara AND CodVendedorPOS = @CodVendedorPOS ORDER BY NroFDC, Numlinea
GO
CREATE PROCEDURE NORVALOR_FONDOCAJAHDR_GetNextNumberFDC_ByCaja @CodCaja NVARCHAR(250), @CodSerieCaja NVARCHAR(250) AS
SELECT MAX(NroFDC) AS NroFDC FROM NORVALOR_FONDOCAJAHDR WHERE CodCaja = @CodCaja AND NroFDC LIKE @CodSerieCaja + '-%'
GO
CREATE PROCEDURE NORVALOR_INSERTAR_FONDOCAJAHDR @NroFDC NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATE, @MontoApertura DECIMAL(18,4), @MontoAperturaUSD DECIMAL(18,4), @SaldoFDC DECIMAL(18,4), @SaldoFDCUSD DECIMAL(18,4), @CodVendedorPOS NVARCHAR(250), @NomVendedorPOS NVARCHAR(250), @CodigoSerieCaja NVARCHAR(250), @FechaHora DATETIME AS
INSERT INTO NORVALOR_FONDOCAJAHDR (NroFDC, CodApertura, CodCaja, NomCaja, Fecha, MontoApertura, MontoAperturaUSD, SaldoFDC, SaldoFDCUSD, CodVendedorPOS, NomVendedorPOS, CodigoSerieCaja, FechaHora)
SELECT @NroFDC, @CodApertura, @CodCaja, @NomCaja, @Fecha, @MontoApertura, @MontoAperturaUSD, @SaldoFDC, @SaldoFDCUSD, @CodVendedorPOS, @NomVendedorPOS, @CodigoSerieCaja, @FechaHora
GO
CREATE PROCEDURE NORVALOR_INSERTAR_FONDOCAJALINE @NroFDC NVARCHAR(250), @Numlinea INT, @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Fecha DATE, @TipoMoneda NVARCHAR(250), @Monto DECIMAL(18,4), @MontoBs DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @CodVendedorPOS NVARCHAR(250), @NomVendedorPOS NVARCHAR(250), @TasaUsd DECIMAL(18,4), @TasaEur DECIMAL(18,4), @TasaCOP DECIMAL(18,4) AS
INSERT INTO NORVALOR_FONDOCAJALINE (NroFDC, Numlinea, CodApertura, CodCaja, NomCaja, Fecha, TipoMoneda, Monto, MontoBs, MontoUSD, CodVendedorPOS, NomVendedorPOS, TasaUsd, TasaEur, TasaCOP)
SELECT @NroFDC, @Numlinea, @CodApertura, @CodCaja, @NomCaja, @Fecha, @TipoMoneda, @Monto, @MontoBs, @MontoUSD, @CodVendedorPOS, @NomVendedorPOS, @TasaUsd, @TasaEur, @TasaCOP
GO
CREATE PROCEDURE NORVALOR_FONDOCAJA_GetTotalFondosByCodApertura @CodApertura NVARCHAR(250), @CodVendedorPOS NVARCHAR(250) AS
SELECT TipoMoneda, SUM(Monto) AS Monto, SUM(MontoBs) AS MontoBs, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_FONDOCAJALINE
WHERE CodApertura = @CodApertura AND CodVendedorPOS = @CodVendedorPOS
GROUP BY TipoMoneda ORDER BY TipoMoneda
GO
CREATE PROCEDURE NORVALOR_POSGetNextAperturaCajaNumber AS
SELECT MAX(CodApertura) AS CodApertura FROM NORVALOR_APERTURACAJA
GO
CREATE PROCEDURE NORVALOR_POSGetNextAperturaCajaNumberNew @CodCaja NVARCHAR(250), @CodSerieCaja NVARCHAR(250) AS
SELECT MAX(CodApertura) AS CodApertura FROM NORVALOR_APERTURACAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_POSVerificaNextAperturaCajaNumber @CodApertura NVARCHAR(250) AS
SELECT COUNT(*) AS Cantidad FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateAperturaCaja @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @FechaApertura DATE, @MontoApertura DECIMAL(18,4), @Orden INT, @Arqueo BIT, @CodigoVendedorSAP NVARCHAR(250), @NombreVendedorSAP NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250), @Comentario NVARCHAR(250), @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(250), @FechaHoraArqueo DATETIME AS
UPDATE NORVALOR_APERTURACAJA SET CodCaja = @CodCaja, NomCaja = @NomCaja, MontoApertura = @MontoApertura,
Comentario = @Comentario, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodApertura = @CodApertura;
INSERT INTO NORVALOR_APERTURACAJA (CodApertura, CodCaja, NomCaja, FechaApertura, MontoApertura, Comentario, Cerrado, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodApertura, @CodCaja, @NomCaja, @FechaApertura, @MontoApertura, @Comentario, 0, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura);
UPDATE NORVALOR_ARQUEOCAJA SET CodigoVendedorSAP = @CodigoVendedorSAP, NombreVendedorSAP = @NombreVendedorSAP,
NombreVendedorPOS = @NombreVendedorPOS, Orden = @Orden, Arqueo = @Arqueo, MontoApertura = @MontoApertura,
FechaHoraArqueo = @FechaHoraArqueo, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS;
INSERT INTO NORVALOR_ARQUEOCAJA (CodApertura, CodigoVendedorSAP, NombreVendedorSAP, CodigoVendedorPOS, NombreVendedorPOS, Orden, Arqueo,
FechaHoraArqueo, MontoApertura, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodApertura, @CodigoVendedorSAP, @NombreVendedorSAP, @CodigoVendedorPOS, @NombreVendedorPOS, @Orden, @Arqueo,
@FechaHoraArqueo, @MontoApertura, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS)
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_porCaja @CodCaja NVARCHAR(250), @FechaApertura DATE AS
SELECT * FROM NORVALOR_APERTURACAJA WHERE CodCaja = @CodCaja AND FechaApertura = @FechaApertura ORDER BY CodApertura
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_SelectAll AS
SELECT * FROM NORVALOR_APERTURACAJA ORDER BY CodApertura
GO
CREATE PROCEDURE NORVALOR_TotalFacturadoImpresora @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @Cobrada BIT AS
SELECT ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND Cobrada = @Cobrada AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_TotalFacturadoImpresora1 @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Movimientos @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoCobro NVARCHAR(250), @TipoReporte NVARCHAR(250), @TipoMoneda NVARCHAR(250) AS
SELECT NroCobro, NroLinea, Fecha, NFactura, TipoCobro, FormadePago, Monto, MontoUSD, NTransaccion, NombreBanco
FROM NORVALOR_COBROSLINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND TipoCobro = @TipoCobro
ORDER BY NroCobro, NroLinea
GO
