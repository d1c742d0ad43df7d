CREATE PROCEDURE sp_NORVALOR_CIERRE_SelectRow @NroCierre NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_CIERRE WHERE NroCierre = @NroCierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_SAPRETENCIONES_SelectAll AS
SELECT * FROM NORVALOR_SAPRETENCIONES ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaRetencionNew @NumFactura NVARCHAR(50), @Comprobante NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50), @FechaCompRet DATE, @FechaRegistroComp DATE AS
UPDATE NORVALOR_FACTURAHDR SET Comprobante = @Comprobante, FechaCompRet = @FechaCompRet, FechaRegistroComp = @FechaRegistroComp
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCliente @CodCliente NVARCHAR(50), @RifCliente NVARCHAR(50), @NomCliente NVARCHAR(100),
    @Telefono NVARCHAR(50), @Telefono1 NVARCHAR(50), @Correo NVARCHAR(100), @Estatus BIT, @Direccion NVARCHAR(250),
    @Error NVARCHAR(250), @CreadoModificado BIT, @Agente NVARCHAR(50), @CodigoRet NVARCHAR(50), @NombreRetencion NVARCHAR(100),
    @Tasa DECIMAL(18,4), @correoe NVARCHAR(100), @face NVARCHAR(100), @twiter NVARCHAR(100), @instag NVARCHAR(100),
    @ListaPrecio NVARCHAR(50), @LimiteCredito DECIMAL(18,4), @DiasCredito INT AS
UPDATE NORVALOR_CLIENTE SET RifCliente = @RifCliente, NomCliente = @NomCliente, Telefono = @Telefono, Telefono1 = @Telefono1,
    Correo = @Correo, Estatus = @Estatus, Direccion = @Direccion, Error = @Error, CreadoModificado = @CreadoModificado,
    Agente = @Agente, CodigoRet = @CodigoRet, NombreRetencion = @NombreRetencion, Tasa = @Tasa, correoe = @correoe, face = @face,
    twiter = @twiter, instag = @instag, ListaPrecio = @ListaPrecio, LimiteCredito = @LimiteCredito, DiasCredito = @DiasCredito,
    FechaUltimaTrans = GETDATE()
WHERE CodCliente = @CodCliente;
INSERT INTO NORVALOR_CLIENTE (CodCliente, RifCliente, NomCliente, Telefono, Telefono1, Correo, Estatus, Direccion, Error,
    CreadoModificado, Agente, CodigoRet, NombreRetencion, Tasa, correoe, face, twiter, instag, ListaPrecio, LimiteCredito,
    DiasCredito, FechaUltimaTrans)
SELECT @CodCliente, @RifCliente, @NomCliente, @Telefono, @Telefono1, @Correo, @Estatus, @Direccion, @Error,
    @CreadoModificado, @Agente, @CodigoRet, @NombreRetencion, @Tasa, @correoe, @face, @twiter, @instag, @ListaPrecio,
    @LimiteCredito, @DiasCredito, GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CLIENTE WHERE CodCliente = @CodCliente)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateCliente_BackOffice @CodCliente NVARCHAR(50), @RifCliente NVARCHAR(50),
    @NomCliente NVARCHAR(100), @Telefono NVARCHAR(50), @Telefono1 NVARCHAR(50), @Correo NVARCHAR(100), @Estatus BIT,
    @Direccion NVARCHAR(250), @Error NVARCHAR(250), @CreadoModificado BIT, @Agente NVARCHAR(50), @CodigoRet NVARCHAR(50),
    @NombreRetencion NVARCHAR(100), @Tasa DECIMAL(18,4), @correoe NVARCHAR(100), @face NVARCHAR(100), @twiter NVARCHAR(100),
    @instag NVARCHAR(100), @ListaPrecio NVARCHAR(50), @LimiteCredito DECIMAL(18,4), @DiasCredito INT, @VentasACredito BIT,
    @Bloqueado BIT, @Fidelizacion BIT, @PtosAcumulados DECIMAL(18,4), @PtosCambiados DECIMAL(18,4),
    @SaldoAcumulado DECIMAL(18,4) AS
