CREATE TABLE NORVALOR_SAP_BANCO_INT (
    CodigoBanco NVARCHAR(50),
    NombreBanco NVARCHAR(100),
    CodigoPais NVARCHAR(50),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
