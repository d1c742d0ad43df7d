CREATE PROCEDURE sp_NORVALOR_LISTADO_OM_Todos @FechaDesde DATETIME, @FechaHasta DATETIME AS
SELECT h.NroCobro, h.Fecha, h.Hora, h.CodCaja, h.CodCliente, h.Cliente, h.NFactura, h.MontoCobro
FROM NORVALOR_COBROSHDR h
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSLINE l WHERE l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja AND ISNULL(l.MontoUSD, 0) <> 0)
ORDER BY h.Fecha, h.NroCobro;
SELECT l.NroCobro, l.CodCaja, l.NroLinea, l.FormadePago, l.TipoCobro, l.MontoUSD, l.Tasa, l.Monto
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta) AND ISNULL(l.MontoUSD, 0) <> 0
ORDER BY l.NroCobro, l.NroLinea
GO
CREATE PROCEDURE NORVALOR_COBRO_DENOMINACIONUSD_Fecha_Monto_SelectRow @Serial NVARCHAR(50), @FechaDesde DATETIME, @FechaHasta DATETIME, @Monto DECIMAL(18,4) AS
SELECT NCobro, NFactura, NumFactFiscal, Fecha, CodCaja, Serial, Denominacion, MontoPago, TipoMoneda, TipoTransaccion FROM NORVALOR_DENOMINACIONUS
WHERE (ISNULL(@Serial, '') = '' OR Serial = @Serial) AND Fecha >= @FechaDesde AND Fecha < DATEADD(day, 1, @FechaHasta) AND MontoPago = @Monto
ORDER BY Fecha, NCobro
GO
CREATE PROCEDURE NORVALOR_COBRO_DENOMINACIONUSD_Fecha_Moneda_SelectRow @Serial NVARCHAR(50), @FechaDesde DATETIME, @FechaHasta DATETIME, @TipoMoneda NVARCHAR(50) AS
SELECT NCobro, NFactura, NumFactFiscal, Fecha, CodCaja, Serial, Denominacion, MontoPago, TipoMoneda, TipoTransaccion FROM NORVALOR_DENOMINACIONUS
WHERE (ISNULL(@Serial, '') = '' OR Serial = @Serial) AND Fecha >= @FechaDesde AND Fecha < DATEADD(day, 1, @FechaHasta) AND TipoMoneda = @TipoMoneda
ORDER BY Fecha, NCobro
GO
CREATE PROCEDURE NORVALOR_COBRO_DENOMINACIONUSD_Moneda_Denominacion_SelectRow @Serial NVARCHAR(50), @FechaDesde DATETIME, @FechaHasta DATETIME, @TipoMoneda NVARCHAR(50), @Denominacion DECIMAL(18,4) AS
SELECT NCobro, NFactura, NumFactFiscal, Fecha, CodCaja, Serial, Denominacion, MontoPago, TipoMoneda, TipoTransaccion FROM NORVALOR_DENOMINACIONUS
WHERE (ISNULL(@Serial, '') = '' OR Serial = @Serial) AND Fecha >= @FechaDesde AND Fecha < DATEADD(day, 1, @FechaHasta)
    AND TipoMoneda = @TipoMoneda AND Denominacion = @Denominacion
ORDER BY Fecha, NCobro
GO
CREATE PROCEDURE NORVALOR_COBRO_DENOMINACIONUSD_SelectRow @Serial NVARCHAR(50), @FechaDesde DATETIME, @FechaHasta DATETIME AS
SELECT NCobro, NFactura, NumFactFiscal, Fecha, CodCaja, Serial, Denominacion, MontoPago, TipoMoneda, TipoTransaccion FROM NORVALOR_DENOMINACIONUS
WHERE (ISNULL(@Serial, '') = '' OR Serial = @Serial) AND Fecha >= @FechaDesde AND Fecha < DATEADD(day, 1, @FechaHasta)
ORDER BY Fecha, NCobro
GO
CREATE PROCEDURE NORVALOR_COBROLINE_Select_IGTF_reporte @FechaInicio DATE, @FechaFin DATE, @CodCaja NVARCHAR(50), @TipoFPago NVARCHAR(50) AS
SELECT c.NroCobro, c.Fecha, c.CodCaja, l.NFactura, l.FormadePago, l.TipoCobro, l.TipoCobroIGTF, l.FormadePagoIGTF, l.MontoUSD, l.Monto,
    h.BaseIGTF, h.MontoIGTF
