CREATE PROCEDURE sp_NORVALOR_RECIBOCOBROHDR_StandAlone AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY Fecha, CodCaja, NroRecibo
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBRO_SelectRowStandAlone @NroRecibo NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NFactura
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBROHDR_Existe_StandAlone @NroRecibo NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT NroRecibo FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdateReciboCobroEnviadoStandAlone @NroRecibo NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_RECIBOCOBROHDR SET EnviadoStandAlone = 1 WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROHDR_STANDALONE @NroRecibo NVARCHAR(250), @CodCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4), @TotalDeudaUSD DECIMAL(18,4), @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE, @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @EnviadoASAP BIT, @CodApertura NVARCHAR(250), @NomVendedorPOS NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Anulado BIT, @TasaUsd DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Hora TIME AS
UPDATE NORVALOR_RECIBOCOBROHDR SET
    CodCliente = @CodCliente,
    NomCliente = @NomCliente,
    TotalDeuda = @TotalDeuda,
    TotalAbonado = @TotalAbonado,
    MontoSinAplicar = @MontoSinAplicar,
    TotalDeudaUSD = @TotalDeudaUSD,
    TotalAbonadoUSD = @TotalAbonadoUSD,
    MontoSinAplicarUSD = @MontoSinAplicarUSD,
    Fecha = @Fecha,
    NomCaja = @NomCaja,
    EnviadoASAP = @EnviadoASAP,
    NomVendedorPOS = @NomVendedorPOS,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Anulado = @Anulado,
    TasaUsd = @TasaUsd,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Hora = @Hora
WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
INSERT INTO NORVALOR_RECIBOCOBROHDR (NroRecibo, CodCliente, NomCliente, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, EnviadoASAP, CodApertura, NomVendedorPOS, CodigoVendedorPOS, Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora)
SELECT @NroRecibo, @CodCliente, @NomCliente, @TotalDeuda, @TotalAbonado, @MontoSinAplicar, @TotalDeudaUSD, @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @EnviadoASAP, @CodApertura, @NomVendedorPOS, @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROLINE_STANDALONE @NroRecibo NVARCHAR(250), @NFactura NVARCHAR(250), @NroCobro NVARCHAR(250), @RefFactCredito NVARCHAR(250), @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4), @TotalDeudaUSD DECIMAL(18,4), @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE, @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @FechaFactura DATE, @CodCajaFactura NVARCHAR(250), @CodAperturaFactura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Anulado BIT, @TasaUsd DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Hora TIME, @NumFactFiscal NVARCHAR(250) AS
UPDATE NORVALOR_RECIBOCOBROLINE SET
    RefFactCredito = @RefFactCredito,
    TotalDeuda = @TotalDeuda,
    TotalAbonado = @TotalAbonado,
    MontoSinAplicar = @MontoSinAplicar,
    TotalDeudaUSD = @TotalDeudaUSD,
    TotalAbonadoUSD = @TotalAbonadoUSD,
    MontoSinAplicarUSD = @MontoSinAplicarUSD,
    Fecha = @Fecha,
    NomCaja = @NomCaja,
    FechaFactura = @FechaFactura,
    CodCajaFactura = @CodCajaFactura,
    CodAperturaFactura = @CodAperturaFactura,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Anulado = @Anulado,
    TasaUsd = @TasaUsd,
    TasaEUR = @TasaEUR,
    TasaCOP = @TasaCOP,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Hora = @Hora,
    NumFactFiscal = @NumFactFiscal
WHERE NroRecibo = @NroRecibo AND NFactura = @NFactura AND NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
INSERT INTO NORVALOR_RECIBOCOBROLINE (NroRecibo, NFactura, NroCobro, RefFactCredito, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, CodApertura, FechaFactura, CodCajaFactura, CodAperturaFactura, CodigoVendedorPOS, Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora, NumFactFiscal)
SELECT @NroRecibo, @NFactura, @NroCobro, @RefFactCredito, @TotalDeuda, @TotalAbonado, @MontoSinAplicar, @TotalDeudaUSD, @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @CodApertura, @FechaFactura, @CodCajaFactura, @CodAperturaFactura, @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora, @NumFactFiscal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NroRecibo AND NFactura = @NFactura AND NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_StandAlone AS
SELECT * FROM NORVALOR_BOVEDAHDR WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY Fecha, CodCaja, NroPase
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDA_SelectRowStandAlone @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_BOVEDAHDR WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_BOVEDALINE WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_Existe_StandAlone @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT NroPase FROM NORVALOR_BOVEDAHDR WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_UpdatePaseBovedaEnviadoStandAlone @NroPase NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_BOVEDAHDR SET EnviadoStandAlone = 1 WHERE NroPase = @NroPase AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
