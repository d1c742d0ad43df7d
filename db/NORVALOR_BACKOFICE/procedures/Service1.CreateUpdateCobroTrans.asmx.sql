CREATE PROCEDURE NORVALOR_INSERTAR_DENOMINACIONUS @NCobro NVARCHAR(50), @NFactura NVARCHAR(50), @Fecha DATE, @Denominacion INT,
    @Serial NVARCHAR(50), @CodCaja NVARCHAR(50), @Comentario NVARCHAR(250), @MontoPago DECIMAL(18,4), @TipoMoneda NVARCHAR(50),
    @TipoTransaccion NVARCHAR(50), @CodApertura NVARCHAR(50), @NumLinea INT, @NumFactFiscal NVARCHAR(50) AS
INSERT INTO NORVALOR_DENOMINACIONUS (NCobro, NFactura, Fecha, Denominacion, Serial, CodCaja, Comentario, MontoPago, TipoMoneda,
    TipoTransaccion, CodApertura, NumLinea, NumFactFiscal)
VALUES (@NCobro, @NFactura, @Fecha, @Denominacion, @Serial, @CodCaja, @Comentario, @MontoPago, @TipoMoneda,
    @TipoTransaccion, @CodApertura, @NumLinea, @NumFactFiscal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COBROSHDR @NroCobro NVARCHAR(50), @Fecha DATE, @Rif NVARCHAR(50), @CodCliente NVARCHAR(50),
    @Cliente NVARCHAR(100), @MontoCobro DECIMAL(18,4), @NFactura NVARCHAR(50), @NCorteZ NVARCHAR(50), @CodCaja NVARCHAR(50),
    @NomCaja NVARCHAR(100), @EnviadoASAP BIT, @CodApertura NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @Orden INT, @Contado BIT,
    @NumCobroConsPOS INT, @Error NVARCHAR(250), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50), @Hora TIME,
    @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @NumFactFiscal NVARCHAR(50) AS
INSERT INTO NORVALOR_COBROSHDR (NroCobro, Fecha, Rif, CodCliente, Cliente, MontoCobro, NFactura, NCorteZ, CodCaja, NomCaja,
    EnviadoASAP, CodApertura, CodigoVendedorPOS, Orden, Contado, NumCobroConsPOS, Error, FechaCreacion, FechaModificacion, Usuario,
    Hora, TasaUSD, TasaEUR, TasaCOP, NumFactFiscal)
VALUES (@NroCobro, @Fecha, @Rif, @CodCliente, @Cliente, @MontoCobro, @NFactura, @NCorteZ, @CodCaja, @NomCaja,
    @EnviadoASAP, @CodApertura, @CodigoVendedorPOS, @Orden, @Contado, @NumCobroConsPOS, @Error, @FechaCreacion, @FechaModificacion,
    @Usuario, @Hora, @TasaUSD, @TasaEUR, @TasaCOP, @NumFactFiscal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_COBROSLINE @NroCobro NVARCHAR(50), @NroLinea INT, @Fecha DATE, @NFactura NVARCHAR(50),
    @Monto DECIMAL(18,4), @FormadePago NVARCHAR(100), @CuentaSAP NVARCHAR(50), @CodFPago NVARCHAR(50), @NCorteZ NVARCHAR(50),
    @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @EnviadoASAP BIT, @TipoCobro NVARCHAR(50), @NTransaccion NVARCHAR(50),
    @CodigoBanco NVARCHAR(50), @NombreBanco NVARCHAR(100), @CodApertura NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @Orden INT,
    @Usuario NVARCHAR(50), @IdFPagoSAP NVARCHAR(50), @TarjetaCredito NVARCHAR(50), @PorcISLR NVARCHAR(50), @MontoISLR DECIMAL(18,4),
    @PorcITF NVARCHAR(50), @MontoITF DECIMAL(18,4), @Tasa DECIMAL(18,4), @MontoUSD DECIMAL(18,4),
    @BancotransferenciaUSD NVARCHAR(100), @NTransaccionUSD NVARCHAR(50), @ComentarioUSD NVARCHAR(250), @MontoCambio DECIMAL(18,4),
    @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @TipoCobroIGTF NVARCHAR(50),
    @FormadePagoIGTF NVARCHAR(100), @CuentaSAPIGTF NVARCHAR(50), @CodFPagoIGTF NVARCHAR(50), @NumFactFiscal NVARCHAR(50),
    @CodigoCuentaBancaria NVARCHAR(50), @CodigoTarjeta NVARCHAR(50), @CodigoBancoFPago NVARCHAR(50), @CodigoCajaERP NVARCHAR(50),
    @FormaPagoERP NVARCHAR(50) AS
INSERT INTO NORVALOR_COBROSLINE (NroCobro, NroLinea, Fecha, NFactura, Monto, FormadePago, CuentaSAP, CodFPago, NCorteZ, CodCaja,
    NomCaja, EnviadoASAP, TipoCobro, NTransaccion, CodigoBanco, NombreBanco, CodApertura, CodigoVendedorPOS, Orden, Usuario,
    IdFPagoSAP, TarjetaCredito, PorcISLR, MontoISLR, PorcITF, MontoITF, Tasa, MontoUSD, BancotransferenciaUSD, NTransaccionUSD,
    ComentarioUSD, MontoCambio, TasaUSD, TasaEUR, TasaCOP, TipoCobroIGTF, FormadePagoIGTF, CuentaSAPIGTF, CodFPagoIGTF,
    NumFactFiscal, CodigoCuentaBancaria, CodigoTarjeta, CodigoBancoFPago, CodigoCajaERP, FormaPagoERP)
VALUES (@NroCobro, @NroLinea, @Fecha, @NFactura, @Monto, @FormadePago, @CuentaSAP, @CodFPago, @NCorteZ, @CodCaja,
    @NomCaja, @EnviadoASAP, @TipoCobro, @NTransaccion, @CodigoBanco, @NombreBanco, @CodApertura, @CodigoVendedorPOS, @Orden, @Usuario,
    @IdFPagoSAP, @TarjetaCredito, @PorcISLR, @MontoISLR, @PorcITF, @MontoITF, @Tasa, @MontoUSD, @BancotransferenciaUSD,
    @NTransaccionUSD, @ComentarioUSD, @MontoCambio, @TasaUSD, @TasaEUR, @TasaCOP, @TipoCobroIGTF, @FormadePagoIGTF, @CuentaSAPIGTF,
    @CodFPagoIGTF, @NumFactFiscal, @CodigoCuentaBancaria, @CodigoTarjeta, @CodigoBancoFPago, @CodigoCajaERP, @FormaPagoERP)
GO
