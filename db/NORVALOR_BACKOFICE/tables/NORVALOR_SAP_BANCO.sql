CREATE TABLE NORVALOR_SAP_BANCO (
    CodigoBanco NVARCHAR(50),
    NombreBanco NVARCHAR(250),
    CodigoPais NVARCHAR(50),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
