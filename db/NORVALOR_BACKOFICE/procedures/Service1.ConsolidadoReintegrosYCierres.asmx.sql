CREATE PROCEDURE NORVALOR_INSERTAR_REINTEGROHDR_CONSOLIDADO @NroReInt NVARCHAR(250), @Fecha DATETIME, @Hora TIME, @Rif NVARCHAR(250), @NomCliente NVARCHAR(250), @Monto DECIMAL(18,4), @MontoUsd DECIMAL(18,4), @NumNC NVARCHAR(250), @NumNCFiscal NVARCHAR(250), @CodCliente NVARCHAR(250), @NCorteZ NVARCHAR(250), @CorteX BIT, @NCorteX NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @CodSerieCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Usuario NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Orden INT, @Error NVARCHAR(250), @IdSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_REINTEGROHDR_CONSOLIDADO SET
    Fecha = @Fecha,
    Hora = @Hora,
    Rif = @Rif,
    NomCliente = @NomCliente,
    Monto = @Monto,
    MontoUsd = @MontoUsd,
    NumNC = @NumNC,
    NumNCFiscal = @NumNCFiscal,
    CodCliente = @CodCliente,
    NCorteZ = @NCorteZ,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    NomCaja = @NomCaja,
    CodSerieCaja = @CodSerieCaja,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Usuario = @Usuario,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Orden = @Orden,
    Error = @Error,
    Sucursal = @Sucursal
WHERE NroReInt = @NroReInt AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IdSucursal = @IdSucursal;
INSERT INTO NORVALOR_REINTEGROHDR_CONSOLIDADO (NroReInt, Fecha, Hora, Rif, NomCliente, Monto, MontoUsd, NumNC, NumNCFiscal, CodCliente, NCorteZ, CorteX, NCorteX, CodCaja, NomCaja, CodApertura, CodSerieCaja, CodigoVendedorPOS, Usuario, TasaUSD, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Orden, Error, IdSucursal, Sucursal)
SELECT @NroReInt, @Fecha, @Hora, @Rif, @NomCliente, @Monto, @MontoUsd, @NumNC, @NumNCFiscal, @CodCliente, @NCorteZ, @CorteX, @NCorteX, @CodCaja, @NomCaja, @CodApertura, @CodSerieCaja, @CodigoVendedorPOS, @Usuario, @TasaUSD, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Orden, @Error, @IdSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_REINTEGROHDR_CONSOLIDADO WHERE NroReInt = @NroReInt AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IdSucursal = @IdSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_REINTEGROLINE_CONSOLIDADO @NroReInt NVARCHAR(250), @NroLinea INT, @Fecha DATETIME, @NumNC NVARCHAR(250), @NumNCFiscal NVARCHAR(250), @Monto DECIMAL(18,4), @TipoCobro NVARCHAR(250), @FormadePago NVARCHAR(250), @NTransaccion NVARCHAR(250), @NroLote NVARCHAR(250), @CodigoBanco NVARCHAR(250), @NombreBanco NVARCHAR(250), @CuentaSAP NVARCHAR(250), @CodFPago NVARCHAR(250), @PorcISLR NVARCHAR(250), @MontoISLR DECIMAL(18,4), @PorcITF NVARCHAR(250), @MontoITF DECIMAL(18,4), @MontoUsd DECIMAL(18,4), @BancoTransferenciaOM NVARCHAR(250), @NTransaccionOM NVARCHAR(250), @TipoMonedaOM NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NCorteZ NVARCHAR(250), @CorteX BIT, @NCorteX NVARCHAR(250), @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Usuario NVARCHAR(250), @IdFPagoSAP NVARCHAR(250), @IdSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_REINTEGROLINE_CONSOLIDADO SET
    Fecha = @Fecha,
    NumNC = @NumNC,
    NumNCFiscal = @NumNCFiscal,
    Monto = @Monto,
    TipoCobro = @TipoCobro,
    FormadePago = @FormadePago,
    NTransaccion = @NTransaccion,
    NroLote = @NroLote,
    CodigoBanco = @CodigoBanco,
    NombreBanco = @NombreBanco,
    CuentaSAP = @CuentaSAP,
    CodFPago = @CodFPago,
    PorcISLR = @PorcISLR,
    MontoISLR = @MontoISLR,
    PorcITF = @PorcITF,
    MontoITF = @MontoITF,
    MontoUsd = @MontoUsd,
    BancoTransferenciaOM = @BancoTransferenciaOM,
    NTransaccionOM = @NTransaccionOM,
    TipoMonedaOM = @TipoMonedaOM,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    NCorteZ = @NCorteZ,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    NomCaja = @NomCaja,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Usuario = @Usuario,
    IdFPagoSAP = @IdFPagoSAP,
    Sucursal = @Sucursal
