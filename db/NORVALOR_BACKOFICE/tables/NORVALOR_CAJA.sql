CREATE TABLE NORVALOR_CAJA (
    CodCaja NVARCHAR(50),
    CorrelativoCotizacion NVARCHAR(50)
)
