CREATE PROCEDURE NORVALOR_INSERTAR_VALESHDR @NroVale NVARCHAR(250), @TipoTransaccion NVARCHAR(250), @Motivo NVARCHAR(250), @FechaTransaccion DATE, @Monto DECIMAL(18,4), @MontoUSD DECIMAL(18,4), @RIF NVARCHAR(250), @NomReceptor NVARCHAR(250), @Direccion NVARCHAR(250), @Telefono NVARCHAR(250), @Comentario NVARCHAR(250), @usuario NVARCHAR(250), @AprobadoPor NVARCHAR(250), @CodCtaSAP NVARCHAR(250), @Cerrado BIT, @EnviadoASAP BIT, @NConciliacion NVARCHAR(250), @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTenedorV NVARCHAR(250), @NomTenedorV NVARCHAR(250) AS
INSERT INTO NORVALOR_VALESHDR (NroVale, TipoTransaccion, Motivo, FechaTransaccion, Monto, MontoUSD, RIF, NomReceptor, Direccion, Telefono, Comentario, usuario, AprobadoPor, CodCtaSAP, Cerrado, EnviadoASAP, NConciliacion, TasaUSD, TasaEUR, CodTenedorV, NomTenedorV)
SELECT @NroVale, @TipoTransaccion, @Motivo, @FechaTransaccion, @Monto, @MontoUSD, @RIF, @NomReceptor, @Direccion, @Telefono, @Comentario, @usuario, @AprobadoPor, @CodCtaSAP, @Cerrado, @EnviadoASAP, @NConciliacion, @TasaUSD, @TasaEUR, @CodTenedorV, @NomTenedorV
GO
CREATE PROCEDURE NORVALOR_INSERTAR_VALESLINE @NroVale NVARCHAR(250), @CodTransaccion INT, @NroLinea INT, @Monto DECIMAL(18,4), @TipoMoneda NVARCHAR(250), @FechaTransaccion DATE, @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @CodTipoMoneda NVARCHAR(250), @CodBovedaPrincipal NVARCHAR(250), @NomBovedaPrincipal NVARCHAR(250) AS
INSERT INTO NORVALOR_VALESLINE (NroVale, CodTransaccion, NroLinea, Monto, TipoMoneda, FechaTransaccion, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, CodTipoMoneda, CodBovedaPrincipal, NomBovedaPrincipal)
SELECT @NroVale, @CodTransaccion, @NroLinea, @Monto, @TipoMoneda, @FechaTransaccion, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @CodTipoMoneda, @CodBovedaPrincipal, @NomBovedaPrincipal
GO
CREATE PROCEDURE sp_BusquedaVALESaConciliar_SelectAll AS
SELECT * FROM NORVALOR_VALESHDR WHERE ISNULL(Cerrado, 0) = 0 ORDER BY NroVale
GO
CREATE PROCEDURE sp_VALES_FACTURA_SelectAll @NroVale NVARCHAR(250) AS
SELECT * FROM NORVALOR_VALES_FACTURAS WHERE NroVale = @NroVale ORDER BY NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_VALES_ACONCILIAR_SelectAll AS
SELECT * FROM NORVALOR_VALESHDR
WHERE ISNULL(Cerrado, 0) = 0 AND NroVale IN (SELECT NroVale FROM NORVALOR_VALES_FACTURAS) ORDER BY NroVale
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SERVICIO_Vale_Facturas_SelectAll AS
SELECT CodArticulo, NomArticulo FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_INSERTAR_VALES_FACTURAS @NroVale NVARCHAR(250), @CodTransaccion INT, @NroLinea INT, @Fecha DATE, @CodProveedor NVARCHAR(250), @Proveedor NVARCHAR(250), @NroFactura NVARCHAR(250), @FechaFactura DATE, @Monto DECIMAL(18,4), @CodCtaSAP NVARCHAR(250), @EnviadoASAP BIT, @TasaUSD DECIMAL(18,4), @TasaEUR DECIMAL(18,4), @MontoUsd DECIMAL(18,4), @Estatus BIT, @CodArticulo NVARCHAR(250), @NomArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4), @PrecioUnitario DECIMAL(18,4), @Iva DECIMAL(18,4), @TotalLinea DECIMAL(18,4), @Registrado BIT AS
INSERT INTO NORVALOR_VALES_FACTURAS (NroVale, CodTransaccion, NroLinea, Fecha, CodProveedor, Proveedor, NroFactura, FechaFactura, Monto, CodCtaSAP, EnviadoASAP, TasaUSD, TasaEUR, MontoUsd, Estatus, CodArticulo, NomArticulo, Cantidad, PrecioUnitario, Iva, TotalLinea, Registrado)
SELECT @NroVale, @CodTransaccion, @NroLinea, @Fecha, @CodProveedor, @Proveedor, @NroFactura, @FechaFactura, @Monto, @CodCtaSAP, @EnviadoASAP, @TasaUSD, @TasaEUR, @MontoUsd, @Estatus, @CodArticulo, @NomArticulo, @Cantidad, @PrecioUnitario, @Iva, @TotalLinea, @Registrado
GO
CREATE PROCEDURE sp_Update_status_vale @NroVale NVARCHAR(250), @ComentarioVale NVARCHAR(250), @Cerrado BIT AS
UPDATE NORVALOR_VALESHDR SET Cerrado = @Cerrado, ComentarioVale = @ComentarioVale WHERE NroVale = @NroVale
GO
CREATE PROCEDURE sp_NORVALOR_VALES_FACTURAS_DeleteRow @NroVale NVARCHAR(250) AS
DELETE FROM NORVALOR_VALES_FACTURAS WHERE NroVale = @NroVale
GO
