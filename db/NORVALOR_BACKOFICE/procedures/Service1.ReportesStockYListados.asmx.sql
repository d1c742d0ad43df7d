CREATE PROCEDURE sp_NORVALOR_AUDITORIA_STOCK_NEW @CodArticulo NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @CodigoAlmacen NVARCHAR(50) AS
SELECT * FROM NORVALOR_AUDITORIA_STOCK
WHERE ItemCode = @CodArticulo AND WhsCode = @CodigoAlmacen AND DocDate >= @FechaInicio AND DocDate <= @FechaFin
ORDER BY DocDate, Hora
GO
CREATE PROCEDURE sp_NORVALOR_AUDITORIA_DOCUMENTOS_STOCK @DocNum NVARCHAR(50) = NULL, @ObjType NVARCHAR(50) = NULL, @TipoDoc NVARCHAR(50) = NULL,
    @TipoDocCancel NVARCHAR(50) = NULL, @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT * FROM NORVALOR_AUDITORIA_STOCK
WHERE (ISNULL(@DocNum, '') = '' OR DocNum = @DocNum) AND (ISNULL(@ObjType, '') = '' OR ObjType = @ObjType)
    AND (ISNULL(@TipoDoc, '') = '' OR TipoDoc = @TipoDoc OR TipoDoc = @TipoDocCancel)
    AND DocDate >= @FechaInicio AND DocDate <= @FechaFin
ORDER BY DocDate, DocNum, NumLine
GO
CREATE PROCEDURE NORVALOR_TIPO_DOCUMENTO_AUDITORIA_SelectAll AS
SELECT DISTINCT TipoDoc, ObjType FROM NORVALOR_AUDITORIA_STOCK ORDER BY TipoDoc, ObjType
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_LISTADO_EXISTENCIA @Tipo NVARCHAR(50) = NULL, @CodAlmacen NVARCHAR(50) = NULL AS
SELECT e.CodArticulo, a.NomArticulo, a.GrpArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE (ISNULL(@CodAlmacen, '') = '' OR e.CodigoAlmacen = @CodAlmacen)
    AND ((@Tipo = 'P' AND e.Existencia > 0) OR (@Tipo = 'N' AND e.Existencia < 0) OR (@Tipo = 'C' AND e.Existencia = 0)
        OR ISNULL(@Tipo, '') NOT IN ('P', 'N', 'C'))
ORDER BY e.CodigoAlmacen, e.CodArticulo
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_all @FechaInicio DATETIME, @FechaFinal DATETIME, @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA
WHERE FechaCreacion >= @FechaInicio AND FechaCreacion < DATEADD(day, 1, @FechaFinal) AND CodArticulo = @CodArticulo
ORDER BY FechaCreacion
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_all1 @FechaInicio DATETIME, @FechaFinal DATETIME AS
SELECT * FROM NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA
WHERE FechaCreacion >= @FechaInicio AND FechaCreacion < DATEADD(day, 1, @FechaFinal)
ORDER BY FechaCreacion, CodArticulo
GO
CREATE PROCEDURE NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA_USUARIO_all @FechaInicio DATETIME, @FechaFinal DATETIME, @Usuario NVARCHAR(50) AS
SELECT * FROM NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA
WHERE FechaCreacion >= @FechaInicio AND FechaCreacion < DATEADD(day, 1, @FechaFinal) AND Usuario = @Usuario
ORDER BY FechaCreacion, CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectGrupoTodas_New @CodCaja NVARCHAR(50) = NULL, @FechaInicio DATETIME, @FechaFin DATETIME,
    @Moneda NVARCHAR(50) = NULL, @Articulo NVARCHAR(50) = NULL, @GrpArticulo NVARCHAR(50) = NULL, @Categoria NVARCHAR(50) = NULL AS
SELECT a.GrpArticulo, MAX(a.NomGrpArticulo) AS NomGrpArticulo, SUM(l.Cantidad) AS Cantidad,
    SUM(CASE WHEN @Moneda = 'USD' THEN l.TotalLineaUSD ELSE l.TotalLinea END) AS Total
FROM NORVALOR_FACTURALINE l LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR l.CodCaja = @CodCaja) AND (ISNULL(@Articulo, '') = '' OR l.CodArticulo = @Articulo)
    AND (ISNULL(@GrpArticulo, '') = '' OR a.GrpArticulo = @GrpArticulo) AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY a.GrpArticulo ORDER BY a.GrpArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectArticuloTodas_New @CodCaja NVARCHAR(50) = NULL, @FechaInicio DATETIME, @FechaFin DATETIME,
    @Moneda NVARCHAR(50) = NULL, @Articulo NVARCHAR(50) = NULL, @GrpArticulo NVARCHAR(50) = NULL, @Categoria NVARCHAR(50) = NULL AS
SELECT l.NumFactura, l.FechaFactura, l.CodCaja, l.CodArticulo, l.Descripcion, a.GrpArticulo, l.Cantidad,
    CASE WHEN @Moneda = 'USD' THEN l.TotalLineaUSD ELSE l.TotalLinea END AS Total
