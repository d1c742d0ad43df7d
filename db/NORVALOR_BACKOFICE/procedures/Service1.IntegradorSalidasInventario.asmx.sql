CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistenciaIntegradorSalidaInv @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = ISNULL(Existencia, 0) - @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, 0 - @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
CREATE PROCEDURE NORVALOR_SAP_ALMACEN_INTEGRADOR_SelectRow @AlmacenOrigen NVARCHAR(50), @AlmacenDestino NVARCHAR(50) AS
SELECT CodigoAlmacen, NombreAlmacen FROM NORVALOR_SAP_ALMACEN WHERE CodigoAlmacen IN (@AlmacenOrigen, @AlmacenDestino) ORDER BY CodigoAlmacen
GO
