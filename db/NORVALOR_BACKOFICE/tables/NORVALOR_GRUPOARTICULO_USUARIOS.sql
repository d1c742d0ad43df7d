CREATE TABLE NORVALOR_GRUPOARTICULO_USUARIOS (
    Id_Usuario NVARCHAR(50),
    CodigoGrupo NVARCHAR(50),
    NombreGrupo NVARCHAR(100),
    ActivarComision BIT,
    PorcComision DECIMAL(18,4)
)
