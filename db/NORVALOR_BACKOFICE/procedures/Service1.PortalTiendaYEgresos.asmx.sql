CREATE PROCEDURE NORVALOR_GetDiferenciaFecha @Articulo NVARCHAR(50) AS
SELECT MAX(FechaFactura) AS UltimaVenta FROM NORVALOR_FACTURALINE l WHERE CodArticulo = @Articulo AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GO
CREATE PROCEDURE NORVALOR_GetDiferenciaFechaReposicion @Articulo NVARCHAR(50) AS
SELECT MAX(FechaReposicion) AS UltimaReposicion FROM NORVALOR_REPOSICION WHERE Codigo = @Articulo
GO
CREATE PROCEDURE PORTAL_ARTICULO_MAS_VENDIDO_TIENDA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT TOP 10 l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Unidades
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY l.CodArticulo ORDER BY SUM(l.Cantidad) DESC, l.CodArticulo
GO
CREATE PROCEDURE PORTAL_PIEZAS_DEVUELTAS_TIENDA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT ISNULL(SUM(l.Cantidad), 0) AS Piezas
FROM NORVALOR_NCREDITOHDR h JOIN NORVALOR_NCREDITOLINE l ON l.NumNota = h.NumNota AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaNota >= @FechaInicio AND h.FechaNota < DATEADD(day, 1, @FechaFinal)
GO
CREATE PROCEDURE PORTAL_CANTIDAD_MAS_VENDIDA_TIENDA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT COUNT(DISTINCT l.CodArticulo) AS Articulos, ISNULL(SUM(l.Cantidad), 0) AS Piezas
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_CANTIDAD_OPERACIONES_GLOBAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT COUNT(*) AS Operaciones, ISNULL(SUM(Total), 0) AS TotalBs FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_CANTIDAD_OPERACIONES_TIENDA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT COUNT(*) AS Operaciones, ISNULL(SUM(h.Total), 0) AS TotalBs
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_TASA_DOLAR AS
SELECT TOP 1 Tasa, FechaCreacion, Hora FROM NORVALOR_TASACAMBIO WHERE TipoTasaCambio = 'USD' ORDER BY Id DESC
GO
CREATE PROCEDURE PORTAL_ARTICULO_POR_CATEGORIA_RANGO @Rango NVARCHAR(50), @RangoCategoria NVARCHAR(50) AS
SELECT CodArticulo, NomArticulo, GrpArticulo, Categoria, Existencia, Precio, PrecioUsd FROM NORVALOR_SAP_ARTICULO
WHERE (ISNULL(@Rango, '') = '' OR GrpArticulo = @Rango) AND (ISNULL(@RangoCategoria, '') = '' OR Categoria = @RangoCategoria)
ORDER BY CodArticulo
GO
CREATE PROCEDURE PORTAL_ALMACEN_SAP AS
SELECT CodigoAlmacen, NombreAlmacen, CodSucursal FROM NORVALOR_SAP_ALMACEN ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE PORTAL_EGRESO @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50) AS
SELECT e.CodTipoEgreso, e.TipoEgreso, COUNT(*) AS Egresos, SUM(e.Monto) AS Monto
FROM NORVALOR_ARQUEOCAJA_EGRESOS e JOIN NORVALOR_APERTURACAJA a ON a.CodApertura = e.CodApertura
WHERE e.TipoMoneda = @DescripMoneda AND a.FechaApertura >= @FechaInicio AND a.FechaApertura < DATEADD(day, 1, @FechaFinal)
GROUP BY e.CodTipoEgreso, e.TipoEgreso ORDER BY e.CodTipoEgreso
GO
CREATE PROCEDURE PORTAL_EGRESO_POR_SUCURSAL @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT h.NroTransaccion, h.FechaTransaccion, h.Motivo, h.NomTenedorV, l.TipoMoneda, SUM(l.Monto) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE h.CodSucursalOrigen = @IdSucursal AND l.TipoMoneda = @DescripMoneda AND ISNULL(h.Anulado, '') <> '1'
    AND h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFinal)