WHERE NroReInt = @NroReInt AND NroLinea = @NroLinea AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND IdSucursal = @IdSucursal;
INSERT INTO NORVALOR_REINTEGROLINE_CONSOLIDADO (NroReInt, NroLinea, Fecha, NumNC, NumNCFiscal, Monto, TipoCobro, FormadePago, NTransaccion, NroLote, CodigoBanco, NombreBanco, CuentaSAP, CodFPago, PorcISLR, MontoISLR, PorcITF, MontoITF, MontoUsd, BancoTransferenciaOM, NTransaccionOM, TipoMonedaOM, TasaUSD, TasaEUR, TasaCOP, NCorteZ, CorteX, NCorteX, CodApertura, CodCaja, NomCaja, CodigoVendedorPOS, Usuario, IdFPagoSAP, IdSucursal, Sucursal)
SELECT @NroReInt, @NroLinea, @Fecha, @NumNC, @NumNCFiscal, @Monto, @TipoCobro, @FormadePago, @NTransaccion, @NroLote, @CodigoBanco, @NombreBanco, @CuentaSAP, @CodFPago, @PorcISLR, @MontoISLR, @PorcITF, @MontoITF, @MontoUsd, @BancoTransferenciaOM, @NTransaccionOM, @TipoMonedaOM, @TasaUSD, @TasaEUR, @TasaCOP, @NCorteZ, @CorteX, @NCorteX, @CodApertura, @CodCaja, @NomCaja, @CodigoVendedorPOS, @Usuario, @IdFPagoSAP, @IdSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_REINTEGROLINE_CONSOLIDADO WHERE NroReInt = @NroReInt AND NroLinea = @NroLinea AND CodApertura = @CodApertura AND CodCaja = @CodCaja AND IdSucursal = @IdSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_RESUMENCIERRECAJA_Consolidado AS
SELECT * FROM NORVALOR_RESUMENCIERRECAJA WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaCierre, CodCaja, NroCierre
GO
CREATE PROCEDURE sp_NORVALOR_RESUMENCIERRECAJA_Insert_Consolidado @NroCierre NVARCHAR(250), @FechaCierre DATETIME, @TotalFacturaHDR INT, @TotalFacturaLINE INT, @TotalCobroHDR INT, @TotalCobroLINE INT, @TotalNCreditoHDR INT, @TotalNCreditoLINE INT, @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_RESUMENCIERRECAJA_CONSOLIDADO SET
    FechaCierre = @FechaCierre,
    TotalFacturaHDR = @TotalFacturaHDR,
    TotalFacturaLINE = @TotalFacturaLINE,
    TotalCobroHDR = @TotalCobroHDR,
    TotalCobroLINE = @TotalCobroLINE,
    TotalNCreditoHDR = @TotalNCreditoHDR,
    TotalNCreditoLINE = @TotalNCreditoLINE,
    Sucursal = @Sucursal
WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_RESUMENCIERRECAJA_CONSOLIDADO (NroCierre, FechaCierre, TotalFacturaHDR, TotalFacturaLINE, TotalCobroHDR, TotalCobroLINE, TotalNCreditoHDR, TotalNCreditoLINE, CodCaja, CodApertura, IDSucursal, Sucursal)
SELECT @NroCierre, @FechaCierre, @TotalFacturaHDR, @TotalFacturaLINE, @TotalCobroHDR, @TotalCobroLINE, @TotalNCreditoHDR, @TotalNCreditoLINE, @CodCaja, @CodApertura, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RESUMENCIERRECAJA_CONSOLIDADO WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_RESUMENCIERRECAJA_Existe_Consolidado @NumCierre NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroCierre FROM NORVALOR_RESUMENCIERRECAJA_CONSOLIDADO WHERE NroCierre = @NumCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_UpdateRESUMENCIERRECAJAEnviadoASAPConsolidado @NumCierre NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_RESUMENCIERRECAJA SET EnviadoConsolidado = 1 WHERE NroCierre = @NumCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_CIERRE_SelectRow_Consolidado AS
SELECT * FROM NORVALOR_CIERRE WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaCierre, CodCaja, NroCierre
GO
