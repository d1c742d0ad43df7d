CREATE PROCEDURE NORVALOR_FACTURAS_POR_CLIENTE @FechaInicio DATETIME, @FechaFin DATETIME, @Cedula NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT 'FA' AS TipoDoc, NumFactura AS NumDocumento, FechaFactura AS Fecha, CodCaja, CodApertura, CodCliente, NomCliente, Rif,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END AS Total
FROM NORVALOR_FACTURAHDR
WHERE Rif = @Cedula AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(EnEspera, 0) = 0
UNION ALL
SELECT 'NC', NumNota, FechaNota, CodCaja, CodApertura, CodCliente, NomCliente, Rif,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN -Total * 1.0 / TasaUSD ELSE -Total END
FROM NORVALOR_NCREDITOHDR
WHERE Rif = @Cedula AND FechaNota >= @FechaInicio AND FechaNota < DATEADD(day, 1, @FechaFin)
ORDER BY Fecha, NumDocumento
GO
CREATE PROCEDURE NORVALOR_FACTURAS_POR_CLIENTE_LINE @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @Moneda NVARCHAR(50), @TipoDoc NVARCHAR(50) AS
SELECT NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Precio * 1.0 / TasaUSD ELSE Precio END AS Precio,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN TotalLinea * 1.0 / TasaUSD ELSE TotalLinea END AS TotalLinea
FROM NORVALOR_FACTURALINE
WHERE @TipoDoc <> 'NC' AND NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
UNION ALL
SELECT NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Precio * 1.0 / TasaUSD ELSE Precio END,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN TotalLinea * 1.0 / TasaUSD ELSE TotalLinea END
FROM NORVALOR_NCREDITOLINE
WHERE @TipoDoc = 'NC' AND NumNota = @NumFactura AND CodCaja = @CodCaja
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_FACTURAS_POR_CLIENTE_TODOS @FechaInicio DATETIME, @FechaFin DATETIME, @CodCliente NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT NumFactura, FechaFactura, CodCaja, CodApertura, CodCliente, NomCliente, FacturaACredito,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END AS Total
FROM NORVALOR_FACTURAHDR
WHERE CodCliente = @CodCliente AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(EnEspera, 0) = 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectReportedeOperacionesPorHora @FechaInicio DATETIME, @FechaFin DATETIME, @HoraInicio TIME, @HoraFin TIME, @CodCaja NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT LEFT(Hora, 2) AS Hora, COUNT(*) AS Operaciones,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin) AND Hora >= @HoraInicio AND Hora <= @HoraFin
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GROUP BY LEFT(Hora, 2) ORDER BY LEFT(Hora, 2)
GO
CREATE PROCEDURE NORVALOR_GetReporteCostoGananciaByRangoFecha @FechaInicio DATE, @FechaFin DATE, @Moneda NVARCHAR(50), @CodArticulo NVARCHAR(50), @GrpArt NVARCHAR(50), @Categoria NVARCHAR(50) AS
SELECT l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad,
    SUM(CASE WHEN @Moneda = 'USD' THEN ISNULL(l.TotalLineaUSD, 0) ELSE l.TotalLinea END) AS Venta,
    SUM(l.Cantidad * CASE WHEN @Moneda = 'USD' THEN ISNULL(l.CostoUsd, 0) ELSE ISNULL(l.CostoBs, 0) END) AS Costo,
    SUM(CASE WHEN @Moneda = 'USD' THEN ISNULL(l.TotalLineaUSD, 0) - l.Cantidad * ISNULL(l.CostoUsd, 0) ELSE l.TotalLinea - l.Cantidad * ISNULL(l.CostoBs, 0) END) AS Ganancia
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFin) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
    AND (ISNULL(@CodArticulo, '') = '' OR l.CodArticulo = @CodArticulo) AND (ISNULL(@GrpArt, '') = '' OR a.GrpArticulo = @GrpArt)
    AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria)
