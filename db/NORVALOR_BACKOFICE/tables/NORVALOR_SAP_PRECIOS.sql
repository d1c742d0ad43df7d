CREATE TABLE NORVALOR_SAP_PRECIOS (
    CodigoListaPrecio NVARCHAR(50),
    CodArticulo NVARCHAR(50),
    PrecioBs DECIMAL(18,4),
    PrecioUSD DECIMAL(18,4),
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    Costo DECIMAL(18,4),
    MargenGanancia DECIMAL(18,4),
    CodMoneda NVARCHAR(50),
    CodigoAlmacen NVARCHAR(50),
    FechaCreacion DATETIME
)
