CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO @NroTransaccion NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @Usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO SET
    TipoTransaccion = @TipoTransaccion,
    Motivo = @Motivo,
    FechaTransaccion = @FechaTransaccion,
    Monto = @Monto,
    RIF = @RIF,
    NomReceptor = @NomReceptor,
    Direccion = @Direccion,
    Telefono = @Telefono,
    Comentario = @Comentario,
    SucursalOrigen = @SucursalOrigen,
    CodSucursalOrigen = @CodSucursalOrigen,
    SucursalDestino = @SucursalDestino,
    CodSucursalDestino = @CodSucursalDestino,
    Usuario = @Usuario,
    AprobadoPor = @AprobadoPor,
    CodCtaSAP = @CodCtaSAP,
    EnviadoASAP = @EnviadoASAP,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    CodTenedorV = @CodTenedorV,
    NomTenedorV = @NomTenedorV,
    Sucursal = @Sucursal
WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO (NroTransaccion, TipoTransaccion, Motivo, FechaTransaccion, Monto, RIF, NomReceptor, Direccion, Telefono, Comentario, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, Usuario, AprobadoPor, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, CodTenedorV, NomTenedorV, IDSucursal, Sucursal)
SELECT @NroTransaccion, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @Usuario, @AprobadoPor, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @CodTenedorV, @NomTenedorV, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDALINE_CONSOLIDADO @NroTransaccion NVARCHAR(250), @NroLinea INT, @FechaTransaccion DATETIME, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDALINE_CONSOLIDADO SET
    FechaTransaccion = @FechaTransaccion,
    Monto = @Monto,
    TipoMoneda = @TipoMoneda,
    SucursalOrigen = @SucursalOrigen,
    CodSucursalOrigen = @CodSucursalOrigen,
    SucursalDestino = @SucursalDestino,
    CodSucursalDestino = @CodSucursalDestino,
    CodCtaSAP = @CodCtaSAP,
    EnviadoASAP = @EnviadoASAP,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    CodTipoMoneda = @CodTipoMoneda,
    Sucursal = @Sucursal
WHERE NroTransaccion = @NroTransaccion AND NroLinea = @NroLinea AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDALINE_CONSOLIDADO (NroTransaccion, NroLinea, FechaTransaccion, Monto, TipoMoneda, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, CodTipoMoneda, IDSucursal, Sucursal)
SELECT @NroTransaccion, @NroLinea, @FechaTransaccion, @Monto, @TipoMoneda, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @CodTipoMoneda, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDALINE_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND NroLinea = @NroLinea AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_Existe_Consolidado @NroTransaccion NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_Consolidado AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaTransaccion, NroTransaccion
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOBOVEDA_INGRESOS_SelectConsolidado @NroTransaccion NVARCHAR(250), @EnviadoASAP BIT AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE NroTransaccion = @NroTransaccion AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP;
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE WHERE NroTransaccion = @NroTransaccion AND EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR
    WHERE NroTransaccion = @NroTransaccion AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP) ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOBOVEDA_INGRESOS_Existe_Consolidado @NroTransaccion NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_UpdateMovimientoBovedaIngresosEnviadoASAPConsolidado @NroTransaccion NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR SET EnviadoConsolidado = 1 WHERE NroTransaccion = @NroTransaccion
GO
