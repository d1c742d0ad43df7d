CREATE PROCEDURE NORVALOR_UpdateFacturaCobrada @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodCliente NVARCHAR(50),
    @NroCobro NVARCHAR(50), @Monto DECIMAL(18,4), @Cobrada BIT, @FechaModificacion DATE, @MontoUSD DECIMAL(18,4) AS
UPDATE NORVALOR_FACTURAHDR SET Cobrada = @Cobrada, NCobro = @NroCobro, FechaModificacion = @FechaModificacion,
    MontoSinAplicar = ISNULL(MontoSinAplicar, 0) - @Monto, MontoSinAplicarUSD = ISNULL(MontoSinAplicarUSD, 0) - @MontoUSD
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodCliente = @CodCliente
GO
CREATE PROCEDURE NORVALOR_POSGetNextFormaPagoNumber AS
SELECT MAX(CodFPago) AS CodFPago FROM NORVALOR_FORMAPAGO
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_InsertOrUpdateFormaPago @CodFPago NVARCHAR(50), @Descripcion NVARCHAR(100),
    @TipoFPago NVARCHAR(50), @CuentaSAP NVARCHAR(50), @PorcRetISLR DECIMAL(18,4), @PorcDebBanc DECIMAL(18,4), @Activo BIT,
    @CodCtaSAP NVARCHAR(50), @TarjetaCredito NVARCHAR(50), @IdFPagoSAP NVARCHAR(50), @CodigoBanco NVARCHAR(50),
    @CodigoTarjeta NVARCHAR(50), @CodigoCuentaBancaria NVARCHAR(50), @CodigoCajaERP NVARCHAR(50), @FormaPagoERP NVARCHAR(50) AS
UPDATE NORVALOR_FORMAPAGO SET Descripcion = @Descripcion, TipoFPago = @TipoFPago, CuentaSAP = @CuentaSAP,
    PorcRetISLR = @PorcRetISLR, PorcDebBanc = @PorcDebBanc, Activo = @Activo, CodCtaSAP = @CodCtaSAP,
    TarjetaCredito = @TarjetaCredito, IdFPagoSAP = @IdFPagoSAP, CodigoBanco = @CodigoBanco, CodigoTarjeta = @CodigoTarjeta,
    CodigoCuentaBancaria = @CodigoCuentaBancaria, CodigoCajaERP = @CodigoCajaERP, FormaPagoERP = @FormaPagoERP
WHERE CodFPago = @CodFPago;
INSERT INTO NORVALOR_FORMAPAGO (CodFPago, Descripcion, TipoFPago, CuentaSAP, PorcRetISLR, PorcDebBanc, Activo, CodCtaSAP,
    TarjetaCredito, IdFPagoSAP, CodigoBanco, CodigoTarjeta, CodigoCuentaBancaria, CodigoCajaERP, FormaPagoERP)
SELECT @CodFPago, @Descripcion, @TipoFPago, @CuentaSAP, @PorcRetISLR, @PorcDebBanc, @Activo, @CodCtaSAP,
    @TarjetaCredito, @IdFPagoSAP, @CodigoBanco, @CodigoTarjeta, @CodigoCuentaBancaria, @CodigoCajaERP, @FormaPagoERP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FORMAPAGO WHERE CodFPago = @CodFPago)
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_DeleteRow @CodFPago NVARCHAR(50) AS
DELETE FROM NORVALOR_FORMAPAGO WHERE CodFPago = @CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_SelectAll AS
SELECT * FROM NORVALOR_FORMAPAGO ORDER BY CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_SelectRow @CodFPago NVARCHAR(50) AS
SELECT * FROM NORVALOR_FORMAPAGO WHERE CodFPago = @CodFPago
GO
CREATE PROCEDURE NORVALOR_FORMAPAGO_PorCaja @CodCaja NVARCHAR(50) AS
SELECT f.* FROM NORVALOR_FORMAPAGO f INNER JOIN NORVALOR_CAJA_FORMAPAGO c ON c.CodFPago = f.CodFPago
WHERE c.CodCaja = @CodCaja AND f.Activo = 1 ORDER BY f.CodFPago
GO
CREATE PROCEDURE NORVALOR_POSGetNextFormaReintegroNumber AS
SELECT MAX(CodFPago) AS CodFPago FROM NORVALOR_FORMAREINTEGRO
GO
CREATE PROCEDURE sp_NORVALOR_FORMAREINTEGRO_InsertOrUpdateFormaReintegro @CodFPago NVARCHAR(50), @Descripcion NVARCHAR(100),
    @TipoFPago NVARCHAR(50), @CuentaSAP NVARCHAR(50), @PorcRetISLR DECIMAL(18,4), @PorcDebBanc DECIMAL(18,4), @Activo BIT,
    @CodCtaSAP NVARCHAR(50), @TarjetaCredito NVARCHAR(50), @IdFPagoSAP NVARCHAR(50) AS
