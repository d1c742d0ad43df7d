CREATE PROCEDURE sp_NORVALOR_Documento_SelectRowReimprimir @NumDoc NVARCHAR(50), @CodCaja NVARCHAR(50), @Apertura NVARCHAR(50),
    @TipoDoc NVARCHAR(50) AS
SELECT NumFactura AS NumDoc, NumTicketFiscal, FechaFactura AS Fecha, Hora, CodCliente, NomCliente, Rif, Direccion, Telefono,
    CodigoVendedorPOS, NombreVendedorPOS, SubTotal, PorcDescuento, MontoDescuento, MontoImpuesto, Exento, Total, MontoIGTF,
    TasaUSD, Comentario, CodCaja, NomCaja, CodApertura
FROM NORVALOR_FACTURAHDR WHERE @TipoDoc <> 'NC' AND NumFactura = @NumDoc AND CodCaja = @CodCaja AND CodApertura = @Apertura
UNION ALL
SELECT NumNota, NumTicketFiscal, FechaNota, Hora, CodCliente, NomCliente, Rif, Direccion, Telefono,
    CodigoVendedorPOS, NombreVendedorPOS, SubTotal, PorcDescuento, MontoDescuento, MontoImpuesto, Exento, Total, MontoIGTF,
    TasaUSD, Comentario, CodCaja, NomCaja, CodApertura
FROM NORVALOR_NCREDITOHDR WHERE @TipoDoc = 'NC' AND NumNota = @NumDoc AND CodCaja = @CodCaja AND CodApertura = @Apertura;
SELECT NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PrecioUSD, PorcDescuento, MontoDescuento, TotalLinea, Exento,
    CodImpuesto, PorcImpuesto, MontoImpuesto, CodBarra, Serial, Imei
FROM NORVALOR_FACTURALINE WHERE @TipoDoc <> 'NC' AND NumFactura = @NumDoc AND CodCaja = @CodCaja AND CodApertura = @Apertura
UNION ALL
SELECT NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PrecioUSD, PorcDescuento, MontoDescuento, TotalLinea, Exento,
    CodImpuesto, PorcImpuesto, MontoImpuesto, CodBarra, Serial, Imei
FROM NORVALOR_NCREDITOLINE WHERE @TipoDoc = 'NC' AND NumNota = @NumDoc AND CodCaja = @CodCaja
ORDER BY 1;
SELECT CodImpuesto, PorcImpuesto, MontoImpuesto FROM NORVALOR_FACTURAIMPUESTOS
WHERE @TipoDoc <> 'NC' AND NumFactura = @NumDoc AND CodCaja = @CodCaja
UNION ALL
SELECT CodImpuesto, PorcImpuesto, MontoImpuesto FROM NORVALOR_NCREDITOIMPUESTOS
WHERE @TipoDoc = 'NC' AND NumNota = @NumDoc AND CodCaja = @CodCaja
ORDER BY 1
GO
CREATE PROCEDURE NORVALOR_Despacho_Reimpresion @CodCaja NVARCHAR(50) AS
SELECT h.NumFactura, h.NumTicketFiscal, h.FechaFactura, h.CodCliente, h.NomCliente, h.Rif, h.Total, h.CodApertura
FROM NORVALOR_FACTURAHDR h
WHERE h.CodCaja = @CodCaja AND EXISTS (SELECT 1 FROM NORVALOR_DESPACHO d WHERE d.NumFactura = h.NumFactura AND d.CodCaja = h.CodCaja)
ORDER BY h.FechaFactura DESC, h.NumFactura DESC
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_en_Espera_SelectAllNew @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND EnEspera = 1 ORDER BY NumFactura
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_DESPACHO_SelectRow @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND CodCliente = @CodCliente;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY NumLineas;
SELECT * FROM NORVALOR_DESPACHO WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
ORDER BY CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_DESPACHO_SelectRow1 @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND CodCliente = @CodCliente;
SELECT l.CodArticulo, l.Descripcion, SUM(l.Cantidad) AS CantFacturada,
    ISNULL((SELECT SUM(d.CantDespachada) FROM NORVALOR_DESPACHO d WHERE d.NumFactura = l.NumFactura AND d.CodCaja = l.CodCaja
        AND d.CodApertura = l.CodApertura AND d.CodArticulo = l.CodArticulo), 0) AS CantDespachada
