CREATE PROCEDURE sp_NORVALOR_RECIBOCOBROHDR_Consolidado AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY Fecha, CodCaja, NroRecibo
GO
CREATE PROCEDURE sp_NORVALOR_RECIBOCOBRO_SelectRowConsolidado @NroRecibo NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_RECIBOCOBROHDR WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_RECIBOCOBROLINE WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NFactura
GO
CREATE PROCEDURE NORVALOR_UpdateReciboCobroEnviadoConsolidado @NroRecibo NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_RECIBOCOBROHDR SET EnviadoConsolidado = 1 WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROHDR_CONSOLIDADO @NroRecibo NVARCHAR(250), @CodCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4), @TotalDeudaUSD DECIMAL(18,4), @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE, @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @EnviadoASAP BIT, @CodApertura NVARCHAR(250), @NomVendedorPOS NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Anulado BIT, @TasaUsd DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Hora TIME, @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_RECIBOCOBROHDR_CONSOLIDADO SET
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
    Hora = @Hora,
    Sucursal = @Sucursal
WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_RECIBOCOBROHDR_CONSOLIDADO (NroRecibo, CodCliente, NomCliente, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, EnviadoASAP, CodApertura, NomVendedorPOS, CodigoVendedorPOS, Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora, IDSucursal, Sucursal)
SELECT @NroRecibo, @CodCliente, @NomCliente, @TotalDeuda, @TotalAbonado, @MontoSinAplicar, @TotalDeudaUSD, @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @EnviadoASAP, @CodApertura, @NomVendedorPOS, @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RECIBOCOBROHDR_CONSOLIDADO WHERE NroRecibo = @NroRecibo AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RECIBOCOBROLINE_CONSOLIDADO @NroRecibo NVARCHAR(250), @NFactura NVARCHAR(250), @NroCobro NVARCHAR(250), @RefFactCredito NVARCHAR(250), @TotalDeuda DECIMAL(18,4), @TotalAbonado DECIMAL(18,4), @MontoSinAplicar DECIMAL(18,4), @TotalDeudaUSD DECIMAL(18,4), @TotalAbonadoUSD DECIMAL(18,4), @MontoSinAplicarUSD DECIMAL(18,4), @Fecha DATE, @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @FechaFactura DATE, @CodCajaFactura NVARCHAR(250), @CodAperturaFactura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Anulado BIT, @TasaUsd DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Hora TIME, @NumFactFiscal NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_RECIBOCOBROLINE_CONSOLIDADO SET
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
    NumFactFiscal = @NumFactFiscal,
    Sucursal = @Sucursal
WHERE NroRecibo = @NroRecibo AND NFactura = @NFactura AND NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_RECIBOCOBROLINE_CONSOLIDADO (NroRecibo, NFactura, NroCobro, RefFactCredito, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD, Fecha, CodCaja, NomCaja, CodApertura, FechaFactura, CodCajaFactura, CodAperturaFactura, CodigoVendedorPOS, Anulado, TasaUsd, TasaEUR, TasaCOP, FechaCreacion, FechaModificacion, Hora, NumFactFiscal, IDSucursal, Sucursal)
SELECT @NroRecibo, @NFactura, @NroCobro, @RefFactCredito, @TotalDeuda, @TotalAbonado, @MontoSinAplicar, @TotalDeudaUSD, @TotalAbonadoUSD, @MontoSinAplicarUSD, @Fecha, @CodCaja, @NomCaja, @CodApertura, @FechaFactura, @CodCajaFactura, @CodAperturaFactura, @CodigoVendedorPOS, @Anulado, @TasaUsd, @TasaEUR, @TasaCOP, @FechaCreacion, @FechaModificacion, @Hora, @NumFactFiscal, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_RECIBOCOBROLINE_CONSOLIDADO WHERE NroRecibo = @NroRecibo AND NFactura = @NFactura AND NroCobro = @NroCobro AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_REINTEGROHDR_Consolidado AS
SELECT * FROM NORVALOR_REINTEGROHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY Fecha, CodCaja, NroReInt
GO
CREATE PROCEDURE sp_NORVALOR_REINTEGRO_SelectRowConsolidado @NroDoc NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_REINTEGROHDR WHERE NroReInt = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_REINTEGROLINE WHERE NroReInt = @NroDoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_UpdateReintegroEnviadoConsolidado @NroReInt NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_REINTEGROHDR SET EnviadoConsolidado = 1 WHERE NroReInt = @NroReInt AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