FROM NORVALOR_FACTURALINE l LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = l.CodArticulo
WHERE l.FechaFactura >= @FechaInicio AND l.FechaFactura < DATEADD(day, 1, @FechaFin)
    AND (ISNULL(@CodCaja, '') = '' OR l.CodCaja = @CodCaja) AND (ISNULL(@Articulo, '') = '' OR l.CodArticulo = @Articulo)
    AND (ISNULL(@GrpArticulo, '') = '' OR a.GrpArticulo = @GrpArticulo) AND (ISNULL(@Categoria, '') = '' OR a.Categoria = @Categoria) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
ORDER BY l.CodArticulo, l.FechaFactura, l.NumFactura
GO
CREATE PROCEDURE NORVALOR_INSUFICIENCIAS_INVENTARIO @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT Articulo, MAX(Descripcion) AS Descripcion, SUM(Cantidad) AS Cantidad, SUM(Diferencia) AS Diferencia
FROM NORVALOR_SAP_INSUFICIENCIA WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
GROUP BY Articulo ORDER BY Articulo;
SELECT * FROM NORVALOR_SAP_INSUFICIENCIA WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
ORDER BY Articulo, Fecha
GO
CREATE PROCEDURE NORVALOR_INSUFICIENCIAS_INVENTARIO_ARTICULO @FechaInicio DATETIME, @FechaFin DATETIME, @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_INSUFICIENCIA
WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin) AND Articulo = @CodArticulo
ORDER BY Fecha
GO
CREATE PROCEDURE sp_NORVALOR_COBROHDR_SelectAllListadoTodas @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) = NULL AS
SELECT NroCobro, Fecha, CodCaja, CodApertura, CodCliente, Cliente, NFactura,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoCobro / TasaUSD ELSE MontoCobro END AS MontoCobro
FROM NORVALOR_COBROSHDR WHERE Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
ORDER BY CodCaja, Fecha, NroCobro
GO
CREATE PROCEDURE sp_NORVALOR_COBROHDR_SelectAllListado @CodCaja NVARCHAR(50), @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) = NULL AS
SELECT NroCobro, Fecha, CodCaja, CodApertura, CodCliente, Cliente, NFactura,
    CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoCobro / TasaUSD ELSE MontoCobro END AS MontoCobro
FROM NORVALOR_COBROSHDR WHERE CodCaja = @CodCaja AND Fecha >= @FechaInicio AND Fecha < DATEADD(day, 1, @FechaFin)
ORDER BY Fecha, NroCobro
GO
CREATE PROCEDURE REPORTE_RecepcionDeMercancia @CodSucursal NVARCHAR(50) = NULL, @NDocumento NVARCHAR(50) = NULL, @FechaDesde DATE,
    @FechaHasta DATE, @TipoDoc NVARCHAR(50) = NULL, @CodArticulo NVARCHAR(50) = NULL AS
SELECT h.Id_Transaccion, h.FechaCreacion, h.CodSucursal, h.Sucursal, h.Id_Proveedor, h.NombreProvedor, h.Id_Orden, h.Anulado,
    l.NroLinea, l.CodArticulo, l.NombreArticulo, l.Cantidad, l.PrecioBs, l.PrecioOM, l.TotalBs, l.TotalOM, l.Lote
FROM NORVALOR_ENTRADAHDR h JOIN NORVALOR_ENTRADALINE l ON l.Id_Transaccion = h.Id_Transaccion
WHERE h.FechaCreacion >= @FechaDesde AND h.FechaCreacion < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(@CodSucursal, '') = '' OR h.CodSucursal = @CodSucursal)
    AND (ISNULL(@NDocumento, '') = '' OR h.Id_Transaccion = @NDocumento)
    AND (ISNULL(@TipoDoc, '') = '' OR (@TipoDoc = 'ANULADO' AND h.Anulado = 'SI') OR (@TipoDoc <> 'ANULADO' AND ISNULL(h.Anulado, '') <> 'SI'))
    AND (ISNULL(@CodArticulo, '') = '' OR l.CodArticulo = @CodArticulo)
ORDER BY h.Id_Transaccion, l.NroLinea
GO
CREATE PROCEDURE REPORTE_InventarioFinancieroActual @Moneda NVARCHAR(50) = NULL, @Grupo NVARCHAR(50) = NULL AS
SELECT e.CodArticulo, a.NomArticulo, a.GrpArticulo, SUM(e.Existencia) AS Existencia,
    MAX(CASE WHEN @Moneda = 'USD' THEN ISNULL(a.CostoUSD, 0) ELSE ISNULL(a.CostoBs, 0) END) AS Costo,
    SUM(e.Existencia) * MAX(CASE WHEN @Moneda = 'USD' THEN ISNULL(a.CostoUSD, 0) ELSE ISNULL(a.CostoBs, 0) END) AS Total
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE ISNULL(@Grupo, '') = '' OR a.GrpArticulo = @Grupo
GROUP BY e.CodArticulo, a.NomArticulo, a.GrpArticulo ORDER BY e.CodArticulo
GO
CREATE PROCEDURE REPORTE_InventarioGeneral @FechaI DATE, @FechaF DATE, @Grupo NVARCHAR(50) = NULL AS
SELECT s.ItemCode AS CodArticulo, MAX(s.Dscription) AS NomArticulo, s.WhsCode AS CodigoAlmacen,
    SUM(s.Inqty) AS Entradas, SUM(s.Ouqty) AS Salidas, SUM(s.Inqty - s.Ouqty) AS Movimiento
