CREATE PROCEDURE sp_NORVALOR_GetExistenciaTotalPOS AS
SELECT CodArticulo, CodigoAlmacen, Existencia FROM NORVALOR_EXISTENCIA ORDER BY CodArticulo, CodigoAlmacen
GO
CREATE PROCEDURE PORTAL_OBTENER_CATEGORIA AS
SELECT CodGrpArt, Descripcion FROM NORVALOR_GRUPOARTICULO ORDER BY CodGrpArt
GO
CREATE PROCEDURE PORTAL_SUCURSAL AS
SELECT CodSucursal, NombreSucursal FROM NORVALOR_SUCURSAL ORDER BY CodSucursal
GO
CREATE PROCEDURE PORTAL_ARTICULO_TODOS @Rango NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, a.GrpArticulo, SUM(e.Existencia) AS Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodArticulo LIKE @Rango + '%'
GROUP BY e.CodArticulo, a.NomArticulo, a.GrpArticulo ORDER BY e.CodArticulo
GO
CREATE PROCEDURE PORTAL_ARTICULO_POR_CATEGORIA @RangoCategoria NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, a.GrpArticulo, SUM(e.Existencia) AS Existencia
FROM NORVALOR_EXISTENCIA e JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE a.GrpArticulo = @RangoCategoria
GROUP BY e.CodArticulo, a.NomArticulo, a.GrpArticulo ORDER BY e.CodArticulo
GO
CREATE PROCEDURE PORTAL_ARTICULOS_SIN_MOVIMIENTO_TODOS @FechaInicio DATE, @FechaFin DATE, @IdSucursal NVARCHAR(50), @Rango NVARCHAR(50), @GrupoArt NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, a.GrpArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA_CONSOLIDADO e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoSucursal = @IdSucursal AND e.CodArticulo LIKE @Rango + '%' AND (@GrupoArt = '' OR a.GrpArticulo = @GrupoArt)
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = e.CodArticulo AND l.FechaFactura BETWEEN @FechaInicio AND @FechaFin AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0))
ORDER BY e.CodArticulo
GO
CREATE PROCEDURE PORTAL_UNIDADES_VENDIDAS_POR_CATEGORIA @FechaInicio DATE, @FechaFinal DATE, @IdSucursal NVARCHAR(50), @GrpArticulo NVARCHAR(50) AS
SELECT a.GrpArticulo, SUM(l.Cantidad) AS Cantidad, SUM(l.TotalLinea) AS Total
FROM NORVALOR_FACTURALINE l JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE l.FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND (@GrpArticulo = '' OR a.GrpArticulo = @GrpArticulo)
    AND l.CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY a.GrpArticulo ORDER BY a.GrpArticulo
GO
CREATE PROCEDURE PORTAL_TOPVENTAS @FechaInicio DATE, @FechaFin DATE, @IdSucursal NVARCHAR(50), @Rango INT, @Orden NVARCHAR(10) AS
SELECT TOP (@Rango) l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad, SUM(l.TotalLinea) AS Total
FROM NORVALOR_FACTURALINE l
WHERE l.FechaFactura BETWEEN @FechaInicio AND @FechaFin AND l.CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY l.CodArticulo
ORDER BY CASE WHEN @Orden = 'ASC' THEN SUM(l.Cantidad) ELSE -SUM(l.Cantidad) END, l.CodArticulo
GO
CREATE PROCEDURE PORTAL_VENTAS_DIARIAS @FechaInicio DATE, @FechaFinal DATE AS
SELECT FechaFactura, COUNT(*) AS Facturas, SUM(SubTotal) AS SubTotal, SUM(MontoImpuesto) AS MontoImpuesto, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0
GROUP BY FechaFactura ORDER BY FechaFactura
GO
CREATE PROCEDURE PORTAL_VENTAS_POR_SUCURSAL @FechaInicio DATE, @FechaFinal DATE, @Sucursal NVARCHAR(50) AS
SELECT CodCaja, COUNT(*) AS Facturas, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND (@Sucursal = '' OR Almacen IN (SELECT CodigoAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @Sucursal))
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE PORTAL_VENTAS_BRUTAS_POR_SUCURSAL @FechaInicio DATE, @FechaFinal DATE, @IdSucursal NVARCHAR(50) AS
SELECT COUNT(*) AS Facturas, SUM(SubTotal) AS SubTotal, SUM(MontoDescuento) AS MontoDescuento, SUM(MontoImpuesto) AS MontoImpuesto, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND (@IdSucursal = '' OR Almacen IN (SELECT CodigoAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @IdSucursal))
GO
CREATE PROCEDURE PORTAL_VENTAS_POR_SUCURSAL_HORA @FechaInicio DATE, @FechaFinal DATE, @Sucursal NVARCHAR(50), @HoraInicio NVARCHAR(10), @HoraFinal NVARCHAR(10) AS
SELECT CodCaja, COUNT(*) AS Facturas, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND (@Sucursal = '' OR Almacen IN (SELECT CodigoAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @Sucursal))
    AND Hora BETWEEN @HoraInicio AND @HoraFinal
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE PORTAL_FACTURA_MAS_ALTA_POR_SUCURSAL @FechaInicio DATETIME, @FechaFinal DATETIME, @Sucursal NVARCHAR(50) AS
SELECT TOP 1 NumFactura, CodCaja, CodCliente, NomCliente, FechaFactura, Total
FROM NORVALOR_FACTURAHDR WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND (@Sucursal = '' OR Almacen IN (SELECT CodigoAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @Sucursal))
ORDER BY Total DESC
GO
CREATE PROCEDURE PORTAL_FACTURA_MAS_ALTA_POR_TIENDA @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT h.Almacen, h.NumFactura, h.CodCaja, h.Total FROM NORVALOR_FACTURAHDR h
WHERE h.FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(h.Anulado, 0) = 0 AND ISNULL(h.EnEspera, 0) = 0
    AND h.Total = (SELECT MAX(m.Total) FROM NORVALOR_FACTURAHDR m WHERE m.Almacen = h.Almacen AND m.FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(m.Anulado, 0) = 0 AND ISNULL(m.EnEspera, 0) = 0)
ORDER BY h.Almacen
GO
CREATE PROCEDURE PORTAL_MONTO_ALTO_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @CodCaja NVARCHAR(50) AS
SELECT CodCaja, MAX(Total) AS Total FROM NORVALOR_FACTURAHDR
WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND CodCaja = @CodCaja
GROUP BY CodCaja
GO
CREATE PROCEDURE PORTAL_CANTIDAD_ARTIC_VENDIDOS_POR_SUCURSAL @FechaInicio DATETIME, @FechaFinal DATETIME, @CodigoSucursal NVARCHAR(50) AS
SELECT SUM(l.Cantidad) AS Cantidad, COUNT(DISTINCT l.CodArticulo) AS Articulos
FROM NORVALOR_FACTURALINE l JOIN NORVALOR_FACTURAHDR h ON h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND h.CodApertura = l.CodApertura
WHERE h.FechaFactura BETWEEN @FechaInicio AND @FechaFinal AND ISNULL(h.Anulado, 0) = 0 AND ISNULL(h.EnEspera, 0) = 0 AND (@CodigoSucursal = '' OR h.Almacen IN (SELECT CodigoAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodSucursal = @CodigoSucursal))
GO
