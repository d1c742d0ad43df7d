CREATE TABLE NORVALOR_TIPOARTICULO (
    Codigo NVARCHAR(50),
    Descripcion NVARCHAR(100),
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
