CREATE TABLE NORVALOR_SAP_SERIE (
    CodigoSerie NVARCHAR(50),
    Serie NVARCHAR(50),
    DescripcionSerie NVARCHAR(100),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