FROM NORVALOR_FACTURALINE l WHERE l.NumFactura = @NumFactura AND l.CodCaja = @CodCaja AND l.CodApertura = @CodApertura
GROUP BY l.NumFactura, l.CodCaja, l.CodApertura, l.CodArticulo, l.Descripcion ORDER BY l.CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowReimprimir @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Apertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @Apertura;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @Apertura
ORDER BY NumLineas;
SELECT * FROM NORVALOR_FACTURAIMPUESTOS WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY CodImpuesto
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowEspera @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1;
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1)
ORDER BY CodCaja, NumLineas;
SELECT CodImpuesto, PorcImpuesto, SUM(TotalLinea) AS BaseImponible, SUM(MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1)
GROUP BY CodImpuesto, PorcImpuesto ORDER BY CodImpuesto;
SELECT DISTINCT CodArticulo, Descripcion, CodBarra, ArtSerializado, ArtIMEI, ArtMedible, ArtUMVenta, ArtFactorUM
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1)
ORDER BY CodArticulo;
SELECT CodCombo, CodArticulo, Cantidad FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCombo <> ''
    AND CodCaja IN (SELECT CodCaja FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1)
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_VericaPedidoEnEspera @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND EnEspera = 1
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRow @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Codapertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @Codapertura AND ISNULL(Devolucion, 0) = 0
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_NCLINE_Solo_SelectRowSeleccion @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @Codapertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_NCREDITOLINE
WHERE NumNota = @NumFactura AND CodCaja = @CodCaja
    AND NumNota IN (SELECT NumNota FROM NORVALOR_NCREDITOHDR WHERE CodCaja = @CodCaja AND CodApertura = @Codapertura)
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_DOCUMENTO_Solo_SelectRowSeleccionReimpresion @NumDoc NVARCHAR(50), @CodCaja NVARCHAR(50),
    @Codapertura NVARCHAR(50), @TipoDoc NVARCHAR(50) AS
SELECT NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PrecioUSD, MontoDescuento, TotalLinea, CodImpuesto, PorcImpuesto,
    MontoImpuesto
FROM NORVALOR_FACTURALINE WHERE @TipoDoc <> 'NC' AND NumFactura = @NumDoc AND CodCaja = @CodCaja AND CodApertura = @Codapertura
UNION ALL
SELECT NumLineas, CodArticulo, Descripcion, Cantidad, Precio, PrecioUSD, MontoDescuento, TotalLinea, CodImpuesto, PorcImpuesto,
    MontoImpuesto
FROM NORVALOR_NCREDITOLINE WHERE @TipoDoc = 'NC' AND NumNota = @NumDoc AND CodCaja = @CodCaja
ORDER BY 1
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccionReimpresionOrdenDespacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50),
    @Codapertura NVARCHAR(50), @TipoDoc NVARCHAR(50) AS
SELECT NumLineas, CodArticulo, Descripcion, Cantidad, CodigoAlmacen, CodBarra, Serial, Imei FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @Codapertura
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_Solo_SelectRowSeleccion_Report @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT h.NumFactura, h.NumTicketFiscal, h.FechaFactura, h.CodCliente, h.NomCliente, h.Rif, h.Total, l.NumLineas, l.CodArticulo,
    l.Descripcion, l.Cantidad, l.Precio, l.MontoDescuento, l.TotalLinea, l.MontoImpuesto
FROM NORVALOR_FACTURAHDR h JOIN NORVALOR_FACTURALINE l ON l.NumFactura = h.NumFactura AND l.CodCaja = h.CodCaja
WHERE h.NumFactura = @NumFactura AND h.CodCaja = @CodCaja
ORDER BY l.NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_COBROHDR_SelectRow @NroCobro NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE NroCobro = @NroCobro
GO
CREATE PROCEDURE sp_NORVALOR_COBROLINE_SelectRow @NroCobro NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSLINE WHERE NroCobro = @NroCobro ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_COBRO_SelectFactCaja @CodCaja NVARCHAR(50), @NFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_COBROSHDR WHERE CodCaja = @CodCaja AND NFactura = @NFactura ORDER BY NroCobro;
SELECT * FROM NORVALOR_COBROSLINE WHERE CodCaja = @CodCaja AND NFactura = @NFactura ORDER BY NroCobro, NroLinea
GO
CREATE PROCEDURE sp_NORVALOR_CODCAJA_BYCLIENTE @NumFactura NVARCHAR(50) AS
SELECT CodCaja, CodApertura, CodCliente, NomCliente FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura AND ISNULL(EnEspera, 0) = 0
ORDER BY CodCaja
GO
CREATE PROCEDURE NORVALOR_ARQUEOCAJA_EGRESOS_CORRELATIVO AS
SELECT MAX(CodEgreso) AS CodEgreso FROM NORVALOR_ARQUEOCAJA_EGRESOS
GO
CREATE PROCEDURE sp_NORVALOR_SAP_SERIE_SelectAll AS
SELECT * FROM NORVALOR_SAP_SERIE ORDER BY CodigoSerie, Serie
GO
CREATE PROCEDURE sp_NORVALOR_SAP_PLANDECUENTA_SelectAll AS
SELECT * FROM NORVALOR_SAP_PLANDECUENTA ORDER BY CodigoCuenta
GO
CREATE PROCEDURE NORVALOR_SAP_PLANDECUENTA_TARJETAS AS
SELECT * FROM NORVALOR_SAP_PLANDECUENTA WHERE TarjetaCredito = 'Y' ORDER BY CodigoCuenta
GO
