CREATE TABLE NORVALOR_PROMOCIONLINE (
    Codigo NVARCHAR(50),
    NroLinea INT,
    CantidadVenta DECIMAL(18,4),
    CantidadPagar DECIMAL(18,4),
    PorcDescuento DECIMAL(18,4),
    PrecioPagar DECIMAL(18,4)
)
