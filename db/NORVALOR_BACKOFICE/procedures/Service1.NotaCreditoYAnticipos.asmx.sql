CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaNotaCredito @CodCaja NVARCHAR(50), @NumActualNC NVARCHAR(50) AS
UPDATE NORVALOR_CAJA SET NumActualNC = @NumActualNC WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, NumActualNC)
SELECT @CodCaja, @NumActualNC
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaNotaCreditoNew @CodCaja NVARCHAR(50), @NumActualNCFiscal NVARCHAR(50),
    @NumSeriePos NVARCHAR(50), @NumNCPos NVARCHAR(50), @NumActualNCPOS NVARCHAR(50), @NCManual BIT AS
UPDATE NORVALOR_CAJA SET NumActualNC = @NumActualNCFiscal, NumSerieNCPOS = @NumSeriePos, NumNCPOS = @NumNCPos,
    NumActualNCPOS = @NumActualNCPOS, NCManual = @NCManual
WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, NumActualNC, NumSerieNCPOS, NumNCPOS, NumActualNCPOS, NCManual)
SELECT @CodCaja, @NumActualNCFiscal, @NumSeriePos, @NumNCPos, @NumActualNCPOS, @NCManual
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaDevolucionNotaEntrega @CodCaja NVARCHAR(50), @NumNotaCreditoNF NVARCHAR(50),
    @NumSeriePos NVARCHAR(50), @NumNCPos NVARCHAR(50), @NumActualNCPOS NVARCHAR(50), @NCManual BIT AS
UPDATE NORVALOR_CAJA SET NumNotaCreditoNF = @NumNotaCreditoNF, NumSerieNCPOS = @NumSeriePos, NumNCPOS = @NumNCPos,
    NumActualNCPOS = @NumActualNCPOS, NCManual = @NCManual
WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, NumNotaCreditoNF, NumSerieNCPOS, NumNCPOS, NumActualNCPOS, NCManual)
SELECT @CodCaja, @NumNotaCreditoNF, @NumSeriePos, @NumNCPos, @NumActualNCPOS, @NCManual
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_UPDATE_FACTURACREDITO_MONTOPENDIENTE_NC @NumFactura NVARCHAR(50),
    @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodCliente NVARCHAR(50), @Monto DECIMAL(18,4), @MontoUSD DECIMAL(18,4) AS
UPDATE NORVALOR_FACTURAHDR SET MontoSinAplicar = ISNULL(MontoSinAplicar, 0) - @Monto,
    MontoSinAplicarUSD = ISNULL(MontoSinAplicarUSD, 0) - @MontoUSD
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodCliente = @CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_UPDATE_FACTURACREDITO_ANULADA @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50),
    @CodCaja NVARCHAR(50), @CodCliente NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET Anulado = 1, MontoSinAplicar = 0, MontoSinAplicarUSD = 0
WHERE NumFactura = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodCliente = @CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_NCREDITOHDR_UPDATE_DEVUELTO @NumFactura NVARCHAR(50), @CodApertura NVARCHAR(50),
    @CodCaja NVARCHAR(50), @CodCliente NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET Devuelto = 1
WHERE NumNota = @NumFactura AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodCliente = @CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_FormaPago @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR
WHERE CodCliente = @CodCliente AND Aplicable = 1 AND ISNULL(Aplicado, 0) = 0 AND ISNULL(Devuelto, 0) = 0
ORDER BY FechaNota, NumNota
GO
CREATE PROCEDURE NORVALOR_NOTACREDITO_aenviar AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY FechaNota, NumNota
GO
CREATE PROCEDURE NORVALOR_POSGetNextAnticipoCliente @CodCaja NVARCHAR(50) AS
SELECT MAX(CorrelativoAnticipoCliente) AS CorrelativoAnticipoCliente FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaAnticipoCliente @CodCaja NVARCHAR(50), @Correlativo NVARCHAR(50) AS
UPDATE NORVALOR_CAJA SET CorrelativoAnticipoCliente = @Correlativo WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, CorrelativoAnticipoCliente)
SELECT @CodCaja, @Correlativo
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_ANTICIPOCLIENTE_SelectRow @NroDoc NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_ANTICIPOCLIENTE WHERE NroDoc = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_ANTICIPOCLIENTE_porCliente @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_ANTICIPOCLIENTE WHERE CodCliente = @CodCliente ORDER BY Fecha, Hora
GO
CREATE PROCEDURE NORVALOR_ANTICIPOCLIENTE_Select_AnticiposClienteALL AS
SELECT * FROM NORVALOR_ANTICIPOCLIENTE ORDER BY Fecha, Hora
GO
CREATE PROCEDURE NORVALOR_INSERTAR_ANTICIPOCLIENTE @NumDoc NVARCHAR(50), @CodCliente NVARCHAR(50), @NomCliente NVARCHAR(100),
    @Telefono NVARCHAR(50), @Direccion NVARCHAR(250), @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @NomVendedorPOS NVARCHAR(100), @CodigoVendedorPOS NVARCHAR(50), @SaldoAnterior DECIMAL(18,4),
    @SaldoAnteriorUSD DECIMAL(18,4), @Monto DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @Comentario NVARCHAR(250), @Fecha DATE,
    @Hora TIME, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4) AS
INSERT INTO NORVALOR_ANTICIPOCLIENTE (NroDoc, CodCliente, NomCliente, Telefono, Direccion, CodApertura, CodCaja, NomVendedorPOS,
    CodigoVendedorPOS, SaldoAnterior, SaldoAnteriorUSD, Monto, MontoUSD, Comentario, Fecha, Hora, TasaUSD, TasaEUR, TasaCOP)
VALUES (@NumDoc, @CodCliente, @NomCliente, @Telefono, @Direccion, @CodApertura, @CodCaja, @NomVendedorPOS,
    @CodigoVendedorPOS, @SaldoAnterior, @SaldoAnteriorUSD, @Monto, @MontoUSD, @Comentario, @Fecha, @Hora, @TasaUSD, @TasaEUR, @TasaCOP)
GO
CREATE PROCEDURE SelectSaldoAFavorCliente @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_SaldoAFavorCliente WHERE CodCliente = @CodCliente
GO
CREATE PROCEDURE NORVALOR_Select_EstadoCuenta_SaldoAFavorCliente @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_SaldoAFavorClienteHistorico WHERE CodCliente = @CodCliente ORDER BY Fecha, Hora
GO
