CREATE TABLE NORVALOR_SAP_CUENTABANCO (
    CodigoBanco NVARCHAR(50),
    NombreBanco NVARCHAR(100),
    CodigoPais NVARCHAR(50),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50),
    CodigoMoneda NVARCHAR(50),
    CodigoBancoInt NVARCHAR(50)
)
