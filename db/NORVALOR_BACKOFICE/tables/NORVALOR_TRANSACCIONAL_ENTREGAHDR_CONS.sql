CREATE TABLE NORVALOR_TRANSACCIONAL_ENTREGAHDR_CONS (
    NrodocumentoSap NVARCHAR(250),
    Fecha DATE,
    TipoDocumento NVARCHAR(250),
    Enviada BIT,
    StatusDocumento NVARCHAR(250),
    FechaCreacion DATE,
    FechaModificacion DATE,
    SucursalDestino NVARCHAR(250),
    Usuario NVARCHAR(250),
    IdSucursal NVARCHAR(250),
    Sucursal NVARCHAR(250)
)
