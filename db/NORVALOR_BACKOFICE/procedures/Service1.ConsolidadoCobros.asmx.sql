CREATE PROCEDURE sp_NORVALOR_COBRO_HDR_CONSOLIDADO AS
SELECT * FROM NORVALOR_COBROSHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY Fecha, CodCaja, NroCobro
GO
CREATE PROCEDURE sp_NORVALOR_COBRO_SelectRowConsolidado @NroCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_COBROHDR_Existe_Consolidado @NumCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroCobro FROM NORVALOR_COBROSHDR_CONSOLIDADO WHERE NroCobro = @NumCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_UpdateCobroEnviadoASAPConsolidado @NumCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_COBROSHDR SET EnviadoConsolidado = 1 WHERE NroCobro = @NumCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COBROSHDR_CONSOLIDADO @NroCobro NVARCHAR(250), @Fecha DATE, @Rif NVARCHAR(250), @CodCliente NVARCHAR(250), @Cliente NVARCHAR(250), @MontoCobro DECIMAL(18,4), @NFactura NVARCHAR(250), @NCorteZ NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @EnviadoASAP BIT, @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @Contado BIT, @NumCobroConsPOS INT, @Error NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250), @Hora TIME, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_COBROSHDR_CONSOLIDADO SET
    Fecha = @Fecha,
    Rif = @Rif,
    CodCliente = @CodCliente,
    Cliente = @Cliente,
    MontoCobro = @MontoCobro,
    NFactura = @NFactura,
    NCorteZ = @NCorteZ,
    NomCaja = @NomCaja,
    EnviadoASAP = @EnviadoASAP,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Orden = @Orden,
    Contado = @Contado,
    NumCobroConsPOS = @NumCobroConsPOS,
    Error = @Error,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Usuario = @Usuario,
    Sucursal = @Sucursal,
    Hora = @Hora,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    NumFactFiscal = @NumFactFiscal
WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_COBROSHDR_CONSOLIDADO (NroCobro, Fecha, Rif, CodCliente, Cliente, MontoCobro, NFactura, NCorteZ, CodCaja, NomCaja, EnviadoASAP, CodApertura, CodigoVendedorPOS, Orden, Contado, NumCobroConsPOS, Error, FechaCreacion, FechaModificacion, Usuario, IDSucursal, Sucursal, Hora, TasaUSD, TasaEUR, TasaCOP, NumFactFiscal)
SELECT @NroCobro, @Fecha, @Rif, @CodCliente, @Cliente, @MontoCobro, @NFactura, @NCorteZ, @CodCaja, @NomCaja, @EnviadoASAP, @CodApertura, @CodigoVendedorPOS, @Orden, @Contado, @NumCobroConsPOS, @Error, @FechaCreacion, @FechaModificacion, @Usuario, @IDSucursal, @Sucursal, @Hora, @TasaUSD, @TasaEUR, @TasaCOP, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COBROSHDR_CONSOLIDADO WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COBROSLINE_CONSOLIDADO @NroCobro NVARCHAR(250), @NroLinea INT, @Fecha DATE, @NFactura NVARCHAR(250), @Monto DECIMAL(18,4), @FormadePago NVARCHAR(250), @CuentaSAP NVARCHAR(250), @CodFPago NVARCHAR(250), @NCorteZ NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Usuario NVARCHAR(250), @EnviadoASAP BIT, @TipoCobro NVARCHAR(250), @NTransaccion NVARCHAR(250), @CodigoBanco NVARCHAR(250), @NombreBanco NVARCHAR(250), @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @IdFPagoSAP NVARCHAR(250), @TarjetaCredito NVARCHAR(250), @PorcISLR NVARCHAR(250), @MontoISLR DECIMAL(18,4), @PorcITF NVARCHAR(250), @MontoITF DECIMAL(18,4), @Tasa DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @BancotransferenciaUSD NVARCHAR(250), @NTransaccionUSD NVARCHAR(250), @ComentarioUSD NVARCHAR(250), @MontoCambio DECIMAL(18,4), @CorteX BIT, @NCorteX NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @IDpagoOM NVARCHAR(250), @TipoCobroIGTF NVARCHAR(250), @FormadePagoIGTF NVARCHAR(250), @CuentaSAPIGTF NVARCHAR(250), @CodFPagoIGTF NVARCHAR(250), @NumFactFiscal NVARCHAR(250), @CodigoCuentaBancaria NVARCHAR(250), @CodigoTarjeta NVARCHAR(250), @CodigoBancoFPago NVARCHAR(250), @CodigoCajaERP NVARCHAR(250), @FormaPagoERP NVARCHAR(250) AS
UPDATE NORVALOR_COBROSLINE_CONSOLIDADO SET
    Fecha = @Fecha,
    NFactura = @NFactura,
    Monto = @Monto,
    FormadePago = @FormadePago,
    CuentaSAP = @CuentaSAP,
    CodFPago = @CodFPago,
    NCorteZ = @NCorteZ,
    NomCaja = @NomCaja,
    Usuario = @Usuario,
    EnviadoASAP = @EnviadoASAP,
    TipoCobro = @TipoCobro,
    NTransaccion = @NTransaccion,
    CodigoBanco = @CodigoBanco,
    NombreBanco = @NombreBanco,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Orden = @Orden,
    IdFPagoSAP = @IdFPagoSAP,
    TarjetaCredito = @TarjetaCredito,
    PorcISLR = @PorcISLR,
    MontoISLR = @MontoISLR,
    PorcITF = @PorcITF,
    MontoITF = @MontoITF,
    Tasa = @Tasa,
    MontoUSD = @MontoUSD,
    BancotransferenciaUSD = @BancotransferenciaUSD,
    NTransaccionUSD = @NTransaccionUSD,
    ComentarioUSD = @ComentarioUSD,
    MontoCambio = @MontoCambio,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    Sucursal = @Sucursal,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    IDpagoOM = @IDpagoOM,
    TipoCobroIGTF = @TipoCobroIGTF,
    FormadePagoIGTF = @FormadePagoIGTF,
    CuentaSAPIGTF = @CuentaSAPIGTF,
    CodFPagoIGTF = @CodFPagoIGTF,
    NumFactFiscal = @NumFactFiscal,
    CodigoCuentaBancaria = @CodigoCuentaBancaria,
    CodigoTarjeta = @CodigoTarjeta,
    CodigoBancoFPago = @CodigoBancoFPago,
    CodigoCajaERP = @CodigoCajaERP,
    FormaPagoERP = @FormaPagoERP
