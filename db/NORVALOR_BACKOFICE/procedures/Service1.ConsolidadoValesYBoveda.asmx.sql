CREATE PROCEDURE NORVALOR_INSERTAR_VALESHDR_CONSOLIDADO @NroVale NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @Cerrado BIT, @NConciliacion NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @ComentarioValeFactura NVARCHAR(250), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_VALESHDR_CONSOLIDADO SET
    TipoTransaccion = @TipoTransaccion,
    Motivo = @Motivo,
    FechaTransaccion = @FechaTransaccion,
    Monto = @Monto,
    MontoUSD = @MontoUSD,
    RIF = @RIF,
    NomReceptor = @NomReceptor,
    Direccion = @Direccion,
    Telefono = @Telefono,
    Comentario = @Comentario,
    usuario = @usuario,
    AprobadoPor = @AprobadoPor,
    CodCtaSAP = @CodCtaSAP,
    EnviadoASAP = @EnviadoASAP,
    Cerrado = @Cerrado,
    NConciliacion = @NConciliacion,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    ComentarioValeFactura = @ComentarioValeFactura,
    CodTenedorV = @CodTenedorV,
    NomTenedorV = @NomTenedorV,
    Sucursal = @Sucursal
WHERE NroVale = @NroVale AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_VALESHDR_CONSOLIDADO (NroVale, TipoTransaccion, Motivo, FechaTransaccion, Monto, MontoUSD, RIF, NomReceptor, Direccion, Telefono, Comentario, usuario, AprobadoPor, CodCtaSAP, EnviadoASAP, Cerrado, NConciliacion, TasaUSD, TasaEUR, ComentarioValeFactura, CodTenedorV, NomTenedorV, IDSucursal, Sucursal)
SELECT @NroVale, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @MontoUSD, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @usuario, @AprobadoPor, @CodCtaSAP, @EnviadoASAP, @Cerrado, @NConciliacion, @TasaUSD, @TasaEUR, @ComentarioValeFactura, @CodTenedorV, @NomTenedorV, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_VALESHDR_CONSOLIDADO WHERE NroVale = @NroVale AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_VALESLINE_CONSOLIDADO @NroVale NVARCHAR(250), @CodTransaccion INT, @NroLinea INT, @FechaTransaccion DATETIME, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NomBovedaPrincipal NVARCHAR(250), @IDSucursal NVARCHAR(250), @Sucursal NVARCHAR(250) AS
UPDATE NORVALOR_VALESLINE_CONSOLIDADO SET
    FechaTransaccion = @FechaTransaccion,
    Monto = @Monto,
    TipoMoneda = @TipoMoneda,
    CodCtaSAP = @CodCtaSAP,
    TasaUSD = @TasaUSD,
    TasaEUR = @TasaEUR,
    CodTipoMoneda = @CodTipoMoneda,
    CodBovedaPrincipal = @CodBovedaPrincipal,
    NomBovedaPrincipal = @NomBovedaPrincipal,
    Sucursal = @Sucursal
WHERE NroVale = @NroVale AND CodTransaccion = @CodTransaccion AND NroLinea = @NroLinea AND IDSucursal = @IDSucursal;
INSERT INTO NORVALOR_VALESLINE_CONSOLIDADO (NroVale, CodTransaccion, NroLinea, FechaTransaccion, Monto, TipoMoneda, CodCtaSAP, TasaUSD, TasaEUR, CodTipoMoneda, CodBovedaPrincipal, NomBovedaPrincipal, IDSucursal, Sucursal)
SELECT @NroVale, @CodTransaccion, @NroLinea, @FechaTransaccion, @Monto, @TipoMoneda, @CodCtaSAP, @TasaUSD, @TasaEUR, @CodTipoMoneda, @CodBovedaPrincipal, @NomBovedaPrincipal, @IDSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_VALESLINE_CONSOLIDADO WHERE NroVale = @NroVale AND CodTransaccion = @CodTransaccion AND NroLinea = @NroLinea AND IDSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_VALESHDR_Existe_Consolidado @NroVale NVARCHAR(250), @CodTransaccion NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT h.NroVale FROM NORVALOR_VALESHDR_CONSOLIDADO h WHERE h.NroVale = @NroVale AND h.IDSucursal = @IDSucursal
    AND EXISTS (SELECT 1 FROM NORVALOR_VALESLINE_CONSOLIDADO l WHERE l.NroVale = h.NroVale AND l.IDSucursal = h.IDSucursal AND l.CodTransaccion = @CodTransaccion)
GO
CREATE PROCEDURE NORVALOR_UpdateValesEnviadoASAPConsolidado @NroVale NVARCHAR(250), @CodTransaccion INT AS
UPDATE NORVALOR_VALESHDR SET EnviadoConsolidado = 1 WHERE NroVale = @NroVale
AND EXISTS (SELECT 1 FROM NORVALOR_VALESLINE WHERE NroVale = @NroVale AND CodTransaccion = @CodTransaccion)
GO
CREATE PROCEDURE sp_NORVALOR_BOVEDAHDR_Consolidado AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaTransaccion, NroTransaccion
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOBOVEDA_SelectConsolidado @NroTransaccion NVARCHAR(250), @EnviadoASAP BIT AS
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE NroTransaccion = @NroTransaccion AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP;
SELECT * FROM NORVALOR_MOVIMIENTOS_BOVEDALINE WHERE NroTransaccion = @NroTransaccion AND EXISTS (SELECT 1 FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR
    WHERE NroTransaccion = @NroTransaccion AND ISNULL(EnviadoConsolidado, 0) = @EnviadoASAP) ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_MOVIMIENTOBOVEDA_Existe_Consolidado @NroTransaccion NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NroTransaccion FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR_CONSOLIDADO WHERE NroTransaccion = @NroTransaccion AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_UpdateMovimientoBovedaEnviadoASAPConsolidado @NroTransaccion NVARCHAR(250) AS
UPDATE NORVALOR_MOVIMIENTOS_BOVEDAHDR SET EnviadoConsolidado = 1 WHERE NroTransaccion = @NroTransaccion
GO
