CREATE PROCEDURE UPDATE_NORVALOR_TRASLADO_OFICINA @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRASLADOHDR SET EnviadoASAP = 1 WHERE NDocumento = @NDocumento
GO
CREATE PROCEDURE sp_NORVALOR_Transaccional_SelectAll AS
SELECT * FROM NORVALOR_TRANSACCIONALHDR WHERE ISNULL(Recibido, 0) = 0 ORDER BY NrodocumentoSap
GO
CREATE PROCEDURE sp_NORVALOR_TRANSACCIONALLINE_SelectRow @Documento NVARCHAR(50) AS
SELECT * FROM NORVALOR_TRANSACCIONALLINE WHERE NrodocumentoSap = @Documento ORDER BY NumLineas
GO
CREATE PROCEDURE NORVALOR_Update_TRANSACCIONALHDR_RECIBIDO @NDocumento NVARCHAR(50) AS
UPDATE NORVALOR_TRANSACCIONALHDR SET Recibido = 1 WHERE NrodocumentoSap = @NDocumento
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateAlmacen @CodigoAlmacen NVARCHAR(50), @NombreAlmacen NVARCHAR(100),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL, @EsTienda BIT = NULL AS
UPDATE NORVALOR_SAP_ALMACEN SET NombreAlmacen = @NombreAlmacen, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_SAP_ALMACEN (CodigoAlmacen, NombreAlmacen, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoAlmacen, @NombreAlmacen, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_ALMACEN WHERE CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateBanco @CodigoBanco NVARCHAR(50), @NombreBanco NVARCHAR(250), @CodigoPais NVARCHAR(50),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_BANCO SET NombreBanco = @NombreBanco, CodigoPais = @CodigoPais, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodigoBanco = @CodigoBanco;
INSERT INTO NORVALOR_SAP_BANCO (CodigoBanco, NombreBanco, CodigoPais, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodigoBanco, @NombreBanco, @CodigoPais, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_BANCO WHERE CodigoBanco = @CodigoBanco)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateImpuesto @CodigoImpuesto NVARCHAR(50), @NombreImpuesto NVARCHAR(100), @PorcImpuesto DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_SAP_IMPUESTOS SET NombreImpuesto = @NombreImpuesto, PorcImpuesto = @PorcImpuesto WHERE CodigoImpuesto = @CodigoImpuesto;
INSERT INTO NORVALOR_SAP_IMPUESTOS (CodigoImpuesto, NombreImpuesto, PorcImpuesto)
SELECT @CodigoImpuesto, @NombreImpuesto, @PorcImpuesto
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_SAP_IMPUESTOS WHERE CodigoImpuesto = @CodigoImpuesto)
GO
