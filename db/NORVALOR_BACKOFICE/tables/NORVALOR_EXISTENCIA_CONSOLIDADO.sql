CREATE TABLE NORVALOR_EXISTENCIA_CONSOLIDADO (
    CodArticulo NVARCHAR(50),
    CodigoAlmacen NVARCHAR(50),
    Existencia DECIMAL(18,4),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    CodigoSucursal NVARCHAR(50),
    Sucursal NVARCHAR(100)
)