FROM NORVALOR_COBROSHDR c JOIN NORVALOR_COBROSLINE l ON l.NroCobro = c.NroCobro AND l.CodCaja = c.CodCaja
    JOIN NORVALOR_FACTURAHDR h ON h.NumFactura = l.NFactura AND h.CodCaja = l.CodCaja
WHERE ISNULL(h.MontoIGTF, 0) <> 0 AND ISNULL(l.TipoCobroIGTF, '') <> '' AND c.Fecha >= @FechaInicio AND c.Fecha < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR c.CodCaja = @CodCaja) AND (ISNULL(@TipoFPago, '') = '' OR l.TipoCobroIGTF = @TipoFPago)
ORDER BY c.Fecha, c.NroCobro, l.NroLinea
GO
CREATE PROCEDURE NORVALOR_COBROLINE_Select_IGTFAgrupadoFormapago_reporte @FechaInicio DATE, @FechaFin DATE, @CodCaja NVARCHAR(50) AS
SELECT l.TipoCobroIGTF, MAX(l.FormadePagoIGTF) AS FormadePagoIGTF, COUNT(*) AS Pagos, SUM(l.MontoUSD) AS MontoUSD, SUM(l.Monto) AS Monto
FROM NORVALOR_COBROSHDR c JOIN NORVALOR_COBROSLINE l ON l.NroCobro = c.NroCobro AND l.CodCaja = c.CodCaja
    JOIN NORVALOR_FACTURAHDR h ON h.NumFactura = l.NFactura AND h.CodCaja = l.CodCaja
WHERE ISNULL(h.MontoIGTF, 0) <> 0 AND ISNULL(l.TipoCobroIGTF, '') <> '' AND c.Fecha >= @FechaInicio AND c.Fecha < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR c.CodCaja = @CodCaja)
GROUP BY l.TipoCobroIGTF ORDER BY l.TipoCobroIGTF
GO
CREATE PROCEDURE sp_NORVALOR_FORMAPAGO_FiltroReporteIGTF_SelectAll AS
SELECT CodFPago, Descripcion, TipoFPago FROM NORVALOR_FORMAPAGO WHERE Activo = 1 ORDER BY CodFPago
GO
CREATE PROCEDURE sp_NORVALOR_SOBRANTE_SelectRow @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(50) AS
SELECT NroCierre, CodCaja, CodApertura, FechaCierre, CodVendedorPOS, Sobrante, Sobrante1, Sobrante2 FROM NORVALOR_CIERRE
WHERE CodCaja = @CodCaja AND FechaCierre >= @FechaDesde AND FechaCierre < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(Sobrante, 0) <> 0 OR ISNULL(Sobrante1, 0) <> 0 OR ISNULL(Sobrante2, 0) <> 0)
ORDER BY FechaCierre, NroCierre
GO
CREATE PROCEDURE sp_NORVALOR_SOBRANTE_SelectRow_Todos @FechaDesde DATETIME, @FechaHasta DATETIME AS
SELECT NroCierre, CodCaja, CodApertura, FechaCierre, CodVendedorPOS, Sobrante, Sobrante1, Sobrante2 FROM NORVALOR_CIERRE
WHERE FechaCierre >= @FechaDesde AND FechaCierre < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(Sobrante, 0) <> 0 OR ISNULL(Sobrante1, 0) <> 0 OR ISNULL(Sobrante2, 0) <> 0)
ORDER BY CodCaja, FechaCierre, NroCierre
GO
CREATE PROCEDURE sp_NORVALOR_VUELTO @FechaInicio DATE, @FechaFin DATE, @CodCaja NVARCHAR(50), @TipoMoneda NVARCHAR(50) AS
SELECT NumFactura, NumFactFiscal, FechaFactura, CodCaja, CodApertura, NCobro, CodCliente, NomCliente, TipoMoneda, TipoCobro, MontoVuelto, Tasa, TotalUsd,
    NombreVendedorPOS
FROM NORVALOR_VUELTOSOM
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
    AND (ISNULL(@TipoMoneda, '') = '' OR TipoMoneda = @TipoMoneda)