UPDATE NORVALOR_CLIENTE SET RifCliente = @RifCliente, NomCliente = @NomCliente, Telefono = @Telefono, Telefono1 = @Telefono1,
    Correo = @Correo, Estatus = @Estatus, Direccion = @Direccion, Error = @Error, CreadoModificado = @CreadoModificado,
    Agente = @Agente, CodigoRet = @CodigoRet, NombreRetencion = @NombreRetencion, Tasa = @Tasa, correoe = @correoe, face = @face,
    twiter = @twiter, instag = @instag, ListaPrecio = @ListaPrecio, LimiteCredito = @LimiteCredito, DiasCredito = @DiasCredito,
    VentasACredito = @VentasACredito, Bloqueado = @Bloqueado, Fidelizacion = @Fidelizacion, PtosAcumulados = @PtosAcumulados,
    PtosCambiados = @PtosCambiados, SaldoAcumulado = @SaldoAcumulado, FechaUltimaTrans = GETDATE()
WHERE CodCliente = @CodCliente;
INSERT INTO NORVALOR_CLIENTE (CodCliente, RifCliente, NomCliente, Telefono, Telefono1, Correo, Estatus, Direccion, Error,
    CreadoModificado, Agente, CodigoRet, NombreRetencion, Tasa, correoe, face, twiter, instag, ListaPrecio, LimiteCredito,
    DiasCredito, VentasACredito, Bloqueado, Fidelizacion, PtosAcumulados, PtosCambiados, SaldoAcumulado, FechaUltimaTrans)
SELECT @CodCliente, @RifCliente, @NomCliente, @Telefono, @Telefono1, @Correo, @Estatus, @Direccion, @Error,
    @CreadoModificado, @Agente, @CodigoRet, @NombreRetencion, @Tasa, @correoe, @face, @twiter, @instag, @ListaPrecio,
    @LimiteCredito, @DiasCredito, @VentasACredito, @Bloqueado, @Fidelizacion, @PtosAcumulados, @PtosCambiados, @SaldoAcumulado,
    GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CLIENTE WHERE CodCliente = @CodCliente)
GO
CREATE PROCEDURE NORVALOR_CLIENTE_SelectDatosCreditoByCodCliente @Cedula NVARCHAR(50) AS
SELECT c.CodCliente, c.RifCliente, c.NomCliente, c.VentasACredito, c.Bloqueado, c.LimiteCredito, c.DiasCredito,
    (SELECT ISNULL(SUM(f.MontoSinAplicar), 0) FROM NORVALOR_FACTURAHDR f
     WHERE f.CodCliente = c.CodCliente AND f.FacturaACredito = 1 AND ISNULL(f.Anulado, 0) = 0) AS MontoPendiente
FROM NORVALOR_CLIENTE c WHERE c.CodCliente = @Cedula
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_SelectAll AS
SELECT * FROM NORVALOR_CLIENTE ORDER BY CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_FechaUltTrans @FechaUltimaTrans DATE AS
SELECT * FROM NORVALOR_CLIENTE WHERE FechaUltimaTrans >= @FechaUltimaTrans ORDER BY CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_PROVEEDORES_SelectRow @Rif NVARCHAR(50) AS
SELECT * FROM NORVALOR_PROVEEDOR WHERE Rif = @Rif
GO
CREATE PROCEDURE NORVALOR_UPDATE_PROVEEDOR @Id_Proveedor NVARCHAR(50), @NombreProveedor NVARCHAR(100), @Rif NVARCHAR(50),
    @Telefono NVARCHAR(50), @Correo NVARCHAR(100), @Direccion NVARCHAR(250) AS
UPDATE NORVALOR_PROVEEDOR SET NombreProveedor = @NombreProveedor, Rif = @Rif, Telefono = @Telefono, Correo = @Correo,
    Direccion = @Direccion
