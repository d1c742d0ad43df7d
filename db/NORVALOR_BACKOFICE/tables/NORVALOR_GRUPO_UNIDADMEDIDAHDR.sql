CREATE TABLE NORVALOR_GRUPO_UNIDADMEDIDAHDR (
    Id_GrpUndMd NVARCHAR(50),
    NombreGrpUndMedida NVARCHAR(100),
    Bloquedo BIT,
    FechaCreacion DATETIME,
    FechaModificacion DATETIME,
    Usuario NVARCHAR(50)
)
