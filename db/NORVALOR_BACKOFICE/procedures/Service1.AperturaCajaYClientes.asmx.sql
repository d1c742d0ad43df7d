CREATE PROCEDURE sp_NORVALOR_FACTURALINE_SelectRowEnEsperaEliminar @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectINFORMEENESPERA @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE EnEspera = 1 AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin
ORDER BY CodCaja, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectDETALLE @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT h.NumFactura, h.NumTicketFiscal, h.FechaFactura, h.CodCaja, h.CodCliente, h.NomCliente, l.NumLineas, l.CodArticulo,
    l.Descripcion, l.Cantidad, l.Precio, l.MontoDescuento, l.TotalLinea, l.MontoImpuesto
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.CodCaja = @CodCaja AND h.FechaFactura >= @FechaInicio AND h.FechaFactura <= @FechaFin AND ISNULL(h.EnEspera, 0) = 0
ORDER BY h.NumFactura, l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectDETALLETodas @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT h.NumFactura, h.NumTicketFiscal, h.FechaFactura, h.CodCaja, h.CodCliente, h.NomCliente, l.NumLineas, l.CodArticulo,
    l.Descripcion, l.Cantidad, l.Precio, l.MontoDescuento, l.TotalLinea, l.MontoImpuesto
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura <= @FechaFin AND ISNULL(h.EnEspera, 0) = 0
ORDER BY h.CodCaja, h.NumFactura, l.NumLineas
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_SelectRow @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_VerifyCajaAbierta @CodCaja NVARCHAR(50) AS
SELECT CodApertura, CodCaja, NomCaja, FechaApertura, MontoApertura FROM NORVALOR_APERTURACAJA
WHERE CodCaja = @CodCaja AND ISNULL(Cerrado, 0) = 0
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_VerifyArqueoAbierto @CodApertura NVARCHAR(50) AS
SELECT COUNT(*) AS ArqueosAbiertos FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND ISNULL(Arqueo, 0) = 0
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_VerifyArqueoAbierto_Datos @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND ISNULL(Arqueo, 0) = 0 ORDER BY Orden
GO
CREATE PROCEDURE NORVALOR_POSGetNextClienteNumber AS
SELECT MAX(CodCliente) AS CodCliente FROM NORVALOR_CLIENTE
GO
CREATE PROCEDURE sp_NORVALOR_USUARIOS_SelectAllClose AS
SELECT u.Id_Usuario, u.Nombre FROM NORVALOR_USUARIOS u
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA a WHERE a.CodigoVendedorPOS = u.Id_Usuario AND ISNULL(a.Arqueo, 0) = 0)
ORDER BY u.Id_Usuario
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_DeleteRow @CodApertura NVARCHAR(50) AS
DELETE FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura;
DELETE FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_VerifyTransactions @CodApertura NVARCHAR(50) AS
SELECT NumFactura AS Documento FROM NORVALOR_FACTURAHDR WHERE CodApertura = @CodApertura
UNION ALL
SELECT NumNota FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_VerifyUserTransactions @CodApertura NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50) AS
SELECT NumFactura AS Documento FROM NORVALOR_FACTURAHDR WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS
UNION ALL
SELECT NumNota FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_VerifyUserConnected @CodApertura NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50) AS
SELECT CodigoVendedorPOS FROM NORVALOR_ARQUEOCAJA
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND ISNULL(Arqueo, 0) = 0
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_VerifyUserAllocate @CodigoVendedorPOS NVARCHAR(50), @Arqueo BIT AS
SELECT a.CodApertura, a.CodCaja, a.NomCaja, a.FechaApertura, q.CodigoVendedorPOS, q.Orden, q.Arqueo
FROM NORVALOR_ARQUEOCAJA q JOIN NORVALOR_APERTURACAJA a ON a.CodApertura = q.CodApertura
WHERE q.CodigoVendedorPOS = @CodigoVendedorPOS AND ISNULL(q.Arqueo, 0) = @Arqueo AND ISNULL(a.Cerrado, 0) = 0
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_DeleteRow @CodCliente NVARCHAR(50) AS
DELETE FROM NORVALOR_CLIENTE WHERE CodCliente = @CodCliente
GO
CREATE PROCEDURE sp_NORVALOR_CLIENTE_DeleteFechaUltTrans @FechaUltimaTrans DATE AS
DELETE FROM NORVALOR_CLIENTE WHERE FechaUltimaTrans < @FechaUltimaTrans
GO
CREATE PROCEDURE sp_NORVALOR_SUCURSALES_SelectAll AS
SELECT * FROM NORVALOR_SUCURSAL ORDER BY CodSucursal
GO
CREATE PROCEDURE sp_NORVALOR_REPORTE_IOD @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT CAST(FechaFactura AS DATE) AS Fecha, COUNT(*) AS Facturas, SUM(SubTotal) AS SubTotal, SUM(MontoDescuento) AS MontoDescuento,
    SUM(MontoImpuesto) AS MontoImpuesto, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GROUP BY CAST(FechaFactura AS DATE) ORDER BY 1
GO
CREATE PROCEDURE sp_NORVALOR_SUB_REPORTE_IOD @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT l.CodArticulo, l.Descripcion, SUM(l.Cantidad) AS Cantidad, SUM(l.TotalLinea) AS TotalLinea, SUM(l.MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_FACTURALINE l JOIN NORVALOR_FACTURAHDR h ON h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura <= @FechaFin AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY l.CodArticulo, l.Descripcion ORDER BY l.CodArticulo
GO
