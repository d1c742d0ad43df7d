CREATE PROCEDURE NORVALOR_POS_InsertOrUpdateExistencia @CodArticulo NVARCHAR(50), @CodigoAlmacen NVARCHAR(50), @Existencia DECIMAL(18,4),
    @FechaCreacion DATE = NULL, @FechaModificacion DATE = NULL, @Usuario NVARCHAR(50) = NULL AS
UPDATE NORVALOR_EXISTENCIA SET Existencia = @Existencia, FechaModificacion = @FechaModificacion, Usuario = @Usuario
WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen;
INSERT INTO NORVALOR_EXISTENCIA (CodArticulo, CodigoAlmacen, Existencia, FechaCreacion, FechaModificacion, Usuario)
SELECT @CodArticulo, @CodigoAlmacen, @Existencia, @FechaCreacion, @FechaModificacion, @Usuario
WHERE NOT EXISTS (SELECT 1 FROM NORVALOR_EXISTENCIA WHERE CodArticulo = @CodArticulo AND CodigoAlmacen = @CodigoAlmacen)
GO
