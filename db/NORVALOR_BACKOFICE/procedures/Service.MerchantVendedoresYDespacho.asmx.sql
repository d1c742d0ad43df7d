CREATE PROCEDURE REPORTE_VentasPorArticulo @FechaI DATE, @FechaF DATE, @Moneda NVARCHAR(50) = NULL AS
SELECT CodArticulo, MAX(Descripcion) AS Descripcion, SUM(Cantidad) AS Cantidad,
    SUM(CASE WHEN @Moneda = 'USD' THEN TotalLineaUSD ELSE TotalLinea END) AS Total
FROM NORVALOR_FACTURALINE l
WHERE FechaFactura >= @FechaI AND FechaFactura < DATEADD(day, 1, @FechaF) AND EXISTS (SELECT 1 FROM NORVALOR_FACTURAHDR h WHERE h.NumFactura = l.NumFactura AND h.CodCaja = l.CodCaja AND ISNULL(h.EnEspera, 0) = 0)
GROUP BY CodArticulo ORDER BY CodArticulo
GO
CREATE PROCEDURE REPORTE_CuadreCaja @FechaI DATE, @FechaF DATE, @CodCaja NVARCHAR(50) = NULL AS
SELECT CodCaja, FormadePago, COUNT(*) AS Cobros, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE Fecha >= @FechaI AND Fecha < DATEADD(day, 1, @FechaF) AND (ISNULL(@CodCaja, '') = '' OR CodCaja = @CodCaja)
GROUP BY CodCaja, FormadePago ORDER BY CodCaja, FormadePago
GO
CREATE PROCEDURE REPORTE_CierreCaja_Desglose @CodApertura NVARCHAR(50), @CodCaja NVARCHAR(50) AS
SELECT FormadePago, COUNT(*) AS Cobros, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE WHERE CodApertura = @CodApertura AND CodCaja = @CodCaja
GROUP BY FormadePago ORDER BY FormadePago
GO
CREATE PROCEDURE NORVALOR_POSGetNextCuentaNumber AS
SELECT MAX(Codigo) AS Codigo FROM NORVALOR_CUENTAMERCHANT
GO
CREATE PROCEDURE sp_NORVALOR_BUSCARCTAMERCHANT_SelectRow @Codigo NVARCHAR(50) AS
SELECT * FROM NORVALOR_CUENTAMERCHANT WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_CTAMERCHANT_DeleteRow @Codigo NVARCHAR(50) AS
DELETE FROM NORVALOR_CUENTAMERCHANT WHERE Codigo = @Codigo
GO
CREATE PROCEDURE sp_NORVALOR_CTAMERCHANT_SelectAll AS
SELECT * FROM NORVALOR_CUENTAMERCHANT ORDER BY Codigo
GO
CREATE PROCEDURE NORVALOR_INSERTAR_CUENTAMERCHANT @Codigo NVARCHAR(50), @CodBanco NVARCHAR(50), @NombreBanco NVARCHAR(100),
    @CodCtaContable NVARCHAR(50), @NombreCuenta NVARCHAR(100) AS
UPDATE NORVALOR_CUENTAMERCHANT SET CodBanco = @CodBanco, NombreBanco = @NombreBanco, CodCtaContable = @CodCtaContable,
    NombreCuenta = @NombreCuenta
WHERE Codigo = @Codigo;
INSERT INTO NORVALOR_CUENTAMERCHANT (Codigo, CodBanco, NombreBanco, CodCtaContable, NombreCuenta)
SELECT @Codigo, @CodBanco, @NombreBanco, @CodCtaContable, @NombreCuenta
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_CUENTAMERCHANT WHERE Codigo = @Codigo)
GO
CREATE PROCEDURE NORVALOR_INSERTAR_RESPUESTA_MERCHANT
    @CodRespuesta NVARCHAR(50), @MensajeRespuesta NVARCHAR(250), @NumSeq NVARCHAR(50), @NumeroTarjeta NVARCHAR(50),
    @Cedula NVARCHAR(50), @MontoTransaccion NVARCHAR(50), @TipoCuenta NVARCHAR(50), @TipoTarjeta NVARCHAR(50),
    @FechaTransaccion NVARCHAR(50), @HoraTransaccion NVARCHAR(50), @TerminalVirtual NVARCHAR(50),
    @TipoTransaccion NVARCHAR(50), @NumeroAutorizacion NVARCHAR(50), @CodigoAfiliacion NVARCHAR(50), @Tid NVARCHAR(50),
    @NumeroReferencia NVARCHAR(50), @NombreAutorizador NVARCHAR(100), @CodigoAdquiriente NVARCHAR(50),
    @NumeroLote NVARCHAR(50), @TipoProducto NVARCHAR(50), @TipoMoneda NVARCHAR(50), @DescrMoneda NVARCHAR(50),
    @TipoCriptomoneda NVARCHAR(50), @DescrCriptomoneda NVARCHAR(50), @MontoCriptomoneda NVARCHAR(50),
    @Hora TIME, @Fecha DATE AS
INSERT INTO NORVALOR_RESPUESTA_MERCHANT (CodRespuesta, MensajeRespuesta, NumSeq, NumeroTarjeta, Cedula, MontoTransaccion,
    TipoCuenta, TipoTarjeta, FechaTransaccion, HoraTransaccion, TerminalVirtual, TipoTransaccion, NumeroAutorizacion,
    CodigoAfiliacion, Tid, NumeroReferencia, NombreAutorizador, CodigoAdquiriente, NumeroLote, TipoProducto, TipoMoneda,
    DescrMoneda, TipoCriptomoneda, DescrCriptomoneda, MontoCriptomoneda, Hora, Fecha)
