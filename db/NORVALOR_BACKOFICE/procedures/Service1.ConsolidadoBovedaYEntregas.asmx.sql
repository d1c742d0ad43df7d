CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO @NroTransaccion NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @Usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO SET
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
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO (NroTransaccion, TipoTransaccion, Motivo, FechaTransaccion, Monto, RIF, NomReceptor, Direccion, Telefono, Comentario, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, Usuario, AprobadoPor, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, CodTenedorV, NomTenedorV, IDSucursal, Sucursal)
SELECT @NroTransaccion, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @Usuario, @AprobadoPor, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @CodTenedorV, @NomTenedorV, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO @NroTransaccion NVARCHAR(250), @NroLinea INT, @FechaTransaccion DATETIME, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @SucursalOrigen NVARCHAR(250), @CodSucursalOrigen NVARCHAR(250), @SucursalDestino NVARCHAR(250), @CodSucursalDestino NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO SET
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
INSERT INTO NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO (NroTransaccion, NroLinea, FechaTransaccion, Monto, TipoMoneda, SucursalOrigen, CodSucursalOrigen, SucursalDestino, CodSucursalDestino, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, CodTipoMoneda, IDSucursal, Sucursal)
SELECT @NroTransaccion, @NroLinea, @FechaTransaccion, @Monto, @TipoMoneda, @SucursalOrigen, @CodSucursalOrigen, @SucursalDestino, @CodSucursalDestino, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @CodTipoMoneda, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND NroLinea = @NroLinea AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAINGRESOSHDR_Existe_Consolidado @NroTransaccion NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE PORTAL_EGRESO_ALL AS
SELECT * FROM NORVALOR_ARQUEOCAJA_EGRESOS ORDER BY CodApertura, CodCaja, CodEgreso
GO
CREATE PROCEDURE sp_NORVALOR_InsertOrUpdate_ArqueoCajaEgreso @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @CodEgreso INT, @CodTipoEgreso NVARCHAR(250), @TipoEgreso NVARCHAR(250), @Monto DECIMAL(18,4), @Id_Usuario NVARCHAR(250), @NombreUsuario NVARCHAR(250), @Comentario NVARCHAR(250), @CorteX BIT, @NCorteX NVARCHAR(250), @TipoMoneda NVARCHAR(250), @CodCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @telefono NVARCHAR(250), @Direccion NVARCHAR(250), @Autorizado BIT, @CuentaSAP NVARCHAR(250), @origenEgreso NVARCHAR(250), @EnviadoASAP BIT, @Autoriza NVARCHAR(250), @FechaEgreso DATE, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4) AS
UPDATE NORVALOR_ARQUEOCAJA_EGRESOS SET
    CodigoVendedorPOS = @CodigoVendedorPOS,
    Orden = @Orden,
    CodTipoEgreso = @CodTipoEgreso,
    TipoEgreso = @TipoEgreso,
    Monto = @Monto,
    Id_Usuario = @Id_Usuario,
    NombreUsuario = @NombreUsuario,
    Comentario = @Comentario,
    CorteX = @CorteX,
    NCorteX = @NCorteX,
    TipoMoneda = @TipoMoneda,
    CodCliente = @CodCliente,
    NomCliente = @NomCliente,
    telefono = @telefono,
    Direccion = @Direccion,
    Autorizado = @Autorizado,
    CuentaSAP = @CuentaSAP,
    origenEgreso = @origenEgreso,
    EnviadoASAP = @EnviadoASAP,
    Autoriza = @Autoriza,
    FechaEgreso = @FechaEgreso,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR
WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso;
INSERT INTO NORVALOR_ARQUEOCAJA_EGRESOS (CodApertura, CodCaja, CodigoVendedorPOS, Orden, CodEgreso, CodTipoEgreso, TipoEgreso, Monto, Id_Usuario, NombreUsuario, Comentario, CorteX, NCorteX, TipoMoneda, CodCliente, NomCliente, telefono, Direccion, Autorizado, CuentaSAP, origenEgreso, EnviadoASAP, Autoriza, FechaEgreso, TasaUSD, TasaEUR)
SELECT @CodApertura, @CodCaja, @CodigoVendedorPOS, @Orden, @CodEgreso, @CodTipoEgreso, @TipoEgreso, @Monto, @Id_Usuario, @NombreUsuario, @Comentario, @CorteX, @NCorteX, @TipoMoneda, @CodCliente, @NomCliente, @telefono, @Direccion, @Autorizado, @CuentaSAP, @origenEgreso, @EnviadoASAP, @Autoriza, @FechaEgreso, @TasaUSD, @TasaEUR
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja AND CodEgreso = @CodEgreso)
GO
CREATE PROCEDURE NORVALOR_UpdateEgresoCajaEnviadoASAPConsolidado @CodEgreso INT, @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_ARQUEOCAJA_EGRESOS SET EnviadoConsolidado = 1 WHERE CodEgreso = @CodEgreso AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_Transaccional_EntregaHDR_SelectAllConsolidado AS
SELECT *, Documento AS NrodocumentoSap FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY Fecha, Documento
GO
CREATE PROCEDURE sp_NORVALOR_Transaccional_Entrega_ByCodigoConsolidado @Documento NVARCHAR(250) AS
SELECT *, Documento AS NrodocumentoSap FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR WHERE Documento = @Documento;
SELECT *, Documento AS NrodocumentoSap FROM NORVALOR_TRANSACCIONAL_ENTREGALINE WHERE Documento = @Documento ORDER BY NumLineas;
SELECT *, Documento AS NrodocumentoSap FROM NORVALOR_TRANSACCIONAL_ENTREGA_SERIAL WHERE Documento = @Documento ORDER BY CodArticulo, Serial
GO
CREATE PROCEDURE sp_NORVALOR_GetEntregaConsolidado @Documento NVARCHAR(250) AS
SELECT NrodocumentoSap FROM NORVALOR_TRANSACCIONAL_ENTREGAHDR_CONS WHERE NrodocumentoSap = @Documento
GO
CREATE PROCEDURE NORVALOR_UpdateEntregaEnviadoASAPConsolidado @Documento NVARCHAR(250) AS
UPDATE NORVALOR_TRANSACCIONAL_ENTREGAHDR SET EnviadoConsolidado = 1 WHERE Documento = @Documento
GO
