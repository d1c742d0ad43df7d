CREATE TABLE NORVALOR_SAP_IMPUESTOS (
    CodigoImpuesto NVARCHAR(50),
    NombreImpuesto NVARCHAR(100),
    PorcImpuesto DECIMAL(18,4)
)
