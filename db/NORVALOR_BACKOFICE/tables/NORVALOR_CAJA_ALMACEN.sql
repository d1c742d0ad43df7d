CREATE TABLE NORVALOR_CAJA_ALMACEN (
    CodCaja NVARCHAR(50),
    CodigoAlmacen NVARCHAR(50),
    AlmacenPredeterminado BIT
)
