CREATE TABLE NORVALOR_PORTAL_PERFIL (
    IdPerfil INT,
    PerfilUsuario NVARCHAR(100),
    Accesos NVARCHAR(4000),
    FechaCreacion DATE,
    FechaModificacion DATE,
    Usuario NVARCHAR(50)
)
