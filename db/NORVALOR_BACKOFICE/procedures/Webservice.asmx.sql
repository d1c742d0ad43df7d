CREATE PROCEDURE sp_NORVALOR_COBROSSAP_PORENVIAR AS
SELECT DISTINCT CodCaja, CodApertura, NCorteZ FROM NORVALOR_COBROSHDR WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY CodCaja, CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_COBROSSAP_PORENVIAR_LINE @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT MIN(h.CodCliente) AS Cliente, MIN(l.Fecha) AS Fecha, l.NCorteZ, l.TipoCobro, l.CuentaSAP, SUM(l.Monto) AS Monto,
    SUM(l.Monto) - SUM(ISNULL(l.MontoISLR, 0)) - SUM(ISNULL(l.MontoITF, 0)) AS MontoD, SUM(ISNULL(l.MontoISLR, 0)) AS ISLR,
    SUM(ISNULL(l.MontoITF, 0)) AS ITF, l.CodCaja, l.CodApertura
FROM NORVALOR_COBROSLINE l JOIN NORVALOR_COBROSHDR h ON h.NroCobro = l.NroCobro AND h.CodCaja = l.CodCaja
WHERE l.CodCaja = @CodCaja AND l.CodApertura = @CodApertura AND ISNULL(h.EnviadoASAP, 0) = 0
GROUP BY l.CodCaja, l.CodApertura, l.NCorteZ, l.TipoCobro, l.CuentaSAP
GO
CREATE PROCEDURE NORVALOR_UPDATE_CobroEnviadoSAP @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
UPDATE NORVALOR_COBROSHDR SET EnviadoASAP = 1 WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0
GO
CREATE PROCEDURE sp_NORVALOR_NOTACREDITOSAP_PORENVIAR AS
SELECT DISTINCT CodCaja, CodApertura, NCorteZ FROM NORVALOR_NCREDITOHDR WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY CodCaja, CodApertura
GO
CREATE PROCEDURE sp_NORVALOR_NOTASCSAP_PORENVIAR_LINE @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT MIN(CodCliente) AS CodCliente, MIN(NomCliente) AS NomCliente, MIN(FechaNota) AS FechaNota, MIN(CodigoMoneda) AS CodigoMoneda,
    CodCaja, NCorteZ, CodApertura
FROM NORVALOR_NCREDITOHDR WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0
GROUP BY CodCaja, NCorteZ, CodApertura;
SELECT l.CodArticulo, l.CodBarra, MIN(l.Descripcion) AS Descripcion, SUM(l.Cantidad) AS Cantidad, l.Precio, l.CodImpuesto, l.CodigoAlmacen,
    l.PorcDescuento
FROM NORVALOR_NCREDITOLINE l JOIN NORVALOR_NCREDITOHDR h ON h.NumNota = l.NumNota AND h.CodCaja = l.CodCaja
WHERE h.CodCaja = @CodCaja AND h.CodApertura = @CodApertura AND ISNULL(h.EnviadoASAP, 0) = 0
GROUP BY l.CodArticulo, l.CodBarra, l.Precio, l.CodImpuesto, l.CodigoAlmacen, l.PorcDescuento
GO
CREATE PROCEDURE NORVALOR_UpdateNotaEnviadoASAPCredito @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
UPDATE NORVALOR_NCREDITOHDR SET EnviadoASAP = 1 WHERE CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(EnviadoASAP, 0) = 0
GO
CREATE PROCEDURE sp_NORVALOR_RESUMENCIERRECAJA_ValidaDocCompletos @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50), @IdSucursal NVARCHAR(50) AS
SELECT r.CodCaja, r.CodApertura, r.TotalFacturaHDR,
    (SELECT COUNT(*) FROM NORVALOR_FACTURAHDR f WHERE f.CodCaja = r.CodCaja AND f.CodApertura = r.CodApertura) AS FacturaHDR,
    r.TotalCobroHDR, (SELECT COUNT(*) FROM NORVALOR_COBROSHDR c WHERE c.CodCaja = r.CodCaja AND c.CodApertura = r.CodApertura) AS CobroHDR,
    r.TotalNCreditoHDR, (SELECT COUNT(*) FROM NORVALOR_NCREDITOHDR n WHERE n.CodCaja = r.CodCaja AND n.CodApertura = r.CodApertura) AS NCreditoHDR
FROM NORVALOR_RESUMENCIERRECAJA r WHERE r.CodCaja = @CodCaja AND r.CodApertura = @CodApertura AND r.IDSucursal = @IdSucursal
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_EntradaSAP_SelectRow @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
