CREATE PROCEDURE SetEXistenciaOrderlineporArticuloEstatus @codigoorden NVARCHAR(50), @codigoart NVARCHAR(50), @existencia DECIMAL(18,4) AS
UPDATE NORVALOR_ORDENLINE SET CantDespachada = ISNULL(CantDespachada, 0) + @existencia
WHERE Id_Transaccion = @codigoorden AND CodArticulo = @codigoart
GO
CREATE PROCEDURE UpdateEstatusOrdenLineporArticulo AS
UPDATE NORVALOR_ORDENLINE SET Estatus = 1 WHERE ISNULL(Estatus, 0) = 0 AND ISNULL(CantDespachada, 0) >= Cantidad
GO
CREATE PROCEDURE NORVALOR_ENTRADALINE_UpdateStatus @CodArticulo NVARCHAR(50) AS
UPDATE NORVALOR_ENTRADALINE SET Estatus = 1 WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_POS_UpdateCostoEntrada
    @CodArticulo NVARCHAR(50), @Precio DECIMAL(18,4), @CostoBs DECIMAL(18,4), @AlicuotaTransporte DECIMAL(18,4),
    @AlicuotaImpuesto DECIMAL(18,4), @AlicuotaOtros DECIMAL(18,4), @CostoUnitarioTotalBs DECIMAL(18,4),
    @CostoUnitarioTotalOM DECIMAL(18,4) AS
UPDATE NORVALOR_SAP_ARTICULO SET CostoUSD = @Precio, CostoBs = @CostoBs, AlicuotaTransporte = @AlicuotaTransporte,
    AlicuotaImpuesto = @AlicuotaImpuesto, AlicuotaOtros = @AlicuotaOtros,
    CostoUnitarioTotalBs = @CostoUnitarioTotalBs, CostoUnitarioTotalOM = @CostoUnitarioTotalOM
WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_POSGetNextEntradaNumber AS
SELECT MAX(Id_Transaccion) AS Id_Transaccion FROM NORVALOR_ENTRADAHDR
GO
CREATE PROCEDURE NORVALOR_ENTRADAHDR_UpdateAnuladoById @Id_Transaccion NVARCHAR(50), @Comentario NVARCHAR(250) AS
UPDATE NORVALOR_ENTRADAHDR SET Anulado = 'SI', Comentario = @Comentario WHERE Id_Transaccion = @Id_Transaccion
GO
CREATE PROCEDURE NORVALOR_ENTRADA_HDR_SelectAll AS
SELECT * FROM NORVALOR_ENTRADAHDR ORDER BY Id_Transaccion
GO
CREATE PROCEDURE NORVALOR_EMPRESA_DatosSucursal AS
SELECT e.RazonSocial, s.CodigoSucursal AS CodSucursal, s.NombreSucursal
FROM NORVALOR_EMPRESA e LEFT JOIN NORVALOR_PARAMETRIZACION_SUCURSAL s ON 1 = 1
GO
CREATE PROCEDURE NORVALOR_ORDEN_HDR_SelectAll2 AS
SELECT * FROM NORVALOR_ORDENHDR h
WHERE EXISTS (SELECT 1 FROM NORVALOR_ORDENLINE l WHERE l.Id_Transaccion = h.Id_Transaccion AND ISNULL(l.Estatus, 0) = 0)
ORDER BY Id_Transaccion
GO
CREATE PROCEDURE sp_NORVALOR_TRASLADO_SelectDoc @NDocumento NVARCHAR(50) AS
SELECT NDocumento, CodSucursalOrigen, CodAlmOrigen, NomAlmOrigen, CodSucursalDestino, CodAlDestino, NomAlmDestino, Fecha,
    TotalCostoBs, TotalCostoOM, Enviado, Recibido, EnviadoASAP, NoDocVista, Periodo, CorreoEnviado, LogError, Observacion
FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento
UNION ALL
SELECT NDocumento, CodSucursalOrigen, CodAlmOrigen, NomAlmOrigen, CodSucursalDestino, CodAlDestino, NomAlmDestino, Fecha,
    TotalCostoBs, TotalCostoOM, Enviado, Recibido, NULL, NULL, NULL, NULL, NULL, NULL
FROM NORVALOR_TRASLADOHDR_CONS WHERE NDocumento = @NDocumento
AND NOT EXISTS (SELECT 1 FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento);
SELECT NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Estado, Lote, Clase, Categoria, Serial, Imei, CodAlterArticulo
FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento
UNION ALL
SELECT NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Estado, Lote, NULL, NULL, NULL, NULL, NULL
FROM NORVALOR_TRASLADOLINE_CONS WHERE NDocumento = @NDocumento
AND NOT EXISTS (SELECT 1 FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento)
ORDER BY NroLinea
GO
CREATE PROCEDURE NORVALOR_INSERT_TRASLADO_HDR_CONS
    @NDocumento NVARCHAR(50), @CodAlmOrigen NVARCHAR(50), @NomAlmOrigen NVARCHAR(100), @CodAlDestino NVARCHAR(50),
    @NomAlmDestino NVARCHAR(100), @Fecha DATE, @CodSucursalOrigen NVARCHAR(50), @CodSucursalDestino NVARCHAR(50) AS
DELETE FROM NORVALOR_TRASLADOLINE_CONS WHERE NDocumento = @NDocumento;
DELETE FROM NORVALOR_TRASLADOHDR_CONS WHERE NDocumento = @NDocumento;
INSERT INTO NORVALOR_TRASLADOHDR_CONS (NDocumento, CodAlmOrigen, NomAlmOrigen, CodAlDestino, NomAlmDestino, Fecha,
    CodSucursalOrigen, CodSucursalDestino, Enviado, Recibido)
VALUES (@NDocumento, @CodAlmOrigen, @NomAlmOrigen, @CodAlDestino, @NomAlmDestino, @Fecha,
    @CodSucursalOrigen, @CodSucursalDestino, 0, 0)
GO
CREATE PROCEDURE NORVALOR_INSERT_TRASLADO_LINE_CONS
    @NDocumento NVARCHAR(50), @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4),
    @Precio DECIMAL(18,4), @Estado BIT, @NroLinea INT AS
INSERT INTO NORVALOR_TRASLADOLINE_CONS (NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Estado)
VALUES (@NDocumento, @NroLinea, @CodArticulo, @NomArticulo, @Cantidad, @Precio, @Estado)
GO
CREATE PROCEDURE sp_NORVALOR_Get_TrasladosPorEnviar_CONS AS
SELECT * FROM NORVALOR_TRASLADOHDR_CONS WHERE ISNULL(Enviado, 0) = 0 ORDER BY NDocumento
GO
CREATE PROCEDURE sp_NORVALOR_Get_TrasladosPorEnviar AS
SELECT * FROM NORVALOR_TRASLADOHDR WHERE ISNULL(Enviado, 0) = 0 ORDER BY NDocumento
GO
CREATE PROCEDURE sp_NORVALOR_Get_TrasladosPorRecibir_ByCodSucusalCONS @CodigoSucursal NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRASLADOHDR_CONS c WHERE CodSucursalDestino = @CodigoSucursal
AND NOT EXISTS (SELECT 1 FROM NORVALOR_TRASLADOHDR h WHERE h.NDocumento = c.NDocumento AND h.Recibido = 1)
ORDER BY NDocumento
GO
CREATE PROCEDURE NORVALOR_UpdateTrasladoEnviado_Cons @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRASLADOHDR_CONS SET Enviado = 1 WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE NORVALOR_UpdateTrasladoEnviado @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRASLADOHDR SET Enviado = 1 WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE NORVALOR_INSERT_TRASLADO_HDR
    @NDocumento NVARCHAR(50), @CodAlmOrigen NVARCHAR(50), @NomAlmOrigen NVARCHAR(100),
    @CodAlDestino NVARCHAR(50) = NULL, @CodAlmDestino NVARCHAR(50) = NULL, @NomAlmDestino NVARCHAR(100) = NULL, @NomDestino NVARCHAR(100) = NULL,
    @Fecha DATE, @CodSucursalOrigen NVARCHAR(50) = NULL, @CodSucOrigen NVARCHAR(50) = NULL, @CodSucursalDestino NVARCHAR(50) = NULL,
    @CodSucDestino NVARCHAR(50) = NULL, @TotalCostoBs DECIMAL(18,4) = 0, @TotalCostoOM DECIMAL(18,4) = 0, @Enviado BIT = NULL, @Recibido BIT = NULL AS