GROUP BY l.CodArticulo ORDER BY l.CodArticulo
GO
CREATE PROCEDURE NORVALOR_GetReporteCostoGanancia @Moneda NVARCHAR(50), @CodArticulo NVARCHAR(50), @GrpArt NVARCHAR(50), @Categoria NVARCHAR(50) AS
SELECT l.CodArticulo, MAX(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad,
    SUM(CASE WHEN @Moneda = 'USD' THEN ISNULL(l.TotalLineaUSD, 0) ELSE l.TotalLinea END) AS Venta,
    SUM(l.Cantidad * CASE WHEN @Moneda = 'USD' THEN ISNULL(l.CostoUsd, 0) ELSE ISNULL(l.CostoBs, 0) END) AS Costo,
    SUM(CASE WHEN @Moneda = 'USD' THEN ISNULL(l.TotalLineaUSD, 0) - l.Cantidad * ISNULL(l.CostoUsd, 0) ELSE l.TotalLinea - l.Cantidad * ISNULL(l.CostoBs, 0) END) AS Ganancia
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
    AND (ISNULL(@CodArticulo, '') = '' OR l.CodArticulo = @CodArticulo) AND (ISNULL(@GrpArt, '') = '' OR a.GrpArticulo = @GrpArt)
    AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria)
GROUP BY l.CodArticulo ORDER BY l.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FA_NC_SelectCabeceraListadoVentasACredito @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50), @Cliente NVARCHAR(50), @Vendedor NVARCHAR(50) AS
SELECT 'FA' AS TipoDoc, NumFactura AS Ndoc, FechaFactura AS Fecha, CodCaja, CodApertura, CodCliente, NomCliente, CodigoVendedorPOS, NombreVendedorPOS,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END AS Total,
    CASE WHEN @Moneda = 'USD' THEN MontoSinAplicarUSD ELSE MontoSinAplicar END AS Saldo
FROM NORVALOR_FACTURAHDR
WHERE FacturaACredito = 1 AND ISNULL(EnEspera, 0) = 0 AND FechaFactura >= @FechaInicio AND FechaFactura < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja) AND (ISNULL(@Cliente, '') = '' OR CodCliente = @Cliente)
    AND (ISNULL(@Vendedor, '') = '' OR CodigoVendedorPOS = @Vendedor)
UNION ALL
SELECT 'NC', n.NumNota, n.FechaNota, n.CodCaja, n.CodApertura, n.CodCliente, n.NomCliente, n.CodigoVendedorPOS, n.NombreVendedorPOS,
    CASE WHEN @Moneda = 'USD' AND n.TasaUSD > 0 THEN -n.Total * 1.0 / n.TasaUSD ELSE -n.Total END, 0
FROM NORVALOR_NCREDITOHDR n JOIN NORVALOR_FACTURAHDR f ON f.NumFactura = n.FacturaAfectada AND f.CodCaja = n.CodCajaFactAfectada
WHERE f.FacturaACredito = 1 AND n.FechaNota >= @FechaInicio AND n.FechaNota < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR n.CodCaja = @CodCaja) AND (ISNULL(@Cliente, '') = '' OR n.CodCliente = @Cliente)
    AND (ISNULL(@Vendedor, '') = '' OR n.CodigoVendedorPOS = @Vendedor)
ORDER BY Fecha, Ndoc
GO
CREATE PROCEDURE NORVALOR_FA_NC_VentasCredito_LINE @Ndoc NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @TipoDoc NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN TotalLinea * 1.0 / TasaUSD ELSE TotalLinea END AS TotalLinea
FROM NORVALOR_FACTURALINE
WHERE @TipoDoc <> 'NC' AND NumFactura = @Ndoc AND CodCaja = @CodCaja AND CodApertura = @CodApertura
UNION ALL
SELECT NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN TotalLinea * 1.0 / TasaUSD ELSE TotalLinea END
FROM NORVALOR_NCREDITOLINE
WHERE @TipoDoc = 'NC' AND NumNota = @Ndoc AND CodCaja = @CodCaja
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectCabeceraListadoAbonoFactura @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50), @Cliente NVARCHAR(50), @Vendedor NVARCHAR(50) AS
SELECT h.NumFactura, h.FechaFactura, h.CodCaja, h.CodApertura, h.CodCliente, h.NomCliente, h.RefFactCredito,
    CASE WHEN @Moneda = 'USD' AND h.TasaUSD > 0 THEN h.Total * 1.0 / h.TasaUSD ELSE h.Total END AS Total,
    SUM(CASE WHEN @Moneda = 'USD' THEN r.TotalAbonadoUSD ELSE r.TotalAbonado END) AS Abonado,
    CASE WHEN @Moneda = 'USD' THEN h.MontoSinAplicarUSD ELSE h.MontoSinAplicar END AS Saldo
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_RECIBOCOBROLINE r ON r.NFactura = h.NumFactura AND r.CodCajaFactura = h.CodCaja
WHERE h.FacturaACredito = 1 AND ISNULL(r.Anulado, 0) = 0 AND r.Fecha >= @FechaInicio AND r.Fecha < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR h.CodCaja = @CodCaja) AND (ISNULL(@Cliente, '') = '' OR h.CodCliente = @Cliente)
    AND (ISNULL(@Vendedor, '') = '' OR h.CodigoVendedorPOS = @Vendedor)