ORDER BY FechaFactura, NumFactura, NumLinea
GO
CREATE PROCEDURE sp_NORVALOR_VUELTO_efectivo_decimal @FechaInicio DATE, @FechaFin DATE, @CodCaja NVARCHAR(50) AS
SELECT NumFactura, NumFactFiscal, FechaFactura, CodCaja, NCobro, TipoMoneda, TipoCobro, MontoVuelto, Tasa,
    MontoVuelto - CAST(MontoVuelto AS INT) AS Decimales
FROM NORVALOR_VUELTOSOM
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
    AND MontoVuelto <> CAST(MontoVuelto AS INT)
ORDER BY FechaFactura, NumFactura, NumLinea
GO
CREATE PROCEDURE sp_NORVALOR_LIBRO_DEVENTAS_DETALLADO @FechaInicio DATE, @FechaFin DATE AS
SELECT 'FA' AS TipoDoc, FechaFactura AS Fecha, NumFactura AS NumDocumento, NumTicketFiscal, '' AS FacturaAfectada, CodCaja, Rif, NomCliente,
    Total, Exento, SubTotal - ISNULL(Exento, 0) AS BaseImponible, MontoImpuesto, ISNULL(MontoIGTF, 0) AS MontoIGTF
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(NoFiscal, 0) = 0
UNION ALL
SELECT 'NC', FechaNota, NumNota, NumTicketFiscal, FacturaAfectada, CodCaja, Rif, NomCliente,
    -Total, -Exento, -(SubTotal - ISNULL(Exento, 0)), -MontoImpuesto, -ISNULL(MontoIGTF, 0)
