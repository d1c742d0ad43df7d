CREATE TABLE NORVALOR_GRUPOARTICULO_CARGOS (
    Id_Cargo NVARCHAR(50),
    CodigoGrupo NVARCHAR(50),
    NombreGrupo NVARCHAR(100),
    Cargo NVARCHAR(100),
    ActivarComision BIT,
    PorcComision DECIMAL(18,4)
)
