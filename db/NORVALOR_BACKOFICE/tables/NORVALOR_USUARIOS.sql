CREATE TABLE NORVALOR_USUARIOS (
    Id_Usuario NVARCHAR(50),
    Nombre NVARCHAR(100),
    Telefono NVARCHAR(50),
    Correo_Electronico NVARCHAR(100),
    Password1 NVARCHAR(100),
    Bloqueado BIT,
    Nivel NVARCHAR(50),
    NomVenSap NVARCHAR(100),
    CodVenSap NVARCHAR(50),
    AutorizaTrans BIT,
    ModificaPermiso BIT,
    ActivarComision BIT,
    PorcComision DECIMAL(18,4),
    Id_Cargo NVARCHAR(50),
    Cargo NVARCHAR(100),
    Encargado BIT
)
