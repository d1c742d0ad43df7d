CREATE PROCEDURE PORTAL_CANTIDAD_ARTIC_VENDIDOS_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @CodCaja NVARCHAR(50) AS
SELECT h.CodCaja, COUNT(DISTINCT l.CodArticulo) AS Articulos, ISNULL(SUM(l.Cantidad), 0) AS Cantidad
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.CodCaja = @CodCaja AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY h.CodCaja
GO
CREATE PROCEDURE PORTAL_VENTAS_DIARIAS_POR_SUCURSAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT c.IDSucursal, c.Sucursal, CAST(h.FechaFactura AS DATE) AS Fecha, COUNT(*) AS Facturas, SUM(h.Total) AS TotalBs,
    SUM(CASE WHEN h.TasaUSD > 0 THEN h.Total * 1.0 / h.TasaUSD ELSE 0 END) AS TotalOM
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.IDSucursal, c.Sucursal, CAST(h.FechaFactura AS DATE)
ORDER BY c.IDSucursal, Fecha
GO
CREATE PROCEDURE PORTAL_VENTAS_POR_FORMAPAGO @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT l.FormadePago, COUNT(*) AS Pagos, SUM(l.Monto) AS Monto, SUM(ISNULL(l.MontoUSD, 0)) AS MontoUSD
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
WHERE h.Fecha >= @FechaInicio AND h.Fecha < DATEADD(day, 1, @FechaFinal)
GROUP BY l.FormadePago ORDER BY l.FormadePago
GO
CREATE PROCEDURE PORTAL_VENTAS_POR_FORMAPAGO_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @CodigoCaja NVARCHAR(50) AS
SELECT h.CodCaja, l.FormadePago, COUNT(*) AS Pagos, SUM(l.Monto) AS Monto, SUM(ISNULL(l.MontoUSD, 0)) AS MontoUSD
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
WHERE h.CodCaja = @CodigoCaja AND h.Fecha >= @FechaInicio AND h.Fecha < DATEADD(day, 1, @FechaFinal)
GROUP BY h.CodCaja, l.FormadePago ORDER BY l.FormadePago
GO
CREATE PROCEDURE PORTAL_VENTAS_POR_FORMAPAGO_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT c.IDSucursal, c.Sucursal, l.FormadePago, COUNT(*) AS Pagos, SUM(l.Monto) AS Monto, SUM(ISNULL(l.MontoUSD, 0)) AS MontoUSD
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.Fecha >= @FechaInicio AND h.Fecha < DATEADD(day, 1, @FechaFinal)
GROUP BY c.IDSucursal, c.Sucursal, l.FormadePago ORDER BY l.FormadePago
GO
CREATE PROCEDURE PORTAL_CANTIDAD_FACTURAS_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @CodigoCaja NVARCHAR(50) AS
SELECT COUNT(*) AS Facturas FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodigoCaja AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_SUCURSAL_CODIGO @CodigoSucursal NVARCHAR(50) AS
SELECT DISTINCT IDSucursal, Sucursal FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @CodigoSucursal
GO
CREATE PROCEDURE PORTAL_TOTALBS_POR_CAJA @CodigoCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(Total), 0) AS TotalBs FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodigoCaja AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_TOTALBS_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(Total), 0) AS TotalBs FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_TOTALOM_GENERAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(CASE WHEN TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE 0 END), 0) AS TotalOM FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_CANTIDAD_ARTIC_VENDIDOS_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT TOP 10 l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY l.CodArticulo ORDER BY SUM(l.Cantidad) DESC, l.CodArticulo
GO
CREATE PROCEDURE PORTAL_TOTALOM_POR_CAJA @CodigoCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(CASE WHEN TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE 0 END), 0) AS TotalOM FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodigoCaja AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_VENTAS_GLOBALES_BS_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT c.CodCaja, c.NomCaja, COUNT(*) AS Facturas, SUM(h.Total) AS TotalBs
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.CodCaja, c.NomCaja ORDER BY c.CodCaja
GO
CREATE PROCEDURE PORTAL_VENTAS_GLOBALES_OM_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT c.CodCaja, c.NomCaja, COUNT(*) AS Facturas, SUM(CASE WHEN h.TasaUSD > 0 THEN h.Total * 1.0 / h.TasaUSD ELSE 0 END) AS TotalOM
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.CodCaja, c.NomCaja ORDER BY c.CodCaja
GO
CREATE PROCEDURE PORTAL_VENTAS_UNIDADES_VENDIDAS_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT c.CodCaja, c.NomCaja, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.CodCaja, c.NomCaja ORDER BY c.CodCaja
GO
CREATE PROCEDURE PORTAL_CATEGORIA_MAS_VENDIDA_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT a.Categoria, MAX(a.NomCategoria) AS NomCategoria, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY a.Categoria ORDER BY SUM(l.Cantidad) DESC
GO
CREATE PROCEDURE PORTAL_TOTAL_UNIDADES_VENDIDAS_SUCURSAL_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT c.IDSucursal, c.Sucursal, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.IDSucursal, c.Sucursal ORDER BY c.IDSucursal
GO
CREATE PROCEDURE PORTAL_ARTICULO_MAS_VENDIDO_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT c.IDSucursal, c.Sucursal, l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.IDSucursal, c.Sucursal, l.CodArticulo ORDER BY c.IDSucursal, SUM(l.Cantidad) DESC
GO
CREATE PROCEDURE PORTAL_PIEZAS_DEVUELTAS_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(l.Cantidad), 0) AS Piezas
FROM NORVALOR_NCREDITOHDR h JOIN NORVALOR_NCREDITOLINE l ON l.NumNota = h.NumNota AND l.CodCaja = h.CodCaja
WHERE h.FechaNota >= @FechaInicio AND h.FechaNota < DATEADD(day, 1, @FechaFinal)
GO
CREATE PROCEDURE PORTAL_CANTIDAD_MAS_VENDIDA_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT COUNT(DISTINCT l.CodArticulo) AS Articulos, ISNULL(SUM(l.Cantidad), 0) AS Piezas
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_UNIDADES_VENDIDAS_POR_SUCURSAL @FechaInicio DATE, @FechaFinal DATE, @Sucursal NVARCHAR(50) AS
SELECT l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @Sucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY l.CodArticulo ORDER BY SUM(l.Cantidad) DESC, l.CodArticulo
GO
CREATE PROCEDURE PORTAL_EXISTENCIA_ARTICULO_GALPON @Articulo NVARCHAR(50) AS
SELECT ISNULL(SUM(Existencia), 0) AS Existencia FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @Articulo
GO