FROM NORVALOR_AUDITORIA_STOCK s LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = s.ItemCode
WHERE s.DocDate >= @FechaI AND s.DocDate < DATEADD(day, 1, @FechaF) AND (ISNULL(@Grupo, '') = '' OR a.GrpArticulo = @Grupo)
GROUP BY s.ItemCode, s.WhsCode ORDER BY s.ItemCode, s.WhsCode
GO
CREATE PROCEDURE REPORTE_ArticulosConExistenciaNegativa @IdSubgrupo NVARCHAR(50) = NULL AS
SELECT e.CodArticulo, a.NomArticulo, a.IdSubgrupo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.Existencia < 0 AND (ISNULL(@IdSubgrupo, '') = '' OR a.IdSubgrupo = @IdSubgrupo)
ORDER BY e.CodArticulo, e.CodigoAlmacen
GO
CREATE PROCEDURE Reporte_Mas_O_Menos_Vendidos @Orden NVARCHAR(50) = NULL, @Top INT, @FechaDesde DATE, @FechaHasta DATE AS
SELECT TOP (@Top) CodArticulo, MAX(Descripcion) AS Descripcion, SUM(Cantidad) AS Cantidad, SUM(TotalLinea) AS Total
FROM NORVALOR_FACTURALINE l WHERE FechaFactura >= @FechaDesde AND FechaFactura < DATEADD(day, 1, @FechaHasta) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY CodArticulo
ORDER BY CASE WHEN @Orden = 'ASC' THEN SUM(Cantidad) ELSE 0 - SUM(Cantidad) END, CodArticulo
GO
CREATE PROCEDURE REPORTE_TrasladosDeMercancia @CodSucursal NVARCHAR(50) = NULL, @NDocumento NVARCHAR(50) = NULL, @FechaDesde DATE,
    @FechaHasta DATE, @TipoDoc NVARCHAR(50) = NULL, @CodArticulo NVARCHAR(50) = NULL AS
SELECT h.NDocumento, h.Fecha, h.CodSucursalOrigen, h.CodAlmOrigen, h.NomAlmOrigen, h.CodSucursalDestino, h.CodAlDestino,
    h.NomAlmDestino, h.Recibido, l.NroLinea, l.CodArticulo, l.NomArticulo, l.Cantidad, l.Lote
FROM NORVALOR_TRASLADOHDR h JOIN NORVALOR_TRASLADOLINE l ON l.NDocumento = h.NDocumento
WHERE h.Fecha >= @FechaDesde AND h.Fecha < DATEADD(day, 1, @FechaHasta)
    AND (ISNULL(@NDocumento, '') = '' OR h.NDocumento = @NDocumento)
    AND (ISNULL(@CodSucursal, '') = '' OR (@TipoDoc = 'ENTRADA' AND h.CodSucursalDestino = @CodSucursal)
        OR (ISNULL(@TipoDoc, '') <> 'ENTRADA' AND h.CodSucursalOrigen = @CodSucursal))
    AND (ISNULL(@CodArticulo, '') = '' OR l.CodArticulo = @CodArticulo)
ORDER BY h.NDocumento, l.NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_APERTURACAJA_SelectAllListadoTodas @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) = NULL AS
SELECT c.NroCierre, c.CodCaja, c.CodApertura, a.FechaApertura, c.FechaCierre, c.NcorteZ, c.CodVendedorPOS,
    CASE WHEN @Moneda = 'USD' THEN ISNULL(c.dolares, 0) + ISNULL(c.transferenciaUSD, 0) + ISNULL(c.tarjetaUSD, 0)
        WHEN @Moneda = 'EUR' THEN ISNULL(c.euros, 0) + ISNULL(c.transferenciaEuros, 0) + ISNULL(c.tarjetaEuros, 0)
        WHEN @Moneda = 'COP' THEN ISNULL(c.Pesos, 0) + ISNULL(c.transferenciaPesos, 0) + ISNULL(c.tarjetaPesos, 0)
        ELSE ISNULL(c.Total, 0) END AS Total,
    c.Egresos, c.Sobrante
FROM NORVALOR_CIERRE c LEFT JOIN NORVALOR_APERTURACAJA a ON a.CodApertura = c.CodApertura
WHERE c.FechaCierre >= @FechaInicio AND c.FechaCierre < DATEADD(day, 1, @FechaFin)
ORDER BY c.CodCaja, c.FechaCierre, c.NroCierre
GO