GROUP BY h.NumFactura, h.FechaFactura, h.CodCaja, h.CodApertura, h.CodCliente, h.NomCliente, h.RefFactCredito, h.Total, h.TasaUSD, h.MontoSinAplicar, h.MontoSinAplicarUSD
ORDER BY h.FechaFactura, h.NumFactura
GO
CREATE PROCEDURE NORVALOR_RECIBOCOBROLINE_SelectListadoAbonoFactura @NFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @RefFacturaCred NVARCHAR(50) AS
SELECT NroRecibo, NroCobro, Fecha, Hora, CodCaja, TotalDeuda, TotalAbonado, MontoSinAplicar, TotalDeudaUSD, TotalAbonadoUSD, MontoSinAplicarUSD
FROM NORVALOR_RECIBOCOBROLINE
WHERE NFactura = @NFactura AND CodCajaFactura = @CodCaja AND CodAperturaFactura = @CodApertura AND ISNULL(Anulado, 0) = 0
    AND (ISNULL(@RefFacturaCred, '') = '' OR RefFactCredito = @RefFacturaCred)
ORDER BY Fecha, Hora
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectReporteListadoAbonoFactura @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50), @Cliente NVARCHAR(50), @Vendedor NVARCHAR(50) AS
SELECT h.NumFactura, h.FechaFactura, h.CodCliente, h.NomCliente, r.NroRecibo, r.NroCobro, r.Fecha, r.CodCaja,
    CASE WHEN @Moneda = 'USD' THEN r.TotalDeudaUSD ELSE r.TotalDeuda END AS Deuda,
    CASE WHEN @Moneda = 'USD' THEN r.TotalAbonadoUSD ELSE r.TotalAbonado END AS Abonado,
    CASE WHEN @Moneda = 'USD' THEN r.MontoSinAplicarUSD ELSE r.MontoSinAplicar END AS Saldo
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_RECIBOCOBROLINE r ON r.NFactura = h.NumFactura AND r.CodCajaFactura = h.CodCaja
WHERE h.FacturaACredito = 1 AND ISNULL(r.Anulado, 0) = 0 AND r.Fecha >= @FechaInicio AND r.Fecha < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR h.CodCaja = @CodCaja) AND (ISNULL(@Cliente, '') = '' OR h.CodCliente = @Cliente)
    AND (ISNULL(@Vendedor, '') = '' OR h.CodigoVendedorPOS = @Vendedor)
ORDER BY h.NumFactura, r.Fecha, r.NroRecibo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCliente @CodCliente NVARCHAR(50) AS
SELECT NumFactura, FechaFactura, FechaVencimiento, CodCaja, CodApertura, CodCliente, NomCliente, Total, MontoSinAplicar, MontoSinAplicarUSD
FROM NORVALOR_FACTURAHDR
WHERE CodCliente = @CodCliente AND FacturaACredito = 1 AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND ISNULL(MontoSinAplicar, 0) > 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCaja @CodCaja NVARCHAR(50) AS
SELECT NumFactura, FechaFactura, FechaVencimiento, CodCaja, CodApertura, CodCliente, NomCliente, Total, MontoSinAplicar, MontoSinAplicarUSD
FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND FacturaACredito = 1 AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND ISNULL(MontoSinAplicar, 0) > 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarCajaFechaEspec @CodCaja NVARCHAR(50), @FechaDesde DATE, @FechaHasta DATE AS
SELECT NumFactura, FechaFactura, FechaVencimiento, CodCaja, CodApertura, CodCliente, NomCliente, Total, MontoSinAplicar, MontoSinAplicarUSD
FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND FacturaACredito = 1 AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND ISNULL(MontoSinAplicar, 0) > 0
    AND FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta)
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_GetListadoFacturasCreditoPorCobrarClienteFechaEspec @CodCliente NVARCHAR(50), @FechaDesde DATE, @FechaHasta DATE AS
SELECT NumFactura, FechaFactura, FechaVencimiento, CodCaja, CodApertura, CodCliente, NomCliente, Total, MontoSinAplicar, MontoSinAplicarUSD
FROM NORVALOR_FACTURAHDR
WHERE CodCliente = @CodCliente AND FacturaACredito = 1 AND ISNULL(Anulado, 0) = 0 AND ISNULL(EnEspera, 0) = 0 AND ISNULL(MontoSinAplicar, 0) > 0
    AND FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta)
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_NCREDITOLINE_Solo_SelectRowSeleccion_New @NumNota NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT NumLineas, CodArticulo, Descripcion, Cantidad,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Precio * 1.0 / TasaUSD ELSE Precio END AS Precio,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto * 1.0 / TasaUSD ELSE MontoImpuesto END AS MontoImpuesto,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN TotalLinea * 1.0 / TasaUSD ELSE TotalLinea END AS TotalLinea
FROM NORVALOR_NCREDITOLINE l
WHERE NumNota = @NumNota AND CodCaja = @CodCaja
    AND EXISTS (SELECT 1 FROM NORVALOR_NCREDITOHDR h WHERE h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja AND ISNULL(h.CodApertura, '') = ISNULL(@CodApertura, ''))
