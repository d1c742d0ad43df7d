CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectRowMovil @CodArticulo NVARCHAR(50), @ListaPrecio NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, a.Impuesto, ISNULL(i.PorcImpuesto, 0) AS PorcImpuesto, a.UMVenta,
    a.FactorUM, a.Serial, a.HasIMEI, a.Pesable, p.CodigoListaPrecio, p.PrecioBs AS Precio, p.PrecioUSD AS PrecioUSD
FROM NORVALOR_SAP_ARTICULO a
LEFT JOIN NORVALOR_SAP_PRECIOS p ON p.CodArticulo = a.CodArticulo AND p.CodigoListaPrecio = @ListaPrecio
LEFT JOIN NORVALOR_SAP_IMPUESTOS i ON i.CodigoImpuesto = a.Impuesto
WHERE a.CodArticulo = @CodArticulo OR a.CodArticulo IN (SELECT CodArticulo FROM NORVALOR_SAP_BARRAS WHERE CodBarra = @CodArticulo)
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectDescripcion @Cadena NVARCHAR(100), @ListaPrecio NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, a.Impuesto, ISNULL(i.PorcImpuesto, 0) AS PorcImpuesto, a.UMVenta,
    a.FactorUM, p.CodigoListaPrecio, p.PrecioBs AS Precio, p.PrecioUSD AS PrecioUSD
FROM NORVALOR_SAP_ARTICULO a
LEFT JOIN NORVALOR_SAP_PRECIOS p ON p.CodArticulo = a.CodArticulo AND p.CodigoListaPrecio = @ListaPrecio
LEFT JOIN NORVALOR_SAP_IMPUESTOS i ON i.CodigoImpuesto = a.Impuesto
WHERE a.NomArticulo LIKE '%' + @Cadena + '%' OR a.CodArticulo LIKE '%' + @Cadena + '%'
ORDER BY a.NomArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_New_Vendedor @TipoDoc NVARCHAR(50), @NDocumento NVARCHAR(50),
    @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @Vendedor NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NDocumento AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND CodVendedorPOS = @Vendedor
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_TransacVendedoresSelectxVendedor @FechaInicio DATETIME, @FechaFin DATETIME,
    @CodigoVendedorSAP NVARCHAR(50), @Moneda NVARCHAR(50) AS
SELECT CodigoVendedorSAP, NombreVendedorSAP, COUNT(*) AS CantFacturas,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN SubTotal / TasaUSD ELSE SubTotal END) AS SubTotal,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoDescuento / TasaUSD ELSE MontoDescuento END) AS MontoDescuento,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto / TasaUSD ELSE MontoImpuesto END) AS MontoImpuesto,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total / TasaUSD ELSE Total END) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFin AND CodigoVendedorSAP = @CodigoVendedorSAP
    AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GROUP BY CodigoVendedorSAP, NombreVendedorSAP
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_TransacVendedoresSelectAll @FechaInicio DATETIME, @FechaFin DATETIME, @Moneda NVARCHAR(50) AS
SELECT CodigoVendedorSAP, NombreVendedorSAP, COUNT(*) AS CantFacturas,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN SubTotal / TasaUSD ELSE SubTotal END) AS SubTotal,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoDescuento / TasaUSD ELSE MontoDescuento END) AS MontoDescuento,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN MontoImpuesto / TasaUSD ELSE MontoImpuesto END) AS MontoImpuesto,
    SUM(CASE WHEN @Moneda = 'USD' AND TasaUSD > 0 THEN Total / TasaUSD ELSE Total END) AS Total
FROM NORVALOR_FACTURAHDR
WHERE FechaFactura BETWEEN @FechaInicio AND @FechaFin AND ISNULL(EnEspera, 0) = 0 AND ISNULL(Anulado, 0) = 0
GROUP BY CodigoVendedorSAP, NombreVendedorSAP
ORDER BY CodigoVendedorSAP
GO
CREATE PROCEDURE NORVALOR_UpdateFacturaEsperaPermanente @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50), @Valor BIT AS
UPDATE NORVALOR_FACTURAHDR SET EsperaPermanente = @Valor
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND EnEspera = 1
GO
