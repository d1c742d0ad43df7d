CREATE TABLE NORVALOR_PORTAL_USUARIO (
    Id_Usuario INT,
    Usuario NVARCHAR(50),
    Password NVARCHAR(100),
    Perfil NVARCHAR(100),
    FechaCreacion DATE,
    FechaModificacion DATE,
    UsuarioSistema NVARCHAR(50)
)
