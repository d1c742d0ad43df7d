CREATE TABLE NORVALOR_MARCA (
    Codigo NVARCHAR(50),
    Nombre NVARCHAR(100),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
