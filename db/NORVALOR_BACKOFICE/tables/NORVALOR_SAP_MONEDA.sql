CREATE TABLE NORVALOR_SAP_MONEDA (
    CodigoMoneda NVARCHAR(50),
    DescripcionMoneda NVARCHAR(100),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
