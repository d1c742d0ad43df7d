CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_Existe_StandAlone @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT CodApertura FROM NORVALOR_APERTURACAJA WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_InsertOrUpdate_StandAlone @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @NomCaja NVARCHAR(250), @Departamento NVARCHAR(250), @MontoApertura DECIMAL(18,4), @FechaApertura DATE, @CodigoVendedor NVARCHAR(250), @NombreVendedor NVARCHAR(250), @NCierre NVARCHAR(250), @Comentario NVARCHAR(250), @TotalEfectivo DECIMAL(18,4), @TotalCheque DECIMAL(18,4), @TotalTDebito DECIMAL(18,4), @TotalTCredito DECIMAL(18,4), @TotalTAlimentacion DECIMAL(18,4), @TotalNCredito DECIMAL(18,4), @TotalVales DECIMAL(18,4), @TotalRetiros DECIMAL(18,4), @TotalEfectivoContabilizado DECIMAL(18,4), @TotalTrans DECIMAL(18,4), @UsuarioConectado BIT, @Cerrado BIT, @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(250), @TotalPagoNotaCredito DECIMAL(18,4), @TotalDolares DECIMAL(18,4), @TotalTransferenciaUSD DECIMAL(18,4), @TotalTarjetaUSD DECIMAL(18,4), @TotalEuros DECIMAL(18,4), @TotalTransferenciaEuros DECIMAL(18,4), @TotalTarjetaEuros DECIMAL(18,4), @TotalPesos DECIMAL(18,4), @TotalTransferenciaPesos DECIMAL(18,4), @TotalTarjetaPesos DECIMAL(18,4), @VueltoEfectivoUSD DECIMAL(18,4), @VueltoEfectivoEUR DECIMAL(18,4), @VueltoEfectivoCOP DECIMAL(18,4), @PaseaBoveda DECIMAL(18,4), @TotalMerchant DECIMAL(18,4), @TotalMegaSoft DECIMAL(18,4), @TotalPagoMovil DECIMAL(18,4) AS
UPDATE NORVALOR_APERTURACAJA SET
    NomCaja = @NomCaja,
    Departamento = @Departamento,
    MontoApertura = @MontoApertura,
    FechaApertura = @FechaApertura,
    CodigoVendedor = @CodigoVendedor,
    NombreVendedor = @NombreVendedor,
    NCierre = @NCierre,
    Comentario = @Comentario,
    TotalEfectivo = @TotalEfectivo,
    TotalCheque = @TotalCheque,
    TotalTDebito = @TotalTDebito,
    TotalTCredito = @TotalTCredito,
    TotalTAlimentacion = @TotalTAlimentacion,
    TotalNCredito = @TotalNCredito,
    TotalVales = @TotalVales,
    TotalRetiros = @TotalRetiros,
    TotalEfectivoContabilizado = @TotalEfectivoContabilizado,
    TotalTrans = @TotalTrans,
    UsuarioConectado = @UsuarioConectado,
    Cerrado = @Cerrado,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Usuario = @Usuario,
    TotalPagoNotaCredito = @TotalPagoNotaCredito,
    TotalDolares = @TotalDolares,
    TotalTransferenciaUSD = @TotalTransferenciaUSD,
    TotalTarjetaUSD = @TotalTarjetaUSD,
    TotalEuros = @TotalEuros,
    TotalTransferenciaEuros = @TotalTransferenciaEuros,
    TotalTarjetaEuros = @TotalTarjetaEuros,
    TotalPesos = @TotalPesos,
    TotalTransferenciaPesos = @TotalTransferenciaPesos,
    TotalTarjetaPesos = @TotalTarjetaPesos,
    VueltoEfectivoUSD = @VueltoEfectivoUSD,
    VueltoEfectivoEUR = @VueltoEfectivoEUR,
    VueltoEfectivoCOP = @VueltoEfectivoCOP,
    PaseaBoveda = @PaseaBoveda,
    TotalMerchant = @TotalMerchant,
    TotalMegaSoft = @TotalMegaSoft,
    TotalPagoMovil = @TotalPagoMovil
WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja;
INSERT INTO NORVALOR_APERTURACAJA (CodApertura, CodCaja, NomCaja, Departamento, MontoApertura, FechaApertura, CodigoVendedor, NombreVendedor, NCierre, Comentario, TotalEfectivo, TotalCheque, TotalTDebito, TotalTCredito, TotalTAlimentacion, TotalNCredito, TotalVales, TotalRetiros, TotalEfectivoContabilizado, TotalTrans, UsuarioConectado, Cerrado, FechaCreacion, FechaModificacion, Usuario, TotalPagoNotaCredito, TotalDolares, TotalTransferenciaUSD, TotalTarjetaUSD, TotalEuros, TotalTransferenciaEuros, TotalTarjetaEuros, TotalPesos, TotalTransferenciaPesos, TotalTarjetaPesos, VueltoEfectivoUSD, VueltoEfectivoEUR, VueltoEfectivoCOP, PaseaBoveda, TotalMerchant, TotalMegaSoft, TotalPagoMovil)
SELECT @CodApertura, @CodCaja, @NomCaja, @Departamento, @MontoApertura, @FechaApertura, @CodigoVendedor, @NombreVendedor, @NCierre, @Comentario, @TotalEfectivo, @TotalCheque, @TotalTDebito, @TotalTCredito, @TotalTAlimentacion, @TotalNCredito, @TotalVales, @TotalRetiros, @TotalEfectivoContabilizado, @TotalTrans, @UsuarioConectado, @Cerrado, @FechaCreacion, @FechaModificacion, @Usuario, @TotalPagoNotaCredito, @TotalDolares, @TotalTransferenciaUSD, @TotalTarjetaUSD, @TotalEuros, @TotalTransferenciaEuros, @TotalTarjetaEuros, @TotalPesos, @TotalTransferenciaPesos, @TotalTarjetaPesos, @VueltoEfectivoUSD, @VueltoEfectivoEUR, @VueltoEfectivoCOP, @PaseaBoveda, @TotalMerchant, @TotalMegaSoft, @TotalPagoMovil
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja)
GO
CREATE PROCEDURE NORVALOR_UpdateAperturaCajaEnviadoStandAlone @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_APERTURACAJA SET EnviadoStandAlone = 1 WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_SelectRow_StandAlone AS
SELECT * FROM NORVALOR_ARQUEOCAJA WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY CodApertura, Orden
GO
CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_Existe_StandAlone @CodApertura NVARCHAR(250) AS
SELECT CodApertura FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_InsertOrUpdate_StandAlone @CodApertura NVARCHAR(250), @CodigoVendedorSAP NVARCHAR(250), @NombreVendedorSAP NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250), @Orden NVARCHAR(250), @Arqueo BIT, @FechaHoraArqueo DATETIME, @MontoApertura DECIMAL(18,4), @TotalEfectivo DECIMAL(18,4), @TotalCheque DECIMAL(18,4), @TotalTDebito DECIMAL(18,4), @TotalTCredito DECIMAL(18,4), @TotalTAlimentacion DECIMAL(18,4), @TotalNCredito DECIMAL(18,4), @TotalVales DECIMAL(18,4), @TotalRetiros DECIMAL(18,4), @TotalEfectivoContabilizado DECIMAL(18,4), @TotalTrans DECIMAL(18,4), @Comentario NVARCHAR(250), @UsuarioConectado BIT, @Contabilizado BIT, @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(250), @TotalPagoNotaCredito DECIMAL(18,4), @TotalDolares DECIMAL(18,4), @TotalTransferenciaUSD DECIMAL(18,4), @TotalTarjetaUSD DECIMAL(18,4), @TotalEuros DECIMAL(18,4), @TotalTransferenciaEuros DECIMAL(18,4), @TotalTarjetaEuros DECIMAL(18,4), @TotalPesos DECIMAL(18,4), @TotalTransferenciaPesos DECIMAL(18,4), @TotalTarjetaPesos DECIMAL(18,4), @TotalPagoMovil DECIMAL(18,4), @TotalMegaSoft DECIMAL(18,4), @TotalMerchant DECIMAL(18,4) AS
UPDATE NORVALOR_ARQUEOCAJA SET
    CodigoVendedorSAP = @CodigoVendedorSAP,
    NombreVendedorSAP = @NombreVendedorSAP,
    CodigoVendedorPOS = @CodigoVendedorPOS,
    NombreVendedorPOS = @NombreVendedorPOS,
    Arqueo = @Arqueo,
    FechaHoraArqueo = @FechaHoraArqueo,
    MontoApertura = @MontoApertura,
    TotalEfectivo = @TotalEfectivo,
    TotalCheque = @TotalCheque,
    TotalTDebito = @TotalTDebito,
    TotalTCredito = @TotalTCredito,
    TotalTAlimentacion = @TotalTAlimentacion,
    TotalNCredito = @TotalNCredito,
    TotalVales = @TotalVales,
    TotalRetiros = @TotalRetiros,
    TotalEfectivoContabilizado = @TotalEfectivoContabilizado,
    TotalTrans = @TotalTrans,
    Comentario = @Comentario,
    UsuarioConectado = @UsuarioConectado,
    Contabilizado = @Contabilizado,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    Usuario = @Usuario,
    TotalPagoNotaCredito = @TotalPagoNotaCredito,
    TotalDolares = @TotalDolares,
    TotalTransferenciaUSD = @TotalTransferenciaUSD,
    TotalTarjetaUSD = @TotalTarjetaUSD,
    TotalEuros = @TotalEuros,
    TotalTransferenciaEuros = @TotalTransferenciaEuros,
    TotalTarjetaEuros = @TotalTarjetaEuros,
    TotalPesos = @TotalPesos,
    TotalTransferenciaPesos = @TotalTransferenciaPesos,
    TotalTarjetaPesos = @TotalTarjetaPesos,
    TotalPagoMovil = @TotalPagoMovil,
    TotalMegaSoft = @TotalMegaSoft,
    TotalMerchant = @TotalMerchant