FROM NORVALOR_NCREDITOHDR
WHERE FechaNota >= @FechaInicio AND FechaNota < DATEADD(day, 1, @FechaFin) AND ISNULL(NoFiscal, 0) = 0
ORDER BY Fecha, TipoDoc, NumDocumento
GO
CREATE PROCEDURE REPORTE_LibroVentasGeneral @FechaInicio DATE, @FechaFin DATE AS
SELECT CAST(FechaFactura AS DATE) AS Fecha, CodCaja, MIN(NumTicketFiscal) AS Desde, MAX(NumTicketFiscal) AS Hasta, COUNT(*) AS Facturas,
    SUM(Total) AS Total, SUM(Exento) AS Exento, SUM(SubTotal - ISNULL(Exento, 0)) AS BaseImponible, SUM(MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(NoFiscal, 0) = 0
GROUP BY CAST(FechaFactura AS DATE), CodCaja ORDER BY Fecha, CodCaja
GO
CREATE PROCEDURE REPORTE_LibroVentasGeneral_ByFechasSelected @FechaInicio DATE, @FechaFin DATE AS
SELECT CAST(h.FechaFactura AS DATE) AS Fecha, h.CodCaja, MIN(h.NumTicketFiscal) AS Desde, MAX(h.NumTicketFiscal) AS Hasta, COUNT(*) AS Facturas,
    SUM(h.Total) AS Total, SUM(h.Exento) AS Exento, SUM(h.SubTotal - ISNULL(h.Exento, 0)) AS BaseImponible, SUM(h.MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_FACTURAHDR h
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.NoFiscal, 0) = 0
    AND EXISTS (SELECT 1 FROM NORVALOR_PARAMETRIZACION_LIBROVENTA p WHERE p.CodCaja = h.CodCaja AND p.Marcado = 1
        AND p.Fecha >= CAST(h.FechaFactura AS DATE) AND p.Fecha < DATEADD(day, 1, CAST(h.FechaFactura AS DATE)))
GROUP BY CAST(h.FechaFactura AS DATE), h.CodCaja ORDER BY Fecha, h.CodCaja
GO
CREATE PROCEDURE sp_Parametrizacion_LibroVenta_SelectAll @FechaInicio DATE, @FechaFin DATE AS
SELECT Fecha, CodCaja, Marcado FROM NORVALOR_PARAMETRIZACION_LIBROVENTA
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin) ORDER BY Fecha, CodCaja
GO
CREATE PROCEDURE sp_Parametrizacion_LibroVenta_InsertorUpdate @CodCaja NVARCHAR(50), @Fecha DATE, @Check BIT AS
UPDATE NORVALOR_PARAMETRIZACION_LIBROVENTA SET Marcado = ISNULL(@Check, 0) WHERE CodCaja = @CodCaja AND Fecha = @Fecha;
INSERT INTO NORVALOR_PARAMETRIZACION_LIBROVENTA (CodCaja, Fecha, Marcado)
SELECT @CodCaja, @Fecha, ISNULL(@Check, 0)
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_PARAMETRIZACION_LIBROVENTA WHERE CodCaja = @CodCaja AND Fecha = @Fecha)
GO
CREATE PROCEDURE REPORTE_LibroDeInventario @FechaInicio DATE, @FechaFin DATE, @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen,
    e.Existencia + ISNULL((SELECT SUM(l.Cantidad) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = e.CodArticulo AND l.CodigoAlmacen = e.CodigoAlmacen
        AND l.FechaFactura >= @FechaInicio AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)), 0)
        - ISNULL((SELECT SUM(n.Cantidad) FROM NORVALOR_NCREDITOLINE n WHERE n.CodArticulo = e.CodArticulo AND n.CodigoAlmacen = e.CodigoAlmacen
        AND n.FechaNota >= @FechaInicio), 0) AS ExistenciaInicial,
    ISNULL((SELECT SUM(n.Cantidad) FROM NORVALOR_NCREDITOLINE n WHERE n.CodArticulo = e.CodArticulo AND n.CodigoAlmacen = e.CodigoAlmacen
        AND n.FechaNota >= @FechaInicio AND n.FechaNota < DATEADD(day, 1, @FechaFin)), 0) AS Entradas,
    ISNULL((SELECT SUM(l.Cantidad) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = e.CodArticulo AND l.CodigoAlmacen = e.CodigoAlmacen
        AND l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFin) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)), 0) AS Salidas,
    e.Existencia + ISNULL((SELECT SUM(l.Cantidad) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = e.CodArticulo AND l.CodigoAlmacen = e.CodigoAlmacen
        AND l.FechaFactura >= DATEADD(day, 1, @FechaFin) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)), 0)
        - ISNULL((SELECT SUM(n.Cantidad) FROM NORVALOR_NCREDITOLINE n WHERE n.CodArticulo = e.CodArticulo AND n.CodigoAlmacen = e.CodigoAlmacen
        AND n.FechaNota >= DATEADD(day, 1, @FechaFin)), 0) AS ExistenciaFinal
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoAlmacen = @CodAlmacen ORDER BY e.CodArticulo
GO
CREATE PROCEDURE REPORTE_LibroDeInventario_ByFechasSelected @FechaInicio DATE, @FechaFin DATE, @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia AS ExistenciaActual,
    ISNULL((SELECT SUM(l.Cantidad) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = e.CodArticulo AND l.CodigoAlmacen = e.CodigoAlmacen
        AND l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFin) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
        AND EXISTS (SELECT 1 FROM NORVALOR_PARAMETRIZACION_LIBROVENTA p WHERE p.CodCaja = l.CodCaja AND p.Marcado = 1
            AND p.Fecha >= CAST(l.FechaFactura AS DATE) AND p.Fecha < DATEADD(day, 1, CAST(l.FechaFactura AS DATE)))), 0) AS Salidas
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoAlmacen = @CodAlmacen ORDER BY e.CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULOS_Select_ArticulosSinMovimientoEstructura @FechaInicio DATETIME, @FechaFinal DATETIME, @GrpArticulo NVARCHAR(50) AS
SELECT a.GrpArticulo, a.NomGrpArticulo, a.CodArticulo, a.NomArticulo, a.Existencia,
    (SELECT MAX(l.FechaFactura) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = a.CodArticulo AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)) AS UltimaVenta
FROM NORVALOR_SAP_ARTICULO a
WHERE (ISNULL(@GrpArticulo, '') = '' OR a.GrpArticulo = @GrpArticulo)
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = a.CodArticulo AND l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFinal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0))
ORDER BY a.GrpArticulo, a.CodArticulo
GO
CREATE PROCEDURE NORVALOR_SAP_ARTICULOS_Select_ArticulosSinMovimiento @FechaInicio DATETIME, @FechaFinal DATETIME, @GrpArticulo NVARCHAR(50), @Categoria NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.GrpArticulo, a.Categoria, a.Existencia,
    (SELECT MAX(l.FechaFactura) FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = a.CodArticulo AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)) AS UltimaVenta
FROM NORVALOR_SAP_ARTICULO a
WHERE (ISNULL(@GrpArticulo, '') = '' OR a.GrpArticulo = @GrpArticulo) AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria)
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE l WHERE l.CodArticulo = a.CodArticulo AND l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFinal) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0))
ORDER BY a.CodArticulo
GO
