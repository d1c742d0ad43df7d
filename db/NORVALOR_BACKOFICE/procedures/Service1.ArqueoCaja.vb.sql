CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_MovimientosNC @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoCobro NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT NroCobro, NroLinea, Fecha, NFactura, TipoCobro, FormadePago, Monto, MontoUSD, NTransaccion
FROM NORVALOR_COBROSLINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND TipoCobro = @TipoCobro
ORDER BY NroCobro, NroLinea
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Vueltos @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoCobro NVARCHAR(250), @TipoCobro2 NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT NumFactura, NCobro, TipoCobro, TipoMoneda, MontoVuelto, TotalUsd, Tasa
FROM NORVALOR_VUELTOSOM
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND TipoCobro IN (@TipoCobro, @TipoCobro2)
ORDER BY NCobro, NumLinea
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Vueltos_Efectivo_EOM @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250), @TipoMoneda NVARCHAR(250) AS
SELECT NumFactura, NCobro, TipoCobro, TipoMoneda, MontoVuelto, TotalUsd, Tasa
FROM NORVALOR_VUELTOSOM
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND TipoMoneda = @TipoMoneda
ORDER BY NCobro, NumLinea
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_FondoCaja @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT TipoMoneda, SUM(Monto) AS Monto, SUM(MontoBs) AS MontoBs, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_FONDOCAJALINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodVendedorPOS = @CodigoVendedorPOS)
GROUP BY TipoMoneda ORDER BY TipoMoneda
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Egresos @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT CodTipoEgreso, TipoEgreso, SUM(Monto) AS Monto
FROM NORVALOR_ARQUEOCAJA_EGRESOS
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS)
GROUP BY CodTipoEgreso, TipoEgreso ORDER BY CodTipoEgreso
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_Reintegros @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT TipoCobro, FormadePago, SUM(Monto) AS Monto, SUM(MontoUsd) AS MontoUsd
FROM NORVALOR_REINTEGROLINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS)
GROUP BY TipoCobro, FormadePago ORDER BY TipoCobro
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_EgresosNC @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Total), 0) AS Total
FROM NORVALOR_NCREDITOHDR
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS)
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_AnticiposGenerados @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT NroDoc, CodCliente, NomCliente, Fecha, Monto, MontoUSD
FROM NORVALOR_ANTICIPOCLIENTE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS)
ORDER BY NroDoc
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_FACTURACREDITO @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Total), 0) AS Total
FROM NORVALOR_FACTURAHDR
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND FacturaACredito = 1 AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_TotalesOM @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT TipoCobro, SUM(Monto) AS Monto, SUM(MontoUSD) AS MontoUSD
FROM NORVALOR_COBROSLINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND ISNULL(MontoUSD, 0) <> 0
GROUP BY TipoCobro ORDER BY TipoCobro
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_PasesaBoveda @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT TipoMoneda, SUM(Monto) AS Monto
FROM NORVALOR_BOVEDALINE
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS)
AND NroPase NOT IN (SELECT NroPase FROM NORVALOR_BOVEDAHDR WHERE CodApertura = @CodApertura AND Rechazado = 1)
GROUP BY TipoMoneda ORDER BY TipoMoneda
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_IGTF @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @TipoReporte NVARCHAR(250) AS
SELECT ISNULL(SUM(BaseIGTF), 0) AS BaseIGTF, ISNULL(SUM(MontoIGTF), 0) AS MontoIGTF
FROM NORVALOR_FACTURAHDR
WHERE CodApertura = @CodApertura AND (@TipoReporte = 'Z' OR CodigoVendedorPOS = @CodigoVendedorPOS) AND ISNULL(EnEspera, 0) = 0
GO
CREATE PROCEDURE NORVALOR_CIERRE_StructuraTablas @CodApertura NVARCHAR(250) AS
SELECT * FROM NORVALOR_ARQUEOCAJA WHERE CodApertura = @CodApertura ORDER BY Orden;
SELECT * FROM NORVALOR_APERTURACAJA WHERE CodApertura = @CodApertura;
SELECT * FROM NORVALOR_CIERRE WHERE CodApertura = @CodApertura
GO
CREATE PROCEDURE NORVALOR_Get_ARQUEOCAJA_MontosporVendedor @CodApertura NVARCHAR(250), @CodigoVendedorPOS NVARCHAR(250), @Orden INT AS
SELECT TipoCobro, COUNT(*) AS Cantidad, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_COBROSLINE WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden GROUP BY TipoCobro ORDER BY TipoCobro;
SELECT COUNT(*) AS Facturas, ISNULL(SUM(Total), 0) AS TotalFacturado, ISNULL(SUM(MontoIGTF), 0) AS MontoIGTF,
MIN(NumFactura) AS FacturaDesde, MAX(NumFactura) AS FacturaHasta,
(SELECT COUNT(*) FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden) AS Notas
FROM NORVALOR_FACTURAHDR WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden AND ISNULL(EnEspera, 0) = 0;
SELECT CodTipoEgreso, TipoEgreso, ISNULL(SUM(Monto), 0) AS Monto
FROM NORVALOR_ARQUEOCAJA_EGRESOS WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden GROUP BY CodTipoEgreso, TipoEgreso ORDER BY CodTipoEgreso;
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Total), 0) AS Total FROM NORVALOR_NCREDITOHDR WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS AND Orden = @Orden;
SELECT TipoCobro, TipoMoneda, ISNULL(SUM(MontoVuelto), 0) AS MontoVuelto, ISNULL(SUM(TotalUsd), 0) AS TotalUsd
FROM NORVALOR_VUELTOSOM WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS GROUP BY TipoCobro, TipoMoneda ORDER BY TipoCobro;
SELECT TipoMoneda, ISNULL(SUM(Monto), 0) AS Monto FROM NORVALOR_BOVEDALINE WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS
AND NroPase NOT IN (SELECT NroPase FROM NORVALOR_BOVEDAHDR WHERE CodApertura = @CodApertura AND Rechazado = 1)
GROUP BY TipoMoneda ORDER BY TipoMoneda;
SELECT COUNT(*) AS Cantidad, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_ANTICIPOCLIENTE WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS;
SELECT TipoMoneda, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoBs), 0) AS MontoBs, ISNULL(SUM(MontoUSD), 0) AS MontoUSD
FROM NORVALOR_FONDOCAJALINE WHERE CodApertura = @CodApertura AND CodVendedorPOS = @CodigoVendedorPOS GROUP BY TipoMoneda ORDER BY TipoMoneda;
SELECT TipoCobro, ISNULL(SUM(Monto), 0) AS Monto, ISNULL(SUM(MontoUsd), 0) AS MontoUsd
FROM NORVALOR_REINTEGROLINE WHERE CodApertura = @CodApertura AND CodigoVendedorPOS = @CodigoVendedorPOS GROUP BY TipoCobro ORDER BY TipoCobro
GO