WHERE Id_Proveedor = @Id_Proveedor;
INSERT INTO NORVALOR_PROVEEDOR (Id_Proveedor, NombreProveedor, Rif, Telefono, Correo, Direccion)
SELECT @Id_Proveedor, @NombreProveedor, @Rif, @Telefono, @Correo, @Direccion
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PROVEEDOR WHERE Id_Proveedor = @Id_Proveedor)
GO
CREATE PROCEDURE NORVALOR_PROVEEDOR_DeleteRow @Rif NVARCHAR(50) AS
DELETE FROM NORVALOR_PROVEEDOR WHERE Rif = @Rif
GO
CREATE PROCEDURE NORVALOR_PROVEEDOR_All AS
SELECT * FROM NORVALOR_PROVEEDOR ORDER BY NombreProveedor
GO
CREATE PROCEDURE sp_NORVALOR_PROVEEDOR_SelectAll AS
SELECT * FROM NORVALOR_PROVEEDOR ORDER BY Id_Proveedor
GO
CREATE PROCEDURE VENTASGLOBALPORTIENDA @FechaInicio DATE, @FechaFinal DATE AS
SELECT COUNT(*) AS CantidadFacturas, ISNULL(SUM(SubTotal), 0) AS SubTotal, ISNULL(SUM(MontoImpuesto), 0) AS MontoImpuesto,
    ISNULL(SUM(Total), 0) AS Total
FROM NORVALOR_FACTURAHDR
WHERE CAST(FechaFactura AS DATE) BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE VENTAS_GLOBAL_POR_FORMAPAGO @FechaInicio DATE, @FechaFinal DATE AS
SELECT CodFPago, FormadePago, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD FROM NORVALOR_COBROSLINE
WHERE CAST(Fecha AS DATE) BETWEEN @FechaInicio AND @FechaFinal
GROUP BY CodFPago, FormadePago ORDER BY CodFPago
GO
CREATE PROCEDURE VENTAS_GLOBALES_BS_POR_CAJA @FechaInicio DATE, @FechaFinal DATE AS
SELECT CodCaja, COUNT(*) AS CantidadFacturas, SUM(Total) AS Total FROM NORVALOR_FACTURAHDR
WHERE CAST(FechaFactura AS DATE) BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE VENTAS_GLOBALES_USD_POR_CAJA @FechaInicio DATE, @FechaFinal DATE AS
SELECT CodCaja, COUNT(*) AS CantidadFacturas, SUM(CASE WHEN TasaUSD > 0 THEN Total / TasaUSD ELSE 0 END) AS TotalUSD
FROM NORVALOR_FACTURAHDR
WHERE CAST(FechaFactura AS DATE) BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE CANTIDAD_ARTIC_VENDIDOS_GLOBAL @FechaInicio DATE, @FechaFinal DATE AS
SELECT CodArticulo, Descripcion, SUM(Cantidad) AS Cantidad, SUM(TotalLinea) AS Total FROM NORVALOR_FACTURALINE l
WHERE CAST(FechaFactura AS DATE) BETWEEN @FechaInicio AND @FechaFinal AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY CodArticulo, Descripcion ORDER BY CodArticulo
GO
CREATE PROCEDURE UNIDADES_VENDIDAS_POR_GRUPO @FechaInicio DATE, @FechaFinal DATE AS
SELECT a.GrpArticulo AS CodGrpArt, g.Descripcion, SUM(l.Cantidad) AS Cantidad FROM NORVALOR_FACTURALINE l
INNER JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
LEFT JOIN NORVALOR_GRUPOARTICULO g ON g.CodGrpArt = a.GrpArticulo
WHERE CAST(l.FechaFactura AS DATE) BETWEEN @FechaInicio AND @FechaFinal AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY a.GrpArticulo, g.Descripcion ORDER BY a.GrpArticulo
GO
