CREATE TABLE NORVALOR_AJUSTEINVENTARIOLINE (
    Codigo NVARCHAR(50),
    Tipo NVARCHAR(50),
    CodArticulo NVARCHAR(50),
    NomArticulo NVARCHAR(250),
    CodigoAlmacen NVARCHAR(50),
    Existencia DECIMAL(18,4),
    Diferencia DECIMAL(18,4),
    Serial NVARCHAR(50),
    CodSucursal NVARCHAR(50)
)