GROUP BY h.NroTransaccion, h.FechaTransaccion, h.Motivo, h.NomTenedorV, l.TipoMoneda ORDER BY h.FechaTransaccion, h.NroTransaccion
GO
CREATE PROCEDURE PORTAL_EGRESO_POR_CAJA @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50), @IdSucursal NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT e.CodCaja, e.CodApertura, e.CodTipoEgreso, e.TipoEgreso, e.Monto, e.NombreUsuario, e.Comentario, a.FechaApertura
FROM NORVALOR_ARQUEOCAJA_EGRESOS e JOIN NORVALOR_APERTURACAJA a ON a.CodApertura = e.CodApertura
WHERE e.CodCaja = @CodCaja AND e.TipoMoneda = @DescripMoneda AND a.FechaApertura >= @FechaInicio AND a.FechaApertura < DATEADD(day, 1, @FechaFinal)
    AND (ISNULL(@IdSucursal, '') = '' OR EXISTS (SELECT 1 FROM NORVALOR_CAJA_CONSOLIDADO c WHERE c.CodCaja = e.CodCaja AND c.IDSucursal = @IdSucursal))
ORDER BY a.FechaApertura, e.CodEgreso
GO
CREATE PROCEDURE PORTAL_EGRESO_SUCURSALES @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50) AS
SELECT h.CodSucursalOrigen AS IdSucursal, MAX(h.SucursalOrigen) AS Sucursal, COUNT(DISTINCT h.NroTransaccion) AS Egresos, SUM(l.Monto) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE l.TipoMoneda = @DescripMoneda AND ISNULL(h.Anulado, '') <> '1'
    AND h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFinal)
GROUP BY h.CodSucursalOrigen ORDER BY h.CodSucursalOrigen
GO
CREATE PROCEDURE PORTAL_EGRESO_TOTAL @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50) AS
SELECT ISNULL(SUM(l.Monto), 0) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE l.TipoMoneda = @DescripMoneda AND ISNULL(h.Anulado, '') <> '1'
    AND h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFinal)
GO
CREATE PROCEDURE PORTAL_EGRESO_POR_SUCURSAL_TOTAL @FechaInicio DATE, @FechaFinal DATE, @DescripMoneda NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT ISNULL(SUM(l.Monto), 0) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE h.CodSucursalOrigen = @IdSucursal AND l.TipoMoneda = @DescripMoneda AND ISNULL(h.Anulado, '') <> '1'
    AND h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFinal)
GO
CREATE PROCEDURE PORTAL_TOTALPESOS_GENERAL @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(CASE WHEN TasaCOP > 0 THEN Total * 1.0 / TasaCOP ELSE 0 END), 0) AS TotalPesos FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_VENTAS_GLOBALES_OM2_POR_CAJA @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT c.CodCaja, c.NomCaja, COUNT(*) AS Facturas, SUM(CASE WHEN h.TasaEUR > 0 THEN h.Total * 1.0 / h.TasaEUR ELSE 0 END) AS TotalOM2
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IdSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.CodCaja, c.NomCaja ORDER BY c.CodCaja
GO
CREATE PROCEDURE PORTAL_TOTALOM2_POR_CAJA @CodigoCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT ISNULL(SUM(CASE WHEN TasaEUR > 0 THEN Total * 1.0 / TasaEUR ELSE 0 END), 0) AS TotalOM2 FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodigoCaja AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GO
CREATE PROCEDURE PORTAL_SALDO_DISPONIBLE_BOVEDA AS
SELECT CodigoTipoCaja, TipoCaja, CodigoMoneda, TipoMoneda, SaldoDisponible FROM NORVALOR_SALDODISPONIBLE ORDER BY CodigoTipoCaja, CodigoMoneda
GO
CREATE PROCEDURE PORTAL_CANTIDAD_OPERACIONES_POR_SUCURSAL @FechaInicio DATETIME, @FechaFinal DATETIME, @IDSucursal NVARCHAR(50) AS
SELECT c.CodCaja, c.NomCaja, COUNT(*) AS Operaciones, SUM(h.Total) AS TotalBs
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_CAJA_CONSOLIDADO c ON c.CodCaja = h.CodCaja
WHERE c.IDSucursal = @IDSucursal AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFinal)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY c.CodCaja, c.NomCaja ORDER BY c.CodCaja
GO
CREATE PROCEDURE PORTAL_EGRESO_POR_SUCURSAL_BY_ID @FechaInicio DATETIME, @FechaFinal DATETIME, @IdSucursal NVARCHAR(50) AS
SELECT l.TipoMoneda, COUNT(DISTINCT h.NroTransaccion) AS Egresos, SUM(l.Monto) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE h.CodSucursalOrigen = @IdSucursal AND ISNULL(h.Anulado, '') <> '1'
    AND h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFinal)
GROUP BY l.TipoMoneda ORDER BY l.TipoMoneda
GO
