CREATE PROCEDURE sp_NORVALOR_INFORME_VentasProductos @CodCaja NVARCHAR(50) = NULL, @FechaDesde DATETIME, @FechaHasta DATETIME, @CodigoSeleccionado NVARCHAR(50) = NULL, @TipoBusqueda NVARCHAR(50) = NULL AS
SELECT l.CodArticulo, MAX(l.Descripcion) AS Descripcion, MAX(a.GrpArticulo) AS GrpArticulo, MAX(a.Categoria) AS Categoria,
    SUM(l.Cantidad) AS Cantidad, SUM(l.TotalLinea) AS Total, SUM(ISNULL(l.TotalLineaUSD, 0)) AS TotalUSD
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE h.FechaFactura >= @FechaDesde AND h.FechaFactura < DATEADD(day, 1, @FechaHasta) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
    AND (ISNULL(@CodCaja, '') = '' OR h.CodCaja = @CodCaja)
    AND (ISNULL(@CodigoSeleccionado, '') = '' OR (@TipoBusqueda = 'GRUPO' AND a.GrpArticulo = @CodigoSeleccionado)
        OR (@TipoBusqueda = 'CATEGORIA' AND a.Categoria = @CodigoSeleccionado)
        OR (ISNULL(@TipoBusqueda, '') NOT IN ('GRUPO', 'CATEGORIA') AND l.CodArticulo = @CodigoSeleccionado))
GROUP BY l.CodArticulo ORDER BY SUM(l.Cantidad) DESC, l.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_INFORME_NotasCreditoGenerales @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(50) = NULL, @Moneda NVARCHAR(50) = NULL AS
SELECT NumNota, FechaNota, CodCaja, CodApertura, CodCliente, NomCliente, FacturaAfectada, Motivo,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN SubTotal * 1.0 / TasaUSD ELSE SubTotal END AS SubTotal,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto * 1.0 / TasaUSD ELSE MontoImpuesto END AS MontoImpuesto,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END AS Total
FROM NORVALOR_NCREDITOHDR
WHERE FechaNota >= @FechaDesde AND FechaNota < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
ORDER BY FechaNota, NumNota
GO