VALUES (@CodRespuesta, @MensajeRespuesta, @NumSeq, @NumeroTarjeta, @Cedula, @MontoTransaccion,
    @TipoCuenta, @TipoTarjeta, @FechaTransaccion, @HoraTransaccion, @TerminalVirtual, @TipoTransaccion, @NumeroAutorizacion,
    @CodigoAfiliacion, @Tid, @NumeroReferencia, @NombreAutorizador, @CodigoAdquiriente, @NumeroLote, @TipoProducto, @TipoMoneda,
    @DescrMoneda, @TipoCriptomoneda, @DescrCriptomoneda, @MontoCriptomoneda, @Hora, @Fecha)
GO
CREATE PROCEDURE NORVALOR_SAP_VENDEDOR_GetAll AS
SELECT * FROM NORVALOR_SAP_VENDEDOR ORDER BY CodigoVendedor
GO
CREATE PROCEDURE NORVALOR_SAP_VENDEDOR_GetById @CodigoVendedor NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_VENDEDOR WHERE CodigoVendedor = @CodigoVendedor
GO
CREATE PROCEDURE NORVALOR_SAP_VENDEDOR_NextId AS
SELECT ISNULL(MAX(CAST(CodigoVendedor AS INT)), 0) + 1 AS CodigoVendedor FROM NORVALOR_SAP_VENDEDOR
GO
CREATE PROCEDURE NORVALOR_SAP_VENDEDOR_InsertUpdate @CodigoVendedor NVARCHAR(50), @NombreVendedor NVARCHAR(100), @Activo BIT,
    @Usuario NVARCHAR(50), @PorcComision DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_VENDEDOR SET NombreVendedor = @NombreVendedor, Activo = @Activo, Usuario = @Usuario, PorcComision = @PorcComision
WHERE CodigoVendedor = @CodigoVendedor;
INSERT INTO NORVALOR_SAP_VENDEDOR (CodigoVendedor, NombreVendedor, Activo, Usuario, PorcComision)
SELECT @CodigoVendedor, @NombreVendedor, @Activo, @Usuario, @PorcComision
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_VENDEDOR WHERE CodigoVendedor = @CodigoVendedor)
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_SelectRowEspecificDespacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND CodCliente = @CodCliente;
SELECT l.*, ISNULL(d.CantContada, 0) AS CantContada, ISNULL(d.CantDespachada, 0) AS CantDespachada
FROM NORVALOR_FACTURALINE l LEFT JOIN NORVALOR_DESPACHO d ON d.NumFactura = l.NumFactura AND d.CodCaja = l.CodCaja
    AND d.CodApertura = l.CodApertura AND d.CodArticulo = l.CodArticulo
WHERE l.NumFactura = @NumFactura AND l.CodCaja = @CodCaja AND l.CodApertura = @CodApertura
ORDER BY l.NumLineas;
SELECT CodImpuesto, PorcImpuesto, SUM(TotalLinea) AS BaseImponible, SUM(MontoImpuesto) AS MontoImpuesto
FROM NORVALOR_FACTURALINE WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
GROUP BY CodImpuesto, PorcImpuesto ORDER BY CodImpuesto
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_FacturaLineEntregaDespacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodArticulo NVARCHAR(50), @Despachado BIT AS
UPDATE NORVALOR_FACTURALINE SET Despachado = @Despachado
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodArticulo = @CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_DESPACHO_InsertOrUpdateDespacho @NumFactura NVARCHAR(50), @CodArticulo NVARCHAR(50), @CodCaja NVARCHAR(50),
    @CodApertura NVARCHAR(50), @CantFacturada DECIMAL(18,4), @CantContada DECIMAL(18,4), @CantDespachada DECIMAL(18,4) AS
UPDATE NORVALOR_DESPACHO SET CantFacturada = @CantFacturada, CantContada = @CantContada, CantDespachada = @CantDespachada
WHERE NumFactura = @NumFactura AND CodArticulo = @CodArticulo AND CodCaja = @CodCaja AND CodApertura = @CodApertura;
INSERT INTO NORVALOR_DESPACHO (NumFactura, CodArticulo, CodCaja, CodApertura, CantFacturada, CantContada, CantDespachada)
SELECT @NumFactura, @CodArticulo, @CodCaja, @CodApertura, @CantFacturada, @CantContada, @CantDespachada
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_DESPACHO
    WHERE NumFactura = @NumFactura AND CodArticulo = @CodArticulo AND CodCaja = @CodCaja AND CodApertura = @CodApertura)
GO
CREATE PROCEDURE sp_NORVALOR_FACTURA_BYCLIENTEDespacho @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura ORDER BY CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_UPDATE_FACTURA_BYCLIENTEDespacho @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
UPDATE NORVALOR_FACTURAHDR SET Entregado = 1
WHERE NumFactura = @NumFactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura
    AND NOT EXISTS (SELECT 1 FROM NORVALOR_FACTURALINE l WHERE l.NumFactura = @NumFactura AND l.CodCaja = @CodCaja
        AND l.CodApertura = @CodApertura AND ISNULL(l.Despachado, 0) = 0)
GO
