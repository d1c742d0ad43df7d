CREATE TABLE NORVALOR_EXISTENCIA_LOTE (
    CodArticulo NVARCHAR(50),
    Lote NVARCHAR(50),
    Existencia DECIMAL(18,4),
    FechaExpiracion DATE,
    UltimaFechaCompra DATE,
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
