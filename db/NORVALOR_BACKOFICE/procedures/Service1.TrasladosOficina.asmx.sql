-- Procedures that the web methods of src/Service1.TrasladosOficina.asmx.vb call (taxes, documents to send to the ERP,
-- transfers to the office, reprint button).
CREATE PROCEDURE NORVALOR_IMPUESTOS_Select AS
SELECT PorcImpuesto, CodigoImpuesto, NombreImpuesto FROM NORVALOR_SAP_IMPUESTOS
ORDER BY CASE WHEN CodigoImpuesto = 'IVA' THEN 0 ELSE 1 END, CodigoImpuesto
GO
CREATE PROCEDURE NORVALOR_GET_DocumentosPorEnviarERP AS
SELECT NumFactura, CodCaja, CodApertura, FechaFactura, Total FROM NORVALOR_FACTURAHDR
WHERE ISNULL(EnviadoASAP, 0) = 0 ORDER BY FechaFactura
GO
CREATE PROCEDURE NORVALOR_POSGetDatosTrasladoOficina @Sucursal NVARCHAR(50) AS
SELECT CodigoSucursal, NombreSucursal FROM NORVALOR_PARAMETRIZACION_SUCURSAL WHERE CodigoSucursal = @Sucursal;
SELECT CodigoAlmacen, NombreAlmacen FROM NORVALOR_SAP_ALMACEN WHERE ISNULL(CodSucursal, @Sucursal) = @Sucursal ORDER BY CodigoAlmacen
GO
CREATE PROCEDURE NORVALOR_POSGetArticulosTraslado @Almacen NVARCHAR(50), @Articulo NVARCHAR(50) AS
SELECT A.CodArticulo, A.NomArticulo, A.Cod_Clase, A.Cod_Categoria, A.CodBarra, ISNULL(E.Existencia, 0) AS Existencia
FROM NORVALOR_SAP_ARTICULO A LEFT JOIN NORVALOR_EXISTENCIA E ON E.CodArticulo = A.CodArticulo AND E.CodigoAlmacen = @Almacen
WHERE (@Articulo = '' OR A.CodArticulo = @Articulo) AND (@Almacen = '' OR E.CodigoAlmacen = @Almacen)
GO
CREATE PROCEDURE NORVALOR_InsertTrasladoOficinaHDR @NDocumento NVARCHAR(50), @CodAlmOrigen NVARCHAR(50), @NomAlmOrigen NVARCHAR(100),
    @CodAlDestino NVARCHAR(50), @NomDestino NVARCHAR(100), @Fecha DATETIME, @Enviado BIT, @CodSucursalOrigen NVARCHAR(50),
    @CodSucursalDestino NVARCHAR(50), @Recibido NVARCHAR(10), @CorreoEnviado BIT, @LogError NVARCHAR(250), @EnviadoaSAP BIT,
    @Observacion NVARCHAR(250), @NoDocVista NVARCHAR(50) = NULL, @Periodo NVARCHAR(50) = NULL AS
UPDATE NORVALOR_TRASLADOHDR SET CodAlmOrigen = @CodAlmOrigen, NomAlmOrigen = @NomAlmOrigen, CodAlDestino = @CodAlDestino,
    NomAlmDestino = @NomDestino, Fecha = @Fecha, Enviado = @Enviado, CodSucursalOrigen = @CodSucursalOrigen,
    CodSucursalDestino = @CodSucursalDestino, Recibido = CASE WHEN @Recibido IN ('True', '1') THEN 1 ELSE 0 END,
    CorreoEnviado = @CorreoEnviado, LogError = @LogError, EnviadoASAP = @EnviadoaSAP, Observacion = @Observacion,
    NoDocVista = ISNULL(@NoDocVista, NoDocVista), Periodo = ISNULL(@Periodo, Periodo)
WHERE NDocumento = @NDocumento;
INSERT INTO NORVALOR_TRASLADOHDR (NDocumento, CodAlmOrigen, NomAlmOrigen, CodAlDestino, NomAlmDestino, Fecha, Enviado, CodSucursalOrigen,
    CodSucursalDestino, Recibido, CorreoEnviado, LogError, EnviadoASAP, Observacion, NoDocVista, Periodo)
SELECT @NDocumento, @CodAlmOrigen, @NomAlmOrigen, @CodAlDestino, @NomDestino, @Fecha, @Enviado, @CodSucursalOrigen,
    @CodSucursalDestino, CASE WHEN @Recibido IN ('True', '1') THEN 1 ELSE 0 END, @CorreoEnviado, @LogError, @EnviadoaSAP, @Observacion, @NoDocVista, @Periodo
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_TRASLADOHDR WHERE NDocumento = @NDocumento)
GO
CREATE PROCEDURE NORVALOR_InsertTrasladoOficinaLINE @CodSucursalDestino NVARCHAR(50) = NULL, @CodSucursalOrigen NVARCHAR(50) = NULL,
    @CodAlmOrigen NVARCHAR(50) = NULL, @CodAlDestino NVARCHAR(50) = NULL, @CodArticulo NVARCHAR(50), @NomArticulo NVARCHAR(250),
    @Cantidad DECIMAL(18,4), @Precio DECIMAL(18,4), @Estado NVARCHAR(10) = NULL, @NDocumento NVARCHAR(50), @Clase NVARCHAR(50) = NULL,
    @Categoria NVARCHAR(50) = NULL, @NArticulo NVARCHAR(50) = NULL, @Disponible BIT = NULL, @Serializado BIT = NULL,
    @EstadoDestino BIT = NULL, @EstadoOrigen BIT = NULL, @Periodo NVARCHAR(50) = NULL, @NoDocVista NVARCHAR(50) = NULL,
    @Fecha DATETIME = NULL, @Id INT = NULL, @Serial NVARCHAR(50) = NULL, @Imei NVARCHAR(50) = NULL, @CodAlterArticulo NVARCHAR(50) = NULL AS
INSERT INTO NORVALOR_TRASLADOLINE (NDocumento, NroLinea, CodArticulo, NomArticulo, Cantidad, Precio, Estado, Clase, Categoria, Serial, Imei, CodAlterArticulo)
SELECT @NDocumento, (SELECT COUNT(*) + 1 FROM NORVALOR_TRASLADOLINE WHERE NDocumento = @NDocumento), @CodArticulo, @NomArticulo, @Cantidad, @Precio,
    CASE WHEN @Estado IN ('True', '1') THEN 1 ELSE 0 END, @Clase, @Categoria, @Serial, @Imei, @CodAlterArticulo
GO
CREATE PROCEDURE UpdateTrasladoOficinaLINE @NDocumento NVARCHAR(50), @CodArticulo NVARCHAR(50), @Cantidad INT AS
UPDATE NORVALOR_TRASLADOLINE SET Cantidad = @Cantidad WHERE NDocumento = @NDocumento AND CodArticulo = @CodArticulo
GO
CREATE PROCEDURE sp_ActivarBotonReimpresion AS
UPDATE NORVALOR_PARAMETRIZACIONES SET BotonReimpresion = 1
GO
