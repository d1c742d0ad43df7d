CREATE TABLE NORVALOR_GRUPO_CARGOS (
    Id_Cargo NVARCHAR(50),
    Cargo NVARCHAR(100),
    CodigoGrupo NVARCHAR(50),
    NombreGrupo NVARCHAR(100),
    ActivarComision BIT,
    PorcComision DECIMAL(18,4)
)
