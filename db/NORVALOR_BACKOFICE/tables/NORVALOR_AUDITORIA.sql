CREATE TABLE NORVALOR_AUDITORIA (
    IdUsuario NVARCHAR(50),
    Fecha DATE,
    Modulo NVARCHAR(100),
    Accion NVARCHAR(250),
    TipoAccion NVARCHAR(50),
    AprobadoPor NVARCHAR(50)
)
