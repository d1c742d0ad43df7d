CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaConsolidado @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50),
    @Existencia DECIMAL(18,4), @FechaCreacion DATE, @FechaModificacion DATE, @Usuario NVARCHAR(50), @CodigoSucursal NVARCHAR(50),
    @Sucursal NVARCHAR(100) AS
UPDATE NORVALOR_EXISTENCIA_CONSOLIDADO SET Existencia = @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario,
    Sucursal = @Sucursal
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen AND CodigoSucursal = @CodigoSucursal;
INSERT INTO NORVALOR_EXISTENCIA_CONSOLIDADO (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario,
    CodigoSucursal, Sucursal)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion, @Usuario, @CodigoSucursal, @Sucursal
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA_CONSOLIDADO
    WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen AND CodigoSucursal = @CodigoSucursal)
GO
CREATE PROCEDURE NORVALOR_IMPUESTOS_SelectAll AS
SELECT * FROM NORVALOR_SAP_IMPUESTOS ORDER BY CodigoImpuesto
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectRow @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectRowByListaPrecio @CodArticulo NVARCHAR(50), @CodListaPrecio NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, a.Impuesto, a.Exento, a.UMVenta, a.FactorUM, p.CodigoListaPrecio,
    p.PrecioBs AS Precio, p.PrecioUSD AS PrecioUsd
FROM NORVALOR_SAP_ARTICULO a JOIN NORVALOR_SAP_PRECIOS p ON p.CodArticulo = a.CodArticulo
WHERE a.CodArticulo = @CodArticulo AND p.CodigoListaPrecio = @CodListaPrecio
GO
CREATE PROCEDURE sp_NORVALOR_SAP_ARTICULO_SelectRowGrupo @CodArticulo NVARCHAR(50) AS
SELECT a.CodArticulo, a.NomArticulo, a.GrpArticulo, g.Descripcion AS NomGrpArticulo
FROM NORVALOR_SAP_ARTICULO a LEFT JOIN NORVALOR_GRUPOARTICULO g ON g.CodGrpArt = a.GrpArticulo
WHERE a.CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAll AS
SELECT * FROM NORVALOR_SAP_ARTICULO ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIndividual @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50),
    @Existencia DECIMAL(18,4), @FechaCreacion DATETIME, @FechaModificacion DATETIME, @Usuario NVARCHAR(50) AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateAuditoriaExistenciaIndividual @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50),
    @NomArticulo NVARCHAR(250), @FechaCreacion DATE, @Existencia DECIMAL(18,4), @CodigoAlmacen NVARCHAR(50), @Usuario NVARCHAR(50),
    @AprobadoPor NVARCHAR(50) AS
INSERT INTO NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA (CodArticulo, CodBarra, NomArticulo, FechaCreacion, Existencia, CodigoAlmacen,
    Usuario, AprobadoPor)
VALUES (@CodArticulo, @CodBarra, @NomArticulo, @FechaCreacion, @Existencia, @CodigoAlmacen, @Usuario, @AprobadoPor)
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusqueda AS
SELECT CodArticulo, NomArticulo, CodBarra, Precio, PrecioUsd, Existencia FROM NORVALOR_SAP_ARTICULO
WHERE ISNULL(Bloqueado, 0) = 0 ORDER BY NomArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusquedaNew AS
SELECT a.CodArticulo, a.NomArticulo, a.CodBarra, a.GrpArticulo, a.NomGrpArticulo, a.UMVenta, a.FactorUM, a.Precio, a.PrecioUsd,
    (SELECT ISNULL(SUM(e.Existencia), 0) FROM NORVALOR_EXISTENCIA e WHERE e.CodArticulo = a.CodArticulo) AS Existencia
