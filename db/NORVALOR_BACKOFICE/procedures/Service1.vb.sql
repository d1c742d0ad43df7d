CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIntegradorResta @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = ISNULL(Existencia, 0) - @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, 0 - @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIntegradorEM @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = ISNULL(Existencia, 0) + @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, 0 + @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIntegradorRetorno @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = ISNULL(Existencia, 0) - @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, 0 - @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIntegrador @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = ISNULL(Existencia, 0) + @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, 0 + @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_SAP_BARRAS_ByCodBarra @CodBarra NVARCHAR(50) AS
SELECT CodArticulo, CodBarra FROM NORVALOR_SAP_BARRAS WHERE CodBarra = @CodBarra
GO
CREATE PROCEDURE NORVALOR_UPDATE_CodBarra_SAP_ARTICULO @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50) AS
UPDATE NORVALOR_SAP_ARTICULO SET CodBarra = @CodBarra WHERE CodArticulo = @CodArticulo
GO
CREATE PROCEDURE NORVALOR_DELETE_CodBarra_SAP_BARRA @CodArticulo NVARCHAR(50), @CodBarra NVARCHAR(50) AS
DELETE FROM NORVALOR_SAP_BARRAS WHERE CodArticulo = @CodArticulo AND CodBarra = @CodBarra
GO
