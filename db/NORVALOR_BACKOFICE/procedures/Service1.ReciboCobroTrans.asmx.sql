CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROHDR @NroRecibo NVARCHAR(50), @CodCliente NVARCHAR(50), @NomCliente NVARCHAR(100),
    @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4), @TotalDeudaUSD DECIMAL(18,4),
    @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE, @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100),
    @EnviadoASAP BIT, @CodApertura NVARCHAR(50), @NomVendedorPOS NVARCHAR(100), @CodigoVendedorPOS NVARCHAR(50), @Anulado BIT,
    @TasaUsd DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE,
    @Hora TIME AS
INSERT INTO NORVALOR_RECIBOCOBROHDR (NroRecibo, CodCliente, NomCliente, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD,
    TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, EnviadoASAP, CodApertura, NomVendedorPOS, CodigoVendedorPOS,
    Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora)
VALUES (@NroRecibo, @CodCliente, @NomCliente, @TotalDeuda, @TotalAbonado, @MontoSinAplicar, @TotalDeudaUSD,
    @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @EnviadoASAP, @CodApertura, @NomVendedorPOS,
    @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROLINE @NroRecibo NVARCHAR(50), @NFactura NVARCHAR(50), @NroCobro NVARCHAR(50),
    @RefFactCredito NVARCHAR(50), @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4),
    @TotalDeudaUSD DECIMAL(18,4), @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE,
    @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @CodApertura NVARCHAR(50), @FechaFactura DATE, @CodCajaFactura NVARCHAR(50),
    @CodAperturaFactura NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @Anulado BIT, @TasaUsd DECIMAL(18,4),
    @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Hora TIME, @EnviadoASAP BIT,
    @NumFactFiscal NVARCHAR(50) AS
INSERT INTO NORVALOR_RECIBOCOBROLINE (NroRecibo, NFactura, NroCobro, RefFactCredito, TotalDeuda, TotalAbonado, MontoSinAplicar,
    TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, CodApertura, FechaFactura, CodCajaFactura,
    CodAperturaFactura, CodigoVendedorPOS, Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora,
    EnviadoASAP, NumFactFiscal)
VALUES (@NroRecibo, @NFactura, @NroCobro, @RefFactCredito, @TotalDeuda, @TotalAbonado, @MontoSinAplicar,
    @TotalDeudaUSD, @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @CodApertura, @FechaFactura, @CodCajaFactura,
    @CodAperturaFactura, @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora,
    @EnviadoASAP, @NumFactFiscal)
GO
CREATE PROCEDURE NORVALOR_POSGetNextReciboCobroXcaja @CodCaja NVARCHAR(50) AS
SELECT MAX(CorrelativoReciboCobro) AS CorrelativoReciboCobro FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_UpdateCorrelativoCajaReciboCobro @CodCaja NVARCHAR(50), @Correlativo NVARCHAR(50) AS
UPDATE NORVALOR_CAJA SET CorrelativoReciboCobro = @Correlativo WHERE CodCaja = @CodCaja;
INSERT INTO NORVALOR_CAJA (CodCaja, CorrelativoReciboCobro)
SELECT @CodCaja, @Correlativo
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CAJA WHERE CodCaja = @CodCaja)
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBROHDR_SelectRowReimpresion @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE CodCliente = @CodCliente ORDER BY Fecha DESC, NroRecibo DESC
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBROLINE_SelectRowDetalleReimpresion @NumRecibo NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NumRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NFactura
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBRO_SelectRowReimpresionByCodigo @NumRecibo NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NumRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NumRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NFactura
GO
CREATE PROCEDURE sp_NORVALOR_VUELTO_SelectRow @NroCobro NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_VUELTOSOM WHERE NCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLinea
GO
CREATE PROCEDURE NORVALOR_Insert_VueltosOM @NumFactura NVARCHAR(50), @FechaFactura DATE, @CodCliente NVARCHAR(50),
    @NomCliente NVARCHAR(100), @NCobro NVARCHAR(50), @CodCaja NVARCHAR(50), @NomCaja NVARCHAR(100), @CodApertura NVARCHAR(50),
    @MontoVuelto DECIMAL(18,4), @Tasa DECIMAL(18,4), @TotalUsd DECIMAL(18,4), @TipoMoneda NVARCHAR(50), @TipoCobro NVARCHAR(50),
    @CodigoVendedorPOS NVARCHAR(50), @NombreVendedorPOS NVARCHAR(100), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4),
    @TasaCOP DECIMAL(18,4), @NumLinea INT, @NumFactFiscal NVARCHAR(50) AS
INSERT INTO NORVALOR_VUELTOSOM (NumFactura, FechaFactura, CodCliente, NomCliente, NCobro, CodCaja, NomCaja, CodApertura,
    MontoVuelto, Tasa, TotalUsd, TipoMoneda, TipoCobro, CodigoVendedorPOS, NombreVendedorPOS, TasaUSD, TasaEUR, TasaCOP, NumLinea,
    NumFactFiscal)
VALUES (@NumFactura, @FechaFactura, @CodCliente, @NomCliente, @NCobro, @CodCaja, @NomCaja, @CodApertura,
    @MontoVuelto, @Tasa, @TotalUsd, @TipoMoneda, @TipoCobro, @CodigoVendedorPOS, @NombreVendedorPOS, @TasaUSD, @TasaEUR, @TasaCOP,
    @NumLinea, @NumFactFiscal)
GO