FROM NORVALOR_SAP_ARTICULO a WHERE ISNULL(a.Bloqueado, 0) = 0 ORDER BY a.NomArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectAllBusquedaGeneral AS
SELECT * FROM NORVALOR_SAP_ARTICULO ORDER BY NomArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_SelectIndividual @CodArticulo NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_NotaCredito @numfactura NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE NumFactura = @numfactura AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND ISNULL(Devolucion, 0) = 0
ORDER BY NumLineas
GO
CREATE PROCEDURE sp_NORVALOR_CIERRE_Existe_Consolidado @Cierre NVARCHAR(50), @CodCaja NVARCHAR(50), @CodApertura NVARCHAR(50),
    @IDSucursal NVARCHAR(50) AS
SELECT NroCierre FROM NORVALOR_CIERRE_CONSOLIDADO
WHERE NroCierre = @Cierre AND CodCaja = @CodCaja AND CodApertura = @CodApertura AND IDSucursal = @IDSucursal
GO
CREATE PROCEDURE NORVALOR_ARTICULO_Rango @Inicio NVARCHAR(50), @Fin NVARCHAR(50) AS
SELECT * FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo >= @Inicio AND CodArticulo <= @Fin ORDER BY CodArticulo
GO
CREATE PROCEDURE NORVALOR_ARTICULO_Servicio @CodArticulo NVARCHAR(50) AS
SELECT CodArticulo, ArtInv FROM NORVALOR_SAP_ARTICULO WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE sp_NORVALOR_FACTURAHDR_SelectRow @NumFactura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR WHERE NumFactura = @NumFactura ORDER BY CodCaja
GO
CREATE PROCEDURE sp_NORVALOR_FACTURALINE_SelectRow @NumFactura NVARCHAR(50), @CodCaja NVARCHAR(50) = NULL, @CodApertura NVARCHAR(50) = NULL AS
SELECT * FROM NORVALOR_FACTURALINE
WHERE NumFactura = @NumFactura AND (@CodCaja IS NULL OR CodCaja = @CodCaja) AND (@CodApertura IS NULL OR CodApertura = @CodApertura)
ORDER BY CodCaja, NumLineas
GO
CREATE PROCEDURE NORVALOR_FACTURACREDITO_SelectRow @CodCliente NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCliente = @CodCliente AND FacturaACredito = 1 AND ISNULL(Anulado, 0) = 0 AND ISNULL(MontoSinAplicar, 0) > 0
ORDER BY FechaFactura, NumFactura
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_en_Espera_SelectAll @CodCaja NVARCHAR(50), @CodigoVendedorPOS NVARCHAR(50), @CodApertura NVARCHAR(50) AS
SELECT * FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND CodigoVendedorPOS = @CodigoVendedorPOS AND CodApertura = @CodApertura AND EnEspera = 1
ORDER BY NumFactura
GO
CREATE PROCEDURE NORVALOR_FACTURAHDR_Reimpresion @CodCaja NVARCHAR(50) AS
SELECT NumFactura, NumTicketFiscal, FechaFactura, CodCliente, NomCliente, Rif, Total, CodApertura FROM NORVALOR_FACTURAHDR
WHERE CodCaja = @CodCaja AND ISNULL(EnEspera, 0) = 0 ORDER BY FechaFactura DESC, NumFactura DESC
GO
CREATE PROCEDURE NORVALOR_DocumentoHDR_Reimpresion @CodCaja NVARCHAR(50) AS
SELECT 'FA' AS TipoDoc, NumFactura AS NumDoc, NumTicketFiscal, FechaFactura AS Fecha, CodCliente, NomCliente, Rif, Total, CodApertura
FROM NORVALOR_FACTURAHDR WHERE CodCaja = @CodCaja AND ISNULL(EnEspera, 0) = 0
UNION ALL
SELECT 'NC', NumNota, NumTicketFiscal, FechaNota, CodCliente, NomCliente, Rif, Total, CodApertura
FROM NORVALOR_NCREDITOHDR WHERE CodCaja = @CodCaja
ORDER BY 4 DESC, 2 DESC
GO
