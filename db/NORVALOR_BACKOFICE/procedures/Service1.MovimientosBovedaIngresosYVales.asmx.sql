CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSHDR @NroTransaccion NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250), @Anulado NVARCHAR(250), @NReferencia NVARCHAR(250), @HoraEmision TIME, @FechaAnulacion DATETIME AS
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR (NroTransaccion, TipoTransaccion, Motivo, FechaTransaccion, Monto, RIF, NomReceptor, Direccion, Telefono, Comentario, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, usuario, AprobadoPor, CodCtaSAP, TasaUSD, TasaEUR, TasaCOP, CodTenedorV, NomTenedorV, Anulado, NReferencia, HoraEmision, FechaAnulacion)
SELECT @NroTransaccion, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @usuario, @AprobadoPor, @CodCtaSAP, @TasaUSD, @TasaEUR, @TasaCOP, @CodTenedorV, @NomTenedorV, @Anulado, @NReferencia, @HoraEmision, @FechaAnulacion
GO
CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSLINE @NroTransaccion NVARCHAR(250), @NroLinea INT, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @FechaTransaccion DATE, @CodSucursalDestino NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @TasaCOP DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250) AS
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE (NroTransaccion, NroLinea, Monto, TipoMoneda, FechaTransaccion, CodSucursalDestino, SucursalDestino, CodSucursalOrigen, SucursalOrigen, CodCtaSAP, TasaUSD, TasaEUR, TasaCOP, CodTipoMoneda)
SELECT @NroTransaccion, @NroLinea, @Monto, @TipoMoneda, @FechaTransaccion, @CodSucursalDestino, @SucursalDestino, @CodSucursalOrigen, @SucursalOrigen, @CodCtaSAP, @TasaUSD, @TasaEUR, @TasaCOP, @CodTipoMoneda
GO
CREATE PROCEDURE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_Update_TransaccionAnulada @NReferencia NVARCHAR(250), @NroTransaccion NVARCHAR(250), @FechaTransaccion DATE, @FechaAnulacion DATETIME AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR SET Anulado = '1', NReferencia = @NReferencia, FechaAnulacion = @FechaAnulacion
WHERE NroTransaccion = @NroTransaccion AND FechaTransaccion = @FechaTransaccion
GO
CREATE PROCEDURE sp_NORVALOR_VALES_SelectAll AS
SELECT * FROM NORVALOR_VALESHDR ORDER BY NroVale
GO
CREATE PROCEDURE sp_NORVALOR_VALESLINE_SelectRow @NroVale NVARCHAR(250) AS
SELECT * FROM NORVALOR_VALESLINE WHERE NroVale = @NroVale ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_VALESHDR_SelectRow @NroVale NVARCHAR(250) AS
SELECT * FROM NORVALOR_VALESHDR WHERE NroVale = @NroVale
GO
CREATE PROCEDURE sp_VALES_SelectAll @NroVale INT, @FechaTransaccion DATE AS
SELECT * FROM NORVALOR_VALESHDR WHERE CAST(NroVale AS INT) = @NroVale AND FechaTransaccion = @FechaTransaccion;
SELECT * FROM NORVALOR_VALESLINE WHERE CAST(NroVale AS INT) = @NroVale AND FechaTransaccion = @FechaTransaccion ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_VALES_CORRELATIVO AS
SELECT MAX(NroVale) AS NroVale FROM NORVALOR_VALESHDR
GO