UPDATE NORVALOR_FORMAREINTEGRO SET Descripcion = @Descripcion, TipoFPago = @TipoFPago, CuentaSAP = @CuentaSAP,
    PorcRetISLR = @PorcRetISLR, PorcDebBanc = @PorcDebBanc, Activo = @Activo, CodCtaSAP = @CodCtaSAP,
    TarjetaCredito = @TarjetaCredito, IdFPagoSAP = @IdFPagoSAP
WHERE CodFPago = @CodFPago;
INSERT INTO NORVALOR_FORMAREINTEGRO (CodFPago, Descripcion, TipoFPago, CuentaSAP, PorcRetISLR, PorcDebBanc, Activo, CodCtaSAP,
    TarjetaCredito, IdFPagoSAP)
SELECT @CodFPago, @Descripcion, @TipoFPago, @CuentaSAP, @PorcRetISLR, @PorcDebBanc, @Activo, @CodCtaSAP, @TarjetaCredito, @IdFPagoSAP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_FORMAREINTEGRO WHERE CodFPago = @CodFPago)
GO
CREATE PROCEDURE sp_NORVALOR_FORMAREINTEGRO_DeleteRow @CodFPago NVARCHAR(50) AS
DELETE FROM NORVALOR_FORMAREINTEGRO WHERE CodFPago = @CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAREINTEGRO_SelectAll AS
SELECT * FROM NORVALOR_FORMAREINTEGRO ORDER BY CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_FORMAREINTEGRO_SelectRow @CodFPago NVARCHAR(50) AS
SELECT * FROM NORVALOR_FORMAREINTEGRO WHERE CodFPago = @CodFPago
GO
CREATE PROCEDURE NORVALOR_FORMAREINTEGRO_PorCaja @CodCaja NVARCHAR(50) AS
SELECT f.* FROM NORVALOR_FORMAREINTEGRO f INNER JOIN NORVALOR_CAJA_FORMAREINTEGRO c ON c.CodFPago = f.CodFPago
WHERE c.CodCaja = @CodCaja AND f.Activo = 1 ORDER BY f.CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_BANCO_SelectAll AS
SELECT * FROM NORVALOR_BANCO ORDER BY CodigoBanco
GO
CREATE PROCEDURE NORVALOR_CobrosdenominacionUs_SelectRow @NCobro NVARCHAR(50) AS
SELECT * FROM NORVALOR_DENOMINACIONUS WHERE NCobro = @NCobro ORDER BY TipoTransaccion, NumLinea
GO
CREATE PROCEDURE sp_NORVALOR_COBRO_SelectRow @NroCobro NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_GetNextNumCobro AS
SELECT MAX(CAST(NroCobro AS INT)) AS NroCobro FROM NORVALOR_COBROSHDR
GO
CREATE PROCEDURE NORVALOR_UPDATE_NCREDITOHDR_Aplicado @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET Aplicado = 1 WHERE NumNota = @NumNota AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBRO_SelectRow @NumRecibo NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NumRecibo AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NumRecibo AND CodCaja = @CodCaja ORDER BY NFactura
GO
