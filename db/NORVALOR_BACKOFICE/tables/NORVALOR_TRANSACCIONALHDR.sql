CREATE TABLE NORVALOR_TRANSACCIONALHDR (
    NrodocumentoSap NVARCHAR(50),
    Fecha DATE,
    TipoDocumento NVARCHAR(50),
    Enviada BIT,
    StatusDocumento NVARCHAR(50),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(50),
    Usuario NVARCHAR(50),
    Recibido BIT
)
