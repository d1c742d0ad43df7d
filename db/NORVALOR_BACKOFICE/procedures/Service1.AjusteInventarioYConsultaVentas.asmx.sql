CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_EXISTENCIA_ALMACEN @CodArticulo NVARCHAR(50), @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodArticulo = @CodArticulo AND e.CodigoAlmacen = @CodAlmacen
GO
CREATE PROCEDURE NORVALOR_INSERT_AJUSTE_HDR @Codigo NVARCHAR(50), @Fecha DATE, @Comentario NVARCHAR(250), @Tipo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50) AS
INSERT INTO NORVALOR_AJUSTEINVENTARIOHDR (Codigo, Fecha, Comentario, Tipo, CodigoAlmacen)
VALUES (@Codigo, @Fecha, @Comentario, @Tipo, @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_INSERT_AJUSTE_LINE
    @Codigo NVARCHAR(50), @Tipo NVARCHAR(50), @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50),
    @Existencia DECIMAL(18,4), @Diferencia DECIMAL(18,4), @NomArticulo NVARCHAR(250) AS
INSERT INTO NORVALOR_AJUSTEINVENTARIOLINE (Codigo, Tipo, CodArticulo, NomArticulo, CodigoAlmacen, Existencia, Diferencia)
VALUES (@Codigo, @Tipo, @CodArticulo, @NomArticulo, @CodigoAlmacen, @Existencia, @Diferencia);
UPDATE NORVALOR_EXISTENCIA SET Existencia = Existencia + @Diferencia, FechaModificacion = GETDATE()
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, @Diferencia, GETDATE(), GETDATE()
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_GET_AjusteInventarioLines @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_AJUSTEINVENTARIOHDR WHERE Codigo = @Codigo;
SELECT * FROM NORVALOR_AJUSTEINVENTARIOLINE WHERE Codigo = @Codigo ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_AJUSTEINVENTARIO_SelectAll AS
SELECT * FROM NORVALOR_AJUSTEINVENTARIOHDR ORDER BY Codigo
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_ALMACEN @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoAlmacen = @CodAlmacen ORDER BY e.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_INFORME_VentasGenerales @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(50) = NULL, @Moneda NVARCHAR(50) = NULL, @Tipo NVARCHAR(50) = NULL AS
SELECT 'FACTURA' AS TipoDoc, NumFactura AS NumDocumento, FechaFactura AS Fecha, CodCaja, CodApertura, CodCliente, NomCliente,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN SubTotal / TasaUSD ELSE SubTotal END AS SubTotal,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto / TasaUSD ELSE MontoImpuesto END AS MontoImpuesto,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total / TasaUSD ELSE Total END AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja) AND ISNULL(@Tipo, '') <> 'NC' AND ISNULL(EnEspera, 0) = 0
UNION ALL
SELECT 'NC', NumNota, FechaNota, CodCaja, CodApertura, CodCliente, NomCliente,
    0 - CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN SubTotal / TasaUSD ELSE SubTotal END,
    0 - CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto / TasaUSD ELSE MontoImpuesto END,
    0 - CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total / TasaUSD ELSE Total END
FROM NORVALOR_NCREDITOHDR
WHERE FechaNota >= @FechaDesde AND FechaNota < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja) AND ISNULL(@Tipo, '') <> 'FACTURA'
ORDER BY 3, 2
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_New @NumFactura NVARCHAR(50), @NumNota NVARCHAR(50) = NULL, @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @Moneda NVARCHAR(50) = NULL AS
SELECT NumFactura, NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' THEN PrecioUSD ELSE Precio END AS Precio,
    CASE WHEN @Moneda = 'USD' THEN TotalLineaUSD ELSE TotalLinea END AS TotalLinea
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_COBROLINE_Seleccion @NroFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Fecha DATE, @Moneda NVARCHAR(50) = NULL AS
SELECT NroCobro, NroLinea, Fecha, NFactura, FormadePago, CodFPago, NTransaccion, NombreBanco,
    CASE WHEN @Moneda = 'USD' THEN MontoUSD ELSE Monto END AS Monto
