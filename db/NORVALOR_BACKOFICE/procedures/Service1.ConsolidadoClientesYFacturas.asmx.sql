CREATE PROCEDURE NORVALOR_UpdateExistenciaConsolidado @CodArticulo NVARCHAR(250), @CodigoAlmacen NVARCHAR(250), @Existencia DECIMAL(18,4), @IDSucursal NVARCHAR(250) AS
UPDATE NORVALOR_EXISTENCIA_CONSOLIDADO SET Existencia = Existencia + @Existencia, FechaModificacion = GETDATE()
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen AND CodigoSucursal = @IDSucursal;
INSERT INTO NORVALOR_EXISTENCIA_CONSOLIDADO (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, CodigoSucursal)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, GETDATE(), GETDATE(), @IDSucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA_CONSOLIDADO
    WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen AND CodigoSucursal = @IDSucursal)
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_SelectPorEnviar_Consolidado AS
SELECT *, correoe AS CorreoElectronico, face AS Facebook, twiter AS Twitter, instag AS Instagram FROM NORVALOR_CLIENTE WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY CodCliente
GO
CREATE PROCEDURE NORVALOR_UpdateClienteEnviadoConsolidado @CodCliente NVARCHAR(250) AS
UPDATE NORVALOR_CLIENTE SET EnviadoConsolidado = 1 WHERE CodCliente = @CodCliente
GO
CREATE PROCEDURE NORVALOR_INSERTAR_CLIENTE_CONSOLIDADO @CodCliente NVARCHAR(250), @RifCliente NVARCHAR(250), @NomCliente NVARCHAR(250), @Telefono NVARCHAR(250), @Telefono1 NVARCHAR(250), @Correo NVARCHAR(250), @Direccion NVARCHAR(250), @Estatus BIT, @FechaUltimaTrans DATE, @Error NVARCHAR(250), @CreadoModificado BIT, @Agente NVARCHAR(250), @CodigoRet NVARCHAR(250), @NombreRetencion NVARCHAR(250), @Tasa DECIMAL(18,4), @CorreoElectronico NVARCHAR(250), @Facebook NVARCHAR(250), @Twitter NVARCHAR(250), @Instagram NVARCHAR(250), @Contribuyente NVARCHAR(250), @SaldoaFavorBs DECIMAL(18,4), @SaldoaFavorUSD DECIMAL(18,4), @FechaCreacionCliente DATETIME, @FechaModificacionCliente DATETIME, @ListaPrecio NVARCHAR(250), @LimiteCredito DECIMAL(18,4), @DiasCredito INT, @VentasACredito BIT AS
UPDATE NORVALOR_CLIENTE_CONSOLIDADO SET
    RifCliente = @RifCliente,
    NomCliente = @NomCliente,
    Telefono = @Telefono,
    Telefono1 = @Telefono1,
    Correo = @Correo,
    Direccion = @Direccion,
    Estatus = @Estatus,
    FechaUltimaTrans = @FechaUltimaTrans,
    Error = @Error,
    CreadoModificado = @CreadoModificado,
    Agente = @Agente,
    CodigoRet = @CodigoRet,
    NombreRetencion = @NombreRetencion,
    Tasa = @Tasa,
    CorreoElectronico = @CorreoElectronico,
    Facebook = @Facebook,
    Twitter = @Twitter,
    Instagram = @Instagram,
    Contribuyente = @Contribuyente,
    SaldoaFavorBs = @SaldoaFavorBs,
    SaldoaFavorUSD = @SaldoaFavorUSD,
    FechaCreacionCliente = @FechaCreacionCliente,
    FechaModificacionCliente = @FechaModificacionCliente,
    ListaPrecio = @ListaPrecio,
    LimiteCredito = @LimiteCredito,
    DiasCredito = @DiasCredito,
    VentasACredito = @VentasACredito
WHERE CodCliente = @CodCliente;
INSERT INTO NORVALOR_CLIENTE_CONSOLIDADO (CodCliente, RifCliente, NomCliente, Telefono, Telefono1, Correo, Direccion, Estatus, FechaUltimaTrans, Error, CreadoModificado, Agente, CodigoRet, NombreRetencion, Tasa, CorreoElectronico, Facebook, Twitter, Instagram, Contribuyente, SaldoaFavorBs, SaldoaFavorUSD, FechaCreacionCliente, FechaModificacionCliente, ListaPrecio, LimiteCredito, DiasCredito, VentasACredito)
SELECT @CodCliente, @RifCliente, @NomCliente, @Telefono, @Telefono1, @Correo, @Direccion, @Estatus, @FechaUltimaTrans, @Error, @CreadoModificado, @Agente, @CodigoRet, @NombreRetencion, @Tasa, @CorreoElectronico, @Facebook, @Twitter, @Instagram, @Contribuyente, @SaldoaFavorBs, @SaldoaFavorUSD, @FechaCreacionCliente, @FechaModificacionCliente, @ListaPrecio, @LimiteCredito, @DiasCredito, @VentasACredito
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CLIENTE_CONSOLIDADO WHERE CodCliente = @CodCliente)
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_Consolidado AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE ISNULL(EnviadoConsolidado, 0) = 0 ORDER BY FechaFactura, CodCaja, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowConsolidado @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowConsolidadoProfit2K8 @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_Existe_Consolidado @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250), @IDSucursal NVARCHAR(250) AS
SELECT NumFactura FROM NORVALOR_FACTURAHDR_CONSOLIDADO WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaEnviadoASAPConsolidado @NumFactura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
UPDATE NORVALOR_FACTURAHDR SET EnviadoConsolidado = 1 WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
