CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_SelectAllListadoCajas @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) AS
SELECT CodCaja, COUNT(*) AS Cierres,
    SUM(CASE WHEN @Moneda = 'USD' THEN ISNULL(dolares, 0) + ISNULL(transferenciaUSD, 0) + ISNULL(tarjetaUSD, 0)
        WHEN @Moneda = 'EUR' THEN ISNULL(euros, 0) + ISNULL(transferenciaEuros, 0) + ISNULL(tarjetaEuros, 0)
        WHEN @Moneda = 'COP' THEN ISNULL(Pesos, 0) + ISNULL(transferenciaPesos, 0) + ISNULL(tarjetaPesos, 0)
        ELSE ISNULL(Total, 0) END) AS Total,
    SUM(ISNULL(Egresos, 0)) AS Egresos, SUM(ISNULL(Sobrante, 0)) AS Sobrante
FROM NORVALOR_CIERRE
WHERE FechaCierre >= @FechaInicio AND FechaCierre < DATEADD(day, 1, @FechaFin)
GROUP BY CodCaja ORDER BY CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_SelectAllListado @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) AS
SELECT c.NroCierre, c.CodCaja, c.CodApertura, a.FechaApertura, c.FechaCierre, c.NcorteZ, c.CodVendedorPOS,
    CASE WHEN @Moneda = 'USD' THEN ISNULL(c.dolares, 0) + ISNULL(c.transferenciaUSD, 0) + ISNULL(c.tarjetaUSD, 0)
        WHEN @Moneda = 'EUR' THEN ISNULL(c.euros, 0) + ISNULL(c.transferenciaEuros, 0) + ISNULL(c.tarjetaEuros, 0)
        WHEN @Moneda = 'COP' THEN ISNULL(c.Pesos, 0) + ISNULL(c.transferenciaPesos, 0) + ISNULL(c.tarjetaPesos, 0)
        ELSE ISNULL(c.Total, 0) END AS Total,
    c.Egresos, c.Sobrante
FROM NORVALOR_CIERRE c LEFT JOIN NORVALOR_APERTURACAJA a ON a.CodApertura = c.CodApertura
WHERE c.CodCaja = @CodCaja AND c.FechaCierre >= @FechaInicio AND c.FechaCierre < DATEADD(day, 1, @FechaFin)
ORDER BY c.FechaCierre, c.NroCierre
GO
CREATE PROCEDURE sp_NORVALOR_CIERRE_SelectRowFecha @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_CIERRE
WHERE CodCaja = @CodCaja AND FechaCierre >= @FechaInicio AND FechaCierre < DATEADD(day, 1, @FechaFin)
ORDER BY FechaCierre, NroCierre
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_ListadoSelectRow @FechaInicio DATE, @FechaFin DATE, @Motivo NVARCHAR(250), @CodTenedorV NVARCHAR(100), @AprobadoPor NVARCHAR(100), @TipoMoneda NVARCHAR(100) AS
SELECT h.NroTransaccion, h.TipoTransaccion, h.Motivo, h.FechaTransaccion, h.HoraEmision, h.CodTenedorV, h.NomTenedorV, h.AprobadoPor, h.usuario,
    h.SucursalOrigen, h.NomReceptor, h.Comentario, h.Anulado, SUM(l.Monto) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDALINE l ON l.NroTransaccion = h.NroTransaccion
WHERE h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@Motivo, '') = '' OR h.Motivo = @Motivo) AND (ISNULL(@CodTenedorV, '') = '' OR h.CodTenedorV = @CodTenedorV)
    AND (ISNULL(@AprobadoPor, '') = '' OR h.AprobadoPor = @AprobadoPor) AND (ISNULL(@TipoMoneda, '') = '' OR l.TipoMoneda = @TipoMoneda)
GROUP BY h.NroTransaccion, h.TipoTransaccion, h.Motivo, h.FechaTransaccion, h.HoraEmision, h.CodTenedorV, h.NomTenedorV, h.AprobadoPor, h.usuario,
    h.SucursalOrigen, h.NomReceptor, h.Comentario, h.Anulado
ORDER BY h.FechaTransaccion, h.NroTransaccion
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDALINE_ListadoSelectedRow @NroTransaccion NVARCHAR(100), @TipoMoneda NVARCHAR(100) AS
SELECT NroTransaccion, NroLinea, TipoMoneda, CodTipoMoneda, Monto, TasaUSD, TasaEUR, TasaCOP FROM NORVALOR_MOVIMIENTOS_BOVEDALINE
WHERE NroTransaccion = @NroTransaccion AND (ISNULL(@TipoMoneda, '') = '' OR TipoMoneda = @TipoMoneda) ORDER BY NroLinea
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_MotivosEgresosRealizados AS
SELECT DISTINCT Motivo FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE ISNULL(Motivo, '') <> '' ORDER BY Motivo
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_TenedoresdeValorEgresosRealizados AS
SELECT DISTINCT CodTenedorV, NomTenedorV FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE ISNULL(CodTenedorV, '') <> '' ORDER BY CodTenedorV
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAHDR_UsuariosEgresosRealizados AS
SELECT DISTINCT AprobadoPor FROM NORVALOR_MOVIMIENTOS_BOVEDAHDR WHERE ISNULL(AprobadoPor, '') <> '' ORDER BY AprobadoPor
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_ListadoSelectRow @FechaInicio DATE, @FechaFin DATE, @Motivo NVARCHAR(250), @CodTenedorV NVARCHAR(100), @AprobadoPor NVARCHAR(100), @TipoMoneda NVARCHAR(100) AS
SELECT h.NroTransaccion, h.TipoTransaccion, h.Motivo, h.FechaTransaccion, h.HoraEmision, h.CodTenedorV, h.NomTenedorV, h.AprobadoPor, h.usuario,
    h.SucursalOrigen, h.NomReceptor, h.Comentario, h.Anulado, SUM(l.Monto) AS Monto
FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR h JOIN NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE l ON l.NroTransaccion = h.NroTransaccion
WHERE h.FechaTransaccion >= @FechaInicio AND h.FechaTransaccion < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@Motivo, '') = '' OR h.Motivo = @Motivo) AND (ISNULL(@CodTenedorV, '') = '' OR h.CodTenedorV = @CodTenedorV)
    AND (ISNULL(@AprobadoPor, '') = '' OR h.AprobadoPor = @AprobadoPor) AND (ISNULL(@TipoMoneda, '') = '' OR l.TipoMoneda = @TipoMoneda)
GROUP BY h.NroTransaccion, h.TipoTransaccion, h.Motivo, h.FechaTransaccion, h.HoraEmision, h.CodTenedorV, h.NomTenedorV, h.AprobadoPor, h.usuario,
    h.SucursalOrigen, h.NomReceptor, h.Comentario, h.Anulado
ORDER BY h.FechaTransaccion, h.NroTransaccion
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE_ListadoSelectedRow @NroTransaccion NVARCHAR(100), @TipoMoneda NVARCHAR(100) AS
SELECT NroTransaccion, NroLinea, TipoMoneda, CodTipoMoneda, Monto, TasaUSD, TasaEUR, TasaCOP FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSLINE
WHERE NroTransaccion = @NroTransaccion AND (ISNULL(@TipoMoneda, '') = '' OR TipoMoneda = @TipoMoneda) ORDER BY NroLinea
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_MotivosIngresosRealizados AS
SELECT DISTINCT Motivo FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE ISNULL(Motivo, '') <> '' ORDER BY Motivo
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_TenedoresdeValorIngresosRealizados AS
SELECT DISTINCT CodTenedorV, NomTenedorV FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE ISNULL(CodTenedorV, '') <> '' ORDER BY CodTenedorV
GO
CREATE PROCEDURE Sp_NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR_UsuariosIngresosRealizados AS
SELECT DISTINCT AprobadoPor FROM NORVALOR_MOVIMIENTOS_BOVEDAINGRESOSHDR WHERE ISNULL(AprobadoPor, '') <> '' ORDER BY AprobadoPor
GO
CREATE PROCEDURE Reporte_MovimientoDeProductoTipoDoc @Grupo NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT l.CodArticulo AS CodArticulo, MAX(l.Descripcion) AS Descripcion, 'FA' AS TipoDoc, COUNT(*) AS Documentos, SUM(-l.Cantidad) AS Cantidad
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE (ISNULL(@Grupo, '') = '' OR a.GrpArticulo = @Grupo) AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFin)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
GROUP BY l.CodArticulo
UNION ALL
SELECT l.CodArticulo, MAX(l.Descripcion), 'NC', COUNT(*), SUM(l.Cantidad)
FROM NORVALOR_NCREDITOHDR h JOIN NORVALOR_NCREDITOLINE l ON l.NumNota = h.NumNota AND l.CodCaja = h.CodCaja
    LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE (ISNULL(@Grupo, '') = '' OR a.GrpArticulo = @Grupo) AND h.FechaNota >= @FechaInicio AND h.FechaNota < DATEADD(day, 1, @FechaFin)
GROUP BY l.CodArticulo
ORDER BY CodArticulo, TipoDoc
GO
CREATE PROCEDURE Reporte_MovimientoDeProductoTipoDoc_XCodArticulo @CodArticulo NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT 'FA' AS TipoDoc, h.NumFactura AS NumDocumento, h.FechaFactura AS Fecha, h.CodCaja, -l.Cantidad AS Cantidad
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE l.CodArticulo = @CodArticulo AND h.FechaFactura >= @FechaInicio AND h.FechaFactura < DATEADD(day, 1, @FechaFin)
    AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
