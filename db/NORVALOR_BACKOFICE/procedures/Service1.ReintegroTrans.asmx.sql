CREATE PROCEDURE NORVALOR_REINTEGRO_SelectRow @NroReint NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_REINTEGROHDR WHERE NroReInt = @NroReint AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_REINTEGROLINE WHERE NroReInt = @NroReint AND CodCaja = @CodCaja ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_REINTEGROHDR_GetNextNumReintegro_ByCaja @CodCaja NVARCHAR(50), @CodSerieCaja NVARCHAR(50) AS
SELECT MAX(NroReInt) AS NroReInt FROM NORVALOR_REINTEGROHDR WHERE CodCaja = @CodCaja AND CodSerieCaja = @CodSerieCaja
GO
CREATE PROCEDURE NORVALOR_INSERTAR_REINTEGROHDR @NroReInt NVARCHAR(50), @Fecha DATETIME, @Hora TIME, @Rif NVARCHAR(50),
    @NomCliente NVARCHAR(100), @Monto DECIMAL(18,4), @MontoUsd DECIMAL(18,4), @NumNC NVARCHAR(50), @NumNCFiscal NVARCHAR(50),
    @CodCliente NVARCHAR(50), @NCorteZ NVARCHAR(50), @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @CodApertura NVARCHAR(50),
    @CodSerieCaja NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @Usuario NVARCHAR(50), @TasaUSD DECIMAL(18,4),
    @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Orden INT,
    @Error NVARCHAR(250) AS
INSERT INTO NORVALOR_REINTEGROHDR (NroReInt, Fecha, Hora, Rif, NomCliente, Monto, MontoUsd, NumNC, NumNCFiscal, CodCliente,
    NCorteZ, CodCaja, NomCaja, CodApertura, CodSerieCaja, CodigoVendedorPOS, Usuario, TasaUSD, TasaEUR, TasaCOP, FechaCreacion,
    FechaModificacion, Orden, Error)
VALUES (@NroReInt, @Fecha, @Hora, @Rif, @NomCliente, @Monto, @MontoUsd, @NumNC, @NumNCFiscal, @CodCliente,
    @NCorteZ, @CodCaja, @NomCaja, @CodApertura, @CodSerieCaja, @CodigoVendedorPOS, @Usuario, @TasaUSD, @TasaEUR, @TasaCOP,
    @FechaCreacion, @FechaModificacion, @Orden, @Error)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_REINTEGROLINE @NroReInt NVARCHAR(50), @NroLinea INT, @Fecha DATETIME, @NumNC NVARCHAR(50),
    @NumNCFiscal NVARCHAR(50), @Monto DECIMAL(18,4), @TipoCobro NVARCHAR(50), @FormadePago NVARCHAR(100),
    @NTransaccion NVARCHAR(50), @NroLote NVARCHAR(50), @CodigoBanco NVARCHAR(50), @NombreBanco NVARCHAR(100),
    @CuentaSAP NVARCHAR(50), @CodFPago NVARCHAR(50), @PorcISLR NVARCHAR(50), @MontoISLR DECIMAL(18,4), @PorcITF NVARCHAR(50),
    @MontoITF DECIMAL(18,4), @MontoUsd DECIMAL(18,4), @BancoTransferenciaOM NVARCHAR(100), @NTransaccionOM NVARCHAR(50),
    @TipoMonedaOM NVARCHAR(50), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NCorteZ NVARCHAR(50),
    @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @CodigoVendedorPOS NVARCHAR(50),
    @Usuario NVARCHAR(50), @IdFPagoSAP NVARCHAR(50) AS
INSERT INTO NORVALOR_REINTEGROLINE (NroReInt, NroLinea, Fecha, NumNC, NumNCFiscal, Monto, TipoCobro, FormadePago, NTransaccion,
    NroLote, CodigoBanco, NombreBanco, CuentaSAP, CodFPago, PorcISLR, MontoISLR, PorcITF, MontoITF, MontoUsd, BancoTransferenciaOM,
    NTransaccionOM, TipoMonedaOM, TasaUSD, TasaEUR, TasaCOP, NCorteZ, CodApertura, CodCaja, NomCaja, CodigoVendedorPOS, Usuario,
    IdFPagoSAP)
VALUES (@NroReInt, @NroLinea, @Fecha, @NumNC, @NumNCFiscal, @Monto, @TipoCobro, @FormadePago, @NTransaccion,
    @NroLote, @CodigoBanco, @NombreBanco, @CuentaSAP, @CodFPago, @PorcISLR, @MontoISLR, @PorcITF, @MontoITF, @MontoUsd,
    @BancoTransferenciaOM, @NTransaccionOM, @TipoMonedaOM, @TasaUSD, @TasaEUR, @TasaCOP, @NCorteZ, @CodApertura, @CodCaja,
    @NomCaja, @CodigoVendedorPOS, @Usuario, @IdFPagoSAP)
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_SelectRow @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE NumNota = @NumNota AND CodCaja = @CodCaja;
SELECT * FROM NORVALOR_NCREDITOLINE WHERE NumNota = @NumNota AND CodCaja = @CodCaja ORDER BY NumLineas;
SELECT * FROM NORVALOR_NCREDITOIMPUESTOS WHERE NumNota = @NumNota AND CodCaja = @CodCaja ORDER BY CodImpuesto
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowNC @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas;
SELECT * FROM NORVALOR_FACTURAIMPUESTOS WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY CodImpuesto
GO
