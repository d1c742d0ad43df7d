CREATE PROCEDURE NORVALOR_INSERTAR_COBROSHDR_STANDALONE @NroCobro NVARCHAR(250), @Fecha DATE, @Rif NVARCHAR(250), @CodCliente NVARCHAR(250), @Cliente NVARCHAR(250), @MontoCobro DECIMAL(18,4), @NFactura NVARCHAR(250), @NCorteZ NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @EnviadoASAP BIT, @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @Contado BIT, @NumCobroConsPOS INT, @Error NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @Hora TIME, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_COBROSHDR SET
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
    Hora = @Hora,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    NumFactFiscal = @NumFactFiscal
WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
INSERT INTO NORVALOR_COBROSHDR (NroCobro, Fecha, Rif, CodCliente, Cliente, MontoCobro, NFactura, NCorteZ, CodCaja, NomCaja, EnviadoASAP, CodApertura, CodigoVendedorPOS, Orden, Contado, NumCobroConsPOS, Error, FechaCreacion, FechaModificacion, Usuario, Hora, TasaUSD, TasaEUR, TasaCOP, NumFactFiscal)
SELECT @NroCobro, @Fecha, @Rif, @CodCliente, @Cliente, @MontoCobro, @NFactura, @NCorteZ, @CodCaja, @NomCaja, @EnviadoASAP, @CodApertura, @CodigoVendedorPOS, @Orden, @Contado, @NumCobroConsPOS, @Error, @FechaCreacion, @FechaModificacion, @Usuario, @Hora, @TasaUSD, @TasaEUR, @TasaCOP, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COBROSLINE_STANDALONE @NroCobro NVARCHAR(250), @NroLinea INT, @Fecha DATE, @NFactura NVARCHAR(250), @Monto DECIMAL(18,4), @FormadePago NVARCHAR(250), @CuentaSAP NVARCHAR(250), @CodFPago NVARCHAR(250), @NCorteZ NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Usuario NVARCHAR(250), @EnviadoASAP BIT, @TipoCobro NVARCHAR(250), @NTransaccion NVARCHAR(250), @CodigoBanco NVARCHAR(250), @NombreBanco NVARCHAR(250), @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @IdFPagoSAP NVARCHAR(250), @TarjetaCredito NVARCHAR(250), @PorcISLR NVARCHAR(250), @MontoISLR DECIMAL(18,4), @PorcITF NVARCHAR(250), @MontoITF DECIMAL(18,4), @Tasa DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @BancotransferenciaUSD NVARCHAR(250), @NTransaccionUSD NVARCHAR(250), @ComentarioUSD NVARCHAR(250), @MontoCambio DECIMAL(18,4), @CorteX BIT, @NCorteX NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @IDpagoOM NVARCHAR(250), @TipoCobroIGTF NVARCHAR(250), @FormadePagoIGTF NVARCHAR(250), @CuentaSAPIGTF NVARCHAR(250), @CodFPagoIGTF NVARCHAR(250), @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_COBROSLINE SET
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
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    IDpagoOM = @IDpagoOM,
    TipoCobroIGTF = @TipoCobroIGTF,
    FormadePagoIGTF = @FormadePagoIGTF,
    CuentaSAPIGTF = @CuentaSAPIGTF,
    CodFPagoIGTF = @CodFPagoIGTF,
    NumFactFiscal = @NumFactFiscal
