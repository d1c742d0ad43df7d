-- Procedures that the web methods of src/WebServiceNORVALOR.asmx.vb call (stock, transfers to the office
-- in the shape CreateTrasladoOracle sends to NAF, stock audit).
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdataExistencia2 @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATETIME, @FechaModificacion DATETIME AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = @FechaModificacion
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_Verificar_Existencias @CodArticulo NVARCHAR(50) AS
SELECT CodArticulo, CodigoAlmacen, Existencia FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_POSGetRegistrosTrasladoOficina @Solicitud NVARCHAR(50) = NULL, @Ndocumento NVARCHAR(50) AS
SELECT '01' AS NO_CIA, CodSucursalOrigen AS CENTRO, CodAlmOrigen AS BOD_ORIG, CodAlDestino AS BOD_DEST, ISNULL(Periodo, '') AS PERIODO,
    ISNULL(NoDocVista, NDocumento) AS NO_DOC_VISTA, Fecha AS FECHA, ISNULL(Observacion, '') AS OBSERV1, 'N' AS IND_BORRADO, 'T' AS TIPO_TRASLADO,
    'PEN' AS ESTADO, Fecha AS TSTAMP, '' AS CODCHEFER, NDocumento, NomAlmOrigen, NomAlmDestino
FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @Ndocumento;
SELECT ISNULL(Clase, '') AS CLASE, ISNULL(Categoria, '') AS CATEGORIA, CodArticulo AS NO_ARTI, Cantidad AS CANTIDAD, 'UND' AS UNIDAD_EMPAQUE,
    '' AS RAZON, 1 AS CANTIDAD_EMPAQUE, ISNULL(CodAlterArticulo, CodArticulo) AS CODIGO_ALTERNO, Cantidad AS CANTIDAD_PEDIDO,
    'UND' AS UNIDAD_PEDIDO, Precio AS COSTO_UNI, NomArticulo, NroLinea
FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @Ndocumento ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_POSGetRegistrosTrasladoOficinaCasio @Solicitud NVARCHAR(50) = NULL, @Ndocumento NVARCHAR(50) AS
SELECT NDocumento, NoDocVista, CodSucursalOrigen, CodAlmOrigen, NomAlmOrigen, CodSucursalDestino, CodAlDestino, NomAlmDestino, Fecha, Periodo, Observacion
FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @Ndocumento;
SELECT NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Clase, Categoria, Serial, Imei
FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @Ndocumento ORDER BY NroLinea
GO