WHERE NroCobro = @NroCobro AND NroLinea = @NroLinea AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_COBROSLINE_CONSOLIDADO (NroCobro, NroLinea, Fecha, NFactura, Monto, FormadePago, CuentaSAP, CodFPago, NCorteZ, CodCaja, NomCaja, Usuario, EnviadoASAP, TipoCobro, NTransaccion, CodigoBanco, NombreBanco, CodApertura, CodigoVendedorPOS, Orden, IdFPagoSAP, TarjetaCredito, PorcISLR, MontoISLR, PorcITF, MontoITF, Tasa, MontoUSD, BancotransferenciaUSD, NTransaccionUSD, ComentarioUSD, MontoCambio, CorteX, NCorteX, IDSucursal, Sucursal, TasaUSD, TasaEUR, TasaCOP, IDpagoOM, TipoCobroIGTF, FormadePagoIGTF, CuentaSAPIGTF, CodFPagoIGTF, NumFactFiscal, CodigoCuentaBancaria, CodigoTarjeta, CodigoBancoFPago, CodigoCajaERP, FormaPagoERP)
SELECT @NroCobro, @NroLinea, @Fecha, @NFactura, @Monto, @FormadePago, @CuentaSAP, @CodFPago, @NCorteZ, @CodCaja, @NomCaja, @Usuario, @EnviadoASAP, @TipoCobro, @NTransaccion, @CodigoBanco, @NombreBanco, @CodApertura, @CodigoVendedorPOS, @Orden, @IdFPagoSAP, @TarjetaCredito, @PorcISLR, @MontoISLR, @PorcITF, @MontoITF, @Tasa, @MontoUSD, @BancotransferenciaUSD, @NTransaccionUSD, @ComentarioUSD, @MontoCambio, @CorteX, @NCorteX, @IDSucursal, @Sucursal, @TasaUSD, @TasaEUR, @TasaCOP, @IDpagoOM, @TipoCobroIGTF, @FormadePagoIGTF, @CuentaSAPIGTF, @CodFPagoIGTF, @NumFactFiscal, @CodigoCuentaBancaria, @CodigoTarjeta, @CodigoBancoFPago, @CodigoCajaERP, @FormaPagoERP
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COBROSLINE_CONSOLIDADO WHERE NroCobro = @NroCobro AND NroLinea = @NroLinea AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITO_Consolidado AS
SELECT * FROM NORVALOR_NCREDITOHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaNota, CodCaja, NumNota
GO
