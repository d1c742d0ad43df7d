CREATE TABLE NORVALOR_SAP_TARJETA (
    CodigoTarjeta NVARCHAR(50),
    NombreTarjeta NVARCHAR(100),
    CodigoPais NVARCHAR(50),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    CodigoMoneda NVARCHAR(50)
)
