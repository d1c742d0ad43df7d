CREATE TABLE NORVALOR_FACTURAIMPUESTOS (
    NumFactura NVARCHAR(50),
    CodCaja NVARCHAR(50),
    CodImpuesto NVARCHAR(50),
    PorcImpuesto DECIMAL(18,4),
    MontoImpuesto DECIMAL(18,4)
)