WHERE CodApertura = @CodApertura AND Orden = @Orden;
INSERT INTO NORVALOR_ARQUEOCAJA (CodApertura, CodigoVendedorSAP, NombreVendedorSAP, CodigoVendedorPOS, NombreVendedorPOS, Orden, Arqueo, FechaHoraArqueo, MontoApertura, TotalEfectivo, TotalCheque, TotalTDebito, TotalTCredito, TotalTAlimentacion, TotalNCredito, TotalVales, TotalRetiros, TotalEfectivoContabilizado, TotalTrans, Comentario, UsuarioConectado, Contabilizado, FechaCreacion, FechaModificacion, Usuario, TotalPagoNotaCredito, TotalDolares, TotalTransferenciaUSD, TotalTarjetaUSD, TotalEuros, TotalTransferenciaEuros, TotalTarjetaEuros, TotalPesos, TotalTransferenciaPesos, TotalTarjetaPesos, TotalPagoMovil, TotalMegaSoft, TotalMerchant)
SELECT @CodApertura, @CodigoVendedorSAP, @NombreVendedorSAP, @CodigoVendedorPOS, @NombreVendedorPOS, @Orden, @Arqueo, @FechaHoraArqueo, @MontoApertura, @TotalEfectivo, @TotalCheque, @TotalTDebito, @TotalTCredito, @TotalTAlimentacion, @TotalNCredito, @TotalVales, @TotalRetiros, @TotalEfectivoContabilizado, @TotalTrans, @Comentario, @UsuarioConectado, @Contabilizado, @FechaCreacion, @FechaModificacion, @Usuario, @TotalPagoNotaCredito, @TotalDolares, @TotalTransferenciaUSD, @TotalTarjetaUSD, @TotalEuros, @TotalTransferenciaEuros, @TotalTarjetaEuros, @TotalPesos, @TotalTransferenciaPesos, @TotalTarjetaPesos, @TotalPagoMovil, @TotalMegaSoft, @TotalMerchant
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND Orden = @Orden)
GO
CREATE PROCEDURE NORVALOR_UpdateARQUEOCAJA_EnviadoStandAlone @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_ARQUEOCAJA SET EnviadoStandAlone = 1 WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_ARQUEOCAJA_EGRESOS_SelectRow_StandAlone AS
SELECT * FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE ISNULL(EnviadoStandAlone, 0) = 0 ORDER BY CodApertura, CodCaja, CodEgreso
GO
