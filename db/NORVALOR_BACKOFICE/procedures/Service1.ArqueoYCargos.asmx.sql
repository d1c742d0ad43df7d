CREATE PROCEDURE sp_NORVALOR_SUB_REPORTE1_IOD @FechaInicio DATETIME, @FechaFin DATETIME AS
SELECT FechaFactura, COUNT(*) AS Facturas, SUM(SubTotal) AS SubTotal, SUM(MontoImpuesto) AS MontoImpuesto,
SUM(Exento) AS Exento, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(EnEspera, 0) = 0
GROUP BY FechaFactura ORDER BY FechaFactura
GO
CREATE PROCEDURE PA_LISTADO_COBRO_FORMA_PAGO_SUCURSAL @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(250), @IdSucursal NVARCHAR(250) AS
SELECT NroCobro, Fecha, NFactura, CodCaja, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaDesde AND Fecha <= @FechaHasta AND (@CodCaja = '' OR CodCaja = @CodCaja) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal)
GROUP BY NroCobro, Fecha, NFactura, CodCaja ORDER BY NroCobro;
SELECT FormadePago, TipoCobro, COUNT(*) AS Cantidad, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaDesde AND Fecha <= @FechaHasta AND (@CodCaja = '' OR CodCaja = @CodCaja) AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal)
GROUP BY FormadePago, TipoCobro ORDER BY FormadePago
GO
CREATE PROCEDURE sp_NORVALOR_INFORME_VentasGeneralesSucursal @FechaDesde DATETIME, @FechaHasta DATETIME, @CodCaja NVARCHAR(250), @IdSucursal NVARCHAR(250) AS
SELECT CodCaja, FechaFactura, COUNT(*) AS Facturas, SUM(SubTotal) AS SubTotal, SUM(MontoImpuesto) AS MontoImpuesto,
SUM(Exento) AS Exento, SUM(Total) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura >= @FechaDesde AND FechaFactura <= @FechaHasta AND (@CodCaja = '' OR CodCaja = @CodCaja) AND ISNULL(EnEspera, 0) = 0
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_CAJA_CONSOLIDADO WHERE IDSucursal = @IdSucursal)
GROUP BY CodCaja, FechaFactura ORDER BY CodCaja, FechaFactura
GO
CREATE PROCEDURE NORVALOR_FACTURAS_POR_CLIENTE_LINE1 @NumFactura NVARCHAR(250), @FechaInicio DATETIME, @FechaFin DATETIME, @CodCaja NVARCHAR(250), @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin
ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_VerifyAddUser @CodApertura NVARCHAR(250) AS
SELECT CodigoVendedorPOS, NombreVendedorPOS, Orden FROM NORVALOR_ARQUEOCAJA
WHERE CodApertura = @CodApertura AND Arqueo = 0
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateAperturaCajaUser @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @NombreVendedorPOS NVARCHAR(250) AS
UPDATE NORVALOR_ARQUEOCAJA SET NombreVendedorPOS = @NombreVendedorPOS
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS;
INSERT INTO NORVALOR_ARQUEOCAJA (CodApertura, CodigoVendedorPOS, NombreVendedorPOS, Orden, Arqueo, MontoApertura, FechaCreacion, Usuario)
SELECT @CodApertura, @CodigoVendedorPOS, @NombreVendedorPOS, MAX(Orden) + 1, 0, 0, GETDATE(), MAX(Usuario)
FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura
HAVING COUNT(*) > 0 AND NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS)
GO
CREATE PROCEDURE NORVALOR_APERTURACAJA_Delete @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250) AS
DELETE FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS;
DELETE FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura
AND NOT EXISTS (SELECT 1 FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura)
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_DeleteUser @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250) AS
DELETE FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS
GO
CREATE PROCEDURE NORVALOR_Get_TotalfacturasporCaja @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT AS
SELECT COUNT(*) AS CantFacturas, ISNULL(SUM(Total), 0) AS TotalFacturado
FROM NORVALOR_FACTURAHDR
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_Cajas_TotalesyEstatus @Fecha DATE AS
SELECT A.CodCaja, A.NomCaja, A.CodApertura, A.FechaApertura, A.MontoApertura, A.Cerrado,
(SELECT COUNT(*) FROM NORVALOR_FACTURAHDR F WHERE F.CodApertura = A.CodApertura AND ISNULL(F.EnEspera, 0) = 0) AS CantFacturas,
(SELECT ISNULL(SUM(F.Total), 0) FROM NORVALOR_FACTURAHDR F WHERE F.CodApertura = A.CodApertura AND ISNULL(F.EnEspera, 0) = 0) AS TotalFacturado
FROM NORVALOR_APERTURACAJA A WHERE A.FechaApertura = @Fecha ORDER BY A.CodCaja
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_MontosTotales @CodApertura NVARCHAR(250) AS
SELECT TipoCobro, COUNT(*) AS Cantidad, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_COBROSLINE WHERE CodApertura = @CodApertura GROUP BY TipoCobro ORDER BY TipoCobro;
SELECT CodTipoEgreso, TipoEgreso, ISNULL(SUM(Monto), 0) AS Monto
FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura GROUP BY CodTipoEgreso, TipoEgreso ORDER BY CodTipoEgreso;
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_INSERTAR_ARQUEOCAJA_EGRESOS @CodApertura NVARCHAR(250), @CodCaja NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT, @CodEgreso INT, @CodTipoEgreso NVARCHAR(250), @TipoEgreso NVARCHAR(250), @Monto DECIMAL(18,4), @Id_Usuario NVARCHAR(250), @NombreUsuario NVARCHAR(250), @Comentario NVARCHAR(250) AS
INSERT INTO NORVALOR_ARQUEOCAJA_EGRESOS (CodApertura, CodCaja, CodigoVendedorPOS, Orden, CodEgreso, CodTipoEgreso, TipoEgreso, Monto, Id_Usuario, NombreUsuario, Comentario)
SELECT @CodApertura, @CodCaja, @CodigoVendedorPOS, @Orden, @CodEgreso, @CodTipoEgreso, @TipoEgreso, @Monto, @Id_Usuario, @NombreUsuario, @Comentario
GO
CREATE PROCEDURE NORVALOR_GetArqueodecaja_MontosSelectrow @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT AS
SELECT * FROM NORVALOR_ARQUEOCAJA
WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden AND Arqueo = 1
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_en_Retencion_SelectAll @CodCaja NVARCHAR(250) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND ISNULL(Retencion, 0) > 0 AND ISNULL(Comprobante, '') = ''
ORDER BY NumFactura
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaRetencion @NumFactura NVARCHAR(250), @Comprobante NVARCHAR(250), @CodCaja NVARCHAR(250) AS
UPDATE NORVALOR_FACTURAHDR SET Comprobante = @Comprobante WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja
GO
CREATE PROCEDURE NORVALOR_GetListadoMovimientosServicios @FechaInicio DATE, @FechaFin DATE AS
SELECT NumFactura, FechaFactura, CodCaja, CodArticulo, Descripcion, Cantidad, Precio, TotalLinea, CodTecnico, NomTecnico
FROM NORVALOR_FACTURALINE l
WHERE FechaFactura >= @FechaInicio AND FechaFactura <= @FechaFin AND ISNULL(CodTecnico, 0) <> 0 AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
ORDER BY FechaFactura, NumFactura, NumLineas
GO
CREATE PROCEDURE NORVALOR_GRUPO_ARTICULO_SelectAllBusqueda AS
SELECT CodGrpArt AS CodigoGrupo, Descripcion AS NombreGrupo FROM NORVALOR_GRUPOARTICULO ORDER BY CodGrpArt
GO
CREATE PROCEDURE sp_NORVALOR_CARGOS_SelectAll AS
SELECT Id_Cargo, Cargo FROM NORVALOR_CARGOS ORDER BY Id_Cargo
GO
CREATE PROCEDURE NORVALOR_GRUPO_ARTICULO_CARGO_SelectAllBusqueda AS
SELECT * FROM NORVALOR_GRUPOARTICULO_CARGOS ORDER BY Id_Cargo, CodigoGrupo
GO
CREATE PROCEDURE sp_NORVALOR_GRUPO_CARGOS_InsertOrUpdateCargos @Id_Cargo NVARCHAR(250), @Cargo NVARCHAR(250), @CodigoGrupo NVARCHAR(250), @NombreGrupo NVARCHAR(250), @ActivarComision BIT, @PorcComision DECIMAL(18,4) AS
UPDATE NORVALOR_GRUPOARTICULO_CARGOS SET Cargo = @Cargo, NombreGrupo = @NombreGrupo, ActivarComision = @ActivarComision, PorcComision = @PorcComision
WHERE Id_Cargo = @Id_Cargo AND CodigoGrupo = @CodigoGrupo;
INSERT INTO NORVALOR_GRUPOARTICULO_CARGOS (Id_Cargo, Cargo, CodigoGrupo, NombreGrupo, ActivarComision, PorcComision)
SELECT @Id_Cargo, @Cargo, @CodigoGrupo, @NombreGrupo, @ActivarComision, @PorcComision
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_GRUPOARTICULO_CARGOS WHERE Id_Cargo = @Id_Cargo AND CodigoGrupo = @CodigoGrupo)
GO
