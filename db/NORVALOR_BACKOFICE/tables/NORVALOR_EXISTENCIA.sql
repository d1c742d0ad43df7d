CREATE TABLE NORVALOR_EXISTENCIA (
    CodArticulo NVARCHAR(50),
    CodigoAlmacen NVARCHAR(50),
    Existencia DECIMAL(18,4),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
