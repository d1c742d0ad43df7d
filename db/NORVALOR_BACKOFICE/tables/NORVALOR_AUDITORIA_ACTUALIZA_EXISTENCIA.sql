CREATE TABLE NORVALOR_AUDITORIA_ACTUALIZA_EXISTENCIA (
    CodArticulo NVARCHAR(50),
    CodBarra NVARCHAR(50),
    NomArticulo NVARCHAR(250),
    FechaCreacion DATETIME,
    Existencia DECIMAL(18,4),
    CodigoAlmacen NVARCHAR(50),
    Usuario NVARCHAR(50),
    AprobadoPor NVARCHAR(50)
)