UPDATE NORVALOR_TRASLADOHDR SET CodAlmOrigen = @CodAlmOrigen, NomAlmOrigen = @NomAlmOrigen,
    CodAlDestino = ISNULL(@CodAlmDestino, @CodAlDestino), NomAlmDestino = ISNULL(@NomAlmDestino, @NomDestino), Fecha = @Fecha,
    CodSucursalOrigen = ISNULL(@CodSucursalOrigen, @CodSucOrigen), CodSucursalDestino = ISNULL(@CodSucursalDestino, @CodSucDestino),
    TotalCostoBs = @TotalCostoBs, TotalCostoOM = @TotalCostoOM, Enviado = ISNULL(@Enviado, Enviado), Recibido = ISNULL(@Recibido, Recibido)
WHERE NDocumento = @NDocumento;
INSERT INTO NORVALOR_TRASLADOHDR (NDocumento, CodAlmOrigen, NomAlmOrigen, CodAlDestino, NomAlmDestino, Fecha,
    CodSucursalOrigen, CodSucursalDestino, TotalCostoBs, TotalCostoOM, Enviado, Recibido)
SELECT @NDocumento, @CodAlmOrigen, @NomAlmOrigen, ISNULL(@CodAlmDestino, @CodAlDestino), ISNULL(@NomAlmDestino, @NomDestino), @Fecha,
    ISNULL(@CodSucursalOrigen, @CodSucOrigen), ISNULL(@CodSucursalDestino, @CodSucDestino), @TotalCostoBs, @TotalCostoOM, ISNULL(@Enviado, 0), ISNULL(@Recibido, 0)
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento)
GO
CREATE PROCEDURE NORVALOR_INSERT_TRASLADO_LINE
    @NDocumento NVARCHAR(50), @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(250), @Cantidad DECIMAL(18,4),
    @Precio DECIMAL(18,4), @Estado BIT, @NroLinea INT = NULL, @Lote NVARCHAR(50) = NULL, @NumLinea INT = NULL,
    @Disponible BIT = NULL, @Serializado BIT = NULL, @Imei NVARCHAR(50) = NULL, @Serial NVARCHAR(50) = NULL,
    @EstadoOrigen BIT = NULL, @EstadoDestino BIT = NULL AS
DELETE FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento AND NroLinea = ISNULL(@NumLinea, @NroLinea);
INSERT INTO NORVALOR_TRASLADOLINE (NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Estado, Lote, Serial, Imei)
SELECT @NDocumento, COALESCE(@NumLinea, @NroLinea, (SELECT MAX(NroLinea) + 1 FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento), 1),
    @CodArticulo, @NomArticulo, @Cantidad, @Precio, @Estado, @Lote, @Serial, @Imei
GO
CREATE PROCEDURE sp_NORVALOR_ARTICULOS_ALM_ORIGEN @CodAlmacen NVARCHAR(50) AS
SELECT e.CodArticulo, a.NomArticulo, e.CodigoAlmacen, e.Existencia
FROM NORVALOR_EXISTENCIA e LEFT JOIN NORVALOR_SAP_ARTICULO a ON a.CodArticulo = e.CodArticulo
WHERE e.CodigoAlmacen = @CodAlmacen AND e.Existencia > 0 ORDER BY e.CodArticulo
GO