FROM NORVALOR_COBROSLINE WHERE NFactura = @NroFactura AND CodCaja = @CodCaja AND CAST(Fecha AS DATE) = CAST(@Fecha AS DATE)
ORDER BY NroCobro, NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_NCREDITOLINE_Solo_SelectRowSeleccion_row @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) = NULL, @Moneda NVARCHAR(50) = NULL AS
SELECT l.NumNota, l.NumLineas, l.CodArticulo, l.Descripcion, l.Cantidad,
    CASE WHEN @Moneda = 'USD' THEN l.PrecioUSD ELSE l.Precio END AS Precio,
    CASE WHEN @Moneda = 'USD' AND l.TasaUSD > 0 THEN l.TotalLinea / l.TasaUSD ELSE l.TotalLinea END AS TotalLinea
FROM NORVALOR_NCREDITOLINE l JOIN NORVALOR_NCREDITOHDR h ON h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja
WHERE l.NumNota = @NumNota AND l.CodCaja = @CodCaja AND (ISNULL(@CodApertura, '') = '' OR h.CodApertura = @CodApertura)
ORDER BY l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_LISTADODESCUENTO @CodCaja NVARCHAR(50) = NULL, @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT CodCaja, COUNT(*) AS Facturas, SUM(MontoDescuento) AS MontoDescuento, SUM(Total) AS Total FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND MontoDescuento > 0 AND ISNULL(EnEspera, 0) = 0
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_INFORME_VentasDetalle @CodCaja NVARCHAR(50) = NULL, @FechaDesde DATETIME, @FechaHasta DATETIME AS
SELECT h.NumFactura, h.FechaFactura, h.CodCaja, h.CodCliente, h.NomCliente, l.NumLineas, l.CodArticulo, l.Descripcion,
    l.Cantidad, l.Precio, l.MontoDescuento, l.MontoImpuesto, l.TotalLinea
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaDesde AND h.FechaFactura < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(@CodCaja, '') = '' OR h.CodCaja = @CodCaja) AND ISNULL(h.EnEspera, 0) = 0
ORDER BY h.FechaFactura, h.NumFactura, l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_INFORME_VentasConDescuento @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(50) = NULL, @TipoDescuento NVARCHAR(50) = NULL, @Moneda NVARCHAR(50) = NULL AS
SELECT NumFactura, FechaFactura, CodCaja, CodApertura, CodCliente, NomCliente, TipoDescuento, PorcDescuento,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoDescuento / TasaUSD ELSE MontoDescuento END AS MontoDescuento,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total / TasaUSD ELSE Total END AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta) AND MontoDescuento > 0 AND ISNULL(EnEspera, 0) = 0
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
    AND (ISNULL(@TipoDescuento, '') = '' OR TipoDescuento = @TipoDescuento)
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_LINE @nroFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @nroFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @nroFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_TOPVENTAS @FechaInicio DATETIME, @FechaFin DATETIME, @Rango NVARCHAR(50), @Orden NVARCHAR(50) = NULL,
    @GrpArticulo NVARCHAR(50) = NULL, @Categoria NVARCHAR(50) = NULL AS
SELECT TOP (@Rango) l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad, SUM(l.TotalLinea) AS Total
FROM NORVALOR_FACTURALINE l LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@GrpArticulo, '') = '' OR a.GrpArticulo = @GrpArticulo)
    AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY l.CodArticulo
ORDER BY CASE WHEN @Orden = 'ASC' THEN SUM(l.Cantidad) ELSE 0 - SUM(l.Cantidad) END, l.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_REPOSICION_SelectRow AS
SELECT * FROM NORVALOR_REPOSICION WHERE ISNULL(Enviado, 0) = 0 ORDER BY Codigo
GO
CREATE PROCEDURE sp_NORVALOR_REPOSICION_SelectRowItem @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_REPOSICION WHERE Codigo = @Codigo
GO