UNION ALL
SELECT 'NC', h.NumNota, h.FechaNota, h.CodCaja, l.Cantidad
FROM NORVALOR_NCREDITOHDR h JOIN NORVALOR_NCREDITOLINE l ON l.NumNota = h.NumNota AND l.CodCaja = h.CodCaja
WHERE l.CodArticulo = @CodArticulo AND h.FechaNota >= @FechaInicio AND h.FechaNota < DATEADD(day, 1, @FechaFin)
ORDER BY Fecha, TipoDoc, NumDocumento
GO
CREATE PROCEDURE REPORTE_VentasPorVendedor @FechaDesde DATE, @FechaHasta DATE, @CodVendedor NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT CodigoVendedorPOS, MAX(NombreVendedorPOS) AS NombreVendedorPOS, COUNT(*) AS Facturas,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total * 1.0 / TasaUSD ELSE Total END) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta) AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
    AND (ISNULL(@CodVendedor, '') = '' OR CodigoVendedorPOS = @CodVendedor)
GROUP BY CodigoVendedorPOS ORDER BY CodigoVendedorPOS
GO
CREATE PROCEDURE REPORTE_Vendedores @FechaI DATETIME, @FechaF DATETIME, @Vendedor NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT h.NumFactura, h.FechaFactura, h.CodCaja, h.NomCliente, l.CodVendedorPOS, l.CodArticulo, l.Descripcion, l.Cantidad,
    CASE WHEN @Moneda = 'USD' AND l.TasaUSD > 0 THEN l.TotalLinea * 1.0 / l.TasaUSD ELSE l.TotalLinea END AS TotalLinea
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaI AND h.FechaFactura < DATEADD(day, 1, @FechaF) AND ISNULL(h.EnEspera, 0) = 0 AND ISNULL(h.Anulado, 0) = 0
    AND (ISNULL(@Vendedor, '') = '' OR ISNULL(NULLIF(l.CodVendedorPOS, ''), h.CodigoVendedorPOS) = @Vendedor)
ORDER BY h.FechaFactura, h.NumFactura, l.NumLineas
GO
CREATE PROCEDURE NORVALOR_ANTICIPOCLIENTE_ListadoAnticiposPorCaja @FechaInicio DATETIME, @FechaFinal DATETIME, @CodigoCaja NVARCHAR(50) AS
SELECT NroDoc, Fecha, Hora, CodCaja, CodApertura, CodCliente, NomCliente, NomVendedorPOS, Monto, MontoUSD, Comentario FROM NORVALOR_ANTICIPOCLIENTE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND (ISNULL(@CodigoCaja, '') = '' OR CodCaja = @CodigoCaja)
ORDER BY Fecha, Hora, NroDoc
GO
CREATE PROCEDURE NORVALOR_ANTICIPOCLIENTE_ListadoAnticiposPorCliente @FechaInicio DATETIME, @FechaFinal DATETIME, @CodCliente NVARCHAR(50) AS
SELECT NroDoc, Fecha, Hora, CodCaja, CodApertura, CodCliente, NomCliente, NomVendedorPOS, Monto, MontoUSD, Comentario FROM NORVALOR_ANTICIPOCLIENTE
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal) AND (ISNULL(@CodCliente, '') = '' OR CodCliente = @CodCliente)
ORDER BY Fecha, Hora, NroDoc
GO
CREATE PROCEDURE NORVALOR_Select_EstadoCuenta_SaldoAFavorCliente_LISTADO @CodCliente NVARCHAR(50), @FechaInicio DATE, @FechaFinal DATE AS
SELECT CodCliente, NomCliente, Fecha, Hora, NumDoc, TipoDoc, CodCaja, CodApertura, MontoAFavorUSD, SaldoUSDAnterior, SaldoUSD, Tasa
FROM NORVALOR_SaldoAFavorClienteHistorico
WHERE CodCliente = @CodCliente AND Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFinal)
ORDER BY Fecha, Hora
GO
CREATE PROCEDURE NORVALOR_COTIZACION_SelectReporte @FechaDesde DATETIME, @FechaHasta DATETIME, @CodigoCaja NVARCHAR(50) AS
SELECT h.NumFactura AS NCotizacion, h.FechaFactura, h.CodCaja, h.CodCliente, h.NomCliente, h.NombreVendedorPOS, h.Procesado,
    l.NumLineas, l.CodArticulo, l.Descripcion, l.Cantidad, l.Precio, l.TotalLinea, h.Total
FROM NORVALOR_COTIZACIONHDR h JOIN NORVALOR_COTIZACIONLINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.FechaFactura >= @FechaDesde AND h.FechaFactura < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR h.CodCaja = @CodigoCaja)
ORDER BY h.FechaFactura, h.NumFactura, l.NumLineas
GO
CREATE PROCEDURE NORVALOR_COTIZACIONHDR_SELECT_LISTADO @FechaDesde DATETIME, @FechaHasta DATETIME, @CodigoCaja NVARCHAR(50) AS
SELECT NumFactura AS NCotizacion, FechaFactura, CodCaja, CodCliente, NomCliente, NombreVendedorPOS, SubTotal, MontoImpuesto, Total, Procesado
FROM NORVALOR_COTIZACIONHDR
WHERE FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta) AND (ISNULL(@CodigoCaja, '') = '' OR CodCaja = @CodigoCaja)
ORDER BY FechaFactura, NumFactura
GO