WHERE NroCobro = @NroCobro AND NroLinea = @NroLinea AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
INSERT INTO NORVALOR_COBROSLINE (NroCobro, NroLinea, Fecha, NFactura, Monto, FormadePago, CuentaSAP, CodFPago, NCorteZ, CodCaja, NomCaja, Usuario, EnviadoASAP, TipoCobro, NTransaccion, CodigoBanco, NombreBanco, CodApertura, CodigoVendedorPOS, Orden, IdFPagoSAP, TarjetaCredito, PorcISLR, MontoISLR, PorcITF, MontoITF, Tasa, MontoUSD, BancotransferenciaUSD, NTransaccionUSD, ComentarioUSD, MontoCambio, CorteX, NCorteX, TasaUSD, TasaEUR, TasaCOP, IDpagoOM, TipoCobroIGTF, FormadePagoIGTF, CuentaSAPIGTF, CodFPagoIGTF, NumFactFiscal)
SELECT @NroCobro, @NroLinea, @Fecha, @NFactura, @Monto, @FormadePago, @CuentaSAP, @CodFPago, @NCorteZ, @CodCaja, @NomCaja, @Usuario, @EnviadoASAP, @TipoCobro, @NTransaccion, @CodigoBanco, @NombreBanco, @CodApertura, @CodigoVendedorPOS, @Orden, @IdFPagoSAP, @TarjetaCredito, @PorcISLR, @MontoISLR, @PorcITF, @MontoITF, @Tasa, @MontoUSD, @BancotransferenciaUSD, @NTransaccionUSD, @ComentarioUSD, @MontoCambio, @CorteX, @NCorteX, @TasaUSD, @TasaEUR, @TasaCOP, @IDpagoOM, @TipoCobroIGTF, @FormadePagoIGTF, @CuentaSAPIGTF, @CodFPagoIGTF, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro AND NroLinea = @NroLinea AND CodCaja = @CodCaja AND CodApertura = @CodApertura)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_DENOMINACIONUSD_STANDALONE @NCobro NVARCHAR(250), @NFactura NVARCHAR(250), @Fecha DATE, @Denominacion INT, @Serial NVARCHAR(250), @CodCaja NVARCHAR(250), @Comentario NVARCHAR(250), @MontoPago DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @CodApertura NVARCHAR(250), @NumLinea INT, @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_DENOMINACIONUS SET
    NFactura = @NFactura,
    Fecha = @Fecha,
    Denominacion = @Denominacion,
    Serial = @Serial,
    Comentario = @Comentario,
    MontoPago = @MontoPago,
    TipoMoneda = @TipoMoneda,
    TipoTransaccion = @TipoTransaccion,
    NumFactFiscal = @NumFactFiscal
WHERE NCobro = @NCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumLinea = @NumLinea;
INSERT INTO NORVALOR_DENOMINACIONUS (NCobro, NFactura, Fecha, Denominacion, Serial, CodCaja, Comentario, MontoPago, TipoMoneda, TipoTransaccion, CodApertura, NumLinea, NumFactFiscal)
SELECT @NCobro, @NFactura, @Fecha, @Denominacion, @Serial, @CodCaja, @Comentario, @MontoPago, @TipoMoneda, @TipoTransaccion, @CodApertura, @NumLinea, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DENOMINACIONUS WHERE NCobro = @NCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumLinea = @NumLinea)
GO
CREATE PROCEDURE NORVALOR_Insert_VueltosOM_StandAlone @NumFactura NVARCHAR(250), @FechaFactura DATE, @CodCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @NCobro NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @MontoVuelto DECIMAL(18,4), @Tasa DECIMAL(18,4), @TotalUsd DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @TipoCobro NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250), @CorteX BIT, @NCorteX NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NumLinea INT, @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_VUELTOSOM SET
    NumFactura = @NumFactura,
    FechaFactura = @FechaFactura,
    CodCliente = @CodCliente,
    NomCliente = @NomCliente,
    NomCaja = @NomCaja,
    MontoVuelto = @MontoVuelto,
    Tasa = @Tasa,
    TotalUsd = @TotalUsd,
    TipoMoneda = @TipoMoneda,
    TipoCobro = @TipoCobro,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    NombreVendedorPOS = @NombreVendedorPOS,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    NumFactFiscal = @NumFactFiscal
WHERE NCobro = @NCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumLinea = @NumLinea;
INSERT INTO NORVALOR_VUELTOSOM (NumFactura, FechaFactura, CodCliente, NomCliente, NCobro, CodCaja, NomCaja, CodApertura, MontoVuelto, Tasa, TotalUsd, TipoMoneda, TipoCobro, CodigoVendedorPOS, NombreVendedorPOS, CorteX, NCorteX, TasaUSD, TasaEUR, TasaCOP, NumLinea, NumFactFiscal)
SELECT @NumFactura, @FechaFactura, @CodCliente, @NomCliente, @NCobro, @CodCaja, @NomCaja, @CodApertura, @MontoVuelto, @Tasa, @TotalUsd, @TipoMoneda, @TipoCobro, @CodigoVendedorPOS, @NombreVendedorPOS, @CorteX, @NCorteX, @TasaUSD, @TasaEUR, @TasaCOP, @NumLinea, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_VUELTOSOM WHERE NCobro = @NCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND NumLinea = @NumLinea)
GO
