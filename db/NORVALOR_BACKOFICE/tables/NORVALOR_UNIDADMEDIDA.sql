CREATE TABLE NORVALOR_UNIDADMEDIDA (
    Id_UndMd NVARCHAR(50),
    NombreUndMedida NVARCHAR(100),
    FactorUndMd DECIMAL(18,4),
    Bloquedo BIT,
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