ORDER BY NumLineas
GO
CREATE PROCEDURE PA_LISTADO_COBRO_FORMA_PAGO @FechaDesde DATETIME, @FechaHasta DATETIME, @CodigoCaja NVARCHAR(50), @FormaPago NVARCHAR(100) AS
SELECT h.NroCobro, h.Fecha, h.Hora, h.CodCaja, h.CodCliente, h.Cliente, h.NFactura, h.MontoCobro
FROM NORVALOR_COBROSHDR h
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR h.CodCaja = @CodigoCaja)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSLINE l WHERE l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja AND (ISNULL(@FormaPago, '') = '' OR l.FormadePago = @FormaPago))
ORDER BY h.Fecha, h.NroCobro;
SELECT l.NroCobro, l.NroLinea, l.FormadePago, l.TipoCobro, l.Monto, l.MontoUSD, l.NTransaccion, l.NombreBanco
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR h.CodCaja = @CodigoCaja)
    AND (ISNULL(@FormaPago, '') = '' OR l.FormadePago = @FormaPago)
ORDER BY l.NroCobro, l.NroLinea
GO
CREATE PROCEDURE PA_LISTADO_COBROS_OTRAS_MONEDAS @FechaDesde DATETIME, @FechaHasta DATETIME, @CodigoCaja NVARCHAR(50), @TipoCobro NVARCHAR(50), @Moneda NVARCHAR(50), @TipoCobroIGTF NVARCHAR(50) AS
SELECT h.NroCobro, h.Fecha, h.Hora, h.CodCaja, h.CodCliente, h.Cliente, h.NFactura, h.MontoCobro
FROM NORVALOR_COBROSHDR h
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR h.CodCaja = @CodigoCaja)
    AND EXISTS (SELECT 1 FROM NORVALOR_COBROSLINE l WHERE l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja AND ISNULL(l.MontoUSD, 0) <> 0
        AND (ISNULL(@TipoCobro, '') = '' OR l.TipoCobro = @TipoCobro) AND (ISNULL(@TipoCobroIGTF, '') = '' OR l.TipoCobroIGTF = @TipoCobroIGTF))
ORDER BY h.Fecha, h.NroCobro;
SELECT l.NroCobro, l.NroLinea, l.FormadePago, l.TipoCobro, l.TipoCobroIGTF, l.MontoUSD, l.Tasa, l.Monto, @Moneda AS Moneda
FROM NORVALOR_COBROSHDR h JOIN NORVALOR_COBROSLINE l ON l.NroCobro = h.NroCobro AND l.CodCaja = h.CodCaja
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR h.CodCaja = @CodigoCaja)
    AND ISNULL(l.MontoUSD, 0) <> 0 AND (ISNULL(@TipoCobro, '') = '' OR l.TipoCobro = @TipoCobro)
    AND (ISNULL(@TipoCobroIGTF, '') = '' OR l.TipoCobroIGTF = @TipoCobroIGTF)
ORDER BY l.NroCobro, l.NroLinea
GO
