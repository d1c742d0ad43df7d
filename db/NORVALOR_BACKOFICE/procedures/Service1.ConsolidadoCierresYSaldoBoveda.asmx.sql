CREATE PROCEDURE sp_NORVALOR_CIERRE_Insert_Consolidado @NroCierre NVARCHAR(250), @FechaCierre DATE, @Facturas NVARCHAR(250), @Notas NVARCHAR(250), @Efectivo DECIMAL(18,4), @Cheque DECIMAL(18,4), @Debito DECIMAL(18,4), @Credito DECIMAL(18,4), @TALim DECIMAL(18,4), @TiAlim DECIMAL(18,4), @Transferencia DECIMAL(18,4), @NC DECIMAL(18,4), @Egresos DECIMAL(18,4), @Retenciones DECIMAL(18,4), @Total DECIMAL(18,4), @Efectivo1 DECIMAL(18,4), @Cheque1 DECIMAL(18,4), @Debito1 DECIMAL(18,4), @Credito1 DECIMAL(18,4), @TALim1 DECIMAL(18,4), @TiAlim1 DECIMAL(18,4), @Transferencia1 DECIMAL(18,4), @NC1 DECIMAL(18,4), @Egresos1 DECIMAL(18,4), @Retenciones1 DECIMAL(18,4), @Total1 DECIMAL(18,4), @Efectivo2 DECIMAL(18,4), @Cheque2 DECIMAL(18,4), @Debito2 DECIMAL(18,4), @Credito2 DECIMAL(18,4), @TALim2 DECIMAL(18,4), @TiAlim2 DECIMAL(18,4), @Transferencia2 DECIMAL(18,4), @NC2 DECIMAL(18,4), @Egresos2 DECIMAL(18,4), @Retenciones2 DECIMAL(18,4), @Total2 DECIMAL(18,4), @TotalCierre DECIMAL(18,4), @Comentario NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @NcorteZ NVARCHAR(250), @CodVendedorPOS NVARCHAR(250), @TotalPagoNotaCredito DECIMAL(18,4), @TotalPagoNotaCredito1 DECIMAL(18,4), @TotalPagoNotaCredito2 DECIMAL(18,4), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_CIERRE_CONSOLIDADO SET
    FechaCierre = @FechaCierre,
    Facturas = @Facturas,
    Notas = @Notas,
    Efectivo = @Efectivo,
    Cheque = @Cheque,
    Debito = @Debito,
    Credito = @Credito,
    TALim = @TALim,
    TiAlim = @TiAlim,
    Transferencia = @Transferencia,
    NC = @NC,
    Egresos = @Egresos,
    Retenciones = @Retenciones,
    Total = @Total,
    Efectivo1 = @Efectivo1,
    Cheque1 = @Cheque1,
    Debito1 = @Debito1,
    Credito1 = @Credito1,
    TALim1 = @TALim1,
    TiAlim1 = @TiAlim1,
    Transferencia1 = @Transferencia1,
    NC1 = @NC1,
    Egresos1 = @Egresos1,
    Retenciones1 = @Retenciones1,
    Total1 = @Total1,
    Efectivo2 = @Efectivo2,
    Cheque2 = @Cheque2,
    Debito2 = @Debito2,
    Credito2 = @Credito2,
    TALim2 = @TALim2,
    TiAlim2 = @TiAlim2,
    Transferencia2 = @Transferencia2,
    NC2 = @NC2,
    Egresos2 = @Egresos2,
    Retenciones2 = @Retenciones2,
    Total2 = @Total2,
    TotalCierre = @TotalCierre,
    Comentario = @Comentario,
    NcorteZ = @NcorteZ,
    CodVendedorPOS = @CodVendedorPOS,
    TotalPagoNotaCredito = @TotalPagoNotaCredito,
    TotalPagoNotaCredito1 = @TotalPagoNotaCredito1,
    TotalPagoNotaCredito2 = @TotalPagoNotaCredito2,
    Sucursal = @Sucursal
WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_CIERRE_CONSOLIDADO (NroCierre, FechaCierre, Facturas, Notas, Efectivo, Cheque, Debito, Credito, TALim, TiAlim, Transferencia, NC, Egresos, Retenciones, Total, Efectivo1, Cheque1, Debito1, Credito1, TALim1, TiAlim1, Transferencia1, NC1, Egresos1, Retenciones1, Total1, Efectivo2, Cheque2, Debito2, Credito2, TALim2, TiAlim2, Transferencia2, NC2, Egresos2, Retenciones2, Total2, TotalCierre, Comentario, CodCaja, CodApertura, NcorteZ, CodVendedorPOS, TotalPagoNotaCredito, TotalPagoNotaCredito1, TotalPagoNotaCredito2, IDSucursal, Sucursal)
SELECT @NroCierre, @FechaCierre, @Facturas, @Notas, @Efectivo, @Cheque, @Debito, @Credito, @TALim, @TiAlim, @Transferencia, @NC, @Egresos, @Retenciones, @Total, @Efectivo1, @Cheque1, @Debito1, @Credito1, @TALim1, @TiAlim1, @Transferencia1, @NC1, @Egresos1, @Retenciones1, @Total1, @Efectivo2, @Cheque2, @Debito2, @Credito2, @TALim2, @TiAlim2, @Transferencia2, @NC2, @Egresos2, @Retenciones2, @Total2, @TotalCierre, @Comentario, @CodCaja, @CodApertura, @NcorteZ, @CodVendedorPOS, @TotalPagoNotaCredito, @TotalPagoNotaCredito1, @TotalPagoNotaCredito2, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CIERRE_CONSOLIDADO WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_SALDODISPONIBLE_SelectConsolidado @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250) AS
SELECT * FROM NORVALOR_SALDODISPONIBLE WHERE CodigoTipoCaja = @CodigoTipoCaja AND TipoCaja = @TipoCaja AND CodigoMoneda = @CodigoMoneda AND TipoMoneda = @TipoMoneda
GO
CREATE PROCEDURE sp_NORVALOR_Update_Saldo_Boveda_Consolidado @CodigoTipoCaja NVARCHAR(250), @TipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250), @TipoMoneda NVARCHAR(250), @MontoApertura DECIMAL(18,4), @SaldoDisponible DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @usuario NVARCHAR(250), @EviadoASAP BIT, @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_SALDODISPONIBLE_CONSOLIDADO SET
    TipoCaja = @TipoCaja,
    TipoMoneda = @TipoMoneda,
    MontoApertura = @MontoApertura,
    SaldoDisponible = @SaldoDisponible,
    FechaCreacion = @FechaCreacion,
    FechaModificacion = @FechaModificacion,
    usuario = @usuario,
    EnviadoASAP = @EviadoASAP,
    Sucursal = @Sucursal
WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_SALDODISPONIBLE_CONSOLIDADO (CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, MontoApertura, SaldoDisponible, FechaCreacion, FechaModificacion, usuario, EnviadoASAP, IDSucursal, Sucursal)
SELECT @CodigoTipoCaja, @TipoCaja, @CodigoMoneda, @TipoMoneda, @MontoApertura, @SaldoDisponible, @FechaCreacion, @FechaModificacion, @usuario, @EviadoASAP, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SALDODISPONIBLE_CONSOLIDADO WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_UpdateSaldoDispEnviadoASAPConsolidado @CodigoTipoCaja NVARCHAR(250), @CodigoMoneda NVARCHAR(250) AS
UPDATE NORVALOR_SALDODISPONIBLE SET EnviadoConsolidado = 1 WHERE CodigoTipoCaja = @CodigoTipoCaja AND CodigoMoneda = @CodigoMoneda
GO
CREATE PROCEDURE sp_NORVALOR_VALESHDR_Consolidado AS
SELECT * FROM NORVALOR_VALESHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaTransaccion, NroVale
GO
CREATE PROCEDURE sp_NORVALOR_VALES_SelectRowConsolidado @NroVale NVARCHAR(250), @CodTransaccion INT, @EnviadoASAP BIT AS
SELECT *, @CodTransaccion AS CodTransaccion FROM NORVALOR_VALESHDR WHERE NroVale = @NroVale AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP;
SELECT * FROM NORVALOR_VALESLINE WHERE NroVale = @NroVale AND CodTransaccion = @CodTransaccion AND EXISTS (SELECT 1 FROM NORVALOR_VALESHDR
    WHERE NroVale = @NroVale AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP) ORDER BY NroLinea
GO
