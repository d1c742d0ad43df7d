CREATE PROCEDURE sp_APERTURACAJA_InsertOrUpdateAperturaCajaEgresos @Codigo NVARCHAR(250), @TipoCaja NVARCHAR(250), @Fecha NVARCHAR(250), @MontoApertura DECIMAL(18,4), @SaldoAnterior DECIMAL(18,4), @TotalApertura DECIMAL(18,4), @Estatus BIT, @CodigoTipoCaja NVARCHAR(250), @Fecha_Creacion DATETIME, @Fecha_Modificacion DATETIME, @Usuario NVARCHAR(250), @SaldoTotal DECIMAL(18,4), @Debitos DECIMAL(18,4), @Estatus1 BIT, @Transferencia DECIMAL(18,4), @Transferido DECIMAL(18,4) AS
UPDATE NORVALOR_APERTURACAJA_EGRESO SET TipoCaja = @TipoCaja, Fecha = @Fecha, MontoApertura = @MontoApertura, SaldoAnterior = @SaldoAnterior, TotalApertura = @TotalApertura, Estatus = @Estatus, CodigoTipoCaja = @CodigoTipoCaja, Fecha_Creacion = @Fecha_Creacion, Fecha_Modificacion = @Fecha_Modificacion, Usuario = @Usuario, SaldoTotal = @SaldoTotal, Debitos = @Debitos, Estatus1 = @Estatus1, Transferencia = @Transferencia, Transferido = @Transferido
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_APERTURACAJA_EGRESO (Codigo, TipoCaja, Fecha, MontoApertura, SaldoAnterior, TotalApertura, Estatus, CodigoTipoCaja, Fecha_Creacion, Fecha_Modificacion, Usuario, SaldoTotal, Debitos, Estatus1, Transferencia, Transferido)
SELECT @Codigo, @TipoCaja, @Fecha, @MontoApertura, @SaldoAnterior, @TotalApertura, @Estatus, @CodigoTipoCaja, @Fecha_Creacion, @Fecha_Modificacion, @Usuario, @SaldoTotal, @Debitos, @Estatus1, @Transferencia, @Transferido
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_APERTURACAJA_EGRESO WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_TIPOEGRESO_SelectAll AS
SELECT CodTipoEgreso, TipoEgreso FROM NORVALOR_TIPOEGRESO ORDER BY CodTipoEgreso
GO
CREATE PROCEDURE NORVALOR_MOVIMIENTOSBOVEDA_CORRELATIVO AS
SELECT MAX(NroTransaccion) AS NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOS_BOVEDA_SelectAll @NroTransaccion NVARCHAR(250), @FechaTransaccion DATETIME AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = CAST(@FechaTransaccion AS DATE);
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDALINE WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = CAST(@FechaTransaccion AS DATE) ORDER BY NroLinea
GO
CREATE PROCEDURE sp_Buscar_MovimientosBovedaHDR AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR ORDER BY NroTransaccion
GO
CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAHDR @NroTransaccion NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250), @Anulado NVARCHAR(250), @NReferencia NVARCHAR(250), @HoraEmision TIME, @FechaAnulacion DATETIME AS
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAHDR (NroTransaccion, TipoTransaccion, Motivo, FechaTransaccion, Monto, RIF, NomReceptor, Direccion, Telefono, Comentario, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, usuario, AprobadoPor, CodCtaSAP, TasaUSD, TasaEUR, TasaCOP, CodTenedorV, NomTenedorV, Anulado, NReferencia, HoraEmision, FechaAnulacion)
SELECT @NroTransaccion, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @usuario, @AprobadoPor, @CodCtaSAP, @TasaUSD, @TasaEUR, @TasaCOP, @CodTenedorV, @NomTenedorV, @Anulado, @NReferencia, @HoraEmision, @FechaAnulacion
GO
CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDALINE @NroTransaccion NVARCHAR(250), @NroLinea INT, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @FechaTransaccion DATE, @CodSucursalDestino NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250) AS
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDALINE (NroTransaccion, NroLinea, Monto, TipoMoneda, FechaTransaccion, CodSucursalDestino, SucursalDestino, CodSucursalOrigen, SucursalOrigen, CodCtaSAP, TasaUSD, TasaEUR, TasaCOP, CodTipoMoneda)
SELECT @NroTransaccion, @NroLinea, @Monto, @TipoMoneda, @FechaTransaccion, @CodSucursalDestino, @SucursalDestino, @CodSucursalOrigen, @SucursalOrigen, @CodCtaSAP, @TasaUSD, @TasaEUR, @TasaCOP, @CodTipoMoneda
GO
CREATE PROCEDURE NORVALOR_MOVIMIENTOS_BOVEDAHDR_Update_TransaccionAnulada @NReferencia NVARCHAR(250), @NroTransaccion NVARCHAR(250), @FechaTransaccion DATE, @FechaAnulacion DATETIME AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAHDR SET Anulado = '1', NReferencia = @NReferencia, FechaAnulacion = @FechaAnulacion
WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = @FechaTransaccion
GO
CREATE PROCEDURE NORVALOR_TIPOINGRESO_SelectAll AS
SELECT CodTipoIngreso, TipoIngreso FROM NORVALOR_TIPOINGRESO ORDER BY CodTipoIngreso
GO
CREATE PROCEDURE NORVALOR_MOVIMIENTOSBOVEDA_INGRESOS_CORRELATIVO AS
SELECT MAX(NroTransaccion) AS NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOS_BOVEDA_INGRESOS_SelectAll @NroTransaccion NVARCHAR(250), @FechaTransaccion DATETIME AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = CAST(@FechaTransaccion AS DATE);
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = CAST(@FechaTransaccion AS DATE) ORDER BY NroLinea
GO
CREATE PROCEDURE sp_Buscar_MovimientosBovedaHDR_Ingresos AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR ORDER BY NroTransaccion
GO
